Partial Public Class frmHistorico
    Inherits frmBase

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCancelar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents lvwCabecera As System.Windows.Forms.ListView
    Friend WithEvents lvwLineas As System.Windows.Forms.ListView
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuAceptar = New System.Windows.Forms.MenuItem
        Me.mnuCancelar = New System.Windows.Forms.MenuItem
        Me.lvwCabecera = New System.Windows.Forms.ListView
        Me.lvwLineas = New System.Windows.Forms.ListView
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
        'lvwCabecera
        '
        Me.lvwCabecera.Bounds = New System.Drawing.Rectangle(2, 8, 236, 256)
        '
        'lvwLineas
        '
        Me.lvwLineas.Bounds = New System.Drawing.Rectangle(2, 8, 236, 256)
        '
        'frmHistorico
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(224, Byte), CType(192, Byte))
        Me.ClientSize = New System.Drawing.Size(634, 464)
        Me.ControlBox = False
        Me.lvwCabecera.Parent = Me
        Me.lvwLineas.Parent = Me
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
        Me.Text = "Historico"

    End Sub

End Class
