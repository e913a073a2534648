Partial Public Class frmConfigEmpresa
    Inherits PocketPC.frmBase

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCancelar As System.Windows.Forms.MenuItem
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents chkStockUnid1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkStockUnid2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkStockUnid3 As System.Windows.Forms.CheckBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents chkVerNombre3 As System.Windows.Forms.CheckBox
    Friend WithEvents chkVerNombre1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkVerSiempreGrid As System.Windows.Forms.CheckBox
    Friend WithEvents chkTallaColores As System.Windows.Forms.CheckBox
    Friend WithEvents chkVerNombre2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkMostrarOtrosDatosArti As System.Windows.Forms.CheckBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tb1 As System.Windows.Forms.TabPage
    Friend WithEvents tb2 As System.Windows.Forms.TabPage
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents chkStockVaciar As System.Windows.Forms.CheckBox
    Friend WithEvents chkStockMantenerMalos As System.Windows.Forms.CheckBox
    Friend WithEvents chkStockVaciarMalos As System.Windows.Forms.CheckBox
    Friend WithEvents chkStockMantener As System.Windows.Forms.CheckBox
    Friend WithEvents chkStockInventario As System.Windows.Forms.CheckBox
    Friend WithEvents lblPorDefecto As System.Windows.Forms.Label
    Friend WithEvents nudStockDefault As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkStockNoActualizar As System.Windows.Forms.CheckBox
    Friend WithEvents lblNumBorrados As System.Windows.Forms.Label
    Friend WithEvents numBorrados As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkTrazabilidadXLinea As System.Windows.Forms.CheckBox
    Friend WithEvents cbTrazabilidad As System.Windows.Forms.ComboBox

    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmConfigEmpresa))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuAceptar = New System.Windows.Forms.MenuItem
        Me.mnuCancelar = New System.Windows.Forms.MenuItem
        Me.chkStockUnid1 = New System.Windows.Forms.CheckBox
        Me.chkStockUnid2 = New System.Windows.Forms.CheckBox
        Me.chkStockUnid3 = New System.Windows.Forms.CheckBox
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.chkVerNombre3 = New System.Windows.Forms.CheckBox
        Me.chkVerNombre1 = New System.Windows.Forms.CheckBox
        Me.chkVerSiempreGrid = New System.Windows.Forms.CheckBox
        Me.chkTallaColores = New System.Windows.Forms.CheckBox
        Me.chkVerNombre2 = New System.Windows.Forms.CheckBox
        Me.chkMostrarOtrosDatosArti = New System.Windows.Forms.CheckBox
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.tb1 = New System.Windows.Forms.TabPage
        Me.cbTrazabilidad = New System.Windows.Forms.ComboBox
        Me.chkTrazabilidadXLinea = New System.Windows.Forms.CheckBox
        Me.lblNumBorrados = New System.Windows.Forms.Label
        Me.numBorrados = New System.Windows.Forms.NumericUpDown
        Me.tb2 = New System.Windows.Forms.TabPage
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.chkStockNoActualizar = New System.Windows.Forms.CheckBox
        Me.lblPorDefecto = New System.Windows.Forms.Label
        Me.chkStockVaciar = New System.Windows.Forms.CheckBox
        Me.chkStockMantenerMalos = New System.Windows.Forms.CheckBox
        Me.chkStockVaciarMalos = New System.Windows.Forms.CheckBox
        Me.chkStockMantener = New System.Windows.Forms.CheckBox
        Me.chkStockInventario = New System.Windows.Forms.CheckBox
        Me.nudStockDefault = New System.Windows.Forms.NumericUpDown
        Me.MainMenu1.MenuItems.Add(Me.mnuAceptar)
        Me.MainMenu1.MenuItems.Add(Me.mnuCancelar)
        '
        'mnuAceptar
        '
        Me.mnuAceptar.Text = ""
        '
        'mnuCancelar
        '
        Me.mnuCancelar.Text = ""
        '
        'chkStockUnid1
        '
        Me.chkStockUnid1.Location = New System.Drawing.Point(7, 8)
        Me.chkStockUnid1.Size = New System.Drawing.Size(100, 12)
        '
        'chkStockUnid2
        '
        Me.chkStockUnid2.Location = New System.Drawing.Point(123, 8)
        Me.chkStockUnid2.Size = New System.Drawing.Size(100, 12)
        '
        'chkStockUnid3
        '
        Me.chkStockUnid3.Location = New System.Drawing.Point(7, 24)
        Me.chkStockUnid3.Size = New System.Drawing.Size(100, 12)
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.chkStockUnid1)
        Me.Panel2.Controls.Add(Me.chkStockUnid2)
        Me.Panel2.Controls.Add(Me.chkStockUnid3)
        Me.Panel2.Location = New System.Drawing.Point(0, 8)
        Me.Panel2.Size = New System.Drawing.Size(232, 40)
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.chkVerNombre3)
        Me.Panel3.Controls.Add(Me.chkVerNombre1)
        Me.Panel3.Controls.Add(Me.chkVerSiempreGrid)
        Me.Panel3.Controls.Add(Me.chkTallaColores)
        Me.Panel3.Controls.Add(Me.chkVerNombre2)
        Me.Panel3.Location = New System.Drawing.Point(0, 56)
        Me.Panel3.Size = New System.Drawing.Size(232, 64)
        '
        'chkVerNombre3
        '
        Me.chkVerNombre3.Location = New System.Drawing.Point(5, 39)
        Me.chkVerNombre3.Size = New System.Drawing.Size(100, 12)
        '
        'chkVerNombre1
        '
        Me.chkVerNombre1.Location = New System.Drawing.Point(5, 24)
        Me.chkVerNombre1.Size = New System.Drawing.Size(100, 12)
        '
        'chkVerSiempreGrid
        '
        Me.chkVerSiempreGrid.Location = New System.Drawing.Point(114, 8)
        Me.chkVerSiempreGrid.Size = New System.Drawing.Size(112, 12)
        '
        'chkTallaColores
        '
        Me.chkTallaColores.Location = New System.Drawing.Point(5, 8)
        Me.chkTallaColores.Size = New System.Drawing.Size(96, 12)
        '
        'chkVerNombre2
        '
        Me.chkVerNombre2.Location = New System.Drawing.Point(114, 24)
        Me.chkVerNombre2.Size = New System.Drawing.Size(112, 12)
        '
        'chkMostrarOtrosDatosArti
        '
        Me.chkMostrarOtrosDatosArti.Location = New System.Drawing.Point(8, 125)
        Me.chkMostrarOtrosDatosArti.Size = New System.Drawing.Size(216, 16)
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tb1)
        Me.TabControl1.Controls.Add(Me.tb2)
        Me.TabControl1.Location = New System.Drawing.Point(0, 8)
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(240, 256)
        '
        'tb1
        '
        Me.tb1.Controls.Add(Me.cbTrazabilidad)
        Me.tb1.Controls.Add(Me.chkTrazabilidadXLinea)
        Me.tb1.Controls.Add(Me.lblNumBorrados)
        Me.tb1.Controls.Add(Me.numBorrados)
        Me.tb1.Controls.Add(Me.Panel2)
        Me.tb1.Controls.Add(Me.Panel3)
        Me.tb1.Controls.Add(Me.chkMostrarOtrosDatosArti)
        Me.tb1.Location = New System.Drawing.Point(4, 22)
        Me.tb1.Size = New System.Drawing.Size(232, 230)
        Me.tb1.Text = "1"
        '
        'cbTrazabilidad
        '
        Me.cbTrazabilidad.Items.Add("Sin Trazabilidad")
        Me.cbTrazabilidad.Items.Add("Trazabilidad en Notas")
        Me.cbTrazabilidad.Items.Add("Trazabilidad Notas/Pedido")
        Me.cbTrazabilidad.Location = New System.Drawing.Point(8, 168)
        Me.cbTrazabilidad.Size = New System.Drawing.Size(200, 21)
        '
        'chkTrazabilidadXLinea
        '
        Me.chkTrazabilidadXLinea.Location = New System.Drawing.Point(8, 200)
        Me.chkTrazabilidadXLinea.Size = New System.Drawing.Size(200, 16)
        Me.chkTrazabilidadXLinea.Text = "Preguntar el lote  en cada linea"
        '
        'lblNumBorrados
        '
        Me.lblNumBorrados.Location = New System.Drawing.Point(8, 152)
        Me.lblNumBorrados.Size = New System.Drawing.Size(168, 16)
        '
        'numBorrados
        '
        Me.numBorrados.Location = New System.Drawing.Point(176, 144)
        Me.numBorrados.Maximum = New Decimal(New Integer() {50, 0, 0, 0})
        Me.numBorrados.Size = New System.Drawing.Size(48, 20)
        Me.numBorrados.Value = New Decimal(New Integer() {7, 0, 0, 0})
        '
        'tb2
        '
        Me.tb2.Controls.Add(Me.Panel1)
        Me.tb2.Location = New System.Drawing.Point(4, 22)
        Me.tb2.Size = New System.Drawing.Size(232, 230)
        Me.tb2.Text = "2"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.chkStockNoActualizar)
        Me.Panel1.Controls.Add(Me.lblPorDefecto)
        Me.Panel1.Controls.Add(Me.chkStockVaciar)
        Me.Panel1.Controls.Add(Me.chkStockMantenerMalos)
        Me.Panel1.Controls.Add(Me.chkStockVaciarMalos)
        Me.Panel1.Controls.Add(Me.chkStockMantener)
        Me.Panel1.Controls.Add(Me.chkStockInventario)
        Me.Panel1.Controls.Add(Me.nudStockDefault)
        Me.Panel1.Location = New System.Drawing.Point(0, 16)
        Me.Panel1.Size = New System.Drawing.Size(232, 160)
        '
        'chkStockNoActualizar
        '
        Me.chkStockNoActualizar.Location = New System.Drawing.Point(15, 103)
        Me.chkStockNoActualizar.Size = New System.Drawing.Size(202, 14)
        '
        'lblPorDefecto
        '
        Me.lblPorDefecto.Location = New System.Drawing.Point(48, 136)
        Me.lblPorDefecto.Size = New System.Drawing.Size(88, 16)
        '
        'chkStockVaciar
        '
        Me.chkStockVaciar.Location = New System.Drawing.Point(16, 46)
        Me.chkStockVaciar.Size = New System.Drawing.Size(202, 14)
        '
        'chkStockMantenerMalos
        '
        Me.chkStockMantenerMalos.Location = New System.Drawing.Point(16, 27)
        Me.chkStockMantenerMalos.Size = New System.Drawing.Size(202, 14)
        '
        'chkStockVaciarMalos
        '
        Me.chkStockVaciarMalos.Location = New System.Drawing.Point(16, 65)
        Me.chkStockVaciarMalos.Size = New System.Drawing.Size(202, 14)
        '
        'chkStockMantener
        '
        Me.chkStockMantener.Location = New System.Drawing.Point(16, 8)
        Me.chkStockMantener.Size = New System.Drawing.Size(202, 14)
        '
        'chkStockInventario
        '
        Me.chkStockInventario.Location = New System.Drawing.Point(16, 84)
        Me.chkStockInventario.Size = New System.Drawing.Size(202, 14)
        '
        'nudStockDefault
        '
        Me.nudStockDefault.Location = New System.Drawing.Point(136, 136)
        Me.nudStockDefault.Maximum = New Decimal(New Integer() {6, 0, 0, 0})
        Me.nudStockDefault.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudStockDefault.Size = New System.Drawing.Size(48, 20)
        Me.nudStockDefault.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'frmConfigEmpresa
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(143, Byte), Integer), CType(CType(163, Byte), Integer), CType(CType(178, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(240, 522)
        Me.ControlBox = False
        Me.Controls.Add(Me.TabControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False

    End Sub

End Class
