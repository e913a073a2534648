Partial Public Class frmBuscaTodo

#Region " Windows Form Designer generated code "
    Friend WithEvents lstDatos As System.Windows.Forms.ListBox
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCancelar As System.Windows.Forms.MenuItem
    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lstDatos = New System.Windows.Forms.ListBox
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuAceptar = New System.Windows.Forms.MenuItem
        Me.mnuCancelar = New System.Windows.Forms.MenuItem
        Me.Label1 = New System.Windows.Forms.Label
        '
        'lstDatos
        '
        Me.lstDatos.Location = New System.Drawing.Point(23, 64)
        Me.lstDatos.Size = New System.Drawing.Size(192, 145)
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuAceptar)
        Me.mnuMain.MenuItems.Add(Me.mnuCancelar)
        '
        'mnuAceptar
        '
        Me.mnuAceptar.Text = ""
        '
        'mnuCancelar
        '
        Me.mnuCancelar.Text = ""
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(8, 16)
        Me.Label1.Size = New System.Drawing.Size(224, 40)
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'frmBuscaTodo
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(258, 441)
        Me.ControlBox = False
        Me.Controls.Add(Me.lstDatos)
        Me.Controls.Add(Me.Label1)
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False

    End Sub

#End Region

End Class
