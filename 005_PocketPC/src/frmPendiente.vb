Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Database.Tablas.Exportacion
Imports PocketPC.Intersoft.Controls
Imports PocketPC.Intersoft.Print
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Tools.PocketPC
Imports PocketPC.Intersoft.Preventa.Config

''' <summary>
''' Collection of a client's pending documents ("Gestion de Cobros"): the client's documents of
''' CPendienteCobroData are listed, one is chosen, and Cobrar records the amount and payment method
''' in CCobroData under a new receipt number, lowers what is pending on the document and prints the
''' receipt through report plug-in 001 (code 01), as frmVerRecibos reprints it.
''' </summary>
Public Class frmPendiente
    Inherits frmBase

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier código de inicialización después de la llamada a InitializeComponent
        InicializarDisposicionControles()

        Traducir(Me.lblCliente, "Cliente:")
        Traducir(Me.cmdBuscar, "Buscar")
        Traducir(Me.lblImporte, "Importe:")
        Traducir(Me.lblFormaPago, "Forma de pago:")
        Traducir(Me.mnuCobrar, "Cobrar")
        Traducir(Me.mnuCancelar, "Salir")
        Traducir(Me, "Cobros")

    End Sub

    Public Enum eExitSeleccion
        c_ES_CANCEL = 0
        c_ES_OK = 1
    End Enum

    ''' <summary>
    ''' Receipt numbers come from this counter of CContadorData (CNT&lt;emp&gt;.CFG), as the stock
    ''' document's number comes from c_CONTADOR_STOCK (99): GetValor gives the series and the next
    ''' number, SetValor keeps it once the collection is written. Counters from 11 up are listed by
    ''' frmContadores, so the series and the number can be set there.
    ''' </summary>
    Friend Const c_CONTADOR_RECIBO As Integer = 98

#Region "Implementación de variables"

    ''' <summary>Becomes OK once a collection has been recorded.</summary>
    Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL

    Private WithEvents m_lvwPendiente As ListViewTable
    Private controller1 As TextBoxController
    Private teclado As Intersoft.Controls.NumberPanel

    ' Cliente cuyos pendientes se muestran
    Private m_drCliente As CFileRow
    ' Documento pendiente elegido en la lista
    Private m_drPendiente As CFileRow
    ' Hay informe y impresora para el recibo
    Private m_bImprimir As Boolean

#End Region

#Region "Interfaz Pública del formulario"

    Public ReadOnly Property ExitSeleccion() As eExitSeleccion
        Get
            Return m_ExitSeleccion
        End Get
    End Property

    ''' <summary>
    ''' Selects the company, then shows the screen until the user leaves it.
    ''' </summary>
    Public Shared Function CobrarPendientes(ByVal frmParent As Form) As IErrorDesc
        Dim objError As New CErrorDesc
        Dim frm As frmPendiente = Nothing
        Dim bOk As Boolean
        Const cstFctName As String = "frmPendiente::CobrarPendientes()"

        Try
            objError = frmSelEmpresa.SeleccionarEmpresa(frmParent, bOk)
            If objError.IsError Then Return objError
            If Not bOk Then Return objError

            frm = New frmPendiente
            If frm.Inicializar() Then
                frm.MostrarForm(frmParent, True)
            End If

        Catch ex As Exception
            objError.Publish(ex, cstFctName)
        Finally
            If Not frm Is Nothing Then
                frm.Dispose()
                frm = Nothing
            End If
        End Try

        Return objError
    End Function

    ''' <summary>
    ''' Fills the payment methods and prepares the empty list. Returns False, after showing the
    ''' error, when a table cannot be read.
    ''' </summary>
    Public Function Inicializar() As Boolean

        Dim objError As New CErrorDesc()

        Try
            CWaitCursor.ShowWaitCursor(True)

            objError = CDocImprimirData.HayInforme(CDocImprimirData.eTipoDocumento.c_Recibo_Cobros, m_bImprimir)
            If objError.MsgBoxError() Then Return False

            objError = LlenarFormasPago(cboFormaPago.Items)
            If objError.MsgBoxError() Then Return False

            m_lvwPendiente = New ListViewTable(Me.lvwPendiente)
            lvwPendiente.FullRowSelect = True
            lvwPendiente.View = View.Details
            m_lvwPendiente.ListaMostrarColumnas.Agregar(CPendienteCobroData.CampoIndex.c_NUM_NOTA, Traducir("Nota"), 60, "")
            m_lvwPendiente.ListaMostrarColumnas.Agregar("Fecha", Traducir("Fecha"), 60, "")
            m_lvwPendiente.ListaMostrarColumnas.Agregar("Importe", Traducir("Importe"), 60, "")
            m_lvwPendiente.ListaMostrarColumnas.Agregar("Pendiente", Traducir("Pendiente"), 60, "")

            m_drCliente = Nothing
            m_drPendiente = Nothing
            lblNombre.Text = ""
            txtImporte.Text = ""

        Catch ex As Exception
            objError.Publish(ex, "frmPendiente::Inicializar()")
            objError.MsgBoxError()
            Return False
        Finally
            CWaitCursor.ShowWaitCursor(False)
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Looks up the client whose code is in txtCliente and lists its pending documents.
    ''' </summary>
    Public Function CargarCliente() As IErrorDesc

        Dim objError As New CErrorDesc()
        Dim Clientes As CClienteData = Nothing
        Dim dr As CFileRow = Nothing

        Try
            CWaitCursor.ShowWaitCursor(True)

            Clientes = New CClienteData
            objError = Clientes.BuscarPorCodigo(txtCliente.Text.Trim, dr, True)
            If objError.IsError Then Return objError

            If dr Is Nothing Then
                CWaitCursor.ShowWaitCursor(False)
                MsgBox(Traducir("No se ha encontrado ningun cliente"))
                txtCliente.Focus()
                Return objError
            End If

            m_drCliente = dr
            lblNombre.Text = CStr(m_drCliente.Value(CClienteData.CampoIndex.c_NOMBRE)).Trim

            objError = ActualizarDatos()

        Catch ex As Exception
            objError.Publish(ex, "frmPendiente::CargarCliente()")
        Finally
            If Not Clientes Is Nothing Then
                Clientes.Dispose()
                Clientes = Nothing
            End If
            CWaitCursor.ShowWaitCursor(False)
        End Try

        Return objError

    End Function

    ''' <summary>
    ''' Lists the pending documents of the current client, in file order.
    ''' </summary>
    Public Function ActualizarDatos() As IErrorDesc

        Dim objError As New CErrorDesc()
        Dim Pendientes As CPendienteCobroData = Nothing

        Const cstFctName As String = "frmPendiente::ActualizarDatos()"

        Try
            m_drPendiente = Nothing
            txtImporte.Text = ""

            Pendientes = New CPendienteCobroData
            objError = Pendientes.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If objError.IsError Then Return objError

            ' OnMostrarFila keeps the rows of the current client only.
            m_lvwPendiente.FileTable = Pendientes

        Catch ex As Exception
            objError.Publish(ex, cstFctName)
        Finally
            If Not Pendientes Is Nothing Then
                Pendientes.Dispose()
                Pendientes = Nothing
            End If
        End Try

        Return objError

    End Function

    ''' <summary>
    ''' Fills a list's items with the payment methods of CFormaPagoData: the name is shown and the
    ''' code is the item data.
    ''' </summary>
    Friend Shared Function LlenarFormasPago(ByVal Lista As IList) As IErrorDesc

        Dim objError As New CErrorDesc
        Dim Tabla As CFormaPagoData = Nothing
        Dim dr As CFileRow = Nothing
        Dim i As Integer = 0

        Try
            Tabla = New CFormaPagoData
            objError = Tabla.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If objError.IsError Then Return objError

            ' Reads rows by index from 0 until a read returns no row.
            Do
                objError = Tabla.LeerAleatorio(i, dr)
                If objError.IsError Then Return objError
                If dr Is Nothing Then Exit Do

                Lista.Add(New CListItem(CStr(dr.Value(CFormaPagoData.CampoIndex.c_DESCRIPCION)).Trim, _
                                        CStr(dr.Value(CFormaPagoData.CampoIndex.c_CODIGO)).Trim))
                i += 1
            Loop

        Catch ex As Exception
            objError.Publish(ex, "frmPendiente::LlenarFormasPago()")
        Finally
            If Not Tabla Is Nothing Then
                Tabla.Dispose()
                Tabla = Nothing
            End If
        End Try

        Return objError

    End Function

    ''' <summary>
    ''' Records one collection under a new receipt number and returns that number and the position
    ''' of its record (the first and only record of the receipt). drPendiente is the pending
    ''' document collected, whose note number, type, remittance and date go into the collection and
    ''' whose pending amount is lowered by Importe; with Nothing the collection is tied to no
    ''' document and is dated today.
    ''' </summary>
    Friend Shared Function GrabarCobro(ByVal CodCliente As String, ByVal drPendiente As CFileRow, _
                                       ByVal Importe As Decimal, ByVal CodFormaPago As String, _
                                       ByRef NumRecibo As String, ByRef PosRegistro As Integer) As IErrorDesc

        Dim objError As New CErrorDesc
        Dim Cobros As CCobroData = Nothing
        Dim Pendientes As CPendienteCobroData = Nothing
        Dim drCobro As CFileRow = Nothing
        Dim drPend As CFileRow = Nothing
        Dim iRecibo As Integer

        Const cstFctName As String = "frmPendiente::GrabarCobro()"

        Try
            objError = CContadorData.GetValor(CType(c_CONTADOR_RECIBO, CContadorData.CodContador), NumRecibo, iRecibo)
            If objError.IsError Then Return objError

            Cobros = New CCobroData
            objError = Cobros.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If objError.IsError Then Return objError

            objError = Cobros.CrearFileRow(drCobro)
            If objError.IsError Then Return objError

            drCobro.Value(eCobroDataColumn.c_CodCliente) = CodCliente.Trim
            If drPendiente Is Nothing Then
                drCobro.Value(eCobroDataColumn.c_FechaNota) = Date.Today
            Else
                drCobro.Value(eCobroDataColumn.c_Serie) = CStr(drPendiente.Value(CPendienteCobroData.CampoIndex.c_NUM_NOTA)).Trim
                drCobro.Value(eCobroDataColumn.c_TipoNota) = CStr(drPendiente.Value(CPendienteCobroData.CampoIndex.c_COD_TIPO_NOTA)).Trim
                drCobro.Value(eCobroDataColumn.c_Remesa) = CStr(drPendiente.Value(CPendienteCobroData.CampoIndex.c_REMESA)).Trim
                drCobro.Value(eCobroDataColumn.c_FechaNota) = CDate(drPendiente.Value(CPendienteCobroData.CampoIndex.c_FECHA))
            End If
            drCobro.Value(eCobroDataColumn.c_idRecibo) = NumRecibo
            drCobro.Value(eCobroDataColumn.c_Importe) = CDbl(Importe)
            drCobro.Value(eCobroDataColumn.c_Fecha) = Date.Now
            drCobro.Value(eCobroDataColumn.c_FormaPago) = CodFormaPago

            objError = Cobros.AgregarAlFinal(drCobro)
            If objError.IsError Then Return objError
            PosRegistro = drCobro.Posicion
            ' The number as the column gives it back, padded to its width: the receipt report
            ' compares it with each record's, as it does when frmVerRecibos reprints.
            NumRecibo = CStr(drCobro.Value(eCobroDataColumn.c_idRecibo))

            objError = CContadorData.SetValor(CType(c_CONTADOR_RECIBO, CContadorData.CodContador), iRecibo)
            If objError.IsError Then Return objError

            If Not drPendiente Is Nothing Then
                ' The record is read again from the file, so the amount lowered is the one
                ' stored now.
                Pendientes = New CPendienteCobroData
                objError = Pendientes.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                If objError.IsError Then Return objError

                objError = Pendientes.LeerAleatorio(drPendiente.Posicion, drPend)
                If objError.IsError Then Return objError

                If Not drPend Is Nothing Then
                    drPend.Value(CPendienteCobroData.CampoIndex.c_PENDIENTE) = CDbl(CDec(drPend.Value(CPendienteCobroData.CampoIndex.c_PENDIENTE)) - Importe)
                    objError = Pendientes.Modificar(drPend)
                    If objError.IsError Then Return objError
                End If
            End If

        Catch ex As Exception
            objError.Publish(ex, cstFctName)
        Finally
            If Not Cobros Is Nothing Then
                Cobros.Dispose()
                Cobros = Nothing
            End If
            If Not Pendientes Is Nothing Then
                Pendientes.Dispose()
                Pendientes = Nothing
            End If
        End Try

        Return objError

    End Function

    ''' <summary>
    ''' Builds the receipt document from the template and printer chosen by the user, then prints
    ''' one copy. The same steps as frmVerRecibos' reprint.
    ''' </summary>
    Friend Shared Function ImprimirRecibo(ByVal frmParent As Form, ByVal NumRecibo As String, ByVal PosRegistro As Integer) As IErrorDesc

        Dim objError As New CErrorDesc()
        Dim cstFctName As String = "frmPendiente::ImprimirRecibo"
        Dim row As CFileRow
        Dim bOk As Boolean
        Dim FicheroPrint As String
        Dim ArgumentosPrintJob() As Object
        Dim ListArgumentosPrint() As Object

        Try

            CWaitCursor.ShowWaitCursor(True)

            Dim TipoDoc As CDocImprimirData.eTipoDocumento = CDocImprimirData.eTipoDocumento.c_Recibo_Cobros

            objError = CConfigDir.FicheroTemporal(CConfigDir.eCodDir.c_DIR_TEMP, FicheroPrint)
            If objError.IsError Then
                Return objError
            End If

            ' If the user cancels the selection, bOk is False and no error is returned.
            objError = frmSelInforme.SelInforme(frmParent, TipoDoc, row, bOk)
            If objError.IsError Then Return objError
            If Not bOk Then Return objError

            Dim FicheroJob As String = CStr(row.Value(CDocImprimirData.CampoIndex.c_FICHERO)).Trim
            Dim Impresora As String = CStr(row.Value(CDocImprimirData.CampoIndex.c_IMPRESORA)).Trim

            ' With no template or no printer configured, nothing is printed and no error is
            ' reported.
            If FicheroJob.Length = 0 Or Impresora.Length = 0 Then Return objError

            'Argumentos necesario para generar la impresión
            ArgumentosPrintJob = New Object() {CConfigDir.AppPath, FicheroPrint, CEmpresaData.CodigoEmpresa, CDocImprimirData.GetCodigoDocPorTipo(TipoDoc), _
                                               NumRecibo, PosRegistro}

            ListArgumentosPrint = New Object() {ArgumentosPrintJob}

            'Obtiene el informe a generar
            FicheroJob = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_INFORME) & FicheroJob

            'Generamos la impresion
            objError = CImpresoraEngine.GenerarDocumento(FicheroJob, FicheroPrint, ListArgumentosPrint)
            If objError.IsError Then
                Return objError
            End If

            If System.IO.File.Exists(FicheroPrint) = True Then
                'Enviamos el documento generado a la impresora
                objError = CImpresoraEngine.ImprimirDocumento(Impresora, FicheroPrint, 1, True, True)
                If objError.IsError Then
                    Return objError
                End If
            End If

        Catch ex As Exception

            objError.Publish(ex, cstFctName)

        Finally
            CWaitCursor.ShowWaitCursor(False)
        End Try

        Return objError

    End Function

#End Region

#Region "Métodos de controlles y formularios"

    Private Sub Cobrar()

        Dim objError As New CErrorDesc()
        Dim Importe As Decimal
        Dim Pendiente As Decimal
        Dim Item As CListItem
        Dim NumRecibo As String = ""
        Dim PosRegistro As Integer

        Try
            If m_drPendiente Is Nothing Then
                MsgBox(Traducir("Debe seleccionar un elemento de la lista"))
                Exit Sub
            End If

            If txtImporte.Text.Trim.Length = 0 Then
                MsgBox(Traducir("Debe introducir un importe"))
                txtImporte.Focus()
                Exit Sub
            End If

            ' Text that isn't a number throws here and is reported by the Catch below.
            Importe = System.Convert.ToDecimal(txtImporte.Text)
            If Importe = 0 Then
                MsgBox(Traducir("Debe introducir un importe"))
                txtImporte.Focus()
                Exit Sub
            End If

            Pendiente = CDec(m_drPendiente.Value(CPendienteCobroData.CampoIndex.c_PENDIENTE))
            If Importe > Pendiente Then
                MsgBox(Traducir("El importe no puede ser mayor que el pendiente"))
                txtImporte.Focus()
                Exit Sub
            End If

            Item = CType(cboFormaPago.SelectedItem, CListItem)
            If Item Is Nothing Then
                MsgBox(Traducir("Debe seleccionar una forma de pago"))
                Exit Sub
            End If

            CWaitCursor.ShowWaitCursor(True)
            objError = GrabarCobro(CStr(m_drCliente.Value(CClienteData.CampoIndex.c_CODIGO)), m_drPendiente, Importe, _
                                   CStr(Item.m_ItemData), NumRecibo, PosRegistro)
            CWaitCursor.ShowWaitCursor(False)
            If objError.MsgBoxError() Then Exit Sub

            m_ExitSeleccion = eExitSeleccion.c_ES_OK

            ' The list shows the amount still pending.
            objError = ActualizarDatos()
            If objError.MsgBoxError() Then Exit Sub

            If m_bImprimir Then
                objError = ImprimirRecibo(Me, NumRecibo, PosRegistro)
                objError.MsgBoxError()
            End If

        Catch ex As Exception
            objError.Publish(ex, "frmPendiente::Cobrar()")
            objError.MsgBoxError()
        Finally
            CWaitCursor.ShowWaitCursor(False)
        End Try

    End Sub

    Private Sub m_lvwPendiente_OnMostrarFila(ByVal Row As CFileRow, ByRef bShow As Boolean) Handles m_lvwPendiente.OnMostrarFila
        If m_drCliente Is Nothing Then
            bShow = False
        Else
            bShow = (CStr(Row.Value(CPendienteCobroData.CampoIndex.c_COD_CLIENTE)).Trim = CStr(m_drCliente.Value(CClienteData.CampoIndex.c_CODIGO)).Trim)
        End If
    End Sub

    Private Sub m_lvwPendiente_OnUnboundColumn(ByVal Row As CFileRow, ByVal KeyColumna As String, ByRef Texto As String) Handles m_lvwPendiente.OnUnboundColumn
        Select Case KeyColumna
            Case "Fecha"
                Texto = CDate(Row.Value(CPendienteCobroData.CampoIndex.c_FECHA)).ToString("dd/MM/yy")
            Case "Importe"
                Texto = CEmpresaData.FormatImporte(CDec(Row.Value(CPendienteCobroData.CampoIndex.c_IMPORTE)))
            Case "Pendiente"
                Texto = CEmpresaData.FormatImporte(CDec(Row.Value(CPendienteCobroData.CampoIndex.c_PENDIENTE)))
        End Select
    End Sub

    ''' <summary>
    ''' The document chosen; its pending amount is proposed as the amount to collect.
    ''' </summary>
    Private Sub m_lvwPendiente_OnFilaSeleccionada(ByVal Row As CFileRow) Handles m_lvwPendiente.OnFilaSeleccionada
        m_drPendiente = Row
        txtImporte.Text = CDec(Row.Value(CPendienteCobroData.CampoIndex.c_PENDIENTE)).ToString
    End Sub

    Private Sub cmdBuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBuscar.Click
        CargarCliente().MsgBoxError()
    End Sub

    Private Sub txtCliente_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCliente.KeyPress
        If (e.KeyChar = System.Convert.ToChar(System.Windows.Forms.Keys.Enter)) Then
            e.Handled = True
            CargarCliente().MsgBoxError()
        End If
    End Sub

    Private Sub mnuCobrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCobrar.Click
        Cobrar()
    End Sub

    Private Sub mnuCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click
        CerrarForm(DialogResult.Cancel)
    End Sub

    Private Sub frmPendiente_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.controller1 = _
          New TextBoxController(Me.txtImporte, Me.teclado, TextBoxController.tbFormats.UnsignedFixedPointNumber, 2, "", 0, 0)
        Me.txtCliente.Focus()
    End Sub

    Private Sub txtCliente_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCliente.GotFocus, txtImporte.GotFocus
        Try
            InputPanel.ShowInputPanel(True)
        Catch
        End Try
    End Sub

#End Region

End Class
