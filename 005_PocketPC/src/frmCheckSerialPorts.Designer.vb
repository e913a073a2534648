Partial Public Class frmCheckSerialPorts

#Region " Windows Form Designer generated code "

  'Form overrides dispose to clean up the component list.
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    MyBase.Dispose(disposing)
  End Sub

  Friend WithEvents lvwPuertos As System.Windows.Forms.ListView
  Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
  Friend WithEvents mnuCancel As System.Windows.Forms.MenuItem
  Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.lvwPuertos = New System.Windows.Forms.ListView()
    Me.mnuMain = New System.Windows.Forms.MainMenu()
    Me.mnuAceptar = New System.Windows.Forms.MenuItem()
    Me.mnuCancel = New System.Windows.Forms.MenuItem()
    '
    'lvwPuertos
    '
    Me.lvwPuertos.Location = New System.Drawing.Point(8, 8)
    Me.lvwPuertos.Size = New System.Drawing.Size(224, 256)
    '
    'mnuMain
    '
    Me.mnuMain.MenuItems.Add(Me.mnuAceptar)
    Me.mnuMain.MenuItems.Add(Me.mnuCancel)
    '
    'mnuAceptar
    '
    Me.mnuAceptar.Text = ""
    '
    'mnuCancel
    '
    Me.mnuCancel.Text = ""
    '
    'frmCheckSerialPorts
    '
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
    Me.ClientSize = New System.Drawing.Size(240, 268)
    Me.ControlBox = False
    Me.Controls.Add(Me.lvwPuertos)
    Me.MaximizeBox = False
    Me.Menu = Me.mnuMain
    Me.MinimizeBox = False

  End Sub

#End Region

End Class
