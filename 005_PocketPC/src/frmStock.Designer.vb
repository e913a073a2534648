Partial Class frmStock
    Inherits frmBase

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuCancelar As System.Windows.Forms.MenuItem
    Friend WithEvents lvwStock As System.Windows.Forms.ListView

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuCancelar = New System.Windows.Forms.MenuItem
        Me.lvwStock = New System.Windows.Forms.ListView
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuCancelar)
        '
        'mnuCancelar
        '
        Me.mnuCancelar.Text = "Salir"
        '
        'lvwStock
        '
        Me.lvwStock.Size = New System.Drawing.Size(240, 268)
        '
        'frmStock
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(224, Byte), CType(192, Byte))
        Me.ControlBox = False
        Me.lvwStock.Parent = Me
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
        Me.Text = "Stock"

    End Sub
End Class
