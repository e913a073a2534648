Partial Class frmInventario
    Inherits frmBase

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCancelar As System.Windows.Forms.MenuItem
    Friend WithEvents lblArticulo As System.Windows.Forms.Label
    Friend WithEvents txtCodigo As System.Windows.Forms.TextBox
    Friend WithEvents lblNombre As System.Windows.Forms.Label
    Friend WithEvents lblUnidad1 As System.Windows.Forms.Label
    Friend WithEvents txtUnidad1 As System.Windows.Forms.TextBox
    Friend WithEvents lblUnidad2 As System.Windows.Forms.Label
    Friend WithEvents txtUnidad2 As System.Windows.Forms.TextBox
    Friend WithEvents lblUnidad3 As System.Windows.Forms.Label
    Friend WithEvents txtUnidad3 As System.Windows.Forms.TextBox

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuAceptar = New System.Windows.Forms.MenuItem
        Me.mnuCancelar = New System.Windows.Forms.MenuItem
        Me.lblArticulo = New System.Windows.Forms.Label
        Me.txtCodigo = New System.Windows.Forms.TextBox
        Me.lblNombre = New System.Windows.Forms.Label
        Me.lblUnidad1 = New System.Windows.Forms.Label
        Me.txtUnidad1 = New System.Windows.Forms.TextBox
        Me.lblUnidad2 = New System.Windows.Forms.Label
        Me.txtUnidad2 = New System.Windows.Forms.TextBox
        Me.lblUnidad3 = New System.Windows.Forms.Label
        Me.txtUnidad3 = New System.Windows.Forms.TextBox
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuAceptar)
        Me.mnuMain.MenuItems.Add(Me.mnuCancelar)
        '
        'mnuAceptar
        '
        Me.mnuAceptar.Text = "Grabar"
        '
        'mnuCancelar
        '
        Me.mnuCancelar.Text = "Salir"
        '
        'lblArticulo
        '
        Me.lblArticulo.Bounds = New System.Drawing.Rectangle(8, 8, 64, 16)
        Me.lblArticulo.Text = "Articulo:"
        '
        'txtCodigo
        '
        Me.txtCodigo.MaxLength = 18
        Me.txtCodigo.Bounds = New System.Drawing.Rectangle(80, 8, 152, 20)
        Me.txtCodigo.Text = ""
        '
        'lblNombre
        '
        Me.lblNombre.Bounds = New System.Drawing.Rectangle(8, 32, 224, 16)
        Me.lblNombre.Text = ""
        '
        'lblUnidad1
        '
        Me.lblUnidad1.Bounds = New System.Drawing.Rectangle(8, 56, 112, 16)
        Me.lblUnidad1.Text = "Unidad 1"
        '
        'txtUnidad1
        '
        Me.txtUnidad1.MaxLength = 8
        Me.txtUnidad1.Bounds = New System.Drawing.Rectangle(128, 56, 104, 20)
        Me.txtUnidad1.Text = ""
        '
        'lblUnidad2
        '
        Me.lblUnidad2.Bounds = New System.Drawing.Rectangle(8, 80, 112, 16)
        Me.lblUnidad2.Text = "Unidad 2"
        '
        'txtUnidad2
        '
        Me.txtUnidad2.MaxLength = 8
        Me.txtUnidad2.Bounds = New System.Drawing.Rectangle(128, 80, 104, 20)
        Me.txtUnidad2.Text = ""
        '
        'lblUnidad3
        '
        Me.lblUnidad3.Bounds = New System.Drawing.Rectangle(8, 104, 112, 16)
        Me.lblUnidad3.Text = "Unidad 3"
        '
        'txtUnidad3
        '
        Me.txtUnidad3.MaxLength = 8
        Me.txtUnidad3.Bounds = New System.Drawing.Rectangle(128, 104, 104, 20)
        Me.txtUnidad3.Text = ""
        '
        'frmInventario
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(224, Byte), CType(192, Byte))
        Me.ControlBox = False
        Me.lblArticulo.Parent = Me
        Me.txtCodigo.Parent = Me
        Me.lblNombre.Parent = Me
        Me.lblUnidad1.Parent = Me
        Me.txtUnidad1.Parent = Me
        Me.lblUnidad2.Parent = Me
        Me.txtUnidad2.Parent = Me
        Me.lblUnidad3.Parent = Me
        Me.txtUnidad3.Parent = Me
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
        Me.Text = "Inventario"

    End Sub
End Class
