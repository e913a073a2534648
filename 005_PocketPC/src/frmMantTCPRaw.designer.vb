Partial Class frmMantTCPRaw
    Inherits PocketPC.frmBase

#Region " Código generado por el Diseñador de Windows Forms "

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents txtInfo As System.Windows.Forms.TextBox
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
	Friend WithEvents udTamBloque As System.Windows.Forms.NumericUpDown
    Friend WithEvents udTiempoBloque As System.Windows.Forms.NumericUpDown
    Friend WithEvents mnuCancel As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtIP As System.Windows.Forms.TextBox
	Friend WithEvents txtPuerto As System.Windows.Forms.TextBox
	Friend WithEvents Label2 As System.Windows.Forms.Label
    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.txtInfo = New System.Windows.Forms.TextBox
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuAceptar = New System.Windows.Forms.MenuItem
        Me.mnuCancel = New System.Windows.Forms.MenuItem
        Me.udTamBloque = New System.Windows.Forms.NumericUpDown
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.udTiempoBloque = New System.Windows.Forms.NumericUpDown
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtIP = New System.Windows.Forms.TextBox
        Me.txtPuerto = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        '
        'txtInfo
        '
        Me.txtInfo.Location = New System.Drawing.Point(8, 8)
        Me.txtInfo.ReadOnly = True
        Me.txtInfo.Size = New System.Drawing.Size(224, 20)
        Me.txtInfo.Text = ""
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuAceptar)
        Me.mnuMain.MenuItems.Add(Me.mnuCancel)
        '
        'mnuAceptar
        '
        Me.mnuAceptar.Text = "Aceptar"
        '
        'mnuCancel
        '
        Me.mnuCancel.Text = "Cancelar"
        '
        'udTamBloque
        '
        Me.udTamBloque.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.udTamBloque.Location = New System.Drawing.Point(152, 88)
        Me.udTamBloque.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.udTamBloque.ReadOnly = True
        Me.udTamBloque.Size = New System.Drawing.Size(80, 20)
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(8, 92)
        Me.Label6.Size = New System.Drawing.Size(136, 16)
        Me.Label6.Text = "Tam. Bloque:"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(8, 116)
        Me.Label7.Size = New System.Drawing.Size(136, 16)
        Me.Label7.Text = "Tiempo entre Bloque:"
        '
        'udTiempoBloque
        '
        Me.udTiempoBloque.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.udTiempoBloque.Location = New System.Drawing.Point(152, 112)
        Me.udTiempoBloque.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.udTiempoBloque.ReadOnly = True
        Me.udTiempoBloque.Size = New System.Drawing.Size(80, 20)
        Me.udTiempoBloque.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 44)
        Me.Label1.Size = New System.Drawing.Size(72, 16)
        Me.Label1.Text = "Direccion IP:"
        '
        'txtIP
        '
        Me.txtIP.Location = New System.Drawing.Point(88, 40)
        Me.txtIP.MaxLength = 15
        Me.txtIP.Size = New System.Drawing.Size(144, 20)
        Me.txtIP.Text = ""
        '
        'txtPuerto
        '
        Me.txtPuerto.Location = New System.Drawing.Point(88, 64)
        Me.txtPuerto.MaxLength = 5
        Me.txtPuerto.Size = New System.Drawing.Size(64, 20)
        Me.txtPuerto.Text = ""
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 68)
        Me.Label2.Size = New System.Drawing.Size(72, 16)
        Me.Label2.Text = "Puerto:"
        '
        'frmMantTCPRaw
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.ClientSize = New System.Drawing.Size(634, 441)
        Me.ControlBox = False
        Me.Controls.Add(Me.txtIP)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtInfo)
        Me.Controls.Add(Me.udTamBloque)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.udTiempoBloque)
        Me.Controls.Add(Me.txtPuerto)
        Me.Controls.Add(Me.Label2)
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
        Me.Text = "Mantenimiento Puerto Serie"

    End Sub

#End Region

End Class
