Partial Class frmEnvioNotas
    Inherits PocketPC.frmBase

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtEmail As System.Windows.Forms.TextBox
    Friend WithEvents cmdEnviar As System.Windows.Forms.Button
    Friend WithEvents lvwNotas As System.Windows.Forms.ListView
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents mnuSalir As System.Windows.Forms.MenuItem
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmbConexion As System.Windows.Forms.ComboBox
    Friend WithEvents cmbEmails As System.Windows.Forms.ComboBox
    Friend WithEvents mnuVaciarLista As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuSalir = New System.Windows.Forms.MenuItem
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtEmail = New System.Windows.Forms.TextBox
        Me.cmdEnviar = New System.Windows.Forms.Button
        Me.lvwNotas = New System.Windows.Forms.ListView
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.lblInfo = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmbConexion = New System.Windows.Forms.ComboBox
        Me.cmbEmails = New System.Windows.Forms.ComboBox
        Me.mnuVaciarLista = New System.Windows.Forms.MenuItem
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.mnuSalir)
        Me.MainMenu1.MenuItems.Add(Me.mnuVaciarLista)
        '
        'mnuSalir
        '
        Me.mnuSalir.Text = ""
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Size = New System.Drawing.Size(224, 16)
        Me.Label1.Text = "Escriba direccion de email de destino:"
        '
        'txtEmail
        '
        Me.txtEmail.Location = New System.Drawing.Point(8, 24)
        Me.txtEmail.Size = New System.Drawing.Size(160, 20)
        Me.txtEmail.Text = ""
        '
        'cmdEnviar
        '
        Me.cmdEnviar.Location = New System.Drawing.Point(192, 24)
        Me.cmdEnviar.Size = New System.Drawing.Size(40, 20)
        Me.cmdEnviar.Text = "E"
        '
        'lvwNotas
        '
        Me.lvwNotas.Location = New System.Drawing.Point(8, 80)
        Me.lvwNotas.Size = New System.Drawing.Size(224, 120)
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(8, 240)
        Me.ProgressBar1.Size = New System.Drawing.Size(224, 20)
        '
        'lblInfo
        '
        Me.lblInfo.Location = New System.Drawing.Point(8, 208)
        Me.lblInfo.Size = New System.Drawing.Size(224, 20)
        Me.lblInfo.Text = "Label2"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 48)
        Me.Label2.Size = New System.Drawing.Size(64, 20)
        Me.Label2.Text = "Conexion:"
        '
        'cmbConexion
        '
        Me.cmbConexion.Location = New System.Drawing.Point(72, 48)
        Me.cmbConexion.Size = New System.Drawing.Size(160, 21)
        '
        'cmbEmails
        '
        Me.cmbEmails.Location = New System.Drawing.Point(8, 24)
        Me.cmbEmails.Size = New System.Drawing.Size(176, 21)
        '
        'mnuVaciarLista
        '
        Me.mnuVaciarLista.Text = "Vaciar Lista"
        '
        'frmEnvioNotas
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.ClientSize = New System.Drawing.Size(240, 412)
        Me.Controls.Add(Me.txtEmail)
        Me.Controls.Add(Me.cmbEmails)
        Me.Controls.Add(Me.cmbConexion)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.lvwNotas)
        Me.Controls.Add(Me.cmdEnviar)
        Me.Controls.Add(Me.Label1)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False

    End Sub

End Class
