Partial Class frmVerNotas
    Inherits frmBase

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCancelar As System.Windows.Forms.MenuItem
    Friend WithEvents lvwCabecera As System.Windows.Forms.ListView
    Friend WithEvents lvwLineas As System.Windows.Forms.ListView
    Friend WithEvents mnuImprimir As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSeleccionar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSelTodas As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSelNinguna As System.Windows.Forms.MenuItem
    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Puede modificarse utilizando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuAceptar = New System.Windows.Forms.MenuItem
        Me.mnuCancelar = New System.Windows.Forms.MenuItem
        Me.mnuImprimir = New System.Windows.Forms.MenuItem
        Me.mnuSeleccionar = New System.Windows.Forms.MenuItem
        Me.mnuSelTodas = New System.Windows.Forms.MenuItem
        Me.mnuSelNinguna = New System.Windows.Forms.MenuItem
        Me.lvwCabecera = New System.Windows.Forms.ListView
        Me.lvwLineas = New System.Windows.Forms.ListView
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuAceptar)
        Me.mnuMain.MenuItems.Add(Me.mnuCancelar)
        Me.mnuMain.MenuItems.Add(Me.mnuImprimir)
        Me.mnuMain.MenuItems.Add(Me.mnuSeleccionar)
        '
        'mnuSeleccionar
        '
        Me.mnuSeleccionar.MenuItems.Add(Me.mnuSelTodas)
        Me.mnuSeleccionar.MenuItems.Add(Me.mnuSelNinguna)
        '
        'lvwCabecera
        '
        Me.lvwCabecera.Size = New System.Drawing.Size(240, 268)
        '
        'lvwLineas
        '
        Me.lvwLineas.Size = New System.Drawing.Size(240, 268)
        '
        'frmVerNotas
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

End Class
