Partial Class frmVerNotasCarga
    Inherits frmBase

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)

    End Sub

    Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCancelar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents lvwCabecera As System.Windows.Forms.ListView
    Friend WithEvents lvwLineas As System.Windows.Forms.ListView
    Friend WithEvents mnuImprimir As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPedidoACarga As System.Windows.Forms.MenuItem
    Friend WithEvents mnuVarios As System.Windows.Forms.MenuItem
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuAceptar = New System.Windows.Forms.MenuItem
        Me.mnuCancelar = New System.Windows.Forms.MenuItem
        Me.mnuImprimir = New System.Windows.Forms.MenuItem
        Me.mnuVarios = New System.Windows.Forms.MenuItem
        Me.mnuPedidoACarga = New System.Windows.Forms.MenuItem
        Me.lvwCabecera = New System.Windows.Forms.ListView
        Me.lvwLineas = New System.Windows.Forms.ListView
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuVarios)
        Me.mnuMain.MenuItems.Add(Me.mnuAceptar)
        Me.mnuMain.MenuItems.Add(Me.mnuCancelar)
        Me.mnuMain.MenuItems.Add(Me.mnuImprimir)
        '
        'mnuVarios
        '
        Me.mnuVarios.MenuItems.Add(Me.mnuPedidoACarga)
        '
        'lvwCabecera
        '
        Me.lvwCabecera.Size = New System.Drawing.Size(240, 268)
        '
        'lvwLineas
        '
        Me.lvwLineas.Size = New System.Drawing.Size(240, 268)
        '
        'frmVerNotasCarga
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(224, Byte), CType(192, Byte))
        Me.ControlBox = False
        Me.lvwCabecera.Parent = Me
        Me.lvwLineas.Parent = Me
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False

    End Sub

#End Region

End Class
