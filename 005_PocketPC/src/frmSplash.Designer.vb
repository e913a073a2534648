Partial Class frmSplash
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Friend WithEvents prgSplash As System.Windows.Forms.ProgressBar

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.prgSplash = New System.Windows.Forms.ProgressBar
        '
        'prgSplash
        '
        Me.prgSplash.Bounds = New System.Drawing.Rectangle(104, 232, 120, 16)
        '
        'frmSplash
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.ClientSize = New System.Drawing.Size(240, 295)
        Me.ControlBox = False
        Me.prgSplash.Parent = Me
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "Intersoft"

    End Sub

End Class
