Partial Public Class frmMantIrDA

#Region " Windows Form Designer generated code "

  'Form overrides dispose to clean up the component list.
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    MyBase.Dispose(disposing)
  End Sub

  Friend WithEvents txtInfo As System.Windows.Forms.TextBox
  Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents udTamBloque As System.Windows.Forms.NumericUpDown
  Friend WithEvents udTiempoBloque As System.Windows.Forms.NumericUpDown
  Friend WithEvents mnuCancel As System.Windows.Forms.MenuItem
  Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.txtInfo = New System.Windows.Forms.TextBox()
    Me.mnuMain = New System.Windows.Forms.MainMenu()
    Me.mnuAceptar = New System.Windows.Forms.MenuItem()
    Me.mnuCancel = New System.Windows.Forms.MenuItem()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.udTamBloque = New System.Windows.Forms.NumericUpDown()
    Me.udTiempoBloque = New System.Windows.Forms.NumericUpDown()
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
    Me.mnuAceptar.Text = ""
    '
    'mnuCancel
    '
    Me.mnuCancel.Text = ""
    '
    'Label1
    '
    Me.Label1.Location = New System.Drawing.Point(8, 44)
    Me.Label1.Size = New System.Drawing.Size(136, 16)
    '
    'Label2
    '
    Me.Label2.Location = New System.Drawing.Point(8, 68)
    Me.Label2.Size = New System.Drawing.Size(136, 16)
    '
    'udTamBloque
    '
    Me.udTamBloque.Increment = New Decimal(New Integer() {10, 0, 0, 0})
    Me.udTamBloque.Location = New System.Drawing.Point(152, 40)
    Me.udTamBloque.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
    Me.udTamBloque.ReadOnly = True
    Me.udTamBloque.Size = New System.Drawing.Size(80, 20)
    '
    'udTiempoBloque
    '
    Me.udTiempoBloque.Increment = New Decimal(New Integer() {100, 0, 0, 0})
    Me.udTiempoBloque.Location = New System.Drawing.Point(152, 64)
    Me.udTiempoBloque.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
    Me.udTiempoBloque.ReadOnly = True
    Me.udTiempoBloque.Size = New System.Drawing.Size(80, 20)
    '
    'frmMantIrDA
    '
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
    Me.ClientSize = New System.Drawing.Size(240, 268)
    Me.ControlBox = False
    Me.Controls.Add(Me.txtInfo)
    Me.Controls.Add(Me.Label1)
    Me.Controls.Add(Me.Label2)
    Me.Controls.Add(Me.udTamBloque)
    Me.Controls.Add(Me.udTiempoBloque)
    Me.MaximizeBox = False
    Me.Menu = Me.mnuMain
    Me.MinimizeBox = False

  End Sub

#End Region

End Class
