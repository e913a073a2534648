Partial Public Class frmFirma
    Inherits PocketPC.frmBase

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents mnuBorrar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCancelar As System.Windows.Forms.MenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuBorrar = New System.Windows.Forms.MenuItem
        Me.mnuAceptar = New System.Windows.Forms.MenuItem
        Me.mnuCancelar = New System.Windows.Forms.MenuItem
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.mnuMain.MenuItems.Add(Me.mnuBorrar)
        Me.mnuMain.MenuItems.Add(Me.mnuAceptar)
        Me.mnuMain.MenuItems.Add(Me.mnuCancelar)
        Me.mnuBorrar.Text = "Borrar"
        Me.mnuAceptar.Text = "Aceptar"
        Me.mnuCancelar.Text = "Cancelar"
        Me.PictureBox1.Bounds = New System.Drawing.Rectangle(20, 85, 200, 80)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.Bounds = New System.Drawing.Rectangle(16, 24, 208, 40)
        Me.Label1.Text = "Por favor, firme en el recuadro blanco de abajo"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ProgressBar1.Bounds = New System.Drawing.Rectangle(16, 216, 208, 8)
        Me.ProgressBar1.Visible = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ControlBox = False
        Me.PictureBox1.Parent = Me
        Me.Label1.Parent = Me
        Me.ProgressBar1.Parent = Me
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
        Me.Text = "Firma"

    End Sub

End Class
