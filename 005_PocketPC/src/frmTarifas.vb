Public Class frmTarifas

    'Dentro de esta clase todas las traducciones, tamaños y ubicaciones
    'estan inicializadas en : 
    ' Sub New(), InitializeComponent().

    Inherits frmBase

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Call InicializarDisposicionControles()

        'Traduccion de controles del formulario.
        Call Traducir(Me.cmdAceptar, "Aceptar")
        Call Traducir(Me.Label1, "Seleccione la tarifa del Articulo:")
        Call Traducir(Me.cmdCancelar, "Cancelar")
        Call Traducir(Me, "Tarifas")

        ' Add any initialization after the InitializeComponent() call

    End Sub

#Region "Enumeraciones publicas"
    Public Enum eExitSeleccion
        c_ES_CANCEL = 0
        c_ES_OK = 1
    End Enum

#End Region

#Region "Variables privadas"
    ''' <summary>
    ''' Starts as cancel, so the form reports cancel unless Aceptar stores a choice.
    ''' </summary>
    Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL
    Private m_Tarifa As Decimal

#End Region

#Region "Propiedades publicas"

    Public ReadOnly Property ExitSeleccion() As eExitSeleccion
        Get
            Return m_ExitSeleccion
        End Get
    End Property

    Public ReadOnly Property Tarifa() As Decimal
        Get
            Return m_Tarifa
        End Get
    End Property
#End Region

#Region "Métodos públicos"
    ''' <summary>
    ''' Fills the list with one row for each of the article's ten tariffs that has an amount. Always
    ''' returns True.
    ''' </summary>
    Public Function Inicializar(ByVal drArticulo As Intersoft.Database.CFileRow) As Boolean
        Dim nIndice As Integer
        Dim lstArt As ListViewItem
        Dim lTarifa As Decimal
        Dim bRes As Boolean

        'Gestion de la lista.
        Me.lvwTarifa.Columns.Clear()
        Me.lvwTarifa.Items.Clear()

        'Añadimos los campos y formatos de la lista de tarifas.
        Me.lvwTarifa.View = View.Details
        Me.lvwTarifa.FullRowSelect = True
        'Ponemos las cabeceras del ListView.
        Me.lvwTarifa.Columns.Add(Traducir("Tarifa"), 100, HorizontalAlignment.Left)
        Me.lvwTarifa.Columns.Add(Traducir("Importe"), 100, HorizontalAlignment.Right)

        ' The shared tariff-name object is created on first use, so it is never Nothing in the
        ' loop below.
        If PocketPC.Intersoft.Preventa.cNombreTarifas.g_objNombreTarifa Is Nothing Then
            PocketPC.Intersoft.Preventa.cNombreTarifas.g_objNombreTarifa = New PocketPC.Intersoft.Preventa.cNombreTarifas
        End If

        For nIndice = 1 To 10
            lTarifa = drArticulo.Value(Intersoft.Database.Tablas.Importacion.CArticuloData.CampoIndexTarifa(nIndice))

            ' A value of -1 marks a tariff the article does not have. Those slots are skipped, so
            ' a row's position need not match its tariff number.
            If lTarifa <> -1 Then
                ' A tariff with an empty name is shown by number instead, e.g. "Tarifa 3".
                If PocketPC.Intersoft.Preventa.cNombreTarifas.g_objNombreTarifa.Nombre(nIndice) = "" Then
                    lstArt = New ListViewItem(Traducir("Tarifa " & nIndice.ToString))
                Else
                    lstArt = New ListViewItem(PocketPC.Intersoft.Preventa.cNombreTarifas.g_objNombreTarifa.Nombre(nIndice))
                End If
                lstArt.SubItems.Add(lTarifa)
                Me.lvwTarifa.Items.Add(lstArt)
            End If
        Next

        bRes = True

        Return bRes

    End Function
#End Region


    ''' <summary>
    ''' Gestor del boton aceptar
    ''' </summary>
    ''' <remarks>Comprueba la lista que tiene seleccionada y Guarda el valor seleccionado</remarks>
    Private Sub cmdAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAceptar.Click
        Dim lstRad As ListViewItem

        ' Sacamos el valor de la lista
        If Me.lvwTarifa.SelectedIndices.Count = 0 Then
            ' With no row selected the form stays open and Aceptar is disabled.
            Me.cmdAceptar.Enabled = False
        Else
            lstRad = Me.lvwTarifa.Items.Item(Me.lvwTarifa.SelectedIndices(0))
            ' The amount is read back from the text of the second column, so that text must
            ' convert back to Decimal.
            m_Tarifa = lstRad.SubItems(1).Text
            Me.m_ExitSeleccion = eExitSeleccion.c_ES_OK

            Me.CerrarForm(Windows.Forms.DialogResult.OK)
        End If
    End Sub

    ''' <summary>
    ''' Gestor del cambio de seleccion de la lista
    ''' </summary>
    ''' <remarks>Vuelve a habilitar Aceptar al seleccionar una tarifa</remarks>
    Private Sub lvwTarifa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwTarifa.SelectedIndexChanged
        If Me.lvwTarifa.SelectedIndices.Count > 0 Then
            Me.cmdAceptar.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Gestor del boton cancelar
    ''' </summary>
    ''' <remarks>Cierra el formulario y devuelve el resultado a la llamada</remarks>
    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Me.m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL

        ' Cancel also closes with DialogResult.OK, so callers must check ExitSeleccion to tell the
        ' two buttons apart.
        Me.CerrarForm(Windows.Forms.DialogResult.OK)
    End Sub

End Class
