Imports PocketPC.Intersoft

''' <summary>
''' Article lists of the sale screen (frmVenta, search menus "Lista Familias" and "Lista
''' Articulos", and the note types that open them at the start): a combo of the families
''' (CFamiliaData) headed by "&lt; TODOS &gt;", and the articles (CArticuloData) of the chosen family,
''' or all of them. The chosen article is returned in Articulo, which frmVenta loads with
''' CargarNuevoArticulo.
''' </summary>
Partial Public Class frmArticuloBuscarFamilia

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        InicializarDisposicionControles()

        Traducir(mnuAceptar, "Aceptar")
        Traducir(mnuCancelar, "Cancelar")

        Traducir(Me, "Articulos por Familia")
    End Sub

#End Region

#Region "Declaraciones"
    Public Enum eExitSeleccion
        c_ES_CANCEL = 0
        c_ES_OK = 1
    End Enum
    ''' <summary>
    ''' Starts as cancel, so closing the form without Aceptar reads as a cancel.
    ''' </summary>
    Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL
    Private m_drArticulo As Database.CFileRow

#End Region

#Region "Propiedades"

    Public ReadOnly Property ExitSeleccion() As eExitSeleccion
        Get
            Return m_ExitSeleccion
        End Get
    End Property

    ''' <summary>
    ''' The chosen article row. It is meaningful only when ExitSeleccion is c_ES_OK.
    ''' </summary>
    Public ReadOnly Property Articulo() As Database.CFileRow
        Get
            Return m_drArticulo
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Shows the lists and returns the chosen article. bTodos starts on "&lt; TODOS &gt;" (every
    ''' article); otherwise on the first family. bOk is True only when an article was chosen; a
    ''' cancel gives bOk False with no error.
    ''' </summary>
    Public Shared Function BuscarArticulo(ByVal frmParent As Form, ByVal bTodos As Boolean, ByRef drArticulo As Database.CFileRow, ByRef bOk As Boolean) As Errors.IErrorDesc
        Dim err As New Errors.CErrorDesc
        Dim frm As frmArticuloBuscarFamilia = Nothing

        Try
            bOk = False
            frm = New frmArticuloBuscarFamilia
            If frm.Inicializar(bTodos) Then
                frm.MostrarForm(frmParent, True)
                If frm.ExitSeleccion = eExitSeleccion.c_ES_OK Then
                    drArticulo = frm.Articulo
                    bOk = True
                End If
            End If
        Catch ex As Exception
            err.Publish(ex, "frmArticuloBuscarFamilia::BuscarArticulo()")
        Finally
            If Not frm Is Nothing Then
                frm.Dispose()
                frm = Nothing
            End If
        End Try

        Return err
    End Function

#Region "Inicializar"

    ''' <summary>
    ''' Must run before the form is shown. Returns False after showing the error when the family
    ''' list cannot be read.
    ''' </summary>
    Public Function Inicializar(ByVal bTodos As Boolean) As Boolean
        Dim err As Errors.IErrorDesc

        m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
        m_drArticulo = Nothing
        '*
        '* Mostrar cursor de espera
        '*
        Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(True)
        '*
        '* Es listview de articulos
        '*
        lvwArticulos.FullRowSelect = True
        lvwArticulos.View = View.Details
        lvwArticulos.Columns.Clear()
        ' Column order must match the subitem order in LlenarListaArticulos: code, then name.
        lvwArticulos.Columns.Add(Traducir("Cod"), 60, HorizontalAlignment.Left)
        lvwArticulos.Columns.Add(Traducir("Articulo"), 150, HorizontalAlignment.Left)
        '*
        '* Llenar combo familias
        '*
        err = LlenarComboFamilias(bTodos)
        '*
        '* Ocultar cursor de espera
        '*
        Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)

        If err.MsgBoxError Then Return False
        Return True

    End Function

#End Region

#Region "Funciones del menu"

    Private Sub mnuAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
        Aceptar()
    End Sub

    Private Sub mnuCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click
        Cancelar()
    End Sub

    Private Sub Cancelar()
        m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
        ' Cancelling also closes with DialogResult.OK, so callers must read ExitSeleccion.
        CerrarForm(DialogResult.OK)
    End Sub

    Private Sub Aceptar()
        If lvwArticulos.SelectedIndices.Count = 0 Then
            MsgBox(Traducir("Debe seleccionar un articulo de la lista"))
        Else
            Dim ArticuloItem As Intersoft.Controls.ListViewItemData

            ' Only the first selected item is used.
            ArticuloItem = CType(lvwArticulos.Items.Item(lvwArticulos.SelectedIndices.Item(0)), Intersoft.Controls.ListViewItemData)
            m_drArticulo = ArticuloItem.FileRow

            m_ExitSeleccion = eExitSeleccion.c_ES_OK
            CerrarForm(DialogResult.OK)
        End If
    End Sub

#End Region

#Region "Llenar records y combo"

    ''' <summary>
    ''' Fills the combo with "&lt; TODOS &gt;" and the families in file order, then selects the
    ''' first entry (bTodos) or the first family, which fills the article list.
    ''' </summary>
    Private Function LlenarComboFamilias(ByVal bTodos As Boolean) As Errors.IErrorDesc
        Const c_Nombre As String = "frmArticuloBuscarFamilia::LlenarComboFamilias"
        Dim err As New Errors.CErrorDesc
        Try

            Me.cmbFamilias.Items.Clear()

            Dim Texto As String = "< " & Traducir("TODOS") & " >"
            Dim Item As Intersoft.Controls.CListItem
            Dim dr As Database.CFileRow
            ' The first entry carries no row: the change handler turns it into an empty code,
            ' which LlenarListaArticulos treats as every article.
            Item = New Intersoft.Controls.CListItem(Texto, Nothing)
            Me.cmbFamilias.Items.Add(Item)

            Using FamiliaData As New Database.Tablas.Importacion.CFamiliaData
                err = FamiliaData.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                If err.IsError Then Return err

                Dim i As Integer
                i = 0
                ' The first read that returns no row ends the loop.
                Do
                    err = FamiliaData.LeerAleatorio(i, dr)
                    If err.IsError Then Return err
                    If Not dr Is Nothing Then
                        Texto = CStr(dr.Value(Database.Tablas.Importacion.CFamiliaData.CampoIndex.c_DESCRIPCION)).Trim()
                        Item = New Intersoft.Controls.CListItem(Texto, dr)
                        Me.cmbFamilias.Items.Add(Item)
                    End If
                    i += 1
                Loop While Not dr Is Nothing

            End Using
            ' Selecting raises SelectedIndexChanged, whose handler fills the list.
            If bTodos OrElse Me.cmbFamilias.Items.Count = 1 Then
                Me.cmbFamilias.SelectedIndex = 0
            Else
                Me.cmbFamilias.SelectedIndex = 1
            End If
        Catch ex As Exception
            err.Publish(ex, c_Nombre)
        End Try
        Return err
    End Function

    ''' <summary>
    ''' Lists the articles of the family CodFamilia, in file order; an empty code lists them all.
    ''' </summary>
    Private Function LlenarListaArticulos(ByVal CodFamilia As String) As Errors.IErrorDesc
        Const c_Nombre As String = "frmArticuloBuscarFamilia::LlenarListaArticulos"
        Dim err As New Errors.CErrorDesc
        Dim dr As Database.CFileRow
        Dim Item As Intersoft.Controls.ListViewItemData
        Dim ArticuloData As Database.Tablas.Importacion.CArticuloData = Nothing
        Dim i As Integer

        Try
            Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(True)
            lvwArticulos.Visible = False
            lvwArticulos.Items.Clear()

            CodFamilia = CodFamilia.Trim
            ArticuloData = New Database.Tablas.Importacion.CArticuloData
            err = ArticuloData.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If err.IsError Then Return err

            i = 0
            Do
                err = ArticuloData.LeerAleatorio(i, dr)
                If err.IsError Then Return err
                If Not dr Is Nothing Then
                    If CodFamilia.Length = 0 OrElse CodFamilia = CStr(dr.Value(Database.Tablas.Importacion.CArticuloData.CampoIndex.c_FAMILIA)).Trim Then
                        ' The item keeps its row so Aceptar can hand it back through FileRow.
                        Item = New Intersoft.Controls.ListViewItemData(dr)
                        Item.Text = CStr(dr.Value(Database.Tablas.Importacion.CArticuloData.CampoIndex.c_CODIGO)).Trim
                        Item.SubItems.Add(CStr(dr.Value(Database.Tablas.Importacion.CArticuloData.CampoIndex.c_NOMBRE)).Trim)
                        lvwArticulos.Items.Add(Item)
                    End If
                End If
                i += 1
            Loop While Not dr Is Nothing

            Intersoft.Controls.cUtilidadesListView.ReSizeColumns(lvwArticulos, Intersoft.Controls.cUtilidadesListView.eTipoAjuste.AnchoCabecera)

        Catch ex As Exception
            err.Publish(ex, c_Nombre)
        Finally
            lvwArticulos.Visible = True
            If Not ArticuloData Is Nothing Then
                ArticuloData.Dispose()
                ArticuloData = Nothing
            End If
            Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)
        End Try
        Return err
    End Function

    Private Sub cmbFamilias_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbFamilias.SelectedIndexChanged
        Dim err As Errors.IErrorDesc
        Dim FamiliaItem As Intersoft.Controls.CListItem
        Dim CodFamilia As String

        FamiliaItem = CType(cmbFamilias.SelectedItem, Intersoft.Controls.CListItem)
        ' Clearing the combo also raises this event, with nothing selected.
        If FamiliaItem Is Nothing Then Return

        If FamiliaItem.m_ItemData Is Nothing Then
            CodFamilia = ""
        Else
            CodFamilia = CStr(CType(FamiliaItem.m_ItemData, Database.CFileRow).Value(Database.Tablas.Importacion.CFamiliaData.CampoIndex.c_CODIGO))
        End If

        err = LlenarListaArticulos(CodFamilia)
        err.MsgBoxError()
    End Sub
#End Region

#Region "lvwArticulos"

    Private Sub lvwArticulos_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lvwArticulos.KeyPress
        ' Enter accepts and Escape cancels, the same as the two menu items.
        If e.KeyChar = ChrW(Keys.Enter) Then
            Aceptar()
        ElseIf e.KeyChar = ChrW(Keys.Escape) Then
            Cancelar()
        End If
    End Sub

#End Region

#Region "Mostrar Form"

    Public Overloads Overrides Function MostrarForm(ByVal frmParent As System.Windows.Forms.Form, Optional ByVal bWaitLoop As Boolean = True) As System.Windows.Forms.DialogResult
        ' Focus on the list so the rollerball moves through the articles at once.
        Me.lvwArticulos.Focus()

        Return MyBase.MostrarForm(frmParent, bWaitLoop)
    End Function

#End Region

End Class
