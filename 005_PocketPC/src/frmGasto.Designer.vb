Partial Class frmGasto
    Inherits frmBase

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents txtImporte As System.Windows.Forms.TextBox
    Friend WithEvents lstConcepto As System.Windows.Forms.ListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents mnuCancelar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem
    Friend WithEvents txtObservaciones As System.Windows.Forms.TextBox

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuAceptar = New System.Windows.Forms.MenuItem
        Me.mnuCancelar = New System.Windows.Forms.MenuItem
        Me.txtImporte = New System.Windows.Forms.TextBox
        Me.lstConcepto = New System.Windows.Forms.ListBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtObservaciones = New System.Windows.Forms.TextBox
        '
        'Label1
        '
        Me.Label1.Bounds = New System.Drawing.Rectangle(16, 8, 100, 16)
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
        Me.txtImporte.MaxLength = 8
        Me.txtImporte.Bounds = New System.Drawing.Rectangle(128, 8, 104, 20)
        Me.txtImporte.Text = ""
        '
        'lstConcepto
        '
        Me.lstConcepto.Bounds = New System.Drawing.Rectangle(8, 32, 224, 93)
        '
        'Label2
        '
        Me.Label2.Bounds = New System.Drawing.Rectangle(8, 128, 224, 16)
        Me.Label2.Text = "Observaciones:"
        '
        'txtObservaciones
        '
        Me.txtObservaciones.MaxLength = 60
        Me.txtObservaciones.Bounds = New System.Drawing.Rectangle(8, 144, 224, 20)
        Me.txtObservaciones.Text = ""
        '
        'frmGasto
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(224, Byte), CType(192, Byte))
        Me.ControlBox = False
        Me.Label1.Parent = Me
        Me.txtImporte.Parent = Me
        Me.lstConcepto.Parent = Me
        Me.Label2.Parent = Me
        Me.txtObservaciones.Parent = Me
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
        Me.Text = "Gastos"

    End Sub
End Class
