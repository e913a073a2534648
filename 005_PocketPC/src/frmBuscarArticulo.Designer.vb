Partial Public Class frmBuscarArticulo
    Inherits frmBase

#Region " Windows Form Designer generated code "
    Friend WithEvents lblBuscarPor As System.Windows.Forms.Label
    Friend WithEvents cmbCampos As System.Windows.Forms.ComboBox
    Friend WithEvents txtBuscarPor As System.Windows.Forms.TextBox
    Friend WithEvents lvwArticulos As System.Windows.Forms.ListView
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuBuscar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCancelar As System.Windows.Forms.MenuItem
    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblBuscarPor = New System.Windows.Forms.Label
        Me.cmbCampos = New System.Windows.Forms.ComboBox
        Me.txtBuscarPor = New System.Windows.Forms.TextBox
        Me.lvwArticulos = New System.Windows.Forms.ListView
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuBuscar = New System.Windows.Forms.MenuItem
        Me.mnuAceptar = New System.Windows.Forms.MenuItem
        Me.mnuCancelar = New System.Windows.Forms.MenuItem
        '
        'lblBuscarPor
        '
        Me.lblBuscarPor.Location = New System.Drawing.Point(8, 4)
        Me.lblBuscarPor.Size = New System.Drawing.Size(224, 16)
        Me.lblBuscarPor.Text = "Buscar por:"
        '
        'cmbCampos
        '
        Me.cmbCampos.Location = New System.Drawing.Point(8, 24)
        Me.cmbCampos.Size = New System.Drawing.Size(84, 21)
        Me.cmbCampos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'txtBuscarPor
        '
        Me.txtBuscarPor.Location = New System.Drawing.Point(96, 24)
        Me.txtBuscarPor.Size = New System.Drawing.Size(136, 21)
        Me.txtBuscarPor.Text = ""
        '
        'lvwArticulos
        '
        Me.lvwArticulos.Location = New System.Drawing.Point(8, 52)
        Me.lvwArticulos.Size = New System.Drawing.Size(224, 212)
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuBuscar)
        Me.mnuMain.MenuItems.Add(Me.mnuAceptar)
        Me.mnuMain.MenuItems.Add(Me.mnuCancelar)
        '
        'mnuBuscar
        '
        Me.mnuBuscar.Text = "Buscar"
        '
        'mnuAceptar
        '
        Me.mnuAceptar.Text = "Aceptar"
        '
        'mnuCancelar
        '
        Me.mnuCancelar.Text = "Cancelar"
        '
        'frmBuscarArticulo
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblBuscarPor)
        Me.Controls.Add(Me.cmbCampos)
        Me.Controls.Add(Me.txtBuscarPor)
        Me.Controls.Add(Me.lvwArticulos)
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
        Me.Text = "Buscar Articulo"

    End Sub

#End Region

End Class
