Public Class frmSelTXFiles

    Private m_objINTXFiles As Intersoft.Preventa.FTP.CTXFiles
    Private m_objOUTTXFiles As Intersoft.Preventa.FTP.CTXFiles
    Public Enum eExitSeleccion
        c_ES_CANCEL = 0
        c_ES_OK = 1
    End Enum
    ''' <summary>
    ''' Starts as cancel, so closing by any path other than Aceptar reports a cancelled selection.
    ''' </summary>
    Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL
    Public Sub New()
        MyBase.New()

        '       Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()

        '       Inicializar la disposición de controles
        InicializarDisposicionControles()

        ' Captions are set after InitializeComponent because the controls must exist first.
        Traducir(Me.Label1, "Dir:")
        Traducir(Me.cmdTodos, "Todos")
        Traducir(Me.cmdNinguno, "Ninguno")
        Traducir(Me.mnuAceptar, "Aceptar")
        Traducir(Me.mnuCancelar, "Cancelar")
        Traducir(Me, "Seleccione Ficheros a Transferir")
    End Sub
    ''' <summary>
    ''' Holds the files currently checked. It stays Nothing until the list is first filled.
    ''' </summary>
    Public ReadOnly Property OUTTXFiles() As Intersoft.Preventa.FTP.CTXFiles
        Get
            Return Me.m_objOUTTXFiles
        End Get
    End Property
    Public ReadOnly Property ExitSeleccion() As eExitSeleccion
        Get
            Return Me.m_ExitSeleccion
        End Get
    End Property

    ''' <summary>
    ''' Returns False when the error object from the first list fill reports an error through
    ''' MsgBoxError.
    ''' </summary>
    Public Function Inicializar(ByVal objTXFiles As Intersoft.Preventa.FTP.CTXFiles _
                                , ByVal bMostrarImportacion As Boolean _
                                , Optional ByVal dir As Intersoft.Preventa.FTP.eTXDirection = Intersoft.Preventa.FTP.eTXDirection.e_Sincronizacion) As Boolean
        Dim obje As New Intersoft.Errors.CErrorDesc
        Dim lItemSincro As Integer
        Dim lItemImportacion As Integer
        Dim lItemExportacion As Integer

        ' Stored before the combo is filled, because setting SelectedIndex below can raise
        ' SelectedIndexChanged, whose handler filters this collection.
        Me.m_objINTXFiles = objTXFiles

        Dim objItem As Intersoft.Controls.CListItem

        objItem = New Intersoft.Controls.CListItem(Traducir("Importacion") _
                                          , Intersoft.Preventa.FTP.eTXDirection.e_Importacion)
        lItemImportacion = Me.cmbDireccion.Items.Add(objItem)
        ' A fixed direction of import or export locks the combo. Only synchronisation leaves it
        ' enabled for the user to change.
        If dir = Intersoft.Preventa.FTP.eTXDirection.e_Importacion Then
            Me.cmbDireccion.SelectedIndex = lItemImportacion
            Me.cmbDireccion.Enabled = False
        End If

        objItem = New Intersoft.Controls.CListItem(Traducir("Exportacion") _
                                          , Intersoft.Preventa.FTP.eTXDirection.e_Exportacion)
        lItemExportacion = Me.cmbDireccion.Items.Add(objItem)
        If dir = Intersoft.Preventa.FTP.eTXDirection.e_Exportacion Then
            Me.cmbDireccion.SelectedIndex = lItemExportacion
            Me.cmbDireccion.Enabled = False
        End If

        objItem = New Intersoft.Controls.CListItem(Traducir("Sincronizacion") _
                                          , Intersoft.Preventa.FTP.eTXDirection.e_Sincronizacion)
        lItemSincro = Me.cmbDireccion.Items.Add(objItem)
        If dir = Intersoft.Preventa.FTP.eTXDirection.e_Sincronizacion Then
            Me.cmbDireccion.SelectedIndex = lItemSincro
            Me.cmbDireccion.Enabled = True
        End If
        ' This overrides the requested direction. For example, with dir = e_Sincronizacion and
        ' bMostrarImportacion = False, the combo is locked on export and the list is built for
        ' export.
        If Not bMostrarImportacion Then
            Me.cmbDireccion.Enabled = False
            Me.cmbDireccion.SelectedIndex = lItemExportacion
            dir = Intersoft.Preventa.FTP.eTXDirection.e_Exportacion
        End If

        '       Inicializar el List View
        Me.lvwFiles.View = View.Details
        Me.lvwFiles.FullRowSelect = True
        Me.lvwFiles.CheckBoxes = True
        Me.lvwFiles.SmallImageList = Me.imgTX
        ' Clear also removes columns, so the single name column is added again afterwards.
        Me.lvwFiles.Clear()
        Me.lvwFiles.Columns.Add(Traducir("Nombre"), 221, HorizontalAlignment.Left)

        obje = Me.ActualizarListaFicheros(dir)
        If obje.MsgBoxError Then
            Inicializar = False
        Else
            Inicializar = True
        End If

    End Function
    ''' <summary>
    ''' Rebuilds both the list view and the output collection for the given direction. Exceptions
    ''' are published into the returned error object rather than thrown.
    ''' </summary>
    Private Function ActualizarListaFicheros(ByVal dir As Intersoft.Preventa.FTP.eTXDirection) As Intersoft.Errors.IErrorDesc
        Dim obje As New Intersoft.Errors.CErrorDesc

        Const c_Funcion As String = "frmSelTXFiles::ActualizarListaFicheros"

        Try
            '       Si el listView contiene ya otros items
            Me.lvwFiles.Items.Clear()

            ' Discards any earlier selection so that only files of the new direction can be
            ' returned.
            If Not Me.m_objOUTTXFiles Is Nothing Then
                Me.m_objOUTTXFiles = Nothing
            End If

            Me.m_objOUTTXFiles = New Intersoft.Preventa.FTP.CTXFiles

            Dim objTXFile As Intersoft.Preventa.FTP.CTXFile

            For Each objTXFile In Me.m_objINTXFiles

                ' A file passes when every bit of its direction value is also set in dir.
                If ((objTXFile.Direcion And dir) = objTXFile.Direcion) Then

                    Dim item As Intersoft.Controls.CListViewItem

                    item = New Intersoft.Controls.CListViewItem(objTXFile.FileNameOrigen, objTXFile)

                    ' The icon is chosen from imgTX: 0 for import and 1 for export. Files of any
                    ' other direction keep the default image.
                    If objTXFile.Direcion = Intersoft.Preventa.FTP.eTXDirection.e_Importacion Then
                        item.ImageIndex = 0
                    End If
                    If objTXFile.Direcion = Intersoft.Preventa.FTP.eTXDirection.e_Exportacion Then
                        item.ImageIndex = 1
                    End If

                    ' The item is checked before it is added to the list, and the file is added to
                    ' the output explicitly, so the selection starts as all shown files.
                    item.Checked = True

                    Me.m_objOUTTXFiles.Agregar(objTXFile)

                    Me.lvwFiles.Items.Add(item)
                End If

            Next

            Me.Label2.Text = Me.m_objOUTTXFiles.Count.ToString

        Catch ex As Exception
            obje.Publish(ex, c_Funcion)
        End Try

        ActualizarListaFicheros = obje
    End Function

    ''' <summary>
    ''' Cancel also closes with DialogResult.OK, so callers must use ExitSeleccion, not the dialog
    ''' result, to tell the two apart.
    ''' </summary>
    Private Sub mnuCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click
        Me.m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL

        Me.CerrarForm(DialogResult.OK)
    End Sub

    Private Sub mnuAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click

        '       Comprobar, al menos, hay un elemento marcado
        If Me.m_objOUTTXFiles.Count = 0 Then
            MsgBox(Traducir("Debe seleccionar al menos un fichero"))
        Else

            Me.m_ExitSeleccion = eExitSeleccion.c_ES_OK

            Me.CerrarForm(DialogResult.OK)
        End If

    End Sub

    Private Sub cmbDireccion_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDireccion.SelectedIndexChanged
        Dim obje As New Intersoft.Errors.CErrorDesc
        Dim dir As Intersoft.Preventa.FTP.eTXDirection

        Dim objItem As Intersoft.Controls.CListItem
        objItem = Me.cmbDireccion.SelectedItem
        ' Nothing is selected while the combo is cleared or first filled, so there is nothing to
        ' filter.
        If objItem Is Nothing Then Exit Sub
        '   Obtener la direcion
        dir = CInt(objItem.m_ItemData)
        obje = Me.ActualizarListaFicheros(dir)
        obje.MsgBoxError()
    End Sub

    Private Sub lvwFiles_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lvwFiles.ItemCheck
        Dim objItem As Intersoft.Controls.CListViewItem

        objItem = Me.lvwFiles.Items(e.Index)
        ' CurrentValue is the state before the click, so a checked item being unchecked is
        ' removed, and an unchecked one is added.
        If e.CurrentValue = CheckState.Checked Then
            Dim objTXFile As Intersoft.Preventa.FTP.CTXFile
            objTXFile = objItem.ItemData
            Me.m_objOUTTXFiles.Quitar(objTXFile)
        Else
            Me.m_objOUTTXFiles.Agregar(objItem.ItemData)
        End If

        Me.Label2.Text = Me.m_objOUTTXFiles.Count.ToString
    End Sub

    Private Sub cmdNinguno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNinguno.Click

        '       Si el listView contiene ya otros items
        If Not Me.m_objOUTTXFiles Is Nothing Then
            Me.m_objOUTTXFiles = Nothing
        End If

        Me.m_objOUTTXFiles = New Intersoft.Preventa.FTP.CTXFiles

        Dim objItem As Intersoft.Controls.CListViewItem
        For Each objItem In Me.lvwFiles.Items
            objItem.Checked = False
        Next objItem

        Me.Label2.Text = Me.m_objOUTTXFiles.Count.ToString
    End Sub

    Private Sub cmdTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTodos.Click

        If Not Me.m_objOUTTXFiles Is Nothing Then
            Me.m_objOUTTXFiles = Nothing
        End If

        ' Rebuilds the selection from every listed item, in list order.
        Me.m_objOUTTXFiles = New Intersoft.Preventa.FTP.CTXFiles

        Dim objItem As Intersoft.Controls.CListViewItem
        For Each objItem In Me.lvwFiles.Items
            objItem.Checked = True
            Me.m_objOUTTXFiles.Agregar(objItem.ItemData)
        Next objItem

        Me.Label2.Text = Me.m_objOUTTXFiles.Count.ToString

    End Sub
End Class
