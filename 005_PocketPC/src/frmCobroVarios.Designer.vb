Partial Class frmCobroVarios
    Inherits frmBase

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtCliente As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtImporte As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lstFormaPago As System.Windows.Forms.ListBox
    Friend WithEvents mnuCancelar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtCliente = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuAceptar = New System.Windows.Forms.MenuItem
        Me.mnuCancelar = New System.Windows.Forms.MenuItem
        Me.txtImporte = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.lstFormaPago = New System.Windows.Forms.ListBox
        '
        'Label3
        '
        Me.Label3.Bounds = New System.Drawing.Rectangle(16, 8, 100, 16)
        Me.Label3.Text = "Cliente:"
        '
        'txtCliente
        '
        Me.txtCliente.MaxLength = 10
        Me.txtCliente.Bounds = New System.Drawing.Rectangle(128, 8, 104, 20)
        Me.txtCliente.Text = ""
        '
        'Label1
        '
        Me.Label1.Bounds = New System.Drawing.Rectangle(16, 34, 100, 16)
        Me.Label1.Text = "Importe:"
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuAceptar)
        Me.mnuMain.MenuItems.Add(Me.mnuCancelar)
        '
        'mnuAceptar
        '
        Me.mnuAceptar.Text = "Aceptar"
        '
        'mnuCancelar
        '
        Me.mnuCancelar.Text = "Cancelar"
        '
        'txtImporte
        '
        Me.txtImporte.MaxLength = 10
        Me.txtImporte.Bounds = New System.Drawing.Rectangle(128, 34, 104, 20)
        Me.txtImporte.Text = ""
        '
        'Label2
        '
        Me.Label2.Bounds = New System.Drawing.Rectangle(8, 60, 224, 16)
        Me.Label2.Text = "Forma de pago:"
        '
        'lstFormaPago
        '
        Me.lstFormaPago.Bounds = New System.Drawing.Rectangle(8, 78, 224, 93)
        '
        'frmCobroVarios
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(224, Byte), CType(192, Byte))
        Me.ControlBox = False
        Me.Label3.Parent = Me
        Me.txtCliente.Parent = Me
        Me.Label1.Parent = Me
        Me.txtImporte.Parent = Me
        Me.Label2.Parent = Me
        Me.lstFormaPago.Parent = Me
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
        Me.Text = "Cobros"

    End Sub
End Class
