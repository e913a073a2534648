''' <summary>
''' Lets the user pick one return line type from up to six candidates stored in fields 45 to 50 of a
''' note type row, then reports the choice. The caller calls Inicializar with the row to fill
''' listDevolucion and then MostrarForm to show the dialog. Aceptar and Cancelar record the outcome
''' in m_ExitSeleccion and close the form. Afterwards the caller reads ExitSeleccion and, only when
''' it is c_ES_OK, TipoDevolucion.
''' </summary>
Public Class frmSelTipoDevolucion
    Public Enum eExitSeleccion
        c_ES_CANCEL = 0
        c_ES_OK = 1
    End Enum

    ''' <summary>
    ''' Starts as cancel, so any close that does not go through Aceptar reports a cancellation.
    ''' </summary>
    Dim m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL
    ''' <summary>
    ''' Holds the enum's default value until Aceptar copies the selected item's data here, so it
    ''' only has meaning when m_ExitSeleccion is c_ES_OK.
    ''' </summary>
    Dim m_objTipoDevolucion As PocketPC.Intersoft.Database.Tablas.Temporales.CNotaLineaData.eNotaLineaTipo

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()
        InicializarDisposicionControles()
        ' Captions are translated after InicializarDisposicionControles has laid out the controls.
        Traducir(Me.mnuAceptar, "Aceptar")
        Traducir(Me.mnuCancelar, "Cancelar")
        Traducir(Me.Label1, "Por Favor, Selecione El Tipo De Devolucion")
        Traducir(Me, "Tipo de Devolucion")
    End Sub

    Public ReadOnly Property ExitSeleccion() As eExitSeleccion
        Get
            Return m_ExitSeleccion
        End Get
    End Property

    Public ReadOnly Property TipoDevolucion() As PocketPC.Intersoft.Database.Tablas.Temporales.CNotaLineaData.eNotaLineaTipo
        Get
            Return m_objTipoDevolucion
        End Get
    End Property

    ''' <summary>
    ''' Set to True while Inicializar fills the list and back to False once it is filled.
    ''' </summary>
    Dim m_bLoading As Boolean = True

    ''' <summary>
    ''' Always returns True and only adds items, so a second call on the same form appends to the
    ''' existing list.
    ''' </summary>
    Public Function Inicializar(ByVal objTipoNota As PocketPC.Intersoft.Database.CFileRow) As Boolean
        Dim objError As New Intersoft.Errors.CErrorDesc
        Dim sDevolucion As String
        Dim objItem As PocketPC.Intersoft.Controls.CListItem
        Dim eTipoLinea As PocketPC.Intersoft.Database.Tablas.Temporales.CNotaLineaData.eNotaLineaTipo

        'Ponemos esta variable para evitar efectos colaterales.
        m_bLoading = True

        'Primer Tipo Devolucion.
        sDevolucion = objTipoNota.Value(45)
        ' An empty field means that slot has no type configured and is skipped.
        If sDevolucion.Length > 0 Then
            eTipoLinea = PocketPC.Intersoft.Database.Tablas.Temporales.CNotaLineaData.StringToTipoLinea(sDevolucion)
            ' Field values that convert to a non-return line type are dropped, so the list can
            ' hold fewer than six entries or none at all. If two fields hold the same type, that
            ' type appears twice.
            If PocketPC.Intersoft.Database.Tablas.Temporales.CNotaLineaData.EsDevolucion(eTipoLinea) Then
                ' The item shows the type's description text and carries the enum value as its
                ' item data, which Aceptar reads back.
                objItem = New PocketPC.Intersoft.Controls.CListItem( _
                                PocketPC.Intersoft.Database.Tablas.Temporales.CNotaLineaData.TipoLineaToDescripcion(eTipoLinea), _
                                eTipoLinea)
                listDevolucion.Items.Add(objItem)
            End If
        End If

        'Segunda Tipo Devolucion.
        sDevolucion = objTipoNota.Value(46)
        ' The same skip, convert and filter steps are applied to fields 46 through 50, in field
        ' order, so list order follows field order.
        If sDevolucion.Length > 0 Then
            eTipoLinea = PocketPC.Intersoft.Database.Tablas.Temporales.CNotaLineaData.StringToTipoLinea(sDevolucion)
            If PocketPC.Intersoft.Database.Tablas.Temporales.CNotaLineaData.EsDevolucion(eTipoLinea) Then
                objItem = New PocketPC.Intersoft.Controls.CListItem( _
                                PocketPC.Intersoft.Database.Tablas.Temporales.CNotaLineaData.TipoLineaToDescripcion(eTipoLinea), _
                                eTipoLinea)
                listDevolucion.Items.Add(objItem)
            End If
        End If

        'Tercer Tipo Devolucion.
        sDevolucion = objTipoNota.Value(47)
        If sDevolucion.Length > 0 Then
            eTipoLinea = PocketPC.Intersoft.Database.Tablas.Temporales.CNotaLineaData.StringToTipoLinea(sDevolucion)
            If PocketPC.Intersoft.Database.Tablas.Temporales.CNotaLineaData.EsDevolucion(eTipoLinea) Then
                objItem = New PocketPC.Intersoft.Controls.CListItem( _
                                PocketPC.Intersoft.Database.Tablas.Temporales.CNotaLineaData.TipoLineaToDescripcion(eTipoLinea), _
                                eTipoLinea)
                listDevolucion.Items.Add(objItem)
            End If
        End If

        'Cuarto Tipo Devolucion.
        sDevolucion = objTipoNota.Value(48)
        If sDevolucion.Length > 0 Then
            eTipoLinea = PocketPC.Intersoft.Database.Tablas.Temporales.CNotaLineaData.StringToTipoLinea(sDevolucion)
            If PocketPC.Intersoft.Database.Tablas.Temporales.CNotaLineaData.EsDevolucion(eTipoLinea) Then
                objItem = New PocketPC.Intersoft.Controls.CListItem( _
                                PocketPC.Intersoft.Database.Tablas.Temporales.CNotaLineaData.TipoLineaToDescripcion(eTipoLinea), _
                                eTipoLinea)
                listDevolucion.Items.Add(objItem)
            End If
        End If

        'Quinto Tipo Devolucion.
        sDevolucion = objTipoNota.Value(49)
        If sDevolucion.Length > 0 Then
            eTipoLinea = PocketPC.Intersoft.Database.Tablas.Temporales.CNotaLineaData.StringToTipoLinea(sDevolucion)
            If PocketPC.Intersoft.Database.Tablas.Temporales.CNotaLineaData.EsDevolucion(eTipoLinea) Then
                objItem = New PocketPC.Intersoft.Controls.CListItem( _
                                PocketPC.Intersoft.Database.Tablas.Temporales.CNotaLineaData.TipoLineaToDescripcion(eTipoLinea), _
                                eTipoLinea)
                listDevolucion.Items.Add(objItem)
            End If
        End If

        'Sexto Tipo Devolucion.
        sDevolucion = objTipoNota.Value(50)
        If sDevolucion.Length > 0 Then
            eTipoLinea = PocketPC.Intersoft.Database.Tablas.Temporales.CNotaLineaData.StringToTipoLinea(sDevolucion)
            If PocketPC.Intersoft.Database.Tablas.Temporales.CNotaLineaData.EsDevolucion(eTipoLinea) Then
                objItem = New PocketPC.Intersoft.Controls.CListItem( _
                                PocketPC.Intersoft.Database.Tablas.Temporales.CNotaLineaData.TipoLineaToDescripcion(eTipoLinea), _
                                eTipoLinea)
                listDevolucion.Items.Add(objItem)
            End If
        End If

        m_bLoading = False
        Inicializar = True
    End Function

    Private Sub mnuAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
        Aceptar()
    End Sub

    ''' <summary>
    ''' Shared by the Aceptar menu item and the Enter key.
    ''' </summary>
    Private Sub Aceptar()
        Dim objError As New Intersoft.Errors.CErrorDesc
        Dim objItem As PocketPC.Intersoft.Controls.CListItem

        objItem = CType(listDevolucion.SelectedItem, PocketPC.Intersoft.Controls.CListItem)
        ' With nothing selected the dialog stays open and shows a message, so an OK result always
        ' comes with a type.
        If objItem Is Nothing Then
            MsgBox(Traducir("Debe seleccionar un elemento de la lista"))
        Else
            m_objTipoDevolucion = objItem.m_ItemData
            m_ExitSeleccion = eExitSeleccion.c_ES_OK
            ' Both Aceptar and Cancelar close with DialogResult.OK, so callers tell them apart by
            ' ExitSeleccion, not by the dialog result.
            CerrarForm(System.Windows.Forms.DialogResult.OK)
        End If

    End Sub

    Private Sub mnuCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click
        Cancelar()
    End Sub

    ''' <summary>
    ''' Shared by the Cancelar menu item and the Escape key, and leaves m_objTipoDevolucion
    ''' unchanged.
    ''' </summary>
    Private Sub Cancelar()
        m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
        CerrarForm(System.Windows.Forms.DialogResult.OK)
    End Sub

    Private Sub listDevolucion_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles listDevolucion.KeyPress
        ' Enter and Escape only reach this handler while the list has focus.
        If e.KeyChar = ChrW(Keys.Enter) Then
            Aceptar()
        ElseIf e.KeyChar = ChrW(Keys.Escape) Then
            Cancelar()
        End If
    End Sub

    Public Overloads Overrides Function MostrarForm(ByVal frmParent As System.Windows.Forms.Form, Optional ByVal bWaitLoop As Boolean = True) As System.Windows.Forms.DialogResult
        ' The list gets focus before the base class shows the form, so the keyboard shortcuts work
        ' without the user tapping the list first.
        listDevolucion.Focus()
        ' With bWaitLoop True by default, the base call presumably waits until the form closes, so
        ' the result is ready when this returns.
        MostrarForm = MyBase.MostrarForm(frmParent, bWaitLoop)
    End Function


End Class
