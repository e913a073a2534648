Partial Public Class frmSelServidorFTP
    Inherits PocketPC.frmBase

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtIP As System.Windows.Forms.TextBox
    Friend WithEvents txtPuerto As System.Windows.Forms.TextBox
    Friend WithEvents txtUsuario As System.Windows.Forms.TextBox
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCancelar As System.Windows.Forms.MenuItem
    Friend WithEvents txtTipo As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtConexion As System.Windows.Forms.TextBox

#End Region

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents lstDescripcion As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lstDescripcion = New System.Windows.Forms.ListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtIP = New System.Windows.Forms.TextBox()
        Me.txtPuerto = New System.Windows.Forms.TextBox()
        Me.txtUsuario = New System.Windows.Forms.TextBox()
        Me.mnuMain = New System.Windows.Forms.MainMenu()
        Me.mnuAceptar = New System.Windows.Forms.MenuItem()
        Me.mnuCancelar = New System.Windows.Forms.MenuItem()
        Me.txtTipo = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtConexion = New System.Windows.Forms.TextBox()
        '
        'lstDescripcion
        '
        Me.lstDescripcion.Bounds = New System.Drawing.Rectangle(8, 8, 224, 145)
        '
        'Label1
        '
        Me.Label1.Bounds = New System.Drawing.Rectangle(8, 168, 72, 16)
        Me.Label1.Text = "Direccion IP:"
        '
        'Label2
        '
        Me.Label2.Bounds = New System.Drawing.Rectangle(8, 192, 72, 16)
        Me.Label2.Text = "Puerto:"
        '
        'Label3
        '
        Me.Label3.Bounds = New System.Drawing.Rectangle(8, 216, 72, 16)
        Me.Label3.Text = "Usuario:"
        '
        'txtIP
        '
        Me.txtIP.ReadOnly = True
        Me.txtIP.Bounds = New System.Drawing.Rectangle(80, 160, 152, 20)
        Me.txtIP.Text = ""
        '
        'txtPuerto
        '
        Me.txtPuerto.ReadOnly = True
        Me.txtPuerto.Bounds = New System.Drawing.Rectangle(80, 184, 40, 20)
        Me.txtPuerto.Text = ""
        '
        'txtUsuario
        '
        Me.txtUsuario.ReadOnly = True
        Me.txtUsuario.Bounds = New System.Drawing.Rectangle(80, 208, 152, 20)
        Me.txtUsuario.Text = ""
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuAceptar)
        Me.mnuMain.MenuItems.Add(Me.mnuCancelar)
        '
        'mnuAceptar
        '
        Me.mnuAceptar.Text = "Aceptar"
        '
        'mnuCancelar
        '
        Me.mnuCancelar.Text = "Cancelar"
        '
        'txtTipo
        '
        Me.txtTipo.ReadOnly = True
        Me.txtTipo.Bounds = New System.Drawing.Rectangle(192, 184, 40, 20)
        Me.txtTipo.Text = ""
        '
        'Label4
        '
        Me.Label4.Bounds = New System.Drawing.Rectangle(144, 188, 40, 16)
        Me.Label4.Text = "Tipo:"
        '
        'Label5
        '
        Me.Label5.Bounds = New System.Drawing.Rectangle(8, 240, 72, 16)
        Me.Label5.Text = "Conexion:"
        '
        'txtConexion
        '
        Me.txtConexion.ReadOnly = True
        Me.txtConexion.Bounds = New System.Drawing.Rectangle(80, 232, 152, 20)
        Me.txtConexion.Text = ""
        '
        'frmSelServidorFTP
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.ControlBox = False
        Me.txtIP.Parent = Me
        Me.Label2.Parent = Me
        Me.Label1.Parent = Me
        Me.lstDescripcion.Parent = Me
        Me.Label3.Parent = Me
        Me.txtPuerto.Parent = Me
        Me.txtUsuario.Parent = Me
        Me.txtTipo.Parent = Me
        Me.Label4.Parent = Me
        Me.Label5.Parent = Me
        Me.txtConexion.Parent = Me
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
        Me.Text = "Seleccione Servidor FTP"

    End Sub

End Class
