' Builds the sales-entry form: the constructor creates and lays out the designer controls, loads
' four icons from embedded resources into picture boxes, prepares the on-screen keypad and text
' boxes, and sets the translated texts of labels and menu items. Each icon comes in a colour or a
' monochrome variant chosen by the device's display, and the resource stream behind each bitmap is
' kept in m_imgStreams at a fixed index. Dispose undoes that pairing in order: it detaches and
' disposes the four bitmaps first, then the streams they were read from, and only then runs the
' base form's cleanup.
#Region "Imports"
Imports System.Data.SqlTypes
Imports Microsoft.Win32

#End Region

Partial Public Class frmVenta
    Inherits frmBase

#Region "Propiedades"
    ''' <summary>
    ''' Shared, so a single reference exists for the whole class rather than one per form instance;
    ''' the constructor does not assign it.
    ''' </summary>
    Public Shared g_frmVenta As frmVenta

    Private m_iCurLinea As Integer
    Private m_bRegalo As Boolean
    Private m_strPrecio As String
    ''' <summary>
    ''' These loading flags start False on every new instance, so a fresh form never begins in a
    ''' loading state.
    ''' </summary>
    Private m_bLoadingCombo As Boolean = False
    Private m_bLoadingScrollBar As Boolean = False
    Private m_bLoadingScrollBarByCancelChanges As Boolean = False
    Private m_bHistoricosPressed As Boolean = False
    Private m_bModificado As Boolean

    Private m_objNota As Intersoft.Preventa.CNota
    Private m_posClienteDeRuta As Integer
    Private m_objLineaNota As Intersoft.Preventa.CLineaNota

    'Controladores para los textbox
    Private teclado As Intersoft.Controls.NumberPanel
    Private controller1 As Intersoft.Controls.TextBoxController
    Private controller2 As Intersoft.Controls.TextBoxController
    Private controller3 As Intersoft.Controls.TextBoxController
    Private controller4 As Intersoft.Controls.TextBoxController
    Private controller5 As Intersoft.Controls.TextBoxController
    Private controller6 As Intersoft.Controls.TextBoxController
    Private controller7 As Intersoft.Controls.TextBoxController
    Private controller8 As Intersoft.Controls.TextBoxController

    Private m_ControlFocus As Intersoft.Controls.cControlFocus 'Control que tiene el foco

    'Streams de recursos de los iconos, abiertos mientras vivan los bitmaps
    Private m_imgStreams(3) As System.IO.Stream

    ''' <summary>
    ''' WithEvents lets event handlers in the class bind to these controls with Handles clauses; the
    ''' controls themselves are created by InitializeComponent.
    ''' </summary>
    Friend WithEvents mnuNota As System.Windows.Forms.MenuItem
    Friend WithEvents mnuVerDatosExtra As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTotales As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNavegar As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNavPrimero As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNavAnterior As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNavNuevo As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNavSiguiente As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNavUltimo As System.Windows.Forms.MenuItem
    Friend WithEvents mnuBuscarCodArticulo As System.Windows.Forms.MenuItem
    Friend WithEvents mnuBuscarDescripcion As System.Windows.Forms.MenuItem
    Friend WithEvents mnuBuscarCodFamilia As System.Windows.Forms.MenuItem
    Friend WithEvents mnuBuscarListaFamilias As System.Windows.Forms.MenuItem
    Friend WithEvents mnuBuscarListaArticulos As System.Windows.Forms.MenuItem
    Friend WithEvents mnuVerFoto As System.Windows.Forms.MenuItem
    Friend WithEvents picBuscarArticulo As System.Windows.Forms.PictureBox
    Friend WithEvents picRegalo As System.Windows.Forms.PictureBox
    Friend WithEvents picHistorico As System.Windows.Forms.PictureBox
    Friend WithEvents picConsumos As System.Windows.Forms.PictureBox
    Friend WithEvents mnuAnular As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCalculadora As System.Windows.Forms.MenuItem
    Friend WithEvents txtObservaciones As System.Windows.Forms.TextBox
    Friend WithEvents lblExistencias3 As System.Windows.Forms.Label
    Friend WithEvents lblExistencias2 As System.Windows.Forms.Label
    Friend WithEvents cmbObservaciones As System.Windows.Forms.ComboBox
    Friend WithEvents lblUnidad3 As System.Windows.Forms.Label
    Friend WithEvents lblUnidad2 As System.Windows.Forms.Label
    Friend WithEvents lblUnidad1 As System.Windows.Forms.Label
    Friend WithEvents lblPrecio As System.Windows.Forms.Label
    Friend WithEvents txtDescArticulo As System.Windows.Forms.TextBox
    Friend WithEvents txtCodArticulo As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbPrecios As System.Windows.Forms.ComboBox
    Friend WithEvents lblExistencias1 As System.Windows.Forms.Label
    Friend WithEvents lblDesc3 As System.Windows.Forms.Label
    Friend WithEvents lblDesc2 As System.Windows.Forms.Label
    Friend WithEvents lblDesc1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblTipoNota As System.Windows.Forms.TextBox
    Friend WithEvents lblNombreCliente As System.Windows.Forms.TextBox
    Friend WithEvents lblCliente As System.Windows.Forms.Label
    Friend WithEvents tbBuscar As System.Windows.Forms.ToolBarButton
    Friend WithEvents txtUnidad4 As System.Windows.Forms.TextBox
    Friend WithEvents sbrNav As System.Windows.Forms.VScrollBar
    Friend WithEvents lblRazonSocial As System.Windows.Forms.TextBox
    Friend WithEvents tbSeparator2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbFinalizarNota As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbBorrar As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbAgregar As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSeparator1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbMain As System.Windows.Forms.ToolBar
    Friend WithEvents txtDesc2 As System.Windows.Forms.TextBox
    Friend WithEvents txtDesc1 As System.Windows.Forms.TextBox
    Friend WithEvents txtDesc3 As System.Windows.Forms.TextBox
    Friend WithEvents txtPrecio As System.Windows.Forms.TextBox
    Friend WithEvents txtUnidad3 As System.Windows.Forms.TextBox
    Friend WithEvents txtUnidad2 As System.Windows.Forms.TextBox
    Friend WithEvents txtUnidad1 As System.Windows.Forms.TextBox

    ''' <summary>
    ''' The consumption and history forms are held per instance, and their auto-show flags, like the
    ''' two search flags below, start False on each new form.
    ''' </summary>
    Private m_frmConsumo As frmConsumo
    Private m_AutoMostrarConsumo As Boolean = False
    Private m_TipoAceptarConsumo As String

    Private m_frmHistorico As frmHistorico
    Private m_AutoMostrarHistorico As Boolean = False
    Private m_TipoAceptarHistorico As String

    Private m_AutoMostrarBusquedaFamilia As Boolean = False
    Private m_AutoMostrarBusquedaListaArticulos As Boolean = False
#End Region

    ''' <summary>
    ''' Order matters here: InitializeComponent must run first so that every control touched by the
    ''' layout, image, keypad and translation steps already exists.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Establecer posiciones correctas de los controles.
        Me.InicializarDisposicionControles()

        'Cargando bitmap en el pic
        Dim bitBuscarArticulo As Bitmap

        ' Reused for all four icon lookups; each block overwrites it before reading a resource.
        Dim strImgName As String
        ' The resource name is the namespace prefix plus a file name, with the "btnbn_" variant on
        ' monochrome screens; on such a device this block yields g_NamespaceName &
        ' ".btnbn_search.gif" instead of g_NamespaceName & ".btn_search.gif".
        If Not Intersoft.Tools.PocketPC.CSystemInfo.IsMonocromo Then
            strImgName = Intersoft.Controls.CMenuArea.g_NamespaceName & ".btn_search.gif"
        Else
            strImgName = Intersoft.Controls.CMenuArea.g_NamespaceName & ".btnbn_search.gif"
        End If

        ' GetManifestResourceStream returns Nothing when no resource has that exact name, and
        ' constructing a Bitmap from Nothing then throws, so a misspelt or missing icon aborts the
        ' constructor.
        m_imgStreams(0) = Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(strImgName)
        bitBuscarArticulo = New Bitmap(m_imgStreams(0))
        Me.picBuscarArticulo.Image = bitBuscarArticulo

        Dim bitRegalo As Bitmap
        If Not Intersoft.Tools.PocketPC.CSystemInfo.IsMonocromo Then
            strImgName = Intersoft.Controls.CMenuArea.g_NamespaceName & ".btn_regalo.gif"
        Else
            strImgName = Intersoft.Controls.CMenuArea.g_NamespaceName & ".btnbn_regalo.gif"
        End If
        ' Index 1 holds the gift icon's stream; indices 0 to 3 map to search, gift, history and
        ' consumption, matching the four slots of m_imgStreams(3), whose VB bound is the last
        ' index.
        m_imgStreams(1) = Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(strImgName)
        bitRegalo = New Bitmap(m_imgStreams(1))
        Me.picRegalo.Image = bitRegalo

        Dim bitHistorico As Bitmap
        If Not Intersoft.Tools.PocketPC.CSystemInfo.IsMonocromo Then
            strImgName = Intersoft.Controls.CMenuArea.g_NamespaceName & ".btn_historico.gif"
        Else
            strImgName = Intersoft.Controls.CMenuArea.g_NamespaceName & ".btnbn_historico.gif"
        End If
        ' Index 2 belongs to the history icon; Dispose releases all four slots together, so the
        ' indices only need to stay distinct.
        m_imgStreams(2) = Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(strImgName)
        bitHistorico = New Bitmap(m_imgStreams(2))
        Me.picHistorico.Image = bitHistorico

        Dim bitConsumo As Bitmap
        If Not Intersoft.Tools.PocketPC.CSystemInfo.IsMonocromo Then
            strImgName = Intersoft.Controls.CMenuArea.g_NamespaceName & ".btn_consumo.gif"
        Else
            strImgName = Intersoft.Controls.CMenuArea.g_NamespaceName & ".btnbn_consumo.gif"
        End If
        ' Last slot of the stream array; adding a fifth icon would need a larger array bound as
        ' well as a matching entry in Dispose's picture-box list.
        m_imgStreams(3) = Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(strImgName)
        bitConsumo = New Bitmap(m_imgStreams(3))
        Me.picConsumos.Image = bitConsumo

        'Configurar text_boxes
        Me.CrearTeclado()
        ' Runs after CrearTeclado, keeping the keypad's creation ahead of the text-box
        ' configuration.
        Me.ConfigurarTextBox()

        ' Labels are cast to Control before being passed to Traducir, whereas menu items are
        ' passed as they are; the second argument is the Spanish key text for each item.
        Me.Traducir(CType(Me.lblUnidad3, Control), "Peso")
        Me.Traducir(CType(Me.lblUnidad2, Control), "Unidades")
        Me.Traducir(CType(Me.lblUnidad1, Control), "Cajas")
        Me.Traducir(CType(Me.lblPrecio, Control), "Precio")
        Me.Traducir(CType(Me.Label1, Control), "Articulo")
        Me.Traducir(CType(Me.lblTipoNota, Control), "Pedido Factura")
        Me.Traducir(CType(Me.lblCliente, Control), "Cliente:")
        Me.Traducir(mnuBuscarCodArticulo, "Codigo Articulo")
        Me.Traducir(mnuBuscarDescripcion, "Descripcion")
        Me.Traducir(mnuBuscarCodFamilia, "Codigo Familia")
        Me.Traducir(mnuBuscarListaFamilias, "Lista Familias")
        Me.Traducir(mnuBuscarListaArticulos, "Lista Articulos")
        Me.Traducir(mnuCambiarOferta, "Cambiar Oferta")
        Me.Traducir(mnuAnular, "Anular")
        Me.Traducir(mnuDatosClientes, "Ver Datos Cliente")
        Me.Traducir(mnuNota, "Ver Nota")
        Me.Traducir(mnuTotales, "Ver Totales")
        Me.Traducir(mnuVerFoto, "Ver Foto")
        Me.Traducir(mnuNavegar, "Nav")
        Me.Traducir(mnuNavPrimero, "Primero")
        Me.Traducir(mnuNavAnterior, "Anterior")
        Me.Traducir(mnuNavNuevo, "->Nuevo")
        Me.Traducir(mnuNavSiguiente, "Siguiente")
        Me.Traducir(mnuNavUltimo, "Último")
        Me.Traducir(mnuOpciones, "Varios")
        Me.Traducir(mnuVerDatosExtra, "Datos Articulo")
        Me.Traducir(mnuCalculadora, "Calculadora")
    End Sub

    'Descartar invalidaciones de clase base para limpiar los componentes
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The bitmaps assigned in the constructor and their resource streams are released here,
        ' before base-class cleanup.
        If disposing Then
            ' The picture boxes are gathered into an inline array so that one loop can release all
            ' four; the Nothing checks allow Dispose to run even when the constructor stopped
            ' partway, before some images were assigned.
            For Each pic As System.Windows.Forms.PictureBox In New System.Windows.Forms.PictureBox() {picBuscarArticulo, picRegalo, picHistorico, picConsumos}
                If pic IsNot Nothing AndAlso pic.Image IsNot Nothing Then
                    Dim img As Image = pic.Image
                    ' The image is detached before it is disposed, so the PictureBox is never left
                    ' holding a disposed bitmap that it might try to paint.
                    pic.Image = Nothing
                    img.Dispose()
                End If
            Next
            ' Streams are released only after every bitmap made from them has been disposed,
            ' because those bitmaps read from their streams for as long as they live.
            For i As Integer = 0 To m_imgStreams.Length - 1
                If m_imgStreams(i) IsNot Nothing Then
                    m_imgStreams(i).Dispose()
                    ' Clearing the slot makes a repeated Dispose(True) skip this stream instead of
                    ' disposing it twice.
                    m_imgStreams(i) = Nothing
                End If
            Next
        End If
        ' Called on both paths; when disposing is False, only the base cleanup runs and the
        ' managed images and streams above are left alone.
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' These designer-created components are declared below Dispose; field order has no effect in
    ''' VB, so they are already available to the constructor's translation calls.
    ''' </summary>
    Friend WithEvents imgList As System.Windows.Forms.ImageList
    Friend WithEvents cmnuBuscar As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuOpciones As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCambiarOferta As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDatosClientes As System.Windows.Forms.MenuItem

End Class
