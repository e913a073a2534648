Partial Class frmSelBackup
    Inherits frmBase

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose( _
        ByVal disposing As Boolean)
        MyBase.Dispose(disposing)

    End Sub

    Friend WithEvents cmdAceptar As System.Windows.Forms.Button
    Friend WithEvents lstBackup As System.Windows.Forms.ListBox
    Friend WithEvents cmdCancelar As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cmdAceptar = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmdCancelar = New System.Windows.Forms.Button
        Me.lstBackup = New System.Windows.Forms.ListBox
        '
        'cmdAceptar
        '
        Me.cmdAceptar.Text = "Aceptar"
        Me.cmdAceptar.Location = New System.Drawing.Point(8, 241)
        '
        'Label1
        '
        Me.Label1.Bounds = New System.Drawing.Rectangle(8, 9, 224, 16)
        Me.Label1.Text = "Seleccione la tarifa del Articulo:"
        '
        'cmdCancelar
        '
        Me.cmdCancelar.Text = "Cancelar"
        Me.cmdCancelar.Location = New System.Drawing.Point(160, 241)
        '
        'lstBackup
        '
        Me.lstBackup.Bounds = New System.Drawing.Rectangle(8, 32, 224, 200)
        '
        'frmSelBackup
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(224, Byte), CType(192, Byte))
        Me.ControlBox = False
        Me.cmdAceptar.Parent = Me
        Me.Label1.Parent = Me
        Me.cmdCancelar.Parent = Me
        Me.lstBackup.Parent = Me
        Me.MaximizeBox = False
        Me.MinimizeBox = False

    End Sub

End Class
