Partial Class frmVerRecibos

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Puede modificarse utilizando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.
    Friend WithEvents mnuCancelar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents lvwRecibo As System.Windows.Forms.ListView
    Friend WithEvents mnuImprimir As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuCancelar = New System.Windows.Forms.MenuItem
        Me.mnuImprimir = New System.Windows.Forms.MenuItem
        Me.lvwRecibo = New System.Windows.Forms.ListView
        Me.mnuMain.MenuItems.Add(Me.mnuCancelar)
        Me.mnuMain.MenuItems.Add(Me.mnuImprimir)
        Me.lvwRecibo.Size = New System.Drawing.Size(240, 266)
        Me.lvwRecibo.Top = 2
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(224, Byte), CType(192, Byte))
        Me.ControlBox = False
        Me.lvwRecibo.Parent = Me
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False

    End Sub

End Class
