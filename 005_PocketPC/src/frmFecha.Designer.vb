Partial Public Class frmFecha
    Inherits PocketPC.frmBase

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents lbaFecha As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents txtFecha As System.Windows.Forms.TextBox

    Friend WithEvents mnuCancelar As System.Windows.Forms.MenuItem
    Friend WithEvents PanelFecha As System.Windows.Forms.Panel
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmFecha))
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuAceptar = New System.Windows.Forms.MenuItem
        Me.mnuCancelar = New System.Windows.Forms.MenuItem
        Me.PanelFecha = New System.Windows.Forms.Panel
        Me.lbaFecha = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Timer1 = New System.Windows.Forms.Timer
        Me.txtFecha = New System.Windows.Forms.TextBox
        Me.mnuMain.MenuItems.Add(Me.mnuAceptar)
        Me.mnuMain.MenuItems.Add(Me.mnuCancelar)
        Me.mnuAceptar.Text = "Aceptar"
        Me.mnuCancelar.Text = "Cancelar"
        Me.PanelFecha.Bounds = New System.Drawing.Rectangle(96, 92, 128, 24)
        Me.lbaFecha.Bounds = New System.Drawing.Rectangle(8, 34, 88, 16)
        Me.lbaFecha.Text = "Fecha Actual:"
        Me.Label1.Bounds = New System.Drawing.Rectangle(8, 94, 80, 20)
        Me.Label1.Text = "Fecha Nueva:"
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 900
        Me.txtFecha.ReadOnly = True
        Me.txtFecha.Bounds = New System.Drawing.Rectangle(96, 32, 128, 20)
        Me.txtFecha.Text = ""
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(240, 269)
        Me.ControlBox = False
        Me.PanelFecha.Parent = Me
        Me.lbaFecha.Parent = Me
        Me.Label1.Parent = Me
        Me.txtFecha.Parent = Me
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
        Me.Text = "Cambio Fecha y Hora"

    End Sub

End Class
