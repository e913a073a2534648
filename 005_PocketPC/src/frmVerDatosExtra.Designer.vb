Partial Class frmVerDatosExtra
    Inherits PocketPC.frmBase

    Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lstDatos As System.Windows.Forms.ListBox

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuAceptar = New System.Windows.Forms.MenuItem
        Me.Label1 = New System.Windows.Forms.Label
        Me.lstDatos = New System.Windows.Forms.ListBox
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuAceptar)
        '
        'mnuAceptar
        '
        '
        'Label1
        '
        Me.Label1.Bounds = New System.Drawing.Rectangle(7, 6, 227, 48)
        '
        'lstDatos
        '
        Me.lstDatos.Bounds = New System.Drawing.Rectangle(5, 56, 230, 210)
        '
        'frmVerDatosExtra
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(143, Byte), CType(163, Byte), CType(178, Byte))
        Me.ClientSize = New System.Drawing.Size(240, 352)
        Me.ControlBox = False
        Me.lstDatos.Parent = Me
        Me.Label1.Parent = Me
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Menu = Me.mnuMain

    End Sub
End Class
