Partial Class frmArticuloBuscarFamilia
    Inherits frmBase

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuCancelar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem
    Friend WithEvents lvwArticulos As System.Windows.Forms.ListView
    Friend WithEvents cmbFamilias As System.Windows.Forms.ComboBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuAceptar = New System.Windows.Forms.MenuItem
        Me.mnuCancelar = New System.Windows.Forms.MenuItem
        Me.lvwArticulos = New System.Windows.Forms.ListView
        Me.cmbFamilias = New System.Windows.Forms.ComboBox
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
        'cmbFamilias
        '
        Me.cmbFamilias.Bounds = New System.Drawing.Rectangle(8, 8, 224, 21)
        Me.cmbFamilias.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'lvwArticulos
        '
        Me.lvwArticulos.Bounds = New System.Drawing.Rectangle(0, 40, 240, 224)
        '
        'frmArticuloBuscarFamilia
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.ControlBox = False
        Me.lvwArticulos.Parent = Me
        Me.cmbFamilias.Parent = Me
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
        Me.Text = "Articulos por Familia"

    End Sub

End Class
