Partial Public Class frmMantConexion
    Inherits frmBase

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Friend WithEvents txtPuerto As System.Windows.Forms.TextBox
    Friend WithEvents txtContraseña As System.Windows.Forms.TextBox
    Friend WithEvents nupTiempo As System.Windows.Forms.NumericUpDown
    Friend WithEvents txtUsuario As System.Windows.Forms.TextBox
    Friend WithEvents txtIP As System.Windows.Forms.TextBox
    Friend WithEvents picBuscar As System.Windows.Forms.PictureBox
    Friend WithEvents picBusqueda As System.Windows.Forms.PictureBox
    Friend WithEvents cbTipo As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtNombre As System.Windows.Forms.TextBox
    Friend WithEvents txtCodigo As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtDirRemoto As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cbConexion As System.Windows.Forms.ComboBox
    Friend WithEvents picBuscarRas As System.Windows.Forms.PictureBox
    Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCancelar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuBorrar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSalir As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents chkPassive As System.Windows.Forms.CheckBox
    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    Private Sub InitializeComponent()
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuAceptar = New System.Windows.Forms.MenuItem
        Me.mnuCancelar = New System.Windows.Forms.MenuItem
        Me.mnuBorrar = New System.Windows.Forms.MenuItem
        Me.mnuSalir = New System.Windows.Forms.MenuItem
        Me.txtPuerto = New System.Windows.Forms.TextBox
        Me.txtContraseña = New System.Windows.Forms.TextBox
        Me.nupTiempo = New System.Windows.Forms.NumericUpDown
        Me.txtUsuario = New System.Windows.Forms.TextBox
        Me.txtIP = New System.Windows.Forms.TextBox
        Me.picBuscar = New System.Windows.Forms.PictureBox
        Me.picBusqueda = New System.Windows.Forms.PictureBox
        Me.cbTipo = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtNombre = New System.Windows.Forms.TextBox
        Me.txtCodigo = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtDirRemoto = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.picBuscarRas = New System.Windows.Forms.PictureBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.cbConexion = New System.Windows.Forms.ComboBox
        Me.chkPassive = New System.Windows.Forms.CheckBox
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuAceptar)
        Me.mnuMain.MenuItems.Add(Me.mnuCancelar)
        Me.mnuMain.MenuItems.Add(Me.mnuBorrar)
        Me.mnuMain.MenuItems.Add(Me.mnuSalir)
        '
        'mnuAceptar
        '
        Me.mnuAceptar.Text = "Grabar"
        '
        'mnuCancelar
        '
        Me.mnuCancelar.Text = "Cancelar"
        '
        'mnuBorrar
        '
        Me.mnuBorrar.Text = "Borrar"
        '
        'mnuSalir
        '
        Me.mnuSalir.Text = "Salir"
        '
        'txtPuerto
        '
        Me.txtPuerto.MaxLength = 5
        Me.txtPuerto.Bounds = New System.Drawing.Rectangle(207, 55, 28, 20)
        Me.txtPuerto.Text = "21"
        '
        'txtContraseña
        '
        Me.txtContraseña.Location = New System.Drawing.Point(80, 99)
        Me.txtContraseña.MaxLength = 10
        Me.txtContraseña.PasswordChar = "*"c
        Me.txtContraseña.Size = New System.Drawing.Size(110, 20)
        Me.txtContraseña.Text = ""
        '
        'nupTiempo
        '
        Me.nupTiempo.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.nupTiempo.Maximum = New Decimal(New Integer() {20000, 0, 0, 0})
        Me.nupTiempo.ReadOnly = True
        Me.nupTiempo.Bounds = New System.Drawing.Rectangle(160, 120, 72, 20)
        Me.nupTiempo.Value = New Decimal(New Integer() {500, 0, 0, 0})
        '
        'txtUsuario
        '
        Me.txtUsuario.MaxLength = 62
        Me.txtUsuario.Bounds = New System.Drawing.Rectangle(80, 77, 150, 20)
        Me.txtUsuario.Text = ""
        '
        'txtIP
        '
        Me.txtIP.MaxLength = 50
        Me.txtIP.Bounds = New System.Drawing.Rectangle(48, 55, 104, 20)
        Me.txtIP.Text = ""
        '
        'picBuscar
        '
        Me.picBuscar.Bounds = New System.Drawing.Rectangle(160, 10, 20, 20)
        '
        'picBusqueda
        '
        Me.picBusqueda.Bounds = New System.Drawing.Rectangle(185, 10, 20, 20)
        '
        'cbTipo
        '
        Me.cbTipo.Items.Add("T")
        Me.cbTipo.Items.Add("S")
        Me.cbTipo.Items.Add("C")
        Me.cbTipo.Items.Add("O")
        Me.cbTipo.Items.Add("W")
        Me.cbTipo.Items.Add("Z")
        Me.cbTipo.Bounds = New System.Drawing.Rectangle(48, 120, 56, 21)
        '
        'Label4
        '
        Me.Label4.Bounds = New System.Drawing.Rectangle(160, 55, 40, 20)
        Me.Label4.Text = "Puerto:"
        '
        'txtNombre
        '
        Me.txtNombre.MaxLength = 30
        Me.txtNombre.Bounds = New System.Drawing.Rectangle(80, 33, 153, 20)
        Me.txtNombre.Text = ""
        '
        'txtCodigo
        '
        Me.txtCodigo.MaxLength = 2
        Me.txtCodigo.Bounds = New System.Drawing.Rectangle(80, 11, 69, 20)
        Me.txtCodigo.Text = ""
        '
        'Label8
        '
        Me.Label8.Bounds = New System.Drawing.Rectangle(8, 99, 72, 20)
        Me.Label8.Text = "Contraseña:"
        '
        'Label7
        '
        Me.Label7.Bounds = New System.Drawing.Rectangle(112, 124, 48, 16)
        Me.Label7.Text = "T (msg)"
        '
        'Label6
        '
        Me.Label6.Bounds = New System.Drawing.Rectangle(8, 121, 32, 15)
        Me.Label6.Text = "Tipo:"
        '
        'Label5
        '
        Me.Label5.Bounds = New System.Drawing.Rectangle(8, 75, 64, 20)
        Me.Label5.Text = "Usuario:"
        '
        'Label3
        '
        Me.Label3.Bounds = New System.Drawing.Rectangle(8, 51, 32, 20)
        Me.Label3.Text = "IP:"
        '
        'Label2
        '
        Me.Label2.Bounds = New System.Drawing.Rectangle(8, 35, 64, 20)
        Me.Label2.Text = "Nombre:"
        '
        'Label1
        '
        Me.Label1.Bounds = New System.Drawing.Rectangle(8, 11, 64, 20)
        Me.Label1.Text = "Codigo:"
        '
        'txtDirRemoto
        '
        Me.txtDirRemoto.MaxLength = 10
        Me.txtDirRemoto.Bounds = New System.Drawing.Rectangle(80, 144, 110, 20)
        Me.txtDirRemoto.Text = ""
        '
        'Label9
        '
        Me.Label9.Bounds = New System.Drawing.Rectangle(8, 144, 72, 20)
        Me.Label9.Text = "Dir Remoto:"
        '
        'picBuscarRas
        '
        Me.picBuscarRas.Bounds = New System.Drawing.Rectangle(216, 168, 20, 20)
        Me.picBuscarRas.Visible = False
        '
        'Label10
        '
        Me.Label10.Bounds = New System.Drawing.Rectangle(8, 168, 72, 16)
        Me.Label10.Text = "Conexion:"
        '
        'cbConexion
        '
        Me.cbConexion.Bounds = New System.Drawing.Rectangle(80, 168, 128, 20)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        '
        'chkPassive
        '
        Me.chkPassive.Location = New System.Drawing.Point(8, 192)
        Me.chkPassive.Text = "Modo pasivo"
        '
        'frmMantConexion
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(224, Byte), CType(192, Byte))
        Me.ClientSize = New System.Drawing.Size(634, 441)
        Me.ControlBox = False
        Me.chkPassive.Parent = Me

        Me.txtPuerto.Parent = Me
        Me.nupTiempo.Parent = Me
        Me.txtUsuario.Parent = Me
        Me.txtIP.Parent = Me
        Me.picBuscar.Parent = Me
        Me.picBusqueda.Parent = Me
        Me.cbTipo.Parent = Me
        Me.Label4.Parent = Me
        Me.txtNombre.Parent = Me
        Me.txtCodigo.Parent = Me
        Me.Label8.Parent = Me
        Me.Label7.Parent = Me
        Me.Label6.Parent = Me
        Me.Label5.Parent = Me
        Me.Label3.Parent = Me
        Me.Label2.Parent = Me
        Me.Label1.Parent = Me
        Me.txtDirRemoto.Parent = Me
        Me.Label9.Parent = Me
        Me.picBuscarRas.Parent = Me
        Me.Label10.Parent = Me
        Me.cbConexion.Parent = Me

        Me.Controls.Add(Me.txtContraseña)
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
    End Sub
End Class
