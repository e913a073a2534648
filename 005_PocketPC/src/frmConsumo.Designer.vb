Partial Class frmConsumo
    Inherits frmBase

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuCancelar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem
    Friend WithEvents lvwConsumo As System.Windows.Forms.ListView
    Friend WithEvents txtInfo As System.Windows.Forms.TextBox
    Friend WithEvents cmbGrupos As System.Windows.Forms.ComboBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuAceptar = New System.Windows.Forms.MenuItem
        Me.mnuCancelar = New System.Windows.Forms.MenuItem
        Me.txtInfo = New System.Windows.Forms.TextBox
        Me.lvwConsumo = New System.Windows.Forms.ListView
        Me.cmbGrupos = New System.Windows.Forms.ComboBox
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
        'cmbGrupos
        '
        Me.cmbGrupos.Bounds = New System.Drawing.Rectangle(8, 8, 224, 21)
        '
        'txtInfo
        '
        Me.txtInfo.Multiline = True
        Me.txtInfo.ReadOnly = True
        Me.txtInfo.Bounds = New System.Drawing.Rectangle(0, 224, 240, 45)
        '
        'lvwConsumo
        '
        Me.lvwConsumo.Bounds = New System.Drawing.Rectangle(0, 40, 240, 224)
        '
        'frmConsumo
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.ControlBox = False
        Me.txtInfo.Parent = Me
        Me.lvwConsumo.Parent = Me
        Me.cmbGrupos.Parent = Me
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
        Me.Text = "Consumos"

    End Sub

End Class
