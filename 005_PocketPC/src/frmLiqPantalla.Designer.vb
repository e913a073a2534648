Partial Public Class frmLiqPantalla
    Inherits PocketPC.frmBase

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem
    Friend WithEvents lvwDetalles As System.Windows.Forms.ListView
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents lvwTotales As System.Windows.Forms.ListView
    Friend WithEvents dpHasta As System.Windows.Forms.Panel
    Friend WithEvents dpDesde As System.Windows.Forms.Panel
    Friend WithEvents btnCalcular As System.Windows.Forms.Button
    Friend WithEvents mnuImprimir As System.Windows.Forms.MenuItem
    Friend WithEvents mnuImprDetallada As System.Windows.Forms.MenuItem
    Friend WithEvents mnuImprResumen As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmLiqPantalla))
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuAceptar = New System.Windows.Forms.MenuItem
        Me.mnuImprimir = New System.Windows.Forms.MenuItem
        Me.mnuImprResumen = New System.Windows.Forms.MenuItem
        Me.mnuImprDetallada = New System.Windows.Forms.MenuItem
        Me.lvwDetalles = New System.Windows.Forms.ListView
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.lvwTotales = New System.Windows.Forms.ListView
        Me.dpHasta = New System.Windows.Forms.Panel
        Me.dpDesde = New System.Windows.Forms.Panel
        Me.btnCalcular = New System.Windows.Forms.Button
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuAceptar)
        Me.mnuMain.MenuItems.Add(Me.mnuImprimir)
        '
        'mnuAceptar
        '
        Me.mnuAceptar.Text = "Aceptar"
        '
        'mnuImprimir
        '
        Me.mnuImprimir.MenuItems.Add(Me.mnuImprResumen)
        Me.mnuImprimir.MenuItems.Add(Me.mnuImprDetallada)
        Me.mnuImprimir.Text = "Imprimir"
        '
        'mnuImprResumen
        '
        Me.mnuImprResumen.Text = "Resumen"
        '
        'mnuImprDetallada
        '
        Me.mnuImprDetallada.Text = "Detallada"
        '
        'lvwDetalles
        '
        Me.lvwDetalles.Bounds = New System.Drawing.Rectangle(1, 129, 239, 135)
        Me.lvwDetalles.View = System.Windows.Forms.View.Details
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Bounds = New System.Drawing.Rectangle(8, 168, 224, 8)
        Me.ProgressBar1.Visible = False
        '
        'lvwTotales
        '
        Me.lvwTotales.Bounds = New System.Drawing.Rectangle(32, 34, 176, 88)
        Me.lvwTotales.View = System.Windows.Forms.View.Details
        '
        'dpHasta
        '
        Me.dpHasta.Bounds = New System.Drawing.Rectangle(89, 4, 70, 24)
        '
        'dpDesde
        '
        Me.dpDesde.Bounds = New System.Drawing.Rectangle(7, 4, 70, 24)
        '
        'btnCalcular
        '
        Me.btnCalcular.Bounds = New System.Drawing.Rectangle(172, 4, 62, 24)
        Me.btnCalcular.Text = "Calcular"
        '
        'frmLiqPantalla
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(224, Byte), CType(192, Byte))
        Me.ClientSize = New System.Drawing.Size(240, 269)
        Me.ControlBox = False
        Me.Controls.Add(Me.lvwDetalles)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.lvwTotales)
        Me.Controls.Add(Me.dpHasta)
        Me.Controls.Add(Me.dpDesde)
        Me.Controls.Add(Me.btnCalcular)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
        Me.Text = "Liquidacion"

    End Sub

End Class
