Partial Class frmSelImpresora
    Inherits frmBase

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    Friend WithEvents mnuConfigurar As System.Windows.Forms.MenuItem
    Friend WithEvents lvwImpresora As System.Windows.Forms.ListView
    Friend WithEvents mnuCancelar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lvwImpresora = New System.Windows.Forms.ListView
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuConfigurar = New System.Windows.Forms.MenuItem
        Me.mnuAceptar = New System.Windows.Forms.MenuItem
        Me.mnuCancelar = New System.Windows.Forms.MenuItem
        '
        'lvwImpresora
        '
        Me.lvwImpresora.Bounds = New System.Drawing.Rectangle(8, 8, 224, 256)
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuConfigurar)
        Me.mnuMain.MenuItems.Add(Me.mnuAceptar)
        Me.mnuMain.MenuItems.Add(Me.mnuCancelar)
        '
        'mnuConfigurar
        '
        Me.mnuConfigurar.Text = "Configurar"
        '
        'mnuAceptar
        '
        Me.mnuAceptar.Text = "Aceptar"
        '
        'mnuCancelar
        '
        Me.mnuCancelar.Text = "Cancelar"
        '
        'frmSelImpresora
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.ControlBox = False
        Me.lvwImpresora.Parent = Me
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
        Me.Text = "Lista Impresoras"

    End Sub

End Class
