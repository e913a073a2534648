Imports PocketPC.Intersoft.Forms

Partial Public Class frmAbout
    Inherits frmBase

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents picLogo As System.Windows.Forms.PictureBox
    Friend WithEvents lvwInfo As System.Windows.Forms.ListView
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents mnuSalir As System.Windows.Forms.MenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmAbout))
        Me.picLogo = New System.Windows.Forms.PictureBox
        Me.lvwInfo = New System.Windows.Forms.ListView
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuSalir = New System.Windows.Forms.MenuItem
        '
        'picLogo
        '
        Me.picLogo.Size = New System.Drawing.Size(240, 84)
        '
        'lvwInfo
        '
        Me.lvwInfo.Location = New System.Drawing.Point(0, 84)
        Me.lvwInfo.Size = New System.Drawing.Size(240, 186)
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.mnuSalir)
        '
        'mnuSalir
        '
        '
        'frmAbout
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.BackColor = System.Drawing.Color.FromArgb(CType(143, Byte), CType(163, Byte), CType(178, Byte))
        Me.ClientSize = New System.Drawing.Size(240, 343)
        Me.Controls.Add(Me.picLogo)
        Me.Controls.Add(Me.lvwInfo)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False

    End Sub

End Class
