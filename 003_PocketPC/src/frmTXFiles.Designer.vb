Partial Class frmTXFiles
    Inherits frmBase

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents prgBar As System.Windows.Forms.ProgressBar
    Friend WithEvents lvwFiles As System.Windows.Forms.ListView
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    'Required by the Windows Form Designer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Friend WithEvents imgTX As System.Windows.Forms.ImageList
    Friend WithEvents prgTotal As System.Windows.Forms.ProgressBar
    Friend WithEvents cmdCancelar As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmTXFiles))
        Me.lvwFiles = New System.Windows.Forms.ListView
        Me.prgBar = New System.Windows.Forms.ProgressBar
        Me.lblInfo = New System.Windows.Forms.Label
        Me.imgTX = New System.Windows.Forms.ImageList
        Me.prgTotal = New System.Windows.Forms.ProgressBar
        Me.cmdCancelar = New System.Windows.Forms.Button
        '
        'lvwFiles
        '
        Me.lvwFiles.Enabled = True
        Me.lvwFiles.Location = New System.Drawing.Point(0, 48)
        Me.lvwFiles.Size = New System.Drawing.Size(240, 200)
        '
        'prgBar
        '
        Me.prgBar.Location = New System.Drawing.Point(0, 40)
        Me.prgBar.Size = New System.Drawing.Size(240, 8)
        '
        'lblInfo
        '
        Me.lblInfo.Location = New System.Drawing.Point(8, 8)
        Me.lblInfo.Size = New System.Drawing.Size(224, 16)
        '
        'imgTX
        '
        Me.imgTX.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
        Me.imgTX.Images.Add(CType(resources.GetObject("resource1"), System.Drawing.Image))
        Me.imgTX.Images.Add(CType(resources.GetObject("resource2"), System.Drawing.Image))
        Me.imgTX.Images.Add(CType(resources.GetObject("resource3"), System.Drawing.Image))
        Me.imgTX.ImageSize = New System.Drawing.Size(16, 16)
        '
        'prgTotal
        '
        Me.prgTotal.Location = New System.Drawing.Point(0, 32)
        Me.prgTotal.Size = New System.Drawing.Size(240, 8)
        '
        'cmdCancelar
        '
        Me.cmdCancelar.Location = New System.Drawing.Point(0, 248)
        Me.cmdCancelar.Size = New System.Drawing.Size(240, 20)
        '
        'frmTXFiles
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.ClientSize = New System.Drawing.Size(238, 291)
        Me.ControlBox = False
        Me.Controls.Add(Me.lvwFiles)
        Me.Controls.Add(Me.prgBar)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.prgTotal)
        Me.Controls.Add(Me.cmdCancelar)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "Progreso de la Transferencia"

    End Sub

End Class
