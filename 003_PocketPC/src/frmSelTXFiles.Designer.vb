Partial Class frmSelTXFiles
    Inherits frmBase

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmSelTXFiles))
        Me.cmbDireccion = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.lvwFiles = New System.Windows.Forms.ListView
        Me.cmdTodos = New System.Windows.Forms.Button
        Me.cmdNinguno = New System.Windows.Forms.Button
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuAceptar = New System.Windows.Forms.MenuItem
        Me.mnuCancelar = New System.Windows.Forms.MenuItem
        Me.imgTX = New System.Windows.Forms.ImageList
        Me.Label2 = New System.Windows.Forms.Label
        '
        'cmbDireccion
        '
        Me.cmbDireccion.Bounds = New System.Drawing.Rectangle(64, 11, 168, 21)
        '
        'Label1
        '
        Me.Label1.Bounds = New System.Drawing.Rectangle(8, 16, 48, 16)
        Me.Label1.Text = "Dir:"
        '
        'lvwFiles
        '
        Me.lvwFiles.Bounds = New System.Drawing.Rectangle(8, 40, 224, 192)
        '
        'cmdTodos
        '
        Me.cmdTodos.Text = "Todos"
        Me.cmdTodos.Location = New System.Drawing.Point(8, 240)
        '
        'cmdNinguno
        '
        Me.cmdNinguno.Text = "Ninguno"
        Me.cmdNinguno.Location = New System.Drawing.Point(160, 240)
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
        'imgTX
        '
        Me.imgTX.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
        Me.imgTX.Images.Add(CType(resources.GetObject("resource1"), System.Drawing.Image))
        Me.imgTX.ImageSize = New System.Drawing.Size(16, 16)
        '
        'Label2
        '
        Me.Label2.Bounds = New System.Drawing.Rectangle(96, 240, 48, 20)
        Me.Label2.Visible = False
        '
        'frmSelTXFiles
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.ControlBox = False
        Me.Label2.Parent = Me
        Me.cmdTodos.Parent = Me
        Me.lvwFiles.Parent = Me
        Me.Label1.Parent = Me
        Me.cmbDireccion.Parent = Me
        Me.cmdNinguno.Parent = Me
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
        Me.Text = "Seleccione Ficheros a Transferir"

    End Sub
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbDireccion As System.Windows.Forms.ComboBox
    Friend WithEvents lvwFiles As System.Windows.Forms.ListView
    Friend WithEvents cmdTodos As System.Windows.Forms.Button
    Friend WithEvents cmdNinguno As System.Windows.Forms.Button
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCancelar As System.Windows.Forms.MenuItem
    Friend WithEvents imgTX As System.Windows.Forms.ImageList
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
