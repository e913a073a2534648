Partial Public Class frmContadores
    Inherits frmBase

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents lblCodigo As System.Windows.Forms.Label
    Friend WithEvents lblContador As System.Windows.Forms.Label
    Friend WithEvents lblSerie As System.Windows.Forms.Label
    Friend WithEvents txtContador As System.Windows.Forms.TextBox
    Friend WithEvents txtSerie As System.Windows.Forms.TextBox
    Friend WithEvents lstTipoContador As System.Windows.Forms.ListBox
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSalir As System.Windows.Forms.MenuItem

    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmContadores))
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuAceptar = New System.Windows.Forms.MenuItem
        Me.mnuSalir = New System.Windows.Forms.MenuItem
        Me.lblCodigo = New System.Windows.Forms.Label
        Me.lblContador = New System.Windows.Forms.Label
        Me.lblSerie = New System.Windows.Forms.Label
        Me.txtContador = New System.Windows.Forms.TextBox
        Me.txtSerie = New System.Windows.Forms.TextBox
        Me.lstTipoContador = New System.Windows.Forms.ListBox
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuAceptar)
        Me.mnuMain.MenuItems.Add(Me.mnuSalir)
        '
        'lblCodigo
        '
        Me.lblCodigo.Bounds = New System.Drawing.Rectangle(4, 48, 72, 20)
        '
        'lblContador
        '
        Me.lblContador.Bounds = New System.Drawing.Rectangle(4, 123, 58, 20)
        '
        'lblSerie
        '
        Me.lblSerie.Bounds = New System.Drawing.Rectangle(4, 149, 53, 16)
        '
        'txtContador
        '
        Me.txtContador.MaxLength = 6
        Me.txtContador.Bounds = New System.Drawing.Rectangle(77, 121, 88, 20)
        '
        'txtSerie
        '
        Me.txtSerie.MaxLength = 3
        Me.txtSerie.Bounds = New System.Drawing.Rectangle(77, 148, 40, 20)
        '
        'lstTipoContador
        '
        Me.lstTipoContador.Bounds = New System.Drawing.Rectangle(77, 8, 155, 106)
        '
        'frmContadores
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(224, Byte), CType(192, Byte))
        Me.ClientSize = New System.Drawing.Size(240, 269)
        Me.ControlBox = False
        Me.lblCodigo.Parent = Me
        Me.lblContador.Parent = Me
        Me.lblSerie.Parent = Me
        Me.txtContador.Parent = Me
        Me.txtSerie.Parent = Me
        Me.lstTipoContador.Parent = Me
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False

    End Sub

End Class
