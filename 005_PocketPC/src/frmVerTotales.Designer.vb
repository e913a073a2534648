Partial Class frmVerTotales
    Inherits frmBase

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents lblAgente As System.Windows.Forms.Label
    Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem
    Friend WithEvents lblNombre As System.Windows.Forms.Label
    Friend WithEvents lblTotal As System.Windows.Forms.Label
    Friend WithEvents lblClave1 As System.Windows.Forms.Label
    Friend WithEvents lvwDetalles As System.Windows.Forms.ListView
    Friend WithEvents txtBaseImponible As System.Windows.Forms.TextBox
    Friend WithEvents txtImpuestos As System.Windows.Forms.TextBox
    Friend WithEvents txtTotal As System.Windows.Forms.TextBox
    Friend WithEvents txtImpuestoEspeciales As System.Windows.Forms.TextBox
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu

    'Requerido por el Diseñador de Windows Forms
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmVerTotales))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuAceptar = New System.Windows.Forms.MenuItem
        Me.lblAgente = New System.Windows.Forms.Label
        Me.txtBaseImponible = New System.Windows.Forms.TextBox
        Me.lblNombre = New System.Windows.Forms.Label
        Me.lblClave1 = New System.Windows.Forms.Label
        Me.lblTotal = New System.Windows.Forms.Label
        Me.txtImpuestos = New System.Windows.Forms.TextBox
        Me.txtImpuestoEspeciales = New System.Windows.Forms.TextBox
        Me.txtTotal = New System.Windows.Forms.TextBox
        Me.lvwDetalles = New System.Windows.Forms.ListView
        Me.MainMenu1.MenuItems.Add(Me.mnuAceptar)
        '
        'lblAgente
        '
        Me.lblAgente.Bounds = New System.Drawing.Rectangle(2, 18, 125, 20)
        '
        'txtBaseImponible
        '
        Me.txtBaseImponible.ReadOnly = True
        Me.txtBaseImponible.Bounds = New System.Drawing.Rectangle(134, 18, 96, 20)
        '
        'lblNombre
        '
        Me.lblNombre.Bounds = New System.Drawing.Rectangle(2, 46, 125, 20)
        '
        'lblClave1
        '
        Me.lblClave1.Bounds = New System.Drawing.Rectangle(2, 103, 125, 20)
        '
        'lblTotal
        '
        Me.lblTotal.Bounds = New System.Drawing.Rectangle(2, 77, 125, 20)
        '
        'txtImpuestos
        '
        Me.txtImpuestos.ReadOnly = True
        Me.txtImpuestos.Bounds = New System.Drawing.Rectangle(134, 44, 96, 20)
        '
        'txtImpuestoEspeciales
        '
        Me.txtImpuestoEspeciales.ReadOnly = True
        Me.txtImpuestoEspeciales.Bounds = New System.Drawing.Rectangle(134, 99, 96, 20)
        '
        'txtTotal
        '
        Me.txtTotal.ReadOnly = True
        Me.txtTotal.Bounds = New System.Drawing.Rectangle(133, 71, 97, 20)
        '
        'lvwDetalles
        '
        Me.lvwDetalles.Bounds = New System.Drawing.Rectangle(1, 136, 239, 112)
        Me.lvwDetalles.View = System.Windows.Forms.View.Details
        '
        'frmVerTotales
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(224, Byte), CType(192, Byte))
        Me.ClientSize = New System.Drawing.Size(240, 269)
        Me.ControlBox = False
        Me.lblAgente.Parent = Me
        Me.txtBaseImponible.Parent = Me
        Me.lblNombre.Parent = Me
        Me.lblClave1.Parent = Me
        Me.lblTotal.Parent = Me
        Me.txtImpuestos.Parent = Me
        Me.txtImpuestoEspeciales.Parent = Me
        Me.txtTotal.Parent = Me
        Me.lvwDetalles.Parent = Me
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False

    End Sub

End Class
