#Region " Imports "
Imports System.IO

Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Tools.PocketPC
Imports PocketPC.Intersoft.Controls
#End Region

''' <summary>
''' Generic search screen: the user picks a field of the table named by Inicializado, types a text
''' and searches; the matching rows are listed and the chosen one is returned in drItem. The client
''' searches share one instance through g_frmBusca, so Inicializado clears the previous search and
''' result; the article searches of the sale screen use BuscarArticulo.
''' </summary>
Partial Public Class frmBusca

#Region " Enumerados "

    Public Enum eExitSeleccion
        c_ES_CANCEL = 0
        c_ES_OK = 1
    End Enum

    ''' <summary>
    ''' The tables this screen can search.
    ''' </summary>
    Public Enum eListaTablas
        c_LT_Cliente = 0
        c_LT_Articulo = 1
    End Enum

    ''' <summary>
    ''' The fields offered for the search, stored as ItemData of cmbCampos. c_FL_UNKNOWN passed to
    ''' Inicializado leaves the first field (the code) selected.
    ''' </summary>
    Public Enum FieldList
        c_FL_UNKNOWN = 0
        c_FL_CODIGO = 1
        c_FL_NOMBRE = 2
        c_FL_RAZON_SOCIAL = 3
        c_FL_DIRECCION = 4
        c_FL_POBLACION = 5
        c_FL_CIF = 6
        c_FL_CONTACTO = 7
        c_FL_DESCRIPCION = 8
        c_FL_FAMILIA = 9
    End Enum

#End Region

#Region " DECLARACIONES "
    ''' <summary>
    ''' The instance callers share; created by the first caller that needs it.
    ''' </summary>
    Public Shared g_frmBusca As frmBusca

    ''' <summary>
    ''' Starts as cancel, so leaving by any path other than Aceptar reports cancel.
    ''' </summary>
    Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL   'Exit tras seleccionar Objeto

    Private m_drItem As CFileRow
    Private m_Tabla As eListaTablas

    Private WithEvents m_lvwTabla As PocketPC.Intersoft.Controls.ListViewTable
#End Region

#Region " PROPIEDADES PUBLICAS EN LECTURA "

    Public ReadOnly Property ExitSeleccion() As eExitSeleccion
        Get
            Return m_ExitSeleccion
        End Get
    End Property

    ''' <summary>
    ''' The chosen row; only meaningful when ExitSeleccion is c_ES_OK.
    ''' </summary>
    Public ReadOnly Property drItem() As CFileRow
        Get
            Return m_drItem
        End Get
    End Property

#End Region

    Public Sub New()
        MyBase.New()
        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()
        InicializarDisposicionControles()

        m_lvwTabla = New ListViewTable(Me.lvwDatos)
        lvwDatos.FullRowSelect = True
        lvwDatos.View = View.Details

        Traducir(Me.mnuBuscar, "Buscar")
        Traducir(Me.mnuAceptar, "Aceptar")
        Traducir(Me.mnuCancelar, "Cancelar")
        Traducir(Me.lblBuscarPor, "Buscar por:")

        Traducir(Me, "Busqueda")

    End Sub

    ''' <summary>
    ''' The article search of the sale screen (frmVenta, search menus "Codigo Articulo",
    ''' "Descripcion" and "Codigo Familia") with Campo preselected; the chosen article (a
    ''' CArticuloData row) is returned in drArticulo. bOk is True only when an article was chosen;
    ''' a cancel gives bOk False with no error.
    ''' </summary>
    Public Shared Function BuscarArticulo(ByVal frmParent As Form, ByVal Campo As FieldList, ByRef drArticulo As CFileRow, ByRef bOk As Boolean) As IErrorDesc
        Dim objError As New CErrorDesc
        Dim frm As frmBusca = Nothing

        Try
            bOk = False
            frm = New frmBusca
            frm.Traducir(frm, "Buscar Articulo")
            If frm.Inicializado(Campo, eListaTablas.c_LT_Articulo) Then
                frm.MostrarForm(frmParent, True)
                If frm.ExitSeleccion = eExitSeleccion.c_ES_OK Then
                    drArticulo = frm.drItem
                    bOk = True
                End If
            End If
        Catch ex As Exception
            objError.Publish(ex, "frmBusca::BuscarArticulo()")
        Finally
            If Not frm Is Nothing Then
                frm.Dispose()
                frm = Nothing
            End If
        End Try

        Return objError
    End Function

#Region " Inescindible hasta SEL_OK "
    ''' <summary>
    ''' Prepares the screen for a new search of Tabla with Campo preselected, and must run before
    ''' MostrarForm. Returns False after showing the error if the screen cannot be prepared.
    ''' </summary>
    Public Function Inicializado(ByVal Campo As FieldList, ByVal Tabla As eListaTablas) As Boolean
        Dim objError As New CErrorDesc

        Try
            ' The instance is reused, so the result of the previous search is dropped.
            m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
            m_drItem = Nothing
            m_Tabla = Tabla

            txtBuscarPor.Text = ""
            lvwDatos.Columns.Clear()
            lvwDatos.Items.Clear()

            LlenarListaCampos(Campo)

            Return True

        Catch ex As Exception
            objError.Publish(ex, "frmBusca::Inicializado()")
            objError.MsgBoxError()
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Fills cmbCampos with the searchable fields of the table and selects Campo, or the first
    ''' field when Campo is not offered.
    ''' </summary>
    Private Sub LlenarListaCampos(ByVal Campo As FieldList)
        Dim objItem As CListItem
        Dim Num As Integer

        cmbCampos.Items.Clear()

        Select Case m_Tabla
            Case eListaTablas.c_LT_Cliente
                cmbCampos.Items.Add(New CListItem(Traducir("Codigo:"), FieldList.c_FL_CODIGO))
                cmbCampos.Items.Add(New CListItem(Traducir("Nombre:"), FieldList.c_FL_NOMBRE))
                cmbCampos.Items.Add(New CListItem(Traducir("Razón:"), FieldList.c_FL_RAZON_SOCIAL))
                cmbCampos.Items.Add(New CListItem(Traducir("Dirección:"), FieldList.c_FL_DIRECCION))
                cmbCampos.Items.Add(New CListItem(Traducir("Población:"), FieldList.c_FL_POBLACION))
                cmbCampos.Items.Add(New CListItem(Traducir("Cif/Nif:"), FieldList.c_FL_CIF))
                cmbCampos.Items.Add(New CListItem(Traducir("P.Contacto:"), FieldList.c_FL_CONTACTO))
            Case eListaTablas.c_LT_Articulo
                cmbCampos.Items.Add(New CListItem(Traducir("Codigo:"), FieldList.c_FL_CODIGO))
                cmbCampos.Items.Add(New CListItem(Traducir("Descripcion:"), FieldList.c_FL_DESCRIPCION))
                cmbCampos.Items.Add(New CListItem(Traducir("Familia:"), FieldList.c_FL_FAMILIA))
        End Select

        If cmbCampos.Items.Count > 0 Then cmbCampos.SelectedIndex = 0

        For Num = 0 To cmbCampos.Items.Count - 1
            objItem = CType(cmbCampos.Items(Num), CListItem)
            If CType(objItem.m_ItemData, FieldList) = Campo Then
                cmbCampos.SelectedIndex = Num
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' The table to search, not yet opened.
    ''' </summary>
    Private Function NuevaTabla() As CFileTable
        Select Case m_Tabla
            Case eListaTablas.c_LT_Cliente
                Return New CClienteData
            Case eListaTablas.c_LT_Articulo
                Return New CArticuloData
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The column of the table that holds Campo.
    ''' </summary>
    Private Function ColumnaCampo(ByVal Campo As FieldList) As Integer
        Select Case m_Tabla
            Case eListaTablas.c_LT_Cliente
                Select Case Campo
                    Case FieldList.c_FL_CODIGO
                        Return CClienteData.CampoIndex.c_CODIGO
                    Case FieldList.c_FL_NOMBRE
                        Return CClienteData.CampoIndex.c_NOMBRE
                    Case FieldList.c_FL_RAZON_SOCIAL
                        Return CClienteData.CampoIndex.c_RAZON_SOCIAL
                    Case FieldList.c_FL_DIRECCION
                        Return CClienteData.CampoIndex.c_DIRECCION
                    Case FieldList.c_FL_POBLACION
                        Return CClienteData.CampoIndex.c_POBLACION
                    Case FieldList.c_FL_CIF
                        Return CClienteData.CampoIndex.c_CIF
                    Case FieldList.c_FL_CONTACTO
                        Return CClienteData.CampoIndex.c_CONTACTO
                End Select
            Case eListaTablas.c_LT_Articulo
                Select Case Campo
                    Case FieldList.c_FL_CODIGO
                        Return CArticuloData.CampoIndex.c_CODIGO
                    Case FieldList.c_FL_DESCRIPCION
                        Return CArticuloData.CampoIndex.c_NOMBRE
                    Case FieldList.c_FL_FAMILIA
                        Return CArticuloData.CampoIndex.c_FAMILIA
                End Select
        End Select
        Return -1
    End Function

    ''' <summary>
    ''' How the fields other than the code are searched: the article family for the exact text,
    ''' the rest for rows that contain the text.
    ''' </summary>
    Private Function TipoBusquedaCampo(ByVal Campo As FieldList) As CBusquedaCampoLike.TipoBusqueda
        If m_Tabla = eListaTablas.c_LT_Articulo And Campo = FieldList.c_FL_FAMILIA Then
            Return CBusquedaCampoLike.TipoBusqueda.Exacta
        End If
        Return CBusquedaCampoLike.TipoBusqueda.Contiene
    End Function

    ''' <summary>
    ''' The text the search compares: the article code and family without surrounding spaces (as
    ''' CArticuloData.BuscarPorCodigo trims the code); anything else as typed.
    ''' </summary>
    Private Function TextoBuscado(ByVal Campo As FieldList, ByVal Query As String) As String
        If m_Tabla = eListaTablas.c_LT_Articulo And Campo <> FieldList.c_FL_DESCRIPCION Then
            Return Query.Trim
        End If
        Return Query
    End Function
#End Region

#Region " BUSCAR "
    Private Sub mnuBuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBuscar.Click
        Dim objError As IErrorDesc

        objError = OnRealizarBusqueda()
        objError.MsgBoxError()
    End Sub

    Private Function OnRealizarBusqueda() As IErrorDesc
        Dim objError As New CErrorDesc
        Dim objItem As CListItem

        Try
            If txtBuscarPor.Text.Length = 0 Then
                MsgBox(Traducir("Debe introducir algo en el texto a buscar"))
                txtBuscarPor.Focus()
                Return objError
            End If

            objItem = CType(cmbCampos.SelectedItem, CListItem)
            If objItem Is Nothing Then Return objError

            CWaitCursor.ShowWaitCursor(True)

            objError = RealizarBusqueda(CType(objItem.m_ItemData, FieldList), txtBuscarPor.Text, objItem.m_Nombre)
            If objError.IsError Then Return objError

            If lvwDatos.Items.Count > 0 Then
                lvwDatos.Items(0).Selected = True
                lvwDatos.Focus()
            Else
                MsgBox(Traducir("No se ha encontrado ningun elemento"))
                txtBuscarPor.Focus()
            End If

        Catch ex As Exception
            objError.Publish(ex, "frmBusca::OnRealizarBusqueda()")
        Finally
            CWaitCursor.ShowWaitCursor(False)
        End Try

        Return objError
    End Function

    ''' <summary>
    ''' Lists the rows whose Campo holds Query. The code is searched by bisection for the exact
    ''' code, in the column's stored format (the table is kept in code order); the other fields are
    ''' searched from the first record to the last for rows that contain the text, or for the
    ''' article family the exact code, whatever its case.
    ''' </summary>
    Private Function RealizarBusqueda(ByVal Campo As FieldList, ByVal Query As String, ByVal strNombreCampo As String) As IErrorDesc
        Dim objError As New CErrorDesc
        Dim FullName As String = "frmBusca::RealizarBusqueda(" + Query + ")"
        Dim objTabla As CFileTable
        Dim Columna As CFileColumn
        Dim iColumna As Integer
        Dim objBusqueda As CBusquedaCampo
        Dim objBusquedaLike As CBusquedaCampoLike
        Dim drs As New CFileRows
        Dim dr As CFileRow

        Try
            iColumna = ColumnaCampo(Campo)

            objTabla = NuevaTabla()
            Columna = objTabla.Columnas(iColumna)

            objError = objTabla.AbrirFichero(True, FileMode.OpenOrCreate)
            If objError.IsError Then Return objError

            dr = Nothing
            If Campo = FieldList.c_FL_CODIGO Then
                objBusqueda = New CBusquedaCampo(Columna)
                objBusqueda.Valor = Columna.StringToFormat(TextoBuscado(Campo, Query), True)
                objError = objTabla.BusquedaDicotomica(objBusqueda, dr)
                If objError.IsError Then Return objError
                If Not dr Is Nothing Then drs.Agregar(dr)
            Else
                objBusquedaLike = New CBusquedaCampoLike(Columna, TipoBusquedaCampo(Campo))
                objBusquedaLike.Valor = TextoBuscado(Campo, Query)
                ' Passing the last match back continues the search after it.
                Do
                    objError = objTabla.BusquedaSecuencial(objBusquedaLike, dr, True)
                    If objError.IsError Then Return objError
                    If Not dr Is Nothing Then drs.Agregar(dr)
                Loop While Not dr Is Nothing
            End If

            ' Code and name are always shown; for clients the searched field is added when it is
            ' another one, for articles the family when it is the searched field.
            m_lvwTabla.ListaMostrarColumnas.Clear()
            Select Case m_Tabla
                Case eListaTablas.c_LT_Cliente
                    m_lvwTabla.ListaMostrarColumnas.Agregar(CClienteData.CampoIndex.c_CODIGO, Traducir("Cod"), 60, "")
                    m_lvwTabla.ListaMostrarColumnas.Agregar(CClienteData.CampoIndex.c_NOMBRE, Traducir("Nombre"), 150, "")
                    If Campo <> FieldList.c_FL_CODIGO And Campo <> FieldList.c_FL_NOMBRE Then
                        m_lvwTabla.ListaMostrarColumnas.Agregar(iColumna, strNombreCampo.TrimEnd(":"c), 150, "")
                    End If
                Case eListaTablas.c_LT_Articulo
                    m_lvwTabla.ListaMostrarColumnas.Agregar(CArticuloData.CampoIndex.c_CODIGO, Traducir("Cod"), 60, "")
                    m_lvwTabla.ListaMostrarColumnas.Agregar(CArticuloData.CampoIndex.c_NOMBRE, Traducir("Nombre"), 150, "")
                    If Campo = FieldList.c_FL_FAMILIA Then
                        m_lvwTabla.ListaMostrarColumnas.Agregar(CArticuloData.CampoIndex.c_FAMILIA, Traducir("Familia"), 60, "")
                    End If
            End Select

            m_lvwTabla.FileRows = drs
            cUtilidadesListView.ReSizeColumns(lvwDatos, cUtilidadesListView.eTipoAjuste.AnchoCabecera)

        Catch ex As Exception
            objError.Publish(ex, FullName)
        Finally
            If Not objTabla Is Nothing Then
                objTabla.Dispose()
                objTabla = Nothing
            End If
        End Try

        Return objError
    End Function
#End Region

#Region " ACEPTAR "
    Private Sub mnuAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
        Aceptar()
    End Sub

    Private Sub Aceptar()
        ' With no selection the screen stays open.
        If lvwDatos.SelectedIndices.Count = 0 Then
            MsgBox(Traducir("Debe seleccionar un elemento de la lista"))
            Exit Sub
        End If

        m_drItem = m_lvwTabla.Item(lvwDatos.SelectedIndices(0))
        m_ExitSeleccion = eExitSeleccion.c_ES_OK

        ' The result and row are set first because closing releases the caller.
        Me.CerrarForm(DialogResult.OK)
    End Sub

#End Region

#Region " CANCELAR "
    Private Sub mnuCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click
        m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
        ' Cancel also closes with DialogResult.OK, so the result has to be read from
        ' ExitSeleccion.
        Me.CerrarForm(DialogResult.OK)
    End Sub
#End Region

    Private Sub txtBuscarPor_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtBuscarPor.KeyPress
        ' Enter in the text searches, like the Buscar menu.
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Return) Then
            e.Handled = True
            Dim objError As IErrorDesc = OnRealizarBusqueda()
            objError.MsgBoxError()
        End If
    End Sub

    Private Sub lvwDatos_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lvwDatos.KeyPress
        ' Pressing Enter in the list behaves like the Aceptar menu.
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Return) Then
            Aceptar()
        End If
    End Sub

    Public Overrides Function MostrarForm(ByVal frmParent As System.Windows.Forms.Form, Optional ByVal bWaitLoop As Boolean = True) As System.Windows.Forms.DialogResult
        ' Focus is set before the form is shown so the text can be typed straight away.
        Me.txtBuscarPor.Focus()
        Return MyBase.MostrarForm(frmParent, bWaitLoop)
    End Function

End Class
