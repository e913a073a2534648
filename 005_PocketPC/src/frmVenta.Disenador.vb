Imports PocketPC.Intersoft.Controls
Imports PocketPC.Intersoft.Preventa
Imports PocketPC.Intersoft.Impresion

Partial Public Class frmVenta
    Inherits PocketPC.frmBase


    ''' <summary>
    ''' Gives outside code the note kept in m_objNota, the note that GrabarLinea, BorrarLinea and
    ''' FinalizarNota work on; there is no setter.
    ''' </summary>
    Public ReadOnly Property objCNota() As CNota

        Get
            Return m_objNota
        End Get

    End Property

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmVenta))
        Me.txtObservaciones = New System.Windows.Forms.TextBox
        Me.lblExistencias3 = New System.Windows.Forms.Label
        Me.lblExistencias2 = New System.Windows.Forms.Label
        Me.cmbObservaciones = New System.Windows.Forms.ComboBox
        Me.lblUnidad3 = New System.Windows.Forms.Label
        Me.lblUnidad2 = New System.Windows.Forms.Label
        Me.lblUnidad1 = New System.Windows.Forms.Label
        Me.lblPrecio = New System.Windows.Forms.Label
        Me.txtDescArticulo = New System.Windows.Forms.TextBox
        Me.txtCodArticulo = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmbPrecios = New System.Windows.Forms.ComboBox
        Me.lblExistencias1 = New System.Windows.Forms.Label
        Me.lblDesc3 = New System.Windows.Forms.Label
        Me.lblDesc2 = New System.Windows.Forms.Label
        Me.lblDesc1 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.lblRazonSocial = New System.Windows.Forms.TextBox
        Me.lblTipoNota = New System.Windows.Forms.TextBox
        Me.lblNombreCliente = New System.Windows.Forms.TextBox
        Me.lblCliente = New System.Windows.Forms.Label
        Me.txtDesc1 = New System.Windows.Forms.TextBox
        Me.txtDesc2 = New System.Windows.Forms.TextBox
        Me.txtDesc3 = New System.Windows.Forms.TextBox
        Me.txtUnidad2 = New System.Windows.Forms.TextBox
        Me.txtUnidad3 = New System.Windows.Forms.TextBox
        Me.txtUnidad4 = New System.Windows.Forms.TextBox
        Me.txtUnidad1 = New System.Windows.Forms.TextBox
        Me.imgList = New System.Windows.Forms.ImageList
        Me.cmnuBuscar = New System.Windows.Forms.ContextMenu
        Me.mnuBuscarCodArticulo = New System.Windows.Forms.MenuItem
        Me.mnuBuscarDescripcion = New System.Windows.Forms.MenuItem
        Me.mnuBuscarCodFamilia = New System.Windows.Forms.MenuItem
        Me.mnuBuscarListaFamilias = New System.Windows.Forms.MenuItem
        Me.mnuBuscarListaArticulos = New System.Windows.Forms.MenuItem
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuOpciones = New System.Windows.Forms.MenuItem
        Me.mnuCambiarOferta = New System.Windows.Forms.MenuItem
        Me.mnuAnular = New System.Windows.Forms.MenuItem
        Me.mnuCalculadora = New System.Windows.Forms.MenuItem
        Me.mnuDatosClientes = New System.Windows.Forms.MenuItem
        Me.mnuNota = New System.Windows.Forms.MenuItem
        Me.mnuTotales = New System.Windows.Forms.MenuItem
        Me.mnuVerDatosExtra = New System.Windows.Forms.MenuItem
        Me.mnuVerFoto = New System.Windows.Forms.MenuItem
        Me.mnuNavegar = New System.Windows.Forms.MenuItem
        Me.mnuNavPrimero = New System.Windows.Forms.MenuItem
        Me.mnuNavAnterior = New System.Windows.Forms.MenuItem
        Me.mnuNavNuevo = New System.Windows.Forms.MenuItem
        Me.mnuNavSiguiente = New System.Windows.Forms.MenuItem
        Me.mnuNavUltimo = New System.Windows.Forms.MenuItem
        Me.tbMain = New System.Windows.Forms.ToolBar
        Me.tbBuscar = New System.Windows.Forms.ToolBarButton
        Me.tbSeparator1 = New System.Windows.Forms.ToolBarButton
        Me.tbAgregar = New System.Windows.Forms.ToolBarButton
        Me.tbBorrar = New System.Windows.Forms.ToolBarButton
        Me.tbSeparator2 = New System.Windows.Forms.ToolBarButton
        Me.tbFinalizarNota = New System.Windows.Forms.ToolBarButton

        Me.txtPrecio = New System.Windows.Forms.TextBox
        Me.sbrNav = New System.Windows.Forms.VScrollBar
        Me.picBuscarArticulo = New System.Windows.Forms.PictureBox
        Me.picRegalo = New System.Windows.Forms.PictureBox
        Me.picHistorico = New System.Windows.Forms.PictureBox
        Me.picConsumos = New System.Windows.Forms.PictureBox
        Me.txtObservaciones.MaxLength = 56
        Me.txtObservaciones.Bounds = New System.Drawing.Rectangle(7, 167, 201, 20)
        Me.lblExistencias3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblExistencias3.Bounds = New System.Drawing.Rectangle(162, 151, 64, 16)
        Me.lblExistencias2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblExistencias2.Bounds = New System.Drawing.Rectangle(90, 151, 64, 16)
        Me.cmbObservaciones.Bounds = New System.Drawing.Rectangle(7, 167, 217, 21)
        Me.lblUnidad3.Bounds = New System.Drawing.Rectangle(162, 111, 64, 16)
        Me.lblUnidad2.Bounds = New System.Drawing.Rectangle(90, 111, 64, 16)
        Me.lblUnidad1.Bounds = New System.Drawing.Rectangle(9, 111, 64, 16)
        Me.lblPrecio.Bounds = New System.Drawing.Rectangle(9, 55, 39, 16)
        Me.txtDescArticulo.ReadOnly = True
        Me.txtDescArticulo.Bounds = New System.Drawing.Rectangle(5, 31, 221, 20)
        Me.txtCodArticulo.AcceptsReturn = True
        Me.txtCodArticulo.AcceptsTab = True
        Me.txtCodArticulo.Bounds = New System.Drawing.Rectangle(65, 7, 129, 20)
        Me.Label1.Bounds = New System.Drawing.Rectangle(9, 7, 48, 16)
        Me.cmbPrecios.Bounds = New System.Drawing.Rectangle(58, 55, 73, 21)
        Me.lblExistencias1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblExistencias1.Bounds = New System.Drawing.Rectangle(9, 151, 64, 16)
        Me.lblDesc3.Bounds = New System.Drawing.Rectangle(160, 88, 22, 16)
        Me.lblDesc2.Bounds = New System.Drawing.Rectangle(82, 87, 24, 16)
        Me.lblDesc1.Bounds = New System.Drawing.Rectangle(6, 87, 29, 16)
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.Panel1.Controls.Add(Me.lblRazonSocial)
        Me.Panel1.Controls.Add(Me.lblTipoNota)
        Me.Panel1.Controls.Add(Me.lblNombreCliente)
        Me.Panel1.Controls.Add(Me.lblCliente)
        Me.Panel1.Bounds = New System.Drawing.Rectangle(5, 191, 230, 72)
        Me.lblRazonSocial.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblRazonSocial.ForeColor = System.Drawing.Color.Black
        Me.lblRazonSocial.ReadOnly = True
        Me.lblRazonSocial.Bounds = New System.Drawing.Rectangle(4, 48, 220, 20)
        Me.lblTipoNota.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblTipoNota.ReadOnly = True
        Me.lblTipoNota.Location = New System.Drawing.Point(124, 3)
        Me.lblNombreCliente.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblNombreCliente.ForeColor = System.Drawing.Color.Black
        Me.lblNombreCliente.ReadOnly = True
        Me.lblNombreCliente.Bounds = New System.Drawing.Rectangle(4, 26, 220, 20)
        Me.lblCliente.Bounds = New System.Drawing.Rectangle(8, 6, 96, 16)
        Me.txtDesc1.AcceptsReturn = True
        Me.txtDesc1.AcceptsTab = True
        Me.txtDesc1.MaxLength = 7
        Me.txtDesc1.Bounds = New System.Drawing.Rectangle(37, 88, 41, 20)
        Me.txtDesc2.AcceptsReturn = True
        Me.txtDesc2.AcceptsTab = True
        Me.txtDesc2.MaxLength = 5
        Me.txtDesc2.Bounds = New System.Drawing.Rectangle(112, 88, 37, 20)
        Me.txtDesc3.AcceptsReturn = True
        Me.txtDesc3.AcceptsTab = True
        Me.txtDesc3.MaxLength = 5
        Me.txtDesc3.Bounds = New System.Drawing.Rectangle(188, 88, 39, 20)
        Me.txtUnidad2.AcceptsReturn = True
        Me.txtUnidad2.AcceptsTab = True
        Me.txtUnidad2.MaxLength = 7
        Me.txtUnidad2.Bounds = New System.Drawing.Rectangle(88, 128, 56, 20)
        Me.txtUnidad1.AcceptsReturn = True
        Me.txtUnidad1.AcceptsTab = True
        Me.txtUnidad1.MaxLength = 7
        Me.txtUnidad1.Bounds = New System.Drawing.Rectangle(8, 128, 56, 20)
        Me.txtUnidad3.AcceptsReturn = True
        Me.txtUnidad3.AcceptsTab = True
        Me.txtUnidad3.MaxLength = 7
        Me.txtUnidad3.Bounds = New System.Drawing.Rectangle(168, 128, 56, 20)
        Me.txtUnidad4.AcceptsReturn = True
        Me.txtUnidad4.AcceptsTab = True
        Me.txtUnidad4.MaxLength = 7
        Me.txtUnidad4.Bounds = New System.Drawing.Rectangle(168, 128, 56, 20)


        Me.imgList.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
        Me.imgList.Images.Add(CType(resources.GetObject("resource1"), System.Drawing.Image))
        Me.imgList.Images.Add(CType(resources.GetObject("resource2"), System.Drawing.Image))
        Me.imgList.Images.Add(CType(resources.GetObject("resource3"), System.Drawing.Image))
        Me.imgList.Images.Add(CType(resources.GetObject("resource4"), System.Drawing.Image))
        Me.imgList.ImageSize = New System.Drawing.Size(16, 16)
        Me.cmnuBuscar.MenuItems.Add(Me.mnuBuscarCodArticulo)
        Me.cmnuBuscar.MenuItems.Add(Me.mnuBuscarDescripcion)
        Me.cmnuBuscar.MenuItems.Add(Me.mnuBuscarCodFamilia)
        Me.cmnuBuscar.MenuItems.Add(Me.mnuBuscarListaFamilias)
        Me.cmnuBuscar.MenuItems.Add(Me.mnuBuscarListaArticulos)
        Me.mnuMain.MenuItems.Add(Me.mnuOpciones)
        Me.mnuMain.MenuItems.Add(Me.mnuNavegar)
        Me.mnuOpciones.MenuItems.Add(Me.mnuCambiarOferta)
        Me.mnuOpciones.MenuItems.Add(Me.mnuAnular)
        Me.mnuOpciones.MenuItems.Add(Me.mnuDatosClientes)
        Me.mnuOpciones.MenuItems.Add(Me.mnuNota)
        Me.mnuOpciones.MenuItems.Add(Me.mnuTotales)
        Me.mnuOpciones.MenuItems.Add(Me.mnuVerFoto)
        Me.mnuOpciones.MenuItems.Add(Me.mnuVerDatosExtra)
        Me.mnuOpciones.MenuItems.Add(Me.mnuCalculadora)
        Me.mnuNavegar.MenuItems.Add(Me.mnuNavPrimero)
        Me.mnuNavegar.MenuItems.Add(Me.mnuNavAnterior)
        Me.mnuNavegar.MenuItems.Add(Me.mnuNavNuevo)
        Me.mnuNavegar.MenuItems.Add(Me.mnuNavSiguiente)
        Me.mnuNavegar.MenuItems.Add(Me.mnuNavUltimo)
        Me.tbMain.Buttons.Add(Me.tbBuscar)
        Me.tbMain.Buttons.Add(Me.tbSeparator1)
        Me.tbMain.Buttons.Add(Me.tbAgregar)
        Me.tbMain.Buttons.Add(Me.tbBorrar)
        Me.tbMain.Buttons.Add(Me.tbSeparator2)
        Me.tbMain.Buttons.Add(Me.tbFinalizarNota)
        Me.tbMain.ImageList = Me.imgList
        Me.tbMain.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.tbBuscar.DropDownMenu = Me.cmnuBuscar
        Me.tbBuscar.ImageIndex = 3
        Me.tbBuscar.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        Me.tbSeparator1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        Me.tbAgregar.ImageIndex = 1
        Me.tbBorrar.ImageIndex = 2
        Me.tbSeparator2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        Me.tbFinalizarNota.ImageIndex = 4


        Me.txtPrecio.AcceptsReturn = True
        Me.txtPrecio.AcceptsTab = True
        Me.txtPrecio.MaxLength = 7
        Me.txtPrecio.Bounds = New System.Drawing.Rectangle(58, 55, 58, 20)
        Me.sbrNav.LargeChange = 1
        Me.sbrNav.Maximum = 1
        Me.sbrNav.Bounds = New System.Drawing.Rectangle(228, 0, 13, 186)
        Me.picBuscarArticulo.Bounds = New System.Drawing.Rectangle(192, 7, 20, 20)
        Me.picRegalo.Bounds = New System.Drawing.Rectangle(136, 56, 24, 24)
        Me.picHistorico.Bounds = New System.Drawing.Rectangle(162, 56, 24, 24)
        Me.picConsumos.Bounds = New System.Drawing.Rectangle(188, 56, 24, 24)

        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ControlBox = False
        Me.txtObservaciones.Parent = Me
        Me.lblExistencias3.Parent = Me
        Me.lblExistencias2.Parent = Me
        Me.cmbObservaciones.Parent = Me
        Me.lblUnidad3.Parent = Me
        Me.lblUnidad2.Parent = Me
        Me.lblUnidad1.Parent = Me
        Me.lblPrecio.Parent = Me
        Me.txtDescArticulo.Parent = Me
        Me.txtCodArticulo.Parent = Me
        Me.Label1.Parent = Me
        Me.lblExistencias1.Parent = Me
        Me.lblDesc3.Parent = Me
        Me.lblDesc2.Parent = Me
        Me.lblDesc1.Parent = Me
        Me.Panel1.Parent = Me
        Me.txtDesc1.Parent = Me
        Me.txtDesc2.Parent = Me
        Me.txtDesc3.Parent = Me
        Me.txtUnidad2.Parent = Me
        Me.txtUnidad1.Parent = Me
        Me.txtUnidad3.Parent = Me
        Me.txtUnidad4.Parent = Me
        Me.txtPrecio.Parent = Me
        Me.cmbPrecios.Parent = Me
        Me.sbrNav.Parent = Me
        Me.picBuscarArticulo.Parent = Me
        Me.picRegalo.Parent = Me
        Me.picHistorico.Parent = Me
        Me.picConsumos.Parent = Me
        Me.tbMain.Parent = Me
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
    End Sub

    ''' <summary>
    ''' Binds each numeric field to an input controller on the shared teclado and registers the
    ''' fields with m_ControlFocus.
    ''' </summary>
    Private Sub ConfigurarTextBox()

        ' Price and discounts use the unsigned format, while the four quantity fields below use
        ' the signed one, so only quantities accept a minus sign.
        controller1 = New PocketPC.Intersoft.Controls.TextBoxController(txtDesc1, teclado, _
                    TextBoxController.tbFormats.UnsignedFixedPointNumber, 3)


        ' txtDesc2 and txtDesc3 get identical controller settings, with 2 and an extra 100 that
        ' txtDesc1 does not pass, so a change to one usually belongs on the other too.
        controller2 = New PocketPC.Intersoft.Controls.TextBoxController(txtDesc2, teclado, _
                    TextBoxController.tbFormats.UnsignedFixedPointNumber, 2, , , 100)

        controller3 = New PocketPC.Intersoft.Controls.TextBoxController(txtDesc3, teclado, _
                    TextBoxController.tbFormats.UnsignedFixedPointNumber, 2, , , 100)

        ' The price box uses the unsigned format like the discounts; its focus handlers keep its
        ' starting text in m_strPrecio, not m_strTextoAlEntrar.
        controller4 = New PocketPC.Intersoft.Controls.TextBoxController(txtPrecio, teclado, _
                    TextBoxController.tbFormats.UnsignedFixedPointNumber, 4)

        controller5 = New PocketPC.Intersoft.Controls.TextBoxController(txtUnidad1, teclado, _
                   TextBoxController.tbFormats.SignedFixedPointNumber, 4)

        controller6 = New PocketPC.Intersoft.Controls.TextBoxController(txtUnidad2, teclado, _
                   TextBoxController.tbFormats.SignedFixedPointNumber, 4)

        controller7 = New PocketPC.Intersoft.Controls.TextBoxController(txtUnidad3, teclado, _
                   TextBoxController.tbFormats.SignedFixedPointNumber, 4)

        ' txtUnidad4 has the same bounds as txtUnidad3, so the two occupy one spot on screen.
        controller8 = New PocketPC.Intersoft.Controls.TextBoxController(txtUnidad4, teclado, _
                   TextBoxController.tbFormats.SignedFixedPointNumber, 4)


        ' SiguienteControl moves through these boxes with m_ControlFocus.Siguiente, so the order
        ' they are added is the order Enter and the keypad's OK key follow.
        m_ControlFocus = New PocketPC.Intersoft.Controls.cControlFocus

        ' Added first: Enter here runs the article lookup before the focus moves on.
        m_ControlFocus.Agregar(txtCodArticulo)
        m_ControlFocus.Agregar(txtPrecio)

        m_ControlFocus.Agregar(txtDesc1)
        m_ControlFocus.Agregar(txtDesc2)
        m_ControlFocus.Agregar(txtDesc3)

        ' All four unit boxes are registered, even though txtUnidad3 and txtUnidad4 share one
        ' spot.
        m_ControlFocus.Agregar(txtUnidad1)
        m_ControlFocus.Agregar(txtUnidad2)
        m_ControlFocus.Agregar(txtUnidad3)
        m_ControlFocus.Agregar(txtUnidad4)

        ' Added last, so going past it makes SiguienteControl save the line.
        m_ControlFocus.Agregar(txtObservaciones)

        ' txtObservaciones sits at the same origin as cmbObservaciones but is 16 pixels narrower
        ' (201 against 217), so bringing it to front leaves the combo's right edge visible.
        Me.txtObservaciones.BringToFront()

    End Sub

End Class
