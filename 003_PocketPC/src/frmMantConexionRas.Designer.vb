Partial Public Class frmMantConexionRas

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

#Region " Windows Form Designer generated code "
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtServidorFTP As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmbConexionesRAS As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtUsuario As System.Windows.Forms.TextBox
    Friend WithEvents txtTelefono As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtCountryCode As System.Windows.Forms.TextBox
    Friend WithEvents txtAreaCode As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtDispositivo As System.Windows.Forms.TextBox
    Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCancelar As System.Windows.Forms.MenuItem
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtDominio As System.Windows.Forms.TextBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuAceptar = New System.Windows.Forms.MenuItem
        Me.mnuCancelar = New System.Windows.Forms.MenuItem
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtServidorFTP = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmbConexionesRAS = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtUsuario = New System.Windows.Forms.TextBox
        Me.txtTelefono = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtCountryCode = New System.Windows.Forms.TextBox
        Me.txtAreaCode = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtDispositivo = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtDominio = New System.Windows.Forms.TextBox
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuAceptar)
        Me.mnuMain.MenuItems.Add(Me.mnuCancelar)
        '
        'Label1
        '
        Me.Label1.Bounds = New System.Drawing.Rectangle(8, 40, 224, 16)
        '
        'txtServidorFTP
        '
        Me.txtServidorFTP.ReadOnly = True
        Me.txtServidorFTP.Bounds = New System.Drawing.Rectangle(88, 8, 144, 20)
        '
        'Label2
        '
        Me.Label2.Bounds = New System.Drawing.Rectangle(8, 8, 80, 16)
        '
        'cmbConexionesRAS
        '
        Me.cmbConexionesRAS.Bounds = New System.Drawing.Rectangle(8, 56, 224, 21)
        '
        'Label3
        '
        Me.Label3.Bounds = New System.Drawing.Rectangle(8, 88, 64, 16)
        '
        'Label4
        '
        Me.Label4.Bounds = New System.Drawing.Rectangle(8, 136, 56, 16)
        '
        'txtUsuario
        '
        Me.txtUsuario.ReadOnly = True
        Me.txtUsuario.Bounds = New System.Drawing.Rectangle(72, 80, 160, 20)
        '
        'txtTelefono
        '
        Me.txtTelefono.ReadOnly = True
        Me.txtTelefono.Bounds = New System.Drawing.Rectangle(72, 128, 160, 20)
        '
        'Label5
        '
        Me.Label5.Bounds = New System.Drawing.Rectangle(8, 160, 64, 16)
        '
        'Label6
        '
        Me.Label6.Bounds = New System.Drawing.Rectangle(128, 160, 48, 16)
        '
        'txtCountryCode
        '
        Me.txtCountryCode.ReadOnly = True
        Me.txtCountryCode.Bounds = New System.Drawing.Rectangle(72, 152, 48, 20)
        '
        'txtAreaCode
        '
        Me.txtAreaCode.ReadOnly = True
        Me.txtAreaCode.Bounds = New System.Drawing.Rectangle(176, 152, 56, 20)
        '
        'Label7
        '
        Me.Label7.Bounds = New System.Drawing.Rectangle(8, 184, 224, 16)
        '
        'txtDispositivo
        '
        Me.txtDispositivo.ReadOnly = True
        Me.txtDispositivo.Bounds = New System.Drawing.Rectangle(8, 200, 224, 20)
        '
        'Label8
        '
        Me.Label8.Bounds = New System.Drawing.Rectangle(8, 112, 56, 16)
        '
        'txtDominio
        '
        Me.txtDominio.ReadOnly = True
        Me.txtDominio.Bounds = New System.Drawing.Rectangle(72, 104, 160, 20)
        '
        'frmMantConexionRas
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.ControlBox = False
        Me.Label1.Parent = Me
        Me.txtServidorFTP.Parent = Me
        Me.Label2.Parent = Me
        Me.cmbConexionesRAS.Parent = Me
        Me.Label3.Parent = Me
        Me.Label4.Parent = Me
        Me.txtUsuario.Parent = Me
        Me.txtTelefono.Parent = Me
        Me.Label5.Parent = Me
        Me.Label6.Parent = Me
        Me.txtCountryCode.Parent = Me
        Me.txtAreaCode.Parent = Me
        Me.Label7.Parent = Me
        Me.txtDispositivo.Parent = Me
        Me.Label8.Parent = Me
        Me.txtDominio.Parent = Me
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False

    End Sub
#End Region

End Class
