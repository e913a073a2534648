' Shows a dialog where the user picks one consumption row of a client. The caller passes in rows
' that are already filtered, plus the client row, through Inicializar. Inicializar sets up the
' list columns and loads the group combo from the consumption group file. Selecting the combo's
' first entry then fires the selection handler, which fills the list. Each later group choice
' refills the list, keeping only rows with that group code. Accept stores the chosen row in
' Articulo. Callers should call Inicializar before MostrarForm and then read ExitSeleccion,
' because Accept and Cancel both close with DialogResult.OK.
Imports PocketPC.Intersoft

Public Class frmConsumo

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        InicializarDisposicionControles()

        Traducir(mnuAceptar, "Aceptar")
        Traducir(mnuCancelar, "Cancelar")

        Traducir(Me, "Consumos")
    End Sub

#End Region

#Region "Declaraciones"
    ''' <summary>
    ''' The real outcome of the dialog, since the DialogResult is OK on both exit paths.
    ''' </summary>
    Public Enum eExitSeleccion
        c_ES_CANCEL = 0
        c_ES_OK = 1
    End Enum
    ''' <summary>
    ''' Starts as cancel, so closing the form any other way reads as a cancellation.
    ''' </summary>
    Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL
    Private m_drCliente As Database.CFileRow
    ''' <summary>
    ''' Set only by Aceptar, from the row attached to the selected list item.
    ''' </summary>
    Private m_drArticulo As Database.CFileRow
    '*
    '* Son las filas de consumos filtradas del cliente actual
    '*
    Private m_Drs As Database.CFileRows

#End Region

#Region "Propiedades"

    Public ReadOnly Property ExitSeleccion() As eExitSeleccion
        Get
            Return m_ExitSeleccion
        End Get
    End Property

    Public ReadOnly Property Articulo() As Database.CFileRow
        Get
            Return m_drArticulo
        End Get
    End Property


#End Region


#Region "Inicializar"

    ''' <summary>
    ''' Returns False after showing the error when the group file cannot be opened or read. In that
    ''' case the combo is never set to its first entry, so the list stays empty. The client's fields
    ''' 1 and 2 are joined with a line break into a text box that is kept hidden.
    ''' </summary>
    Public Function Inicializar(ByVal drs As Database.CFileRows, ByVal drCliente As Database.CFileRow) As Boolean
        Dim ConsumoData As New Database.Tablas.Importacion.CConsumoData
        m_drCliente = drCliente
        m_Drs = drs
        '*
        '* Mostrar cursor de espera
        '*
        Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(True)
        '*
        '* Es textbox de informacion
        '*
        txtInfo.Text = CStr(drCliente.Value(1)).Trim & ChrW(13) & ChrW(10) & CStr(drCliente.Value(2)).Trim()
        txtInfo.Visible = False
        '*
        '* Es listview de consumos
        '*
        lvwConsumo.FullRowSelect = True
        lvwConsumo.View = View.Details
        lvwConsumo.Columns.Clear()
        ' Column widths are in pixels. The six columns follow the order in which
        ' LlenarListaConsumos adds text: Folleto, DescArticulo, Precio, Unidades, Fecha, then
        ' Factura in the untitled wide last column.
        lvwConsumo.Columns.Add(Traducir("Cod"), 56, HorizontalAlignment.Left)
        lvwConsumo.Columns.Add(Traducir("Art"), 103, HorizontalAlignment.Left)
        lvwConsumo.Columns.Add(Traducir("Precio"), 50, HorizontalAlignment.Right)
        lvwConsumo.Columns.Add(Traducir("Unidad"), 50, HorizontalAlignment.Right)
        lvwConsumo.Columns.Add(Traducir("Fecha"), 70, HorizontalAlignment.Right)
        lvwConsumo.Columns.Add("", 300, HorizontalAlignment.Left)
        '*
        '* Llenar combo familias
        '*
        Dim err As Errors.IErrorDesc = LlenarComboFamilias()
        '*
        '* Ocultar cursor de espera
        '*
        Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)
        ' The wait cursor is already hidden here, so the error message is not shown under it.
        If err.IsError Then
            err.MsgBoxError()
            Return False
        End If
        '*
        '* Retornar resultado
        '*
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

    ''' <summary>
    ''' Closes with DialogResult.OK just like Aceptar, so only ExitSeleccion tells the two apart.
    ''' </summary>
    Private Sub Cancelar()
        m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
        CerrarForm(DialogResult.OK)
    End Sub

    Private Sub Aceptar()
        Dim err As New Errors.CErrorDesc

        ' With several rows selected, only the first selected index is used.
        If lvwConsumo.SelectedIndices.Count = 0 Then
            MsgBox(Traducir("Debe seleccionar un articulo de la lista"))
        Else
            Dim ConsumoItem As Intersoft.Controls.ListViewItemData

            ' Every list item is a ListViewItemData built in LlenarListaConsumos, which carries
            ' its source row.
            ConsumoItem = CType(lvwConsumo.Items.Item(lvwConsumo.SelectedIndices.Item(0)), Intersoft.Controls.ListViewItemData)
            m_drArticulo = ConsumoItem.FileRow

            m_ExitSeleccion = eExitSeleccion.c_ES_OK
            CerrarForm(DialogResult.OK)
        End If
    End Sub

#End Region

#Region "Llenar records y combo"

    ''' <summary>
    ''' The first entry carries Nothing as its data and stands for all groups. Each group row then
    ''' adds one entry that carries the row itself, which the selection handler reads to get the
    ''' group code.
    ''' </summary>
    Private Function LlenarComboFamilias() As Errors.IErrorDesc
        Const c_Nombre As String = "frmConsumo::LlenarComboFamilias"
        Dim err As New Errors.CErrorDesc
        Try

            Me.cmbGrupos.Items.Clear()

            Dim Texto As String = "< " & Traducir("TODOS") & " >"
            Dim Item As Intersoft.Controls.CListItem
            Dim dr As Database.CFileRow
            Item = New Intersoft.Controls.CListItem(Texto, Nothing)
            Me.cmbGrupos.Items.Add(Item)

            Using GrupoConsumoData As New Database.Tablas.Importacion.CGrupoConsumoData
                ' OpenOrCreate means a missing file gives an empty read instead of an error,
                ' leaving only the all-groups entry.
                err = GrupoConsumoData.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                If err.IsError Then Return err

                Dim i As Integer
                i = 0
                ' Rows are read by index until a read returns Nothing. With three group rows,
                ' indexes 0 to 2 add entries, index 3 ends the loop, and the combo holds four
                ' entries.
                Do
                    err = GrupoConsumoData.LeerAleatorio(i, dr)
                    If err.IsError Then Return err
                    If Not dr Is Nothing Then
                        Texto = CStr(dr.Value(Database.Tablas.Importacion.CGrupoConsumoData.e_Campos.Grupo)).Trim()
                        Item = New Intersoft.Controls.CListItem(Texto, dr)
                        Me.cmbGrupos.Items.Add(Item)
                    End If
                    i += 1
                Loop While Not dr Is Nothing

            End Using
            ' Moving from no selection to index 0 raises SelectedIndexChanged, which fills the
            ' list with every row.
            Me.cmbGrupos.SelectedIndex = 0
        Catch ex As Exception
            err.Publish(ex, c_Nombre)
        Finally
        End Try
        Return err
    End Function

    ''' <summary>
    ''' An empty code shows every row. Any other code keeps only rows whose Grupo field equals it.
    ''' For example, "05" keeps only rows whose group is "05".
    ''' </summary>
    Private Function LlenarListaConsumos(ByVal CodFamilia As String) As Errors.IErrorDesc
        Dim err As New Errors.CErrorDesc
        Try
        Catch ex As Exception
            err.Publish(ex)
        End Try

        Const c_Nombre As String = "frmArticuloBuscarFamilia::LlenarListaArticulos"

        Dim dr As Database.CFileRow
        Dim Item As Intersoft.Controls.ListViewItemData
        Try
            Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(True)
            lvwConsumo.Visible = False
            lvwConsumo.Items.Clear()

            ' m_Drs must already be set by Inicializar, otherwise there is nothing to iterate.
            For Each dr In m_Drs

                If CodFamilia.Length = 0 OrElse CodFamilia = dr.Value(Database.Tablas.Importacion.CConsumoData.e_Campos.Grupo) Then
                    Item = New Intersoft.Controls.ListViewItemData(dr)
                    Item.Text = CStr(dr.Value(Database.Tablas.Importacion.CConsumoData.e_Campos.Folleto)).Trim
                    Item.SubItems.Add(CStr(dr.Value(Database.Tablas.Importacion.CConsumoData.e_Campos.DescArticulo)).Trim)
                    Item.SubItems.Add(CStr(dr.Value(Database.Tablas.Importacion.CConsumoData.e_Campos.Precio)).Trim)
                    Item.SubItems.Add(CStr(dr.Value(Database.Tablas.Importacion.CConsumoData.e_Campos.Unidades)).Trim)
                    Item.SubItems.Add(CStr(dr.Value(Database.Tablas.Importacion.CConsumoData.e_Campos.Fecha)).Trim)
                    Item.SubItems.Add(CStr(dr.Value(Database.Tablas.Importacion.CConsumoData.e_Campos.Factura)).Trim)
                    lvwConsumo.Items.Add(Item)
                End If
            Next
            lvwConsumo.Visible = True

            ' Columns are resized to fit their header text once all rows are in.
            Intersoft.Controls.cUtilidadesListView.ReSizeColumns(lvwConsumo, Intersoft.Controls.cUtilidadesListView.eTipoAjuste.AnchoCabecera)

        Catch ex As Exception
            err.Publish(ex, c_Nombre)
        Finally
            ' Runs on success and on error alike, so the wait cursor shown above is always hidden
            ' again.
            Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)
        End Try
        Return err
    End Function

    Private Sub cmbGrupos_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbGrupos.SelectedIndexChanged
        Dim err As New Errors.CErrorDesc

        Dim GrupoConsumoItem As Intersoft.Controls.CListItem

        GrupoConsumoItem = CType(cmbGrupos.SelectedItem, Intersoft.Controls.CListItem)

        If GrupoConsumoItem Is Nothing Then
            MsgBox(Traducir("Seleccione una familia"))
        Else
            Dim CodGrupoConsumo As String
            Dim drGrupoConsumo As Database.CFileRow

            ' The all-groups entry carries no row, which maps to an empty code and an unfiltered
            ' list.
            If GrupoConsumoItem.m_ItemData Is Nothing Then
                CodGrupoConsumo = ""
            Else
                drGrupoConsumo = CType(GrupoConsumoItem.m_ItemData, Database.CFileRow)
                CodGrupoConsumo = CStr(drGrupoConsumo.Value(Database.Tablas.Importacion.CGrupoConsumoData.e_Campos.CodGrupo))
            End If

            err = LlenarListaConsumos(CodGrupoConsumo)
            err.MsgBoxError()
        End If

    End Sub
#End Region

#Region "lvwConsumo"

    ''' <summary>
    ''' Enter and Escape in the list behave like the Accept and Cancel menu items.
    ''' </summary>
    Private Sub lvwConsumo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lvwConsumo.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            Aceptar()
        ElseIf e.KeyChar = ChrW(Keys.Escape) Then
            Cancelar()
        End If

    End Sub

#End Region

#Region "Mostrar Form"

    ''' <summary>
    ''' Focus is set before the base method shows the form, passing the same parent and wait-loop
    ''' flag through.
    ''' </summary>
    Public Overloads Overrides Function MostrarForm(ByVal frmParent As System.Windows.Forms.Form, Optional ByVal bWaitLoop As Boolean = True) As System.Windows.Forms.DialogResult
        '*
        '* Aplicar foco al listview Consumos para asi poder utilizar el rollerball del Ipaq 
        '*
        Me.lvwConsumo.Focus()

        Return MyBase.MostrarForm(frmParent, bWaitLoop)
    End Function

#End Region

End Class
