' Lists the stored collection records grouped into one row per receipt, and lets the user reprint
' the selected receipt. Inicializar should run before the form is used: it enables printing only
' when a receipt report is configured, builds the list columns and fills them through
' ActualizarDatos. The print menu reads the record kept with the selected row and passes its
' receipt id and file position to ReimprimirRecibo. ReimprimirRecibo asks for a report, generates
' a temporary document with the print engine and sends it to the chosen printer. Errors come back
' as IErrorDesc values and are shown with MsgBoxError.
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database.Tablas.Exportacion
Imports PocketPC.Intersoft.Controls
Imports PocketPC.Intersoft.Print
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Tools.PocketPC
Imports PocketPC.Intersoft.Preventa.Config

Public Class frmVerRecibos
    Inherits frmBase

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier código de inicialización después de la llamada a InitializeComponent
        InicializarDisposicionControles()

        Traducir(Me.mnuCancelar, "Salir")
        Traducir(Me.mnuImprimir, "Imprimir")
        Traducir(Me, "Ver Recibos")

    End Sub

    Public Enum eExitSeleccion
        c_ES_CANCEL = 0
        c_ES_OK = 1
    End Enum

#Region "Implementación de variables"

    ''' <summary>
    ''' Starts as cancel, and the cancel menu sets it to cancel again before closing.
    ''' </summary>
    Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL

    Private WithEvents m_lvwRecibos As ListViewTable

#End Region

#Region "Interfaz Pública del formulario"

    Public ReadOnly Property ExitSeleccion() As eExitSeleccion
        Get
            Return m_ExitSeleccion
        End Get
    End Property

    Public Function Inicializar() As Boolean

        Dim objError As New CErrorDesc()
        Dim bSaveConf As Boolean

        Try
            CWaitCursor.ShowWaitCursor(True)

            ' HayInforme fills bSaveConf, which alone decides whether the print menu is enabled;
            ' an error here stops initialization before the list is built.
            objError = CDocImprimirData.HayInforme(CDocImprimirData.eTipoDocumento.c_Recibo_Cobros, bSaveConf)
            If objError.MsgBoxError() Then Return False
            Me.mnuImprimir.Enabled = bSaveConf

            ' Clearing columns and items first lets Inicializar run again without duplicating
            ' columns or rows.
            lvwRecibo.Columns.Clear()
            lvwRecibo.Items.Clear()
            lvwRecibo.FullRowSelect = True
            lvwRecibo.View = View.Details
            ' The column order matters: ActualizarDatos addresses subitem 2 as the record count
            ' and subitem 3 as the amount.
            lvwRecibo.Columns.Add(Traducir("Recibo"), 60, HorizontalAlignment.Left)
            lvwRecibo.Columns.Add(Traducir("Cliente"), 80, HorizontalAlignment.Right)
            lvwRecibo.Columns.Add(Traducir("Num"), 30, HorizontalAlignment.Right)
            lvwRecibo.Columns.Add(Traducir("Importe"), 110, HorizontalAlignment.Right)
            lvwRecibo.Columns.Add(Traducir("Fecha-Hora"), 110, HorizontalAlignment.Right)

            lvwRecibo.Visible = True

            'Actualizamos los datos en el listview
            objError = ActualizarDatos()
            ' A failed load makes Inicializar return False, so the caller can avoid showing an
            ' empty form.
            If objError.IsError() Then
                objError.MsgBoxError()
                Return False
            End If

        Catch ex As Exception
            objError.Publish(ex)
            objError.MsgBoxError()
            Return False
        Finally
            CWaitCursor.ShowWaitCursor(False)
        End Try

        Return True

    End Function

    Public Function ActualizarDatos() As IErrorDesc

        Dim objError As New CErrorDesc()
        Dim cobros As CCobroData = Nothing
        Dim cobro As CFileRow = Nothing
        Dim lituemLista As CListViewItem = Nothing
        Dim i As Integer

        Dim LastRecibo As String = ""

        Dim cstFctName As String = "frmVerRecibos::ActualizarDatos()"

        Try
            cobros = New CCobroData()

            objError = cobros.AbrirFichero(True, System.IO.FileMode.Open)
            If objError.IsError() Then
                objError.MsgBoxError()
                Return objError
            End If

            ' An empty file is not an error: the list stays empty and the Finally block still
            ' disposes the file.
            If cobros.NumRegs = 0 Then Return objError

            ' Records are grouped only when consecutive records share a receipt id. For example,
            ' ids A, A, B give two rows, with A showing Num 2 and the sum of both amounts. A
            ' receipt whose records are not adjacent produces more than one row.
            For i = 0 To cobros.NumRegs - 1
                cobros.LeerAleatorio(i, cobro)

                ' A missing record ends the loop early and keeps the rows already built.
                If cobro Is Nothing Then Exit For

                If LastRecibo <> CStr(cobro.Value(eCobroDataColumn.c_idRecibo)) Then
                    LastRecibo = CStr(cobro.Value(eCobroDataColumn.c_idRecibo))
                    ' The first record of each receipt is stored as the item data, and its
                    ' Posicion is the position that reprinting later sends.
                    lituemLista = New CListViewItem(LastRecibo, cobro)
                    lituemLista.SubItems.Add(CStr(cobro.Value(eCobroDataColumn.c_Serie)))
                    lituemLista.SubItems.Add("1")
                    lituemLista.SubItems.Add(CEmpresaData.FormatImporte(CDec(cobro.Value(eCobroDataColumn.c_Importe))))
                    lituemLista.SubItems.Add(CDate(cobro.Value(eCobroDataColumn.c_Fecha)).ToString("dd-MM HH:mm"))

                    lvwRecibo.Items.Add(lituemLista)
                Else
                    ' The running total is parsed back from the formatted amount text, so
                    ' FormatImporte must produce text that CDec can read.
                    lituemLista.SubItems(2).Text = CStr(CInt(lituemLista.SubItems(2).Text) + 1)
                    lituemLista.SubItems(3).Text = CEmpresaData.FormatImporte(CDec(CDec(lituemLista.SubItems(3).Text) + cobro.Value(eCobroDataColumn.c_Importe)))
                End If
            Next

            cUtilidadesListView.ReSizeColumns(lvwRecibo, cUtilidadesListView.eTipoAjuste.AnchoItem)

        Catch ex As Exception

            objError.Publish(ex, cstFctName)
            objError.MsgBoxError()
            Return objError

        Finally
            ' Runs on every path, including the early returns, so the file is always closed.
            If Not cobros Is Nothing Then
                cobros.Dispose()
                cobros = Nothing
            End If
        End Try

        Return objError

    End Function

#End Region

#Region "Métodos de controlles y formularios"

    Private Sub mnuCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click
        m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
        CerrarForm(DialogResult.Cancel)
    End Sub
    Private Sub mnuImprimir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuImprimir.Click

        Dim objError As New CErrorDesc()
        Dim row As CFileRow
        Dim item As CListViewItem

        ' Without a selection, only a message is shown and nothing is printed.
        If lvwRecibo.SelectedIndices.Count = 0 Then
            MsgBox(Traducir("Debe seleccionar un elemento de la lista"))
            Exit Sub
        End If

        item = lvwRecibo.Items(lvwRecibo.SelectedIndices(0))
        row = item.ItemData

        ' The receipt id and position come from the first record of the selected group.
        objError = ReimprimirRecibo(row.Value(eCobroDataColumn.c_idRecibo), row.Posicion)
        objError.MsgBoxError()

    End Sub

    Private Function ReimprimirRecibo(ByVal NumRecibo As String, ByVal PosRegistro As Integer) As IErrorDesc

        Dim objError As New CErrorDesc()
        Dim cstFctName As String = "frmPendiente::ReimprimirRecibo"
        Dim row As CFileRow
        Dim bOk As Boolean
        Dim FicheroPrint As String
        Dim ArgumentosPrintJob() As Object
        Dim ListArgumentosPrint() As Object

        Try

            CWaitCursor.ShowWaitCursor(True)

            Dim TipoDoc As CDocImprimirData.eTipoDocumento = CDocImprimirData.eTipoDocumento.c_Recibo_Cobros

            ' The temporary file name is obtained first because it becomes the generated
            ' document's output path.
            objError = CConfigDir.FicheroTemporal(CConfigDir.eCodDir.c_DIR_TEMP, FicheroPrint)
            If objError.IsError Then
                Return objError
            End If

            ' The user picks a report row here; if the choice is cancelled (bOk False), the method
            ' returns with no error and prints nothing.
            objError = frmSelInforme.SelInforme(Me.frmParent, TipoDoc, row, bOk)
            If objError.IsError Then Return objError
            If Not bOk Then Return objError

            Dim FicheroJob As String = CStr(row.Value(CDocImprimirData.CampoIndex.c_FICHERO)).Trim
            Dim Impresora As String = CStr(row.Value(CDocImprimirData.CampoIndex.c_IMPRESORA)).Trim

            ' If the report has no file or printer, the method ends quietly without an error.
            If FicheroJob.Length = 0 Or Impresora.Length = 0 Then Return objError

            'Argumentos necesario para generar la impresión
            ArgumentosPrintJob = New Object() {CConfigDir.AppPath, FicheroPrint, CEmpresaData.CodigoEmpresa, CDocImprimirData.GetCodigoDocPorTipo(TipoDoc), _
                                               NumRecibo, PosRegistro}

            ' The engine takes a list of argument sets. Wrapping this single set makes one job
            ' carrying the app path, output file, company code, document code, receipt id and
            ' record position.
            ListArgumentosPrint = New Object() {ArgumentosPrintJob}

            'Obtiene el informe a generar
            FicheroJob = CType(CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_INFORME) & FicheroJob, System.String)

            'Generamos la impresion
            objError = CImpresoraEngine.GenerarDocumento(FicheroJob, FicheroPrint, ListArgumentosPrint)
            If objError.IsError Then
                Return objError
            End If

            ' The document is sent, as one copy, only if generation actually wrote the file.
            If System.IO.File.Exists(FicheroPrint) = True Then
                'Enviamos el documento generado a la impresora
                objError = CImpresoraEngine.ImprimirDocumento(Impresora, FicheroPrint, 1, True, True)
                If objError.IsError Then
                    Return objError
                End If
            End If


        Catch ex As Exception

            ' The exception is recorded and returned rather than shown; the print menu handler
            ' displays it with MsgBoxError.
            objError.Publish(ex, cstFctName)

        Finally
            ' Restores the cursor on every path, including the early returns.
            CWaitCursor.ShowWaitCursor(False)
        End Try

        Return objError

    End Function


#End Region

End Class
