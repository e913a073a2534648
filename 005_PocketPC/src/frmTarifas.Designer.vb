Partial Class frmTarifas
    Inherits PocketPC.frmBase

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Friend WithEvents cmdAceptar As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdCancelar As System.Windows.Forms.Button
    Friend WithEvents lvwTarifa As System.Windows.Forms.ListView

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cmdAceptar = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmdCancelar = New System.Windows.Forms.Button
        Me.lvwTarifa = New System.Windows.Forms.ListView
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
        'lvwTarifa
        '
        Me.lvwTarifa.Bounds = New System.Drawing.Rectangle(8, 32, 224, 200)
        '
        'frmTarifas
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(224, Byte), CType(192, Byte))
        Me.ControlBox = False
        Me.cmdAceptar.Parent = Me
        Me.Label1.Parent = Me
        Me.cmdCancelar.Parent = Me
        Me.lvwTarifa.Parent = Me
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "Tarifas"

    End Sub

End Class
