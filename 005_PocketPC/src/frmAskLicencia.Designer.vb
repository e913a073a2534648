Partial Class frmAskLicencia
    Inherits frmBase

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents lblMaquina As System.Windows.Forms.Label
    Friend WithEvents txtMaquina As System.Windows.Forms.TextBox
    Friend WithEvents lblCodigo As System.Windows.Forms.Label
    Friend WithEvents txtCodigo As System.Windows.Forms.TextBox
    Friend WithEvents cmdAceptar As System.Windows.Forms.Button
    Friend WithEvents cmdCancelar As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblMaquina = New System.Windows.Forms.Label
        Me.txtMaquina = New System.Windows.Forms.TextBox
        Me.lblCodigo = New System.Windows.Forms.Label
        Me.txtCodigo = New System.Windows.Forms.TextBox
        Me.cmdAceptar = New System.Windows.Forms.Button
        Me.cmdCancelar = New System.Windows.Forms.Button
        '
        'lblMaquina
        '
        Me.lblMaquina.Bounds = New System.Drawing.Rectangle(8, 8, 224, 20)
        Me.lblMaquina.Text = "Codigo de la maquina:"
        '
        'txtMaquina
        '
        Me.txtMaquina.Bounds = New System.Drawing.Rectangle(8, 30, 224, 90)
        Me.txtMaquina.Multiline = True
        Me.txtMaquina.ReadOnly = True
        '
        'lblCodigo
        '
        Me.lblCodigo.Bounds = New System.Drawing.Rectangle(8, 128, 224, 20)
        Me.lblCodigo.Text = "Codigo de activacion:"
        '
        'txtCodigo
        '
        Me.txtCodigo.Bounds = New System.Drawing.Rectangle(8, 150, 224, 20)
        '
        'cmdAceptar
        '
        Me.cmdAceptar.Location = New System.Drawing.Point(8, 184)
        Me.cmdAceptar.Text = "Aceptar"
        '
        'cmdCancelar
        '
        Me.cmdCancelar.Location = New System.Drawing.Point(160, 184)
        Me.cmdCancelar.Text = "Cancelar"
        '
        'frmAskLicencia
        '
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblMaquina)
        Me.Controls.Add(Me.txtMaquina)
        Me.Controls.Add(Me.lblCodigo)
        Me.Controls.Add(Me.txtCodigo)
        Me.Controls.Add(Me.cmdAceptar)
        Me.Controls.Add(Me.cmdCancelar)
        Me.Text = "Licencia"

    End Sub

End Class
