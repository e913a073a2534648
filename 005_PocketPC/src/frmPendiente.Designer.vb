Partial Class frmPendiente
    Inherits frmBase

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Puede modificarse utilizando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuCobrar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCancelar As System.Windows.Forms.MenuItem
    Friend WithEvents lblCliente As System.Windows.Forms.Label
    Friend WithEvents txtCliente As System.Windows.Forms.TextBox
    Friend WithEvents cmdBuscar As System.Windows.Forms.Button
    Friend WithEvents lblNombre As System.Windows.Forms.Label
    Friend WithEvents lvwPendiente As System.Windows.Forms.ListView
    Friend WithEvents lblImporte As System.Windows.Forms.Label
    Friend WithEvents txtImporte As System.Windows.Forms.TextBox
    Friend WithEvents lblFormaPago As System.Windows.Forms.Label
    Friend WithEvents cboFormaPago As System.Windows.Forms.ComboBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuCobrar = New System.Windows.Forms.MenuItem
        Me.mnuCancelar = New System.Windows.Forms.MenuItem
        Me.lblCliente = New System.Windows.Forms.Label
        Me.txtCliente = New System.Windows.Forms.TextBox
        Me.cmdBuscar = New System.Windows.Forms.Button
        Me.lblNombre = New System.Windows.Forms.Label
        Me.lvwPendiente = New System.Windows.Forms.ListView
        Me.lblImporte = New System.Windows.Forms.Label
        Me.txtImporte = New System.Windows.Forms.TextBox
        Me.lblFormaPago = New System.Windows.Forms.Label
        Me.cboFormaPago = New System.Windows.Forms.ComboBox
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuCobrar)
        Me.mnuMain.MenuItems.Add(Me.mnuCancelar)
        '
        'mnuCobrar
        '
        Me.mnuCobrar.Text = "Cobrar"
        '
        'mnuCancelar
        '
        Me.mnuCancelar.Text = "Salir"
        '
        'lblCliente
        '
        Me.lblCliente.Bounds = New System.Drawing.Rectangle(8, 8, 56, 16)
        Me.lblCliente.Text = "Cliente:"
        '
        'txtCliente
        '
        Me.txtCliente.MaxLength = 10
        Me.txtCliente.Bounds = New System.Drawing.Rectangle(64, 6, 96, 20)
        Me.txtCliente.Text = ""
        '
        'cmdBuscar
        '
        Me.cmdBuscar.Bounds = New System.Drawing.Rectangle(164, 6, 68, 20)
        Me.cmdBuscar.Text = "Buscar"
        '
        'lblNombre
        '
        Me.lblNombre.Bounds = New System.Drawing.Rectangle(8, 30, 224, 16)
        Me.lblNombre.Text = ""
        '
        'lvwPendiente
        '
        Me.lvwPendiente.Bounds = New System.Drawing.Rectangle(8, 48, 224, 120)
        '
        'lblImporte
        '
        Me.lblImporte.Bounds = New System.Drawing.Rectangle(8, 176, 100, 16)
        Me.lblImporte.Text = "Importe:"
        '
        'txtImporte
        '
        Me.txtImporte.MaxLength = 10
        Me.txtImporte.Bounds = New System.Drawing.Rectangle(128, 174, 104, 20)
        Me.txtImporte.Text = ""
        '
        'lblFormaPago
        '
        Me.lblFormaPago.Bounds = New System.Drawing.Rectangle(8, 200, 224, 16)
        Me.lblFormaPago.Text = "Forma de pago:"
        '
        'cboFormaPago
        '
        Me.cboFormaPago.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFormaPago.Bounds = New System.Drawing.Rectangle(8, 218, 224, 22)
        '
        'frmPendiente
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(224, Byte), CType(192, Byte))
        Me.ControlBox = False
        Me.lblCliente.Parent = Me
        Me.txtCliente.Parent = Me
        Me.cmdBuscar.Parent = Me
        Me.lblNombre.Parent = Me
        Me.lvwPendiente.Parent = Me
        Me.lblImporte.Parent = Me
        Me.txtImporte.Parent = Me
        Me.lblFormaPago.Parent = Me
        Me.cboFormaPago.Parent = Me
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
        Me.Text = "Cobros"

    End Sub

End Class
