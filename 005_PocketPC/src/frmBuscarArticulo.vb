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
''' Article search of the sale screen (frmVenta, search menus "Codigo Articulo", "Descripcion" and
''' "Codigo Familia"): the user picks the field, types a text and searches; the matching articles
''' are listed and the chosen one is returned in Articulo (a CArticuloData row), which frmVenta
''' loads with CargarNuevoArticulo.
''' </summary>
Partial Public Class frmBuscarArticulo

#Region " Enumerados "

    Public Enum eExitSeleccion
        c_ES_CANCEL = 0
        c_ES_OK = 1
    End Enum

    ''' <summary>
    ''' The fields offered for the search, stored as ItemData of cmbCampos.
    ''' </summary>
    Public Enum FieldList
        c_FL_CODIGO = 1
        c_FL_DESCRIPCION = 2
        c_FL_FAMILIA = 3
    End Enum

#End Region

#Region " DECLARACIONES "
    ''' <summary>
    ''' Starts as cancel, so leaving by any path other than Aceptar reports cancel.
    ''' </summary>
    Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL

    Private m_drArticulo As CFileRow

    Private WithEvents m_lvwTabla As PocketPC.Intersoft.Controls.ListViewTable
#End Region

#Region " PROPIEDADES PUBLICAS EN LECTURA "

    Public ReadOnly Property ExitSeleccion() As eExitSeleccion
        Get
            Return m_ExitSeleccion
        End Get
    End Property

    ''' <summary>
    ''' The chosen article; only meaningful when ExitSeleccion is c_ES_OK.
    ''' </summary>
    Public ReadOnly Property Articulo() As CFileRow
        Get
            Return m_drArticulo
        End Get
    End Property

#End Region

    Public Sub New()
        MyBase.New()
        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()
        InicializarDisposicionControles()

        m_lvwTabla = New ListViewTable(Me.lvwArticulos)
        lvwArticulos.FullRowSelect = True
        lvwArticulos.View = View.Details

        Traducir(Me.mnuBuscar, "Buscar")
        Traducir(Me.mnuAceptar, "Aceptar")
        Traducir(Me.mnuCancelar, "Cancelar")
        Traducir(Me.lblBuscarPor, "Buscar por:")

        Traducir(Me, "Buscar Articulo")

    End Sub

    ''' <summary>
    ''' Shows the search with Campo preselected and returns the chosen article. bOk is True only
    ''' when an article was chosen; a cancel gives bOk False with no error.
    ''' </summary>
    Public Shared Function BuscarArticulo(ByVal frmParent As Form, ByVal Campo As FieldList, ByRef drArticulo As CFileRow, ByRef bOk As Boolean) As IErrorDesc
        Dim objError As New CErrorDesc
        Dim frm As frmBuscarArticulo = Nothing

        Try
            bOk = False
            frm = New frmBuscarArticulo
            If frm.Inicializar(Campo) Then
                frm.MostrarForm(frmParent, True)
                If frm.ExitSeleccion = eExitSeleccion.c_ES_OK Then
                    drArticulo = frm.Articulo
                    bOk = True
                End If
            End If
        Catch ex As Exception
            objError.Publish(ex, "frmBuscarArticulo::BuscarArticulo()")
        Finally
            If Not frm Is Nothing Then
                frm.Dispose()
                frm = Nothing
            End If
        End Try

        Return objError
    End Function

#Region " Inicializar "
    ''' <summary>
    ''' Prepares the screen for a new search with Campo selected, and must run before MostrarForm.
    ''' Returns False after showing the error if the screen cannot be prepared.
    ''' </summary>
    Public Function Inicializar(ByVal Campo As FieldList) As Boolean
        Dim objError As New CErrorDesc
        Dim objItem As CListItem
        Dim Num As Integer

        Try
            m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
            m_drArticulo = Nothing

            txtBuscarPor.Text = ""
            lvwArticulos.Columns.Clear()
            lvwArticulos.Items.Clear()

            cmbCampos.Items.Clear()
            cmbCampos.Items.Add(New CListItem(Traducir("Codigo:"), FieldList.c_FL_CODIGO))
            cmbCampos.Items.Add(New CListItem(Traducir("Descripcion:"), FieldList.c_FL_DESCRIPCION))
            cmbCampos.Items.Add(New CListItem(Traducir("Familia:"), FieldList.c_FL_FAMILIA))
            cmbCampos.SelectedIndex = 0

            For Num = 0 To cmbCampos.Items.Count - 1
                objItem = CType(cmbCampos.Items(Num), CListItem)
                If CType(objItem.m_ItemData, FieldList) = Campo Then
                    cmbCampos.SelectedIndex = Num
                    Exit For
                End If
            Next

            Return True

        Catch ex As Exception
            objError.Publish(ex, "frmBuscarArticulo::Inicializar()")
            objError.MsgBoxError()
            Return False
        End Try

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

            objError = RealizarBusqueda(CType(objItem.m_ItemData, FieldList), txtBuscarPor.Text)
            If objError.IsError Then Return objError

            If lvwArticulos.Items.Count > 0 Then
                lvwArticulos.Items(0).Selected = True
                lvwArticulos.Focus()
            Else
                MsgBox(Traducir("No se ha encontrado ningun elemento"))
                txtBuscarPor.Focus()
            End If

        Catch ex As Exception
            objError.Publish(ex, "frmBuscarArticulo::OnRealizarBusqueda()")
        Finally
            CWaitCursor.ShowWaitCursor(False)
        End Try

        Return objError
    End Function

    ''' <summary>
    ''' Lists the articles whose Campo matches Query: the exact code, searched by bisection (the
    ''' article file is kept in code order); the articles whose description contains the text,
    ''' whatever its case; or the articles of the family with that exact code. The last two read
    ''' the file from the first record to the last.
    ''' </summary>
    Private Function RealizarBusqueda(ByVal Campo As FieldList, ByVal Query As String) As IErrorDesc
        Dim objError As New CErrorDesc
        Dim FullName As String = "frmBuscarArticulo::RealizarBusqueda(" + Query + ")"
        Dim objArticulos As CArticuloData = Nothing
        Dim objBusquedaLike As CBusquedaCampoLike
        Dim drs As New CFileRows
        Dim dr As CFileRow

        Try
            objArticulos = New CArticuloData
            objError = objArticulos.AbrirFichero(True, FileMode.OpenOrCreate)
            If objError.IsError Then Return objError

            dr = Nothing
            If Campo = FieldList.c_FL_CODIGO Then
                objError = objArticulos.BuscarPorCodigo(Query, dr)
                If objError.IsError Then Return objError
                If Not dr Is Nothing Then drs.Agregar(dr)
            Else
                If Campo = FieldList.c_FL_FAMILIA Then
                    objBusquedaLike = New CBusquedaCampoLike(objArticulos.Columnas(CArticuloData.CampoIndex.c_FAMILIA), CBusquedaCampoLike.TipoBusqueda.Exacta)
                    objBusquedaLike.Valor = Query.Trim
                Else
                    objBusquedaLike = New CBusquedaCampoLike(objArticulos.Columnas(CArticuloData.CampoIndex.c_NOMBRE), CBusquedaCampoLike.TipoBusqueda.Contiene)
                    objBusquedaLike.Valor = Query
                End If
                ' Passing the last match back continues the search after it.
                Do
                    objError = objArticulos.BusquedaSecuencial(objBusquedaLike, dr, True)
                    If objError.IsError Then Return objError
                    If Not dr Is Nothing Then drs.Agregar(dr)
                Loop While Not dr Is Nothing
            End If

            ' Code and name are always shown; the family is added when it is the searched field.
            m_lvwTabla.ListaMostrarColumnas.Clear()
            m_lvwTabla.ListaMostrarColumnas.Agregar(CArticuloData.CampoIndex.c_CODIGO, Traducir("Cod"), 60, "")
            m_lvwTabla.ListaMostrarColumnas.Agregar(CArticuloData.CampoIndex.c_NOMBRE, Traducir("Nombre"), 150, "")
            If Campo = FieldList.c_FL_FAMILIA Then
                m_lvwTabla.ListaMostrarColumnas.Agregar(CArticuloData.CampoIndex.c_FAMILIA, Traducir("Familia"), 60, "")
            End If

            m_lvwTabla.FileRows = drs
            cUtilidadesListView.ReSizeColumns(lvwArticulos, cUtilidadesListView.eTipoAjuste.AnchoCabecera)

        Catch ex As Exception
            objError.Publish(ex, FullName)
        Finally
            If Not objArticulos Is Nothing Then
                objArticulos.Dispose()
                objArticulos = Nothing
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
        If lvwArticulos.SelectedIndices.Count = 0 Then
            MsgBox(Traducir("Debe seleccionar un articulo de la lista"))
            Exit Sub
        End If

        m_drArticulo = m_lvwTabla.Item(lvwArticulos.SelectedIndices(0))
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

    Private Sub lvwArticulos_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lvwArticulos.KeyPress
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
