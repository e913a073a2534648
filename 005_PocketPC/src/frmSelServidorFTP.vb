' Lets the user choose one server row from a list labelled with each row's trimmed Value(1).
' Highlighting an entry fills the detail text boxes from that row. The caller fills the list with
' Inicializar, shows the form, and then reads ExitSeleccion and ServidorFTP. The Aceptar menu item
' and the Enter key in the list both go through Aceptar, which stores the highlighted row and
' closes the form. The cancel item only resets the exit state.
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Controls
Imports PocketPC.Intersoft.Database.Tablas.Configuracion

Public Class frmSelServidorFTP

    Public Enum eExitSeleccion
        c_ES_CANCEL = 0
        c_ES_OK = 1
    End Enum

    '-----
    ' Propiedades privadas del formulario.
    '-----
    Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL
    ''' <summary>
    ''' Assigned only in Aceptar, so it stays Nothing unless the user confirms a row.
    ''' </summary>
    Private m_drServidor As CFileRow = Nothing

    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        InicializarDisposicionControles()
        Traducir(Me.Label1, "Direccion IP:")
        Traducir(Me.Label2, "Puerto:")
        Traducir(Me.Label3, "Usuario:")
        traducir(mnuAceptar, "Aceptar")
        traducir(mnuCancelar, "Cancelar")
        Traducir(Me.Label4, "Tipo:")
        Traducir(Me.Label5, "Conexion:")
        Traducir(Me, "Seleccione Servidor FTP")
    End Sub

    Public ReadOnly Property ExitSeleccion() As eExitSeleccion
        Get
            Return m_ExitSeleccion
        End Get
    End Property

    Public ReadOnly Property ServidorFTP() As CFileRow
        Get
            Return m_drServidor
        End Get
    End Property

    ''' <summary>
    ''' Appends to the list without clearing it first, so a second call duplicates the entries. Each
    ''' CListItem keeps its CFileRow for later lookup, and the function returns True in every case.
    ''' </summary>
    Public Function Inicializar(ByVal drs As CFileRows) As Boolean

        For Each dr As CFileRow In drs
            Dim sVal As String = CType(dr.Value(1), String).Trim
            Dim it As New CListItem(sVal, dr)

            lstDescripcion.Items.Add(it)
        Next

        Return True

    End Function

    ''' <summary>
    ''' The Nothing check covers the case where the event fires with no entry selected. The IP and
    ''' user name come through CServidorFTPData helpers, while port, type and connection are read
    ''' directly from Value(3), Value(6) and Value(8) and trimmed.
    ''' </summary>
    Private Sub lstDescripcion_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstDescripcion.SelectedIndexChanged

        Dim item As CListItem = CType(lstDescripcion.SelectedItem, CListItem)
        If item Is Nothing Then Return

        Dim drSrv As CFileRow = CType(item.m_ItemData, CFileRow)

        txtIP.Text = CServidorFTPData.IP_FTP(drSrv)
        txtPuerto.Text = CStr(drSrv.Value(3)).Trim
        txtUsuario.Text = CServidorFTPData.NombreUsuario(drSrv)

        txtTipo.Text = CStr(drSrv.Value(6)).Trim
        txtConexion.Text = CStr(drSrv.Value(8)).Trim

    End Sub

    Private Sub mnuAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
        Aceptar()
    End Sub

    ''' <summary>
    ''' Shared by the menu item and the Enter key so both paths validate the same way; with nothing
    ''' highlighted it shows a message and keeps the form open.
    ''' </summary>
    Private Sub Aceptar()

        Dim item As CListItem = CType(lstDescripcion.SelectedItem, CListItem)
        If item Is Nothing Then
            MsgBox(Traducir("Debe seleccionar un elemento de la lista"))
            Exit Sub
        End If

        Dim drSrv As CFileRow = CType(item.m_ItemData, CFileRow)

        m_drServidor = drSrv
        m_ExitSeleccion = eExitSeleccion.c_ES_OK

        CerrarForm(Windows.Forms.DialogResult.OK)

    End Sub

    Private Sub mnuCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click

        ' Leaves m_drServidor unchanged, so only ExitSeleccion tells the caller the user
        ' cancelled.
        m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL

        CerrarForm(Windows.Forms.DialogResult.OK)

    End Sub

    Private Sub lstDescripcion_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lstDescripcion.KeyPress

        ' Only a carriage return triggers acceptance; every other key is left to the list's normal
        ' handling.
        If e.KeyChar = ControlChars.Cr Then
            Aceptar()
        End If

    End Sub
End Class
