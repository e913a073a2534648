' A dialog for choosing an FTP server from a list of configuration rows. The caller fills the list
' with Inicializar, shows the form, and afterwards reads ExitSeleccion and ServidorFTP. Picking an
' entry copies that row's fields into the read-only text boxes. Accepting, by menu or Enter,
' stores the chosen row and marks the exit as OK.
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Controls
Imports PocketPC.Intersoft.Database.Tablas.Configuracion

Partial Public Class frmSelServidorFTP

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        InicializarDisposicionControles()
        ' Traducimos el formulario
        Traducir(Label1, "Direccion IP:")
        Traducir(Label2, "Puerto:")
        Traducir(Label3, "Usuario:")
        Traducir(mnuAceptar, "Aceptar")
        Traducir(mnuCancelar, "Cancelar")
        Traducir(Label4, "Tipo:")
        Traducir(Label5, "Conexion:")
        Traducir(Me, "Seleccione Servidor FTP")

    End Sub

    Public Enum eExitSeleccion
        c_ES_CANCEL
        c_ES_OK

    End Enum

    ''' <summary>
    ''' Starts as cancel, and only Aceptar sets OK, so ServidorFTP is meaningful only when this
    ''' reads c_ES_OK.
    ''' </summary>
    Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL
    Public ReadOnly Property ExitSeleccion() As eExitSeleccion
        Get
            Return m_ExitSeleccion
        End Get
    End Property

    Private m_drServidor As CFileRow = Nothing
    Public ReadOnly Property ServidorFTP() As CFileRow
        Get
            Return m_drServidor
        End Get
    End Property
    ''' <summary>
    ''' Adds one item per row, showing the trimmed text of column 1 and keeping the row itself as
    ''' item data. Existing items are not cleared, and the result is always True.
    ''' </summary>
    Public Function Inicializar(ByVal drs As CFileRows) As Boolean
        Dim dr As CFileRow
        Dim item As CListItem
        Dim str As String
        For Each dr In drs
            str = CType(dr.Value(1), String).Trim
            item = New CListItem(str, dr)
            lstDescripcion.Items.Add(item)
        Next

        Return True
    End Function


    Private Sub lstDescripcion_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDescripcion.SelectedIndexChanged
        Dim item As CListItem
        Dim dr As CFileRow

        item = lstDescripcion.SelectedItem
        ' When the selection is cleared, the text boxes keep the previous row's values.
        If item Is Nothing Then Exit Sub

        dr = item.m_ItemData
        txtIP.Text = CServidorFTPData.IP_FTP(dr)
        ' Port, type and connection are read straight from columns 3, 6 and 8, while IP and user
        ' go through CServidorFTPData.
        txtPuerto.Text = CType(dr.Value(3), String).Trim
        txtUsuario.Text = CServidorFTPData.NombreUsuario(dr)
        txtTipo.Text = CType(dr.Value(6), String).Trim
        txtConexion.Text = CType(dr.Value(8), String).Trim
    End Sub

    Private Sub mnuAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
        Aceptar()
    End Sub

    Private Sub Aceptar()
        Dim dr As CFileRow
        Dim item As CListItem


        item = lstDescripcion.SelectedItem
        ' With nothing selected, a message is shown and the form stays open.
        If item Is Nothing Then
            MsgBox(Traducir("Debe seleccionar un elemento de la lista"))
            Exit Sub
        End If
        dr = item.m_ItemData
        m_drServidor = dr

        m_ExitSeleccion = eExitSeleccion.c_ES_OK
        CerrarForm(Windows.Forms.DialogResult.OK)
    End Sub

    Private Sub mnuCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click
        m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
        ' Cancel also closes with DialogResult.OK, so callers must check ExitSeleccion to tell the
        ' two cases apart.
        CerrarForm(Windows.Forms.DialogResult.OK)
    End Sub

    Private Sub lstDescripcion_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lstDescripcion.KeyPress
        ' Character 13 is Enter, which accepts the highlighted entry just like the Aceptar menu.
        If e.KeyChar = ChrW(13) Then
            Aceptar()
        End If
    End Sub
End Class
