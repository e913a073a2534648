<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImagen
    Inherits frmBase

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuCancelar As System.Windows.Forms.MenuItem
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNormal As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCompleta As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCentrado As System.Windows.Forms.MenuItem

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuCancelar = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuNormal = New System.Windows.Forms.MenuItem
        Me.mnuCompleta = New System.Windows.Forms.MenuItem
        Me.mnuCentrado = New System.Windows.Forms.MenuItem
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.mnuMain.MenuItems.Add(Me.mnuCancelar)
        Me.mnuMain.MenuItems.Add(Me.MenuItem1)
        Me.mnuCancelar.Text = "Salir"
        Me.MenuItem1.MenuItems.Add(Me.mnuNormal)
        Me.MenuItem1.MenuItems.Add(Me.mnuCompleta)
        Me.MenuItem1.MenuItems.Add(Me.mnuCentrado)
        Me.MenuItem1.Text = "Tamaño"
        Me.mnuNormal.Text = "Normal"
        Me.mnuCompleta.Text = "Pantalla Completa"
        Me.mnuCentrado.Text = "Centrado"
        Me.PictureBox1.Size = New System.Drawing.Size(240, 265)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.ControlBox = False
        Me.PictureBox1.Parent = Me
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
        Me.Text = "Imagenes"

    End Sub

End Class
