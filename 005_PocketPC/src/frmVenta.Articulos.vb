' Sets up and drives the article-line part of the sales form. It shows or hides the form's
' controls from the note-type configuration (ConfigTipoNota) and the presentation mode. It loads
' an article, typed as a code or picked as a row, into the current line (m_objLineaNota). It keeps
' the navigation slider, menus and caption in step with the note's lines. A lookup runs
' OnBuscarArticulo, then CargarNuevoArticulo (an optional series search, then creating or changing
' the CLineaNota), then InicializarLinea and ActualizarPantallaConNotaLineaInfo, and ends with
' ActualizarNavegador and ActualizarMenuMantenimiento. m_iCurLinea is -1 while a new line is being
' entered. Errors are caught, published into an IErrorDesc and returned rather than thrown.
#Region "Imports"

Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

Imports PocketPC.Intersoft
Imports PocketPC.Intersoft.Tools
Imports PocketPC.Intersoft.Tools.Web
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.CFields
Imports PocketPC.Intersoft.Database.Tablas
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Preventa

Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Tools.PocketPC

#End Region

Partial Public Class frmVenta
    Inherits PocketPC.frmBase

#Region "Metodos"

    ''' <summary>
    ''' Applies the note type's configuration to the line controls once per note, before any article
    ''' is loaded. Exceptions are published into the returned IErrorDesc, and the wait cursor is
    ''' turned off in Finally on every path.
    ''' </summary>
    Private Function InicializarNota() As IErrorDesc
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "frmVenta::InicializarNota()"
        Dim bRegalo As String
        Try
            CWaitCursor.ShowWaitCursor(True)

            'Creamos el combo segun el tipo de documento:
            If CStr(m_objNota.ConfigTipoNota.Value(66)).ToUpper = "N" Then
                ' Config field 66 equal to "N" always hides the price combo, whatever the
                ' presentation mode says; any other value lets the mode's price visibility decide.
                cmbPrecios.Visible = False
            Else
                cmbPrecios.Visible = m_objNota.ModoPresentacion.Precio.Visible
            End If

            lblPrecio.Text = m_objNota.ModoPresentacion.Precio.Text
            ' Each field follows the same rule: a disabled field in the presentation mode becomes
            ' ReadOnly, so it is still shown but cannot be edited.
            txtPrecio.ReadOnly = Not m_objNota.ModoPresentacion.Precio.Enabled
            txtPrecio.Visible = m_objNota.ModoPresentacion.Precio.Visible

            txtDesc1.ReadOnly = Not m_objNota.ModoPresentacion.Desc1.Enabled
            txtDesc1.Visible = m_objNota.ModoPresentacion.Desc1.Visible
            lblDesc1.Text = m_objNota.ModoPresentacion.Desc1.Text
            txtDesc2.ReadOnly = Not m_objNota.ModoPresentacion.Desc2.Enabled
            txtDesc2.Visible = m_objNota.ModoPresentacion.Desc2.Visible
            lblDesc2.Text = m_objNota.ModoPresentacion.Desc2.Text
            txtDesc3.ReadOnly = Not m_objNota.ModoPresentacion.Desc3.Enabled
            txtDesc3.Visible = m_objNota.ModoPresentacion.Desc3.Visible
            lblDesc3.Text = m_objNota.ModoPresentacion.Desc3.Text

            lblUnidad1.Text = m_objNota.ModoPresentacion.Unidad1.Text
            txtUnidad1.Visible = m_objNota.ModoPresentacion.Unidad1.Visible
            lblUnidad1.Visible = m_objNota.ModoPresentacion.Unidad1.Visible
            ' Stock is shown only when both the unit and its stock flag are visible; a hidden unit
            ' hides its stock even if Existencias1 is visible.
            lblExistencias1.Visible = m_objNota.ModoPresentacion.Unidad1.Visible And m_objNota.ModoPresentacion.Existencias1.Visible

            lblUnidad2.Text = m_objNota.ModoPresentacion.Unidad2.Text
            txtUnidad2.Visible = m_objNota.ModoPresentacion.Unidad2.Visible
            lblUnidad2.Visible = m_objNota.ModoPresentacion.Unidad2.Visible
            lblExistencias2.Visible = m_objNota.ModoPresentacion.Unidad2.Visible And m_objNota.ModoPresentacion.Existencias2.Visible

            lblUnidad3.Text = m_objNota.ModoPresentacion.Unidad3.Text
            txtUnidad3.Visible = m_objNota.ModoPresentacion.Unidad3.Visible
            lblUnidad3.Visible = m_objNota.ModoPresentacion.Unidad3.Visible
            lblExistencias3.Visible = m_objNota.ModoPresentacion.Unidad3.Visible And m_objNota.ModoPresentacion.Existencias3.Visible

            ' Unidad extra ------------------------------------
            ' (no se tiene en cuenta existencias3 porque se comparte precio, existencias y Descuento con la unidad 3, trampilla)
            lblUnidad3.Text = m_objNota.ModoPresentacion.Unidad3.Text
            ' The fourth unit has a text box but no label of its own, so it reuses label 3. That
            ' label is forced visible when unit 4 is shown, even if unit 3 is hidden, and is never
            ' hidden here on unit 4's account.
            txtUnidad4.Visible = m_objNota.ModoPresentacion.Unidad4.Visible
            If m_objNota.ModoPresentacion.Unidad4.Visible Then lblUnidad3.Visible = m_objNota.ModoPresentacion.Unidad4.Visible


            ' Field 2 gives the note-type caption, trimmed of padding.
            lblTipoNota.Text = CStr(m_objNota.ConfigTipoNota.Value(2)).Trim


            ' Por ahora la capacidad de cambiar la oferta en la linea la deshabilitamos.
            mnuCambiarOferta.Enabled = False

            ' Si tiene o no consumos lo ponemos en el picture
            m_TipoAceptarConsumo = CStr(m_objNota.ConfigTipoNota.Value(17)).Trim.ToUpper
            ' Only an exact "N" in field 17 (after Trim and ToUpper) hides the consumption icon;
            ' an empty or any other value shows it. m_TipoAceptarConsumo keeps the normalised
            ' value for use outside this method.
            If m_TipoAceptarConsumo = "N" Then
                picConsumos.Visible = False
            Else
                picConsumos.Visible = True
            End If


            ' Si tiene o no historico lo ponemos en el picture
            m_TipoAceptarHistorico = CStr(m_objNota.ConfigTipoNota.Value(16)).Trim.ToUpper
            ' Field 16 works the same way for the history icon, and its normalised value is kept
            ' in m_TipoAceptarHistorico.
            If m_TipoAceptarHistorico = "N" Then
                picHistorico.Visible = False
            Else
                picHistorico.Visible = True
            End If

            bRegalo = CStr(m_objNota.ConfigTipoNota.Value(18))
            ' Field 18 is a one-character flag that FromCharToBool turns into the gift icon's
            ' visibility.
            picRegalo.Visible = CConversion.FromCharToBool(bRegalo.Trim())
        Catch ex As Exception
            oError.Publish(ex)
        Finally
            CWaitCursor.ShowWaitCursor(False)
        End Try

        Return oError
    End Function

    ''' <summary>
    ''' Recomputes the line's display mode from several sources and applies it to the screen. It
    ''' does nothing when no line is loaded.
    ''' </summary>
    Private Function InicializarLinea() As IErrorDesc
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "frmVenta::InicializarLinea()"
        Dim objModoFinal As CModoDatoGrupo
        Try
            CWaitCursor.ShowWaitCursor(True)

            If Not m_objLineaNota Is Nothing Then

                ' Obtenemos la decoficiacion final, seran los valores por defecto:
                oError = CModoDatoGrupo.GetModoDatoGrupoFinal(m_objNota.ModoPresentacion, m_objLineaNota.DecodificadorCodArticulo.NotaLineaInfo.ModoGrupo, objModoFinal, m_objNota.ConfigTipoNota, m_objNota.Cliente)
                If oError.IsError() Then Return oError

                'Segun el modo de datos actualizamos el objeto de la linea.
                oError = ActualizarPantallaSegunModoDatos(objModoFinal)
                If oError.IsError() Then Return oError
            End If

        Catch ex As Exception
            oError.Publish(ex)
        Finally
            CWaitCursor.ShowWaitCursor(False)
        End Try

        Return oError
    End Function

    ''' <summary>
    ''' Syncs the slider and the navigation menu with the note's line count and m_iCurLinea. The
    ''' slider range is 0..NumRegistros, where the extra last slot stands for the new, unsaved line.
    ''' </summary>
    Public Sub ActualizarNavegador()
        'Nos aseguramos que no se va a volver a cargar las lineas.
        'Cuando llega a este metodo se ha cambiado el valor del slider
        m_bLoadingScrollBar = True

        ' With no lines, navigation and the slider are disabled, and the slider values are left
        ' untouched.
        If m_objNota.Lineas.NumRegistros = 0 Then
            mnuNavegar.Enabled = False
            sbrNav.Enabled = False
        Else
            sbrNav.Enabled = True
            mnuNavegar.Enabled = True
            ' Barra Estado
            sbrNav.Minimum = 0
            sbrNav.Maximum = CType(m_objNota.Lineas.NumRegistros, Integer)

            ' Menu
            If m_iCurLinea = -1 Then
                ' For a new line (m_iCurLinea = -1) the slider sits on the extra slot. For
                ' example, with 3 lines the value is 3, so only First and Last make sense.
                mnuNavPrimero.Enabled = True
                mnuNavAnterior.Enabled = False
                mnuNavSiguiente.Enabled = False
                mnuNavUltimo.Enabled = True
                sbrNav.Value = m_objNota.Lineas.NumRegistros
            Else
                'Ahora actualizamos las posibilidades del menu
                sbrNav.Value = m_iCurLinea

                ' Index 0 disables First and Previous. When it is also the last index (a single
                ' line), Next and Last are disabled too, so all four are off.
                If m_iCurLinea = 0 Then
                    mnuNavPrimero.Enabled = False
                    mnuNavAnterior.Enabled = False
                    If m_iCurLinea = m_objNota.Lineas.NumRegistros - 1 Then
                        mnuNavSiguiente.Enabled = False
                        mnuNavUltimo.Enabled = False
                    Else
                        mnuNavSiguiente.Enabled = True
                        mnuNavUltimo.Enabled = True
                    End If
                Else
                    mnuNavPrimero.Enabled = True
                    mnuNavAnterior.Enabled = True
                    If m_iCurLinea = m_objNota.Lineas.NumRegistros - 1 Then
                        mnuNavSiguiente.Enabled = False
                        mnuNavUltimo.Enabled = False
                    Else
                        mnuNavSiguiente.Enabled = True
                        mnuNavUltimo.Enabled = True
                    End If
                End If
            End If
        End If

        ' A note can only be finished, and its menu used, once it has at least one line.
        If m_objNota.Lineas.NumRegistros = 0 Then
            tbFinalizarNota.Visible = False
            mnuNota.Enabled = False
        Else
            tbFinalizarNota.Visible = True
            mnuNota.Enabled = True
        End If

        'Dejamos que se pueda volver a cargar las lineas 
        'cuando se cambie el scroll
        m_bLoadingScrollBar = False
    End Sub

    ''' <summary>
    ''' Refreshes the form caption and the line-maintenance menu items from m_iCurLinea,
    ''' m_bModificado and the loaded line.
    ''' </summary>
    Private Sub ActualizarMenuMantenimiento()
        Dim sText As String

        tbAgregar.Enabled = True
        tbBorrar.Enabled = True

        'Actualizamos el caption
        If m_iCurLinea = -1 Then
            ' A new line gets no modified marker even if m_bModificado is set.
            sText = String.Format(Traducir("Linea: Nueva de {0}"), m_objNota.Lineas.NumRegistros.ToString)
            Me.Text = sText
        Else
            ' The caption shows a 1-based index. For example, m_iCurLinea = 2 in a 5-line note
            ' gives "Linea: 3 de 5", plus " *" when the line has unsaved changes.
            sText = String.Format(Traducir("Linea: {0} de {1}"), (m_iCurLinea + 1).ToString, m_objNota.Lineas.NumRegistros.ToString)

            If m_bModificado Then
                Me.Text = sText & " *"
            Else
                Me.Text = sText
            End If
        End If

        ' Por ahora la capacidad de cambiar la oferta en la linea la deshabilitamos.
        mnuCambiarOferta.Enabled = False
        If Not m_objLineaNota Is Nothing Then
            ' solo permitimos cambiar varias vecees la oferta si es una nueva linea
            If Not m_objLineaNota.DecodificadorCodArticulo Is Nothing AndAlso Not m_objLineaNota.DecodificadorCodArticulo.ListaOfertas Is Nothing AndAlso m_objLineaNota.DecodificadorCodArticulo.ListaOfertas.Count > 0 Then
                ' The offer menu is enabled only when the article's decoder carries a non-empty
                ' offer list; each part of the chain is checked for Nothing first.
                mnuCambiarOferta.Enabled = True
            End If

            mnuVerFoto.Enabled = m_objLineaNota.TieneImagen
        Else
            ' With no line loaded there is no photo and no stock to show, so the stock labels are
            ' cleared.
            mnuVerFoto.Enabled = False
            lblExistencias1.Text = ""
            lblExistencias2.Text = ""
            lblExistencias3.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Clears the line's input boxes and the price list, then puts focus back on the article code
    ''' so the next entry can start. The observations combo keeps its items.
    ''' </summary>
    Public Sub VaciarControles()
        txtCodArticulo.Text = ""
        txtDesc1.Text = ""
        txtDesc2.Text = ""
        txtDesc3.Text = ""
        txtDescArticulo.Text = ""
        txtObservaciones.Text = ""
        txtPrecio.Text = ""
        txtUnidad1.Text = ""
        txtUnidad2.Text = ""
        txtUnidad3.Text = ""
        txtUnidad4.Text = ""
        cmbPrecios.Items.Clear()
        txtCodArticulo.Focus()
    End Sub

    ''' <summary>
    ''' Sets up the observations controls from config field 42 and fills the combo with stored
    ''' texts. Field 42 "N" hides both controls, "F" allows choosing but not editing, and any other
    ''' value allows free editing.
    ''' </summary>
    Private Function LlenarComboObservaciones() As IErrorDesc
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "frmVenta::LlenarComboObservaciones()"
        Dim oRow As CFileRow
        Dim oTextos As CTextoData
        Dim ListObservaciones As CFileRows
        Dim sObser As String
        Dim sTipoObserv As String

        Dim bAdded As Boolean = False

        Try
            sTipoObserv = CStr(m_objNota.ConfigTipoNota.Value(42))

            Select Case sTipoObserv.ToUpper
                Case "N"
                    cmbObservaciones.Visible = False
                    txtObservaciones.Visible = False
                    ' Returns before the text file is opened, so a hidden combo is never filled.
                    Return oError
                Case "F"
                    cmbObservaciones.Visible = True
                    txtObservaciones.Visible = True
                    txtObservaciones.ReadOnly = True
                Case Else
                    cmbObservaciones.Visible = True
                    txtObservaciones.Visible = True
                    txtObservaciones.ReadOnly = False
            End Select

            ' The combo is cleared first so that repeated calls do not duplicate entries.
            cmbObservaciones.Items.Clear()

            oTextos = New CTextoData()
            ' OpenOrCreate means a missing text file yields empty lists instead of an error.
            oError = oTextos.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If oError.IsError Then Return oError

            ' Texts with code "1" come first in the combo, followed by those with code "3".
            ' ListObservaciones is reused for both lookups.
            oError = oTextos.BuscarPorCodigo("1", ListObservaciones, True)
            If oError.IsError Then Return oError

            For Each oRow In ListObservaciones
                sObser = CStr(oRow.Value(1)).Trim
                ' Each entry is trimmed and capped at 56 characters. For example, a 70-character
                ' text keeps only its first 56.
                If sObser.Length > 56 Then sObser = sObser.Substring(0, 56)
                cmbObservaciones.Items.Add(sObser)
            Next

            oError = oTextos.BuscarPorCodigo("3", ListObservaciones, True)
            If oError.IsError Then Return oError

            For Each oRow In ListObservaciones
                sObser = CStr(oRow.Value(1)).Trim
                If sObser.Length > 56 Then sObser = sObser.Substring(0, 56)
                cmbObservaciones.Items.Add(sObser)
            Next


            oTextos.CerrarFichero()

        Catch ex As Exception
            oError.Publish(ex)
        Finally
            ' Finally also runs on the early error Returns, so the text file object is always
            ' disposed; CerrarFichero is only reached on success.
            If Not oTextos Is Nothing Then
                oTextos.Dispose()
                oTextos = Nothing
            End If
        End Try

        Return oError
    End Function

    Private Sub picBuscarArticulo_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBuscarArticulo.MouseDown
        'Simulamos el efecto de boton pulsado
        Dim oPoint As Point = picBuscarArticulo.Location
        ' Shifts the picture one pixel down and to the right to imitate a pressed button; MouseUp
        ' moves it back by the same amount.
        picBuscarArticulo.Location = New Point(oPoint.X + 1, oPoint.Y + 1)
        picBuscarArticulo.Refresh()
        ' DoEvents lets the moved picture repaint before the handler returns.
        System.Windows.Forms.Application.DoEvents() 'Esto hace que tb.procese otros eventos 
    End Sub

    Private Sub picBuscarArticulo_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBuscarArticulo.MouseUp
        Dim oPoint As Point
        Dim oError As IErrorDesc = New CErrorDesc
        Try
            oPoint = picBuscarArticulo.Location
            ' On release, work passes to SiguienteControl with the code box. Restoring the
            ' position in Finally undoes the press offset even if that call throws.
            SiguienteControl(txtCodArticulo)
        Catch ex As Exception
            oError.Publish(ex)
        Finally
            picBuscarArticulo.Location = New Point(oPoint.X - 1, oPoint.Y - 1)
            picBuscarArticulo.Refresh()
            System.Windows.Forms.Application.DoEvents() 'Esto hace que tb.procese otros eventos 
        End Try
        ' The error is shown only after the picture is back in place.
        oError.MsgBoxError()
    End Sub

    ''' <summary>
    ''' Looks up the article typed in txtCodArticulo and reports through bOk whether a usable line
    ''' resulted. bOk is True only when a line exists and its decoder found an article.
    ''' </summary>
    Private Function OnBuscarArticulo(ByRef bOk As Boolean) As IErrorDesc
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "frmVenta::OnBuscarArticulo"

        Try

            ' An empty code is rejected without touching the current line.
            If txtCodArticulo.Text.Length = 0 Then
                txtDescArticulo.Text = Traducir("**Debe introducir un codigo de articulo**")
                bOk = False
                Return oError
            End If

            ' m_bLoadingCombo is raised for the whole load and lowered in Finally, so code that
            ' checks it can tell when combo changes come from loading.
            m_bLoadingCombo = True
            CWaitCursor.ShowWaitCursor(True)

            ' The four -1 arguments tell the loader to keep the article's own price and discounts.
            oError = CargarNuevoArticulo(txtCodArticulo.Text, -1, -1, -1, -1)

            ' MsgBoxError returns True on an error, in which case bOk is False and the error is
            ' returned.
            If oError.MsgBoxError() Then
                bOk = False
                Return oError
            Else
                ' A load can succeed without error and still find no article; focus then returns
                ' to the code box for another try.
                If m_objLineaNota Is Nothing OrElse m_objLineaNota.DecodificadorCodArticulo.NotaLineaInfo.Articulo Is Nothing Then
                    bOk = False
                    txtCodArticulo.Focus()
                    Return oError
                Else
                    bOk = True
                End If
            End If
        Catch ex As Exception
            oError.Publish(ex, cFunctionName)
        Finally
            m_bLoadingCombo = False

            CWaitCursor.ShowWaitCursor(False)
        End Try

        Return oError
    End Function

    ''' <summary>
    ''' Loads an article from an already-found row. If a line is loaded, its article is replaced;
    ''' otherwise a new CLineaNota is built. The screen is then refreshed. Called when the user
    ''' picks from the article search.
    ''' </summary>
    Private Function CargarNuevoArticulo(ByVal drArticulo As CFileRow) As IErrorDesc
        'Metodo llamado desde frmBuscarArticulo:
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "frmVenta::CargarNuevoArticulo()"
        Dim drArticuloTC As CFileRow
        Dim bModificandoArt As Boolean
        Dim bAuxSerie As Boolean
        Dim bMostrarDatosExtra As Boolean
        Try

            ' Control me pide una serie, si no se mete, no |permitimos venta
            If Not CTallasColores.GlobalTallasColores Is Nothing Then
                ' With the size/colour table active, the article must resolve to a series first.
                ' bModificandoArt is still False at this point, so a failed search always drops
                ' the current line.
                oError = BuscarSeries(drArticuloTC, CStr(drArticulo.Value(0)), bAuxSerie)
                If oError.IsError() Then Return oError

                ' bAuxSerie set means the series search failed. A Nothing series row
                ' (drArticuloTC) with no failure means no single row was chosen: only the
                ' navigator and menu are refreshed, and nothing is loaded.
                If bAuxSerie Then
                    txtDescArticulo.Text = Traducir("**No se ha encontrado el articulo (TC)**")
                    txtCodArticulo.Focus()
                    If bModificandoArt = False Then m_objLineaNota = Nothing
                    Return oError
                End If

                'En el caso que se esta buscando el articulo, se cargan todos los articulos 
                'TC con su descripcion.
                If drArticuloTC Is Nothing Then
                    'Actulizamos el Navegador.
                    ActualizarNavegador()
                    'Actualizamos el menu de mantenimiento de lineas.
                    ActualizarMenuMantenimiento()
                    'Nos salimos.
                    Return oError
                End If
            End If

            ' An existing line keeps its object and changes article through CambiarArticulo, while
            ' a new line is built from the row. bModificandoArt remembers which case applied.
            If Not m_objLineaNota Is Nothing Then
                bModificandoArt = True
                'Si ya existia uno cargado se llama a estos metodos:
                oError = m_objLineaNota.CambiarArticulo(Me, drArticulo, cmbPrecios, txtPrecio)
                If oError.IsError Then Return oError
            Else
                bModificandoArt = False
                m_objLineaNota = New CLineaNota(Me, m_objNota, drArticulo, cmbPrecios, txtPrecio, True)
            End If
            ' A non-sellable article leaves an existing line as it was but discards a line that
            ' was just created.
            If Not m_objLineaNota.DecodificadorCodArticulo.NotaLineaInfo.SePuedeVender Then
                txtDescArticulo.Text = Traducir("**No se puede vender este articulo**")
                If bModificandoArt = False Then m_objLineaNota = Nothing
                Return oError
            Else
                oError = InicializarLinea()
                If oError.IsError() Then Return oError

                ' A new article without its own observations takes the text currently in the
                ' observations box.
                If m_objLineaNota.DecodificadorCodArticulo.NotaLineaInfo.Observaciones.Length = 0 Then m_objLineaNota.DecodificadorCodArticulo.NotaLineaInfo.Observaciones = txtObservaciones.Text
                oError = ActualizarPantallaConNotaLineaInfo(m_objLineaNota.DecodificadorCodArticulo.NotaLineaInfo, False)
                If oError.IsError() Then Return oError

                'Actulizamos el Navegador.
                ActualizarNavegador()

                'Actualizamos menu.
                ActualizarMenuMantenimiento()

                ' The extra data panel is shown after every successful load when the configuration
                ' asks for it.
                CDatosConfigData.GetMostrarDAR(bMostrarDatosExtra)
                If bMostrarDatosExtra Then
                    Me.MostrarDatosExtra()
                End If
            End If
        Catch ex As Exception
            oError.Publish(ex, cFunctionName)
        Finally
        End Try

        Return oError
    End Function

    ''' <summary>
    ''' Loads an article by code, optionally overriding price and discounts. A value of -1 in
    ''' Precio, Desc1, Desc2 or Desc3 means "keep the article's value". Called after a barcode or
    ''' code entry.
    ''' </summary>
    Private Function CargarNuevoArticulo(ByVal txtArticulo As String _
                                            , ByVal Precio As Decimal _
                                            , ByVal Desc1 As Decimal _
                                            , ByVal Desc2 As Decimal _
                                            , ByVal Desc3 As Decimal) As IErrorDesc
        'Metodo llamado desde txtBarcode_Validated:
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "frmVenta::CargarNuevoArticulo()"
        Dim drArticulo As CFileRow
        Dim drArticuloTC As CFileRow
        Dim bModificandoArt As Boolean
        Dim bAuxSerie As Boolean = False
        Dim bmostrarDar As Boolean
        Try

            ' Control me pide una serie, si no se mete, no |permitimos venta
            If Not CTallasColores.GlobalTallasColores Is Nothing Then
                ' As in the row overload, a failed series search clears the current line, because
                ' bModificandoArt is still False here.
                oError = BuscarSeries(drArticuloTC, txtArticulo, bAuxSerie)
                If oError.IsError() Then Return oError

                If bAuxSerie Then
                    txtDescArticulo.Text = Traducir("**No se ha encontrado el articulo (TC)**")
                    txtCodArticulo.Focus()
                    If bModificandoArt = False Then m_objLineaNota = Nothing
                    Return oError
                End If

                'En el caso que se esta buscando el articulo, se cargan todos los articulos 
                'TC con su descripcion.
                If drArticuloTC Is Nothing Then
                    'Actulizamos el Navegador.
                    ActualizarNavegador()
                    'Actualizamos el menu de mantenimiento de lineas.
                    ActualizarMenuMantenimiento()
                    'Nos salimos.
                    Return oError
                End If

                ' When the series search returns a row, its code replaces the typed code for the
                ' rest of the load.
                txtArticulo = CStr(drArticuloTC.Value(0))
            End If

            If Not m_objLineaNota Is Nothing Then
                bModificandoArt = True
                'Si ya existia uno cargado se llama a estos metodos:
                oError = m_objLineaNota.CambiarArticulo(Me, txtArticulo, cmbPrecios, txtPrecio)
                If oError.IsError Then Return oError
            Else
                bModificandoArt = False
                ' The last constructor argument is True only when no price override was given. For
                ' example, Precio = 2.5 builds the line with False, then sets the price to 2.5
                ' further down.
                If Precio = -1 Then
                    If drArticuloTC Is Nothing Then
                        m_objLineaNota = New CLineaNota(Me, m_objNota, txtArticulo, cmbPrecios, txtPrecio, True)
                    Else
                        m_objLineaNota = New CLineaNota(Me, m_objNota, drArticuloTC, cmbPrecios, txtPrecio, True)
                    End If
                Else
                    If drArticuloTC Is Nothing Then
                        m_objLineaNota = New CLineaNota(Me, m_objNota, txtArticulo, cmbPrecios, txtPrecio, False)
                    Else
                        m_objLineaNota = New CLineaNota(Me, m_objNota, drArticuloTC, cmbPrecios, txtPrecio, False)
                    End If

                End If

            End If

            'Comprobamos si el articulo se ha cargado correctamente:
            If m_objLineaNota.DecodificadorCodArticulo.NotaLineaInfo.Articulo Is Nothing Then
                ' The "not found" message is only written when the code box is non-empty, so
                ' loading with a blank box fails silently.
                If txtCodArticulo.Text.Trim <> "" Then txtDescArticulo.Text = Traducir("**No se ha encontrado el articulo**")
                txtCodArticulo.Focus()

                If bModificandoArt = False Then m_objLineaNota = Nothing
                Return oError
            End If
            If Not m_objLineaNota.DecodificadorCodArticulo.NotaLineaInfo.SePuedeVender Then
                txtDescArticulo.Text = Traducir("**No se puede vender este articulo**")
                txtCodArticulo.Focus()
                If bModificandoArt = False Then m_objLineaNota = Nothing
                Return oError
            Else
                ' Overrides are applied after InicializarLinea has set the mode defaults and
                ' before the screen is refreshed. Each -1 leaves its field untouched, so only the
                ' given values replace what the line already holds.
                oError = InicializarLinea()
                If oError.IsError() Then Return oError

                'vemos si cambiamos precio y desc
                If Precio <> -1 Then m_objLineaNota.DecodificadorCodArticulo.NotaLineaInfo.Precio = Precio
                If Desc1 <> -1 Then m_objLineaNota.DecodificadorCodArticulo.NotaLineaInfo.Desc1 = Desc1
                If Desc2 <> -1 Then m_objLineaNota.DecodificadorCodArticulo.NotaLineaInfo.Desc2 = Desc2
                If Desc3 <> -1 Then m_objLineaNota.DecodificadorCodArticulo.NotaLineaInfo.Desc3 = Desc3

                ' A new article without its own observations takes the text currently in the
                ' observations box, as in the row overload.
                If m_objLineaNota.DecodificadorCodArticulo.NotaLineaInfo.Observaciones.Length = 0 Then m_objLineaNota.DecodificadorCodArticulo.NotaLineaInfo.Observaciones = txtObservaciones.Text

                oError = ActualizarPantallaConNotaLineaInfo(m_objLineaNota.DecodificadorCodArticulo.NotaLineaInfo, False)
                If oError.IsError() Then Return oError

                'Actulizamos el Navegador.
                ActualizarNavegador()

                'Actualizamos menu..
                ActualizarMenuMantenimiento()

                ' As in the row overload, the extra data panel is shown after a successful load
                ' when configured.
                CDatosConfigData.GetMostrarDAR(bmostrarDar)
                If bmostrarDar Then
                    MostrarDatosExtra()
                End If
            End If
        Catch ex As Exception
            oError.Publish(ex, cFunctionName)
        Finally
        End Try

        Return oError
    End Function

#End Region
End Class
