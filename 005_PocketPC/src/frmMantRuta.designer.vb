Partial Public Class frmMantRuta
    Inherits PocketPC.frmBase
#Region " Código generado por el Diseñador de Windows Forms "

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Puede modificarse utilizando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.
    Friend WithEvents lblRuta As System.Windows.Forms.Label
    Friend WithEvents lstRuta As System.Windows.Forms.ComboBox
    Friend WithEvents lblDia As System.Windows.Forms.Label
    Friend WithEvents lstDia As System.Windows.Forms.ComboBox
    Friend WithEvents lvwClientes As System.Windows.Forms.ListView
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuAceptar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSalir As System.Windows.Forms.MenuItem
    Friend WithEvents picBusqueda As System.Windows.Forms.PictureBox
    Friend WithEvents lstCamposCliente As System.Windows.Forms.ComboBox
    Friend WithEvents txtBuscarPor As System.Windows.Forms.TextBox
    Friend WithEvents picbtnBuscar As System.Windows.Forms.PictureBox
    Friend WithEvents picRuta As System.Windows.Forms.PictureBox
    Friend WithEvents picBorrarCliente As System.Windows.Forms.PictureBox
    Friend WithEvents picArriba As System.Windows.Forms.PictureBox
    Friend WithEvents picAbajo As System.Windows.Forms.PictureBox
    Friend WithEvents txtRuta As System.Windows.Forms.TextBox
    Friend WithEvents mnuRuta As System.Windows.Forms.MainMenu
    Friend WithEvents mnuAceptarRuta As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCancelarRuta As System.Windows.Forms.MenuItem
    Friend WithEvents mnuBorrar As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblRuta = New System.Windows.Forms.Label
        Me.lstRuta = New System.Windows.Forms.ComboBox
        Me.lblDia = New System.Windows.Forms.Label
        Me.lstDia = New System.Windows.Forms.ComboBox
        Me.lvwClientes = New System.Windows.Forms.ListView
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuAceptar = New System.Windows.Forms.MenuItem
        Me.mnuBorrar = New System.Windows.Forms.MenuItem
        Me.mnuSalir = New System.Windows.Forms.MenuItem
        Me.picBusqueda = New System.Windows.Forms.PictureBox
        Me.lstCamposCliente = New System.Windows.Forms.ComboBox
        Me.txtBuscarPor = New System.Windows.Forms.TextBox
        Me.picbtnBuscar = New System.Windows.Forms.PictureBox
        Me.picRuta = New System.Windows.Forms.PictureBox
        Me.picBorrarCliente = New System.Windows.Forms.PictureBox
        Me.picArriba = New System.Windows.Forms.PictureBox
        Me.picAbajo = New System.Windows.Forms.PictureBox
        Me.txtRuta = New System.Windows.Forms.TextBox
        Me.mnuRuta = New System.Windows.Forms.MainMenu
        Me.mnuAceptarRuta = New System.Windows.Forms.MenuItem
        Me.mnuCancelarRuta = New System.Windows.Forms.MenuItem
        '
        'lblRuta
        '
        Me.lblRuta.Location = New System.Drawing.Point(8, 4)
        Me.lblRuta.Size = New System.Drawing.Size(35, 16)
        Me.lblRuta.Text = "Ruta:"
        '
        'lstRuta
        '
        Me.lstRuta.Location = New System.Drawing.Point(42, 4)
        Me.lstRuta.Size = New System.Drawing.Size(50, 21)
        '
        'lblDia
        '
        Me.lblDia.Location = New System.Drawing.Point(122, 4)
        Me.lblDia.Size = New System.Drawing.Size(25, 16)
        Me.lblDia.Text = "Día:"
        '
        'lstDia
        '
        Me.lstDia.Location = New System.Drawing.Point(148, 4)
        Me.lstDia.Size = New System.Drawing.Size(86, 21)
        '
        'lvwClientes
        '
        Me.lvwClientes.Location = New System.Drawing.Point(8, 64)
        Me.lvwClientes.Size = New System.Drawing.Size(208, 200)
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuAceptar)
        Me.mnuMain.MenuItems.Add(Me.mnuBorrar)
        Me.mnuMain.MenuItems.Add(Me.mnuSalir)
        '
        'mnuAceptar
        '
        Me.mnuAceptar.Text = "Grabar Dia"
        '
        'mnuBorrar
        '
        Me.mnuBorrar.Text = "Borrar Ruta"
        '
        'mnuSalir
        '
        Me.mnuSalir.Text = "Salir"
        '
        'picBusqueda
        '
        Me.picBusqueda.Location = New System.Drawing.Point(216, 32)
        Me.picBusqueda.Size = New System.Drawing.Size(20, 20)
        '
        'lstCamposCliente
        '
        Me.lstCamposCliente.Location = New System.Drawing.Point(8, 32)
        Me.lstCamposCliente.Size = New System.Drawing.Size(84, 21)
        '
        'txtBuscarPor
        '
        Me.txtBuscarPor.AcceptsTab = True
        Me.txtBuscarPor.Location = New System.Drawing.Point(96, 32)
        Me.txtBuscarPor.Size = New System.Drawing.Size(88, 20)
        Me.txtBuscarPor.Text = ""
        '
        'picbtnBuscar
        '
        Me.picbtnBuscar.Location = New System.Drawing.Point(184, 32)
        Me.picbtnBuscar.Size = New System.Drawing.Size(20, 20)
        '
        'picRuta
        '
        Me.picRuta.Location = New System.Drawing.Point(92, 4)
        Me.picRuta.Size = New System.Drawing.Size(20, 20)
        '
        'picBorrarCliente
        '
        Me.picBorrarCliente.Location = New System.Drawing.Point(216, 152)
        Me.picBorrarCliente.Size = New System.Drawing.Size(20, 20)
        '
        'picArriba
        '
        Me.picArriba.Location = New System.Drawing.Point(216, 64)
        Me.picArriba.Size = New System.Drawing.Size(20, 20)
        '
        'picAbajo
        '
        Me.picAbajo.Location = New System.Drawing.Point(216, 240)
        Me.picAbajo.Size = New System.Drawing.Size(20, 20)
        '
        'txtRuta
        '
        Me.txtRuta.Enabled = False
        Me.txtRuta.Location = New System.Drawing.Point(42, 4)
        Me.txtRuta.MaxLength = 3
        Me.txtRuta.Size = New System.Drawing.Size(32, 20)
        Me.txtRuta.Text = ""
        Me.txtRuta.Visible = False
        '
        'mnuRuta
        '
        Me.mnuRuta.MenuItems.Add(Me.mnuAceptarRuta)
        Me.mnuRuta.MenuItems.Add(Me.mnuCancelarRuta)
        '
        'mnuAceptarRuta
        '
        Me.mnuAceptarRuta.Text = "Aceptar"
        '
        'mnuCancelarRuta
        '
        Me.mnuCancelarRuta.Text = "Cancelar"
        '
        'frmMantRuta
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.ClientSize = New System.Drawing.Size(634, 694)
        Me.ControlBox = False
        Me.Controls.Add(Me.txtRuta)
        Me.Controls.Add(Me.picAbajo)
        Me.Controls.Add(Me.picArriba)
        Me.Controls.Add(Me.picBorrarCliente)
        Me.Controls.Add(Me.picRuta)
        Me.Controls.Add(Me.lstCamposCliente)
        Me.Controls.Add(Me.txtBuscarPor)
        Me.Controls.Add(Me.picbtnBuscar)
        Me.Controls.Add(Me.picBusqueda)
        Me.Controls.Add(Me.lvwClientes)
        Me.Controls.Add(Me.lstDia)
        Me.Controls.Add(Me.lblDia)
        Me.Controls.Add(Me.lstRuta)
        Me.Controls.Add(Me.lblRuta)
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
        Me.Text = "Ruta"

    End Sub

#End Region

End Class
