Partial Class frmPassword
    Inherits frmBase

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents cmdAceptar As System.Windows.Forms.Button
    Friend WithEvents cmdCancelar As System.Windows.Forms.Button
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.cmdAceptar = New System.Windows.Forms.Button
        Me.cmdCancelar = New System.Windows.Forms.Button
        Me.mnuMain = New System.Windows.Forms.MainMenu
        '
        'Label1
        '
        Me.Label1.Bounds = New System.Drawing.Rectangle(8, 8, 224, 20)
        Me.Label1.Text = "Introduzca contraseña"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'txtPassword
        '
        Me.txtPassword.Bounds = New System.Drawing.Rectangle(8, 32, 224, 20)
        Me.txtPassword.Text = ""
        Me.txtPassword.PasswordChar = "*"c
        '
        'cmdAceptar
        '
        Me.cmdAceptar.Text = "Aceptar"
        Me.cmdAceptar.Location = New System.Drawing.Point(8, 64)
        '
        'cmdCancelar
        '
        Me.cmdCancelar.Text = "Cancelar"
        '
        'frmPassword
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.cmdCancelar.Location = New System.Drawing.Point(160, 64)
        Me.ControlBox = False
        Me.Label1.Parent = Me
        Me.txtPassword.Parent = Me
        Me.cmdAceptar.Parent = Me
        Me.cmdCancelar.Parent = Me
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
        Me.Text = "Contraseña"

    End Sub

End Class
