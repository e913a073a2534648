Partial Class frmMantDocImprimir
    Inherits frmBase

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuGrabar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuBorrar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCerrar As System.Windows.Forms.MenuItem
    Friend WithEvents lvwDocumentos As System.Windows.Forms.ListView
    Friend WithEvents lblDocumento As System.Windows.Forms.Label
    Friend WithEvents cmbDocumento As System.Windows.Forms.ComboBox
    Friend WithEvents lblImpresora As System.Windows.Forms.Label
    Friend WithEvents txtImpresora As System.Windows.Forms.TextBox
    Friend WithEvents btnImpresora As System.Windows.Forms.Button
    Friend WithEvents lblInforme As System.Windows.Forms.Label
    Friend WithEvents cmbInforme As System.Windows.Forms.ComboBox

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuGrabar = New System.Windows.Forms.MenuItem
        Me.mnuBorrar = New System.Windows.Forms.MenuItem
        Me.mnuCerrar = New System.Windows.Forms.MenuItem
        Me.lvwDocumentos = New System.Windows.Forms.ListView
        Me.lblDocumento = New System.Windows.Forms.Label
        Me.cmbDocumento = New System.Windows.Forms.ComboBox
        Me.lblImpresora = New System.Windows.Forms.Label
        Me.txtImpresora = New System.Windows.Forms.TextBox
        Me.btnImpresora = New System.Windows.Forms.Button
        Me.lblInforme = New System.Windows.Forms.Label
        Me.cmbInforme = New System.Windows.Forms.ComboBox
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuGrabar)
        Me.mnuMain.MenuItems.Add(Me.mnuBorrar)
        Me.mnuMain.MenuItems.Add(Me.mnuCerrar)
        '
        'mnuGrabar
        '
        Me.mnuGrabar.Text = "Grabar"
        '
        'mnuBorrar
        '
        Me.mnuBorrar.Text = "Borrar"
        '
        'mnuCerrar
        '
        Me.mnuCerrar.Text = "Cerrar"
        '
        'lvwDocumentos
        '
        Me.lvwDocumentos.Bounds = New System.Drawing.Rectangle(8, 8, 224, 136)
        '
        'lblDocumento
        '
        Me.lblDocumento.Bounds = New System.Drawing.Rectangle(8, 152, 72, 16)
        Me.lblDocumento.Text = "Documento:"
        '
        'cmbDocumento
        '
        Me.cmbDocumento.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDocumento.Bounds = New System.Drawing.Rectangle(80, 150, 152, 22)
        '
        'lblImpresora
        '
        Me.lblImpresora.Bounds = New System.Drawing.Rectangle(8, 180, 72, 16)
        Me.lblImpresora.Text = "Impresora:"
        '
        'txtImpresora
        '
        Me.txtImpresora.ReadOnly = True
        Me.txtImpresora.Bounds = New System.Drawing.Rectangle(80, 178, 120, 20)
        Me.txtImpresora.Text = ""
        '
        'btnImpresora
        '
        Me.btnImpresora.Bounds = New System.Drawing.Rectangle(204, 178, 28, 20)
        Me.btnImpresora.Text = "..."
        '
        'lblInforme
        '
        Me.lblInforme.Bounds = New System.Drawing.Rectangle(8, 208, 72, 16)
        Me.lblInforme.Text = "Informe:"
        '
        'cmbInforme
        '
        Me.cmbInforme.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbInforme.Bounds = New System.Drawing.Rectangle(80, 206, 152, 22)
        '
        'frmMantDocImprimir
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.ControlBox = False
        Me.lvwDocumentos.Parent = Me
        Me.lblDocumento.Parent = Me
        Me.cmbDocumento.Parent = Me
        Me.lblImpresora.Parent = Me
        Me.txtImpresora.Parent = Me
        Me.btnImpresora.Parent = Me
        Me.lblInforme.Parent = Me
        Me.cmbInforme.Parent = Me
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
        Me.Text = "Documentos"

    End Sub
End Class
