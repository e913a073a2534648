Partial Public Class frmMantSerialPort

#Region " Windows Form Designer generated code "

  'Form overrides dispose to clean up the component list.
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    MyBase.Dispose(disposing)
  End Sub

  Friend WithEvents txtInfo As System.Windows.Forms.TextBox
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents Label3 As System.Windows.Forms.Label
  Friend WithEvents Label4 As System.Windows.Forms.Label
  Friend WithEvents Label5 As System.Windows.Forms.Label
  Friend WithEvents udPuerto As System.Windows.Forms.NumericUpDown
  Friend WithEvents cmbVelocidad As System.Windows.Forms.ComboBox
  Friend WithEvents cmbParidad As System.Windows.Forms.ComboBox
  Friend WithEvents cmbBitsDatos As System.Windows.Forms.ComboBox
  Friend WithEvents cmbBitsStop As System.Windows.Forms.ComboBox
  Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
  Friend WithEvents Label6 As System.Windows.Forms.Label
  Friend WithEvents Label7 As System.Windows.Forms.Label
  Friend WithEvents udTamBloque As System.Windows.Forms.NumericUpDown
  Friend WithEvents udTiempoBloque As System.Windows.Forms.NumericUpDown
  Friend WithEvents mnuCancel As System.Windows.Forms.MenuItem
  Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem
  Friend WithEvents cmbDispositivo As System.Windows.Forms.ComboBox
  Friend WithEvents picBuscarComm As System.Windows.Forms.PictureBox
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.txtInfo = New System.Windows.Forms.TextBox()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.Label3 = New System.Windows.Forms.Label()
    Me.Label4 = New System.Windows.Forms.Label()
    Me.Label5 = New System.Windows.Forms.Label()
    Me.udPuerto = New System.Windows.Forms.NumericUpDown()
    Me.cmbVelocidad = New System.Windows.Forms.ComboBox()
    Me.cmbParidad = New System.Windows.Forms.ComboBox()
    Me.cmbBitsDatos = New System.Windows.Forms.ComboBox()
    Me.cmbBitsStop = New System.Windows.Forms.ComboBox()
    Me.mnuMain = New System.Windows.Forms.MainMenu()
    Me.mnuAceptar = New System.Windows.Forms.MenuItem()
    Me.mnuCancel = New System.Windows.Forms.MenuItem()
    Me.udTamBloque = New System.Windows.Forms.NumericUpDown()
    Me.Label6 = New System.Windows.Forms.Label()
    Me.Label7 = New System.Windows.Forms.Label()
    Me.udTiempoBloque = New System.Windows.Forms.NumericUpDown()
    Me.cmbDispositivo = New System.Windows.Forms.ComboBox()
    Me.picBuscarComm = New System.Windows.Forms.PictureBox()
    '
    'txtInfo
    '
    Me.txtInfo.Location = New System.Drawing.Point(8, 8)
    Me.txtInfo.ReadOnly = True
    Me.txtInfo.Size = New System.Drawing.Size(224, 20)
    Me.txtInfo.Text = ""
    '
    'Label1
    '
    Me.Label1.Location = New System.Drawing.Point(8, 64)
    Me.Label1.Size = New System.Drawing.Size(80, 16)
    '
    'Label2
    '
    Me.Label2.Location = New System.Drawing.Point(8, 88)
    Me.Label2.Size = New System.Drawing.Size(80, 16)
    '
    'Label3
    '
    Me.Label3.Location = New System.Drawing.Point(8, 112)
    Me.Label3.Size = New System.Drawing.Size(80, 16)
    '
    'Label4
    '
    Me.Label4.Location = New System.Drawing.Point(8, 136)
    Me.Label4.Size = New System.Drawing.Size(80, 16)
    '
    'Label5
    '
    Me.Label5.Location = New System.Drawing.Point(8, 40)
    Me.Label5.Size = New System.Drawing.Size(80, 16)
    '
    'udPuerto
    '
    Me.udPuerto.Location = New System.Drawing.Point(152, 36)
    Me.udPuerto.Maximum = New Decimal(New Integer() {9, 0, 0, 0})
    Me.udPuerto.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
    Me.udPuerto.ReadOnly = True
    Me.udPuerto.Size = New System.Drawing.Size(48, 20)
    Me.udPuerto.Value = New Decimal(New Integer() {1, 0, 0, 0})
    '
    'cmbVelocidad
    '
    Me.cmbVelocidad.Location = New System.Drawing.Point(88, 59)
    Me.cmbVelocidad.Size = New System.Drawing.Size(136, 21)
    '
    'cmbParidad
    '
    Me.cmbParidad.Location = New System.Drawing.Point(88, 83)
    Me.cmbParidad.Size = New System.Drawing.Size(136, 21)
    '
    'cmbBitsDatos
    '
    Me.cmbBitsDatos.Location = New System.Drawing.Point(88, 107)
    Me.cmbBitsDatos.Size = New System.Drawing.Size(136, 21)
    '
    'cmbBitsStop
    '
    Me.cmbBitsStop.Location = New System.Drawing.Point(88, 131)
    Me.cmbBitsStop.Size = New System.Drawing.Size(136, 21)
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
    'udTamBloque
    '
    Me.udTamBloque.Increment = New Decimal(New Integer() {10, 0, 0, 0})
    Me.udTamBloque.Location = New System.Drawing.Point(144, 156)
    Me.udTamBloque.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
    Me.udTamBloque.ReadOnly = True
    Me.udTamBloque.Size = New System.Drawing.Size(80, 20)
    '
    'Label6
    '
    Me.Label6.Location = New System.Drawing.Point(8, 160)
    Me.Label6.Size = New System.Drawing.Size(128, 16)
    '
    'Label7
    '
    Me.Label7.Location = New System.Drawing.Point(8, 184)
    Me.Label7.Size = New System.Drawing.Size(128, 16)
    '
    'udTiempoBloque
    '
    Me.udTiempoBloque.Increment = New Decimal(New Integer() {100, 0, 0, 0})
    Me.udTiempoBloque.Location = New System.Drawing.Point(144, 180)
    Me.udTiempoBloque.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
    Me.udTiempoBloque.ReadOnly = True
    Me.udTiempoBloque.Size = New System.Drawing.Size(80, 20)
    Me.udTiempoBloque.Value = New Decimal(New Integer() {1, 0, 0, 0})
    '
    'cmbDispositivo
    '
    Me.cmbDispositivo.Location = New System.Drawing.Point(88, 36)
    Me.cmbDispositivo.Size = New System.Drawing.Size(64, 21)
    '
    'picBuscarComm
    '
    Me.picBuscarComm.Location = New System.Drawing.Point(208, 36)
    Me.picBuscarComm.Size = New System.Drawing.Size(20, 20)
    '
    'frmMantSerialPort
    '
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
    Me.ClientSize = New System.Drawing.Size(634, 510)
    Me.ControlBox = False
    Me.Controls.Add(Me.picBuscarComm)
    Me.Controls.Add(Me.txtInfo)
    Me.Controls.Add(Me.Label1)
    Me.Controls.Add(Me.Label2)
    Me.Controls.Add(Me.Label3)
    Me.Controls.Add(Me.Label4)
    Me.Controls.Add(Me.Label5)
    Me.Controls.Add(Me.udPuerto)
    Me.Controls.Add(Me.cmbVelocidad)
    Me.Controls.Add(Me.cmbParidad)
    Me.Controls.Add(Me.cmbBitsDatos)
    Me.Controls.Add(Me.cmbBitsStop)
    Me.Controls.Add(Me.udTamBloque)
    Me.Controls.Add(Me.Label6)
    Me.Controls.Add(Me.Label7)
    Me.Controls.Add(Me.udTiempoBloque)
    Me.Controls.Add(Me.cmbDispositivo)
    Me.MaximizeBox = False
    Me.Menu = Me.mnuMain
    Me.MinimizeBox = False

  End Sub

#End Region

End Class
