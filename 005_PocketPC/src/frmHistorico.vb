' Lets the user pick an article line from history records in two steps: Inicializar sets up the
' columns of a header list and a lines list and fills the header list from the rows it is given.
' Accepting a header loads its lines and swaps which list is visible. Accepting a line then stores
' it in Articulo, sets ExitSeleccion to OK and closes the form. m_bMostrarLineas is the shared
' state that tells Aceptar, Cancelar and MostrarForm which list is showing. Inicializar must run
' before the form is shown, because it creates the ListViewTable wrappers that every other method
' uses.
Imports PocketPC.Intersoft.Tools
Imports PocketPC.Intersoft.Tools.PocketPC
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Controls

Partial Public Class frmHistorico
#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()
        InicializarDisposicionControles()
        Traducir(mnuAceptar, "Aceptar")
        Traducir(mnuCancelar, "Cancelar")
        Traducir(Me, "Historico")

    End Sub

#End Region

#Region " Declaraciones "

    Enum eExitSeleccion
        c_ES_CANCEL
        c_ES_OK
    End Enum
    ''' <summary>
    ''' Starts as cancel, so the form reports cancel unless a line is actually accepted in Aceptar.
    ''' </summary>
    Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL
    Dim m_drCliente As CFileRow
    Dim m_drArticulo As CFileRow
#End Region

#Region " Propiedades "
    Public ReadOnly Property ExitSeleccion() As eExitSeleccion
        Get
            Return m_ExitSeleccion
        End Get
    End Property
    ''' <summary>
    ''' Holds the line row chosen in Aceptar; it stays Nothing until a line is accepted.
    ''' </summary>
    Public ReadOnly Property Articulo() As CFileRow
        Get
            Return (m_drArticulo)
        End Get
    End Property

#End Region

#Region " Metodos "
    ''' <summary>
    ''' Returns True only when the header list loaded without error; it returns False after an
    ''' exception or a reported load error. The wait cursor is hidden in Finally on every path.
    ''' </summary>
    Public Function Inicializar(ByVal drs As CFileRows) As Boolean
        Dim err As New CErrorDesc
        Try
            CWaitCursor.ShowWaitCursor(True)

            ' These wrappers feed both lists and raise OnUnboundColumn for columns added by string
            ' key.
            m_lvwContCabecera = New ListViewTable(Me.lvwCabecera)
            m_lvwContLineas = New ListViewTable(Me.lvwLineas)

            ' Cabecera
            lvwCabecera.FullRowSelect = True
            lvwCabecera.View = View.Details
            ' Integer keys show that field of the row directly. The string keys "TipoNota" and
            ' "HistFecha" match the cases in m_lvwContCabecera_OnUnboundColumn, which supplies
            ' their text.
            m_lvwContCabecera.ListaMostrarColumnas.Agregar(1, Traducir("Nota"), 80, "")
            m_lvwContCabecera.ListaMostrarColumnas.Agregar("TipoNota", Traducir("Tip"), 30, "")
            m_lvwContCabecera.ListaMostrarColumnas.Agregar("HistFecha", Traducir("Fecha"), 50, "")
            m_lvwContCabecera.ListaMostrarColumnas.Agregar(4, Traducir("Importe"), 70, "")
            m_lvwContCabecera.ListaMostrarColumnas.Agregar(5, Traducir("Desc1"), 50, "")
            m_lvwContCabecera.ListaMostrarColumnas.Agregar(6, Traducir("Desc2"), 50, "")
            m_lvwContCabecera.ListaMostrarColumnas.Agregar(7, Traducir("Desc3"), 50, "")
            m_lvwContCabecera.ListaMostrarColumnas.Agregar(8, Traducir("Observaciones"), 300, "")
            ' Lineas
            lvwLineas.FullRowSelect = True
            lvwLineas.View = View.Details

            m_lvwContLineas.ListaMostrarColumnas.Agregar(2, Traducir("Cod."), 50, "")
            m_lvwContLineas.ListaMostrarColumnas.Agregar(3, Traducir("Nombre"), 80, "")
            ' Precio ya viene calculado
            m_lvwContLineas.ListaMostrarColumnas.Agregar(4, Traducir("Precio"), 50, "")
            ' Desglosar Cajas, Botellas, Latas
            m_lvwContLineas.ListaMostrarColumnas.Agregar(8, Traducir("Unid1"), 60, "")
            m_lvwContLineas.ListaMostrarColumnas.Agregar(9, Traducir("Unid2"), 60, "")
            m_lvwContLineas.ListaMostrarColumnas.Agregar(10, Traducir("Unid3"), 60, "")
            m_lvwContLineas.ListaMostrarColumnas.Agregar(5, Traducir("Desc1"), 50, "")
            m_lvwContLineas.ListaMostrarColumnas.Agregar(6, Traducir("Desc2"), 50, "")
            m_lvwContLineas.ListaMostrarColumnas.Agregar(7, Traducir("Desc3"), 50, "")

            ' Always starts in header mode, with the menu offering to view lines, even if the form
            ' was used before.
            lvwLineas.Visible = False
            lvwCabecera.Visible = True
            m_bMostrarLineas = False
            Traducir(mnuAceptar, "Ver Lineas")

            ' MsgBoxError is used here as a test for whether an error is held.
            err = ActualizarCabecera(drs)
            If err.MsgBoxError Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            err.Publish(ex)
        Finally
            CWaitCursor.ShowWaitCursor(False)
        End Try
        ' Reached only when an exception was caught above.
        Return False
    End Function

    Public Function ActualizarCabecera(ByVal drs As CFileRows) As IErrorDesc
        Dim err As New CErrorDesc

        Const c_strFunctionName As String = "frmHistorico::ActualizarCabecera()"
        Try
            ' Assigning FileRows refills the list, and the columns are then resized to fit their
            ' header text.
            m_lvwContCabecera.FileRows = drs
            cUtilidadesListView.ReSizeColumns(lvwCabecera, cUtilidadesListView.eTipoAjuste.AnchoCabecera)
        Catch ex As Exception
            err.Publish(ex, c_strFunctionName)
        End Try
        Return (err)
    End Function
    Public Function ActualizarLineas(ByVal drCabecera As CFileRow) As IErrorDesc
        Dim oTLinas As Intersoft.Database.Tablas.Importacion.CHistoricoLineasData
        Dim err As New CErrorDesc

        Const c_strFunctionName As String = "frmHistorico::ActualizarLineas()"

        Try
            oTLinas = New Intersoft.Database.Tablas.Importacion.CHistoricoLineasData
            Dim drs As CFileRows
            Dim strFecha As String
            Dim strTipoNota As String
            ' The lines are looked up by header fields 1 and 2, passed as the date and note type
            ' keys.
            strFecha = drCabecera.Value(1)
            strTipoNota = drCabecera.Value(2)

            ' On error it returns before touching the lines list, so the previous contents stay.
            err = oTLinas.BuscarPorCodigo(strFecha, strTipoNota, drs, True)
            If err.IsError() Then
                Return (err)
            End If
            m_lvwContLineas.FileRows = drs
            cUtilidadesListView.ReSizeColumns(lvwLineas, cUtilidadesListView.eTipoAjuste.AnchoCabecera)
        Catch ex As Exception
            err.Publish(ex, c_strFunctionName)
        Finally
            ' Runs on every path, including the early error return, so the lookup object is always
            ' disposed.
            If Not oTLinas Is Nothing Then
                oTLinas.Dispose()
                oTLinas = Nothing
            End If
        End Try
        Return (err)
    End Function

    ''' <summary>
    ''' False means the header list is shown; True means the lines list is shown.
    ''' </summary>
    Dim m_bMostrarLineas As Boolean

    Private Sub mnuAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
        Aceptar()
    End Sub
    ''' <summary>
    ''' The first accept, on a header, drills into its lines. The second accept, on a line, returns
    ''' that line and closes the form.
    ''' </summary>
    Private Sub Aceptar()
        Dim err As New CErrorDesc

        Dim drCabecera As CFileRow
        Dim drLnea As CFileRow

        If Not m_bMostrarLineas Then
            If lvwCabecera.SelectedIndices.Count = 0 Then
                MsgBox(Traducir("Debe seleccionar un elemento de la lista"))
            Else
                ' Only the first selected index is used.
                drCabecera = m_lvwContCabecera.Item(lvwCabecera.SelectedIndices(0))
                ' Cargar lineas historico
                err = ActualizarLineas(drCabecera)
                ' If loading fails, the form stays in header mode and no state is changed.
                If err.MsgBoxError Then
                    Exit Sub
                End If
                m_bMostrarLineas = True
                Me.lvwLineas.Visible = True
                Me.lvwLineas.Focus()
                Me.lvwCabecera.Visible = False
                ' The menu goes back to "Aceptar" because the next accept now selects a line.
                Traducir(mnuAceptar, "Aceptar")
            End If
        Else
            If lvwLineas.SelectedIndices.Count = 0 Then
                MsgBox(Traducir("Debe seleccionar un elemento de la lista"))
            Else
                drLnea = m_lvwContLineas.Item(lvwLineas.SelectedIndices(0))
                m_drArticulo = drLnea
                m_ExitSeleccion = eExitSeleccion.c_ES_OK
                ' estamos viendo las lineas del historicco
                CerrarForm(DialogResult.OK)
            End If
        End If
    End Sub

    Private Sub mnuCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click
        Cancelar()
    End Sub
    ''' <summary>
    ''' In lines mode this steps back to the headers instead of closing.
    ''' </summary>
    Private Sub Cancelar()
        If Not m_bMostrarLineas Then
            m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
            ' The form closes with DialogResult.OK here too, so callers must read ExitSeleccion to
            ' tell cancel from a selection.
            CerrarForm(DialogResult.OK)
        Else
            m_bMostrarLineas = False
            Me.lvwLineas.Visible = False
            Me.lvwCabecera.Visible = True
            Me.lvwCabecera.Focus()
            Traducir(mnuAceptar, "Ver Lineas")
        End If
    End Sub
    Private WithEvents m_lvwContCabecera As PocketPC.Intersoft.Controls.ListViewTable
    Private WithEvents m_lvwContLineas As PocketPC.Intersoft.Controls.ListViewTable
    ''' <summary>
    ''' Fills the unbound header columns for each rendered row. Any lookup error is shown in a
    ''' message box each time a cell is drawn.
    ''' </summary>
    Private Sub m_lvwContCabecera_OnUnboundColumn(ByVal Row As CFileRow, ByVal KeyColumna As String, ByRef Texto As String) Handles m_lvwContCabecera.OnUnboundColumn
        Dim err As New CErrorDesc

        Select Case KeyColumna
            Case "TipoNota"
                Dim strClave As String
                ' The stored code is trimmed before the note-type name lookup.
                strClave = CStr(Row.Value(0)).Trim
                err = Intersoft.Database.Tablas.Configuracion.CTipoNotaData.NombreTipoNota(strClave, Texto)
                err.MsgBoxError()
            Case "HistFecha"
                Dim fHistFecha As Date
                fHistFecha = CDate(Row.Value(3))
                ' Shows only day and month; for example, 5 March becomes "05-03".
                Texto = fHistFecha.ToString("dd-MM")
        End Select
    End Sub

    ''' <summary>
    ''' Handles both lists. Enter acts as accept, and any other key acts as cancel, so typing a
    ''' letter steps back from lines or closes from headers.
    ''' </summary>
    Private Sub lvwCabecera_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lvwCabecera.KeyPress, lvwLineas.KeyPress
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Enter) Then
            Aceptar()
        Else
            Cancelar()
        End If
    End Sub
    ''' <summary>
    ''' Focuses whichever list the current mode shows before the base class displays the form.
    ''' </summary>
    Public Overrides Function MostrarForm(ByVal frmParent As System.Windows.Forms.Form, Optional ByVal bWaitLoop As Boolean = True) As System.Windows.Forms.DialogResult
        If m_bMostrarLineas Then
            lvwLineas.Focus()
        Else
            lvwCabecera.Focus()
        End If
        Return (MyBase.MostrarForm(frmParent, bWaitLoop))
    End Function

#End Region


End Class
