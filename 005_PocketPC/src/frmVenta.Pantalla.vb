' Manages the sales-note screen. Inicializar creates a new CNota or loads an existing one, checks
' that its supplier may sell to its client, resets the controls, navigator and menu, initializes
' the note, optionally loads one line and fills the observations combo. The other methods move
' line data in both directions between a CNotaLineaInfo and the text boxes, apply a
' CModoDatoGrupo's captions, visibility and read-only flags, show stock figures and open helper or
' extra-data forms. They share m_objNota and m_objLineaNota, which most methods dereference, so
' Inicializar must have succeeded first. Failures travel back as CErrorDesc values that callers
' test with IsError or MsgBoxError, and Closing disposes the note.
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Preventa
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas

Partial Public Class frmVenta
    Inherits frmBase

#Region "Vars"

#End Region

#Region "Controles"
#End Region

#Region "Eventos"
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Inicializa el formulario administrando la información recibida
    ''' </summary>
    ''' <param name="objTipoNota">Datos del Tipo de nota</param>
    ''' <param name="drCliente">Datos del Cliente</param>
    ''' <param name="IDNota">Id de la nota a cargar en pantalla</param>
    ''' <returns>True or False</returns>
    ''' -----------------------------------------------------------------------------
    Public Function Inicializar(ByVal objTipoNota As CFileRow, _
                                ByVal drCliente As CFileRow, _
                                ByVal posClienteDeRuta As Integer, _
                                Optional ByVal IDNota As Integer = -1, _
                                Optional ByVal Posicion As ePosLinea = ePosLinea.ePos_Nueva, _
                                Optional ByVal drProveedor As CFileRow = Nothing, _
                                Optional ByVal NumPedido As String = "", _
                                Optional ByVal SuPedido As String = "", _
                                Optional ByVal SuProveedor As String = "") As Boolean
        ' SePuedeVenderACliente fills this flag through its argument, and it is read only after
        ' the returned error has been checked.
        Dim bPuedeVender As Boolean
        Dim Err As New CErrorDesc

        ' Any exception raised in the steps below turns off the wait cursor, publishes and shows
        ' the error, and makes Inicializar return False.
        Try

            ' The wait cursor covers only the creation or loading of the note. It is switched off
            ' after that and again in the Catch, so a failure cannot leave it showing.
            PocketPC.Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(True)
            ' Anulamos Lineas
            m_objLineaNota = Nothing

            ' Creamos la Nota
            m_objNota = Nothing
            ' The route position is stored before the note is built so the value is already set
            ' for any later step that reads it.
            m_posClienteDeRuta = posClienteDeRuta

            ' A negative IDNota, which is the -1 default, builds a new note from the type, client,
            ' supplier and order references. Zero or above loads that stored note by id alone, so
            ' the type, client and supplier arguments are not used for it.
            If IDNota < 0 Then
                m_objNota = New CNota(objTipoNota, drCliente, drProveedor, NumPedido, SuPedido, SuProveedor)
            Else
                m_objNota = New CNota(IDNota)
            End If
            PocketPC.Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)
            ' The price buffer and the modified flag are cleared so the note, whether new or
            ' loaded, starts out unchanged.
            m_strPrecio = ""
            m_bModificado = False

            ' Por defecto no permitimos insertar nota
            Dim curPos As Integer = Posicion

            ' Inicializamos el formulario en Nota cargada pero inicialmente en modo Lectura
            m_iCurLinea = -1


            ' ======================= BUSCAMOS EL VENDEDOR ======================= ' 
            Err = m_objNota.SePuedeVenderACliente(bPuedeVender)
            ' Any error from the sales check ends initialization with False before any control is
            ' touched.
            If Err.MsgBoxError Then
                Return False
            End If
            ' When selling is refused, the message is built from supplier field 1 and client field
            ' 2. Borrar then deletes the note before the message is shown, so a refused order is
            ' not kept.
            If Not bPuedeVender Then
                Dim Msg As String
                Dim aux As String
                Msg = Me.Traducir("El proveedor: '")
                aux = m_objNota.Proveedor.Value(1)
                Msg = Msg & aux.Trim() & Me.Traducir("' no puede vender al cliente: '")
                aux = m_objNota.Cliente.Value(2)
                Msg = Msg & aux.Trim() & "'"
                Err = m_objNota.Borrar()
                ' Abandonamos el pedido.
                MsgBox(Msg, MsgBoxStyle.OkOnly)
                Return False
            End If
            ' ======================= VACIAMOS CONTROLES DEL FORMULARIO  ======================= ' 
            VaciarControles()
            ' ======================= ACTUALIZAMOS LA BARRA DE NAVEGACION  ======================= ' 
            ActualizarNavegador()
            ' ======================= ACTUALIZAMOS EL MENU DE MANTENIMIENTO DE PRODUCTO  ======================= ' 
            ActualizarMenuMantenimiento()


            ' The note is initialized only after the controls have been emptied and the navigator
            ' and menu refreshed, so values left from a previous note cannot show through.
            Err = InicializarNota()
            If Err.MsgBoxError Then
                Return False
            End If


            ' Only a non-negative position loads an existing line. A negative position leaves the
            ' form with no line loaded here, and m_iCurLinea keeps the -1 set above.
            If curPos > -1 Then
                ' recuperamos la linea
                Err = CargarLinea(curPos)
                If Err.MsgBoxError Then
                    Return False
                End If

            End If
            ' The observations combo is filled after the line has been loaded.
            Err = LlenarComboObservaciones()
            If Err.MsgBoxError Then
                Return False
            End If

            ' Inicializamos el Nombre del cliente
            lblCliente.Text = Me.Traducir("Cliente:") & CType(m_objNota.Cliente.Value(0), String).Trim()
            lblNombreCliente.Text = CType(m_objNota.Cliente.Value(1), String).Trim()
            lblRazonSocial.Text = CType(m_objNota.Cliente.Value(2), String).Trim()

            ' Inicializamos el Nombre de Tarifas
            '----------------------------
            If cNombreTarifas.g_objNombreTarifa Is Nothing Then
                cNombreTarifas.g_objNombreTarifa = New cNombreTarifas
            End If

        Catch ex As System.Exception
            PocketPC.Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)
            Err.Publish(ex)
            Err.MsgBoxError()
            Return False
        End Try

        ' True is reached only when every step above passed without an error or an exception.
        Return True

    End Function

    ''' <summary>
    ''' Note-type configuration field 5 chooses which selection helper opens on its own. "1" opens
    ''' consumption, "2" history, "3" the family search and "4" the article list. "0" or any other
    ''' value opens nothing. Each case sets its matching m_AutoMostrar flag before calling the
    ''' handler.
    ''' </summary>
    Private Function MostrarAyudaSeleccionArticulo(ByVal frmParent As Form) As CErrorDesc
        Dim Err As New CErrorDesc
        Dim valor As String
        Try

            valor = m_objNota.ConfigTipoNota.Value(5)
            Select Case valor
                Case "0"
                    'Lo carga el propio tel
                Case "1"
                    m_AutoMostrarConsumo = True
                    OnShowConsumos(frmParent)
                Case "2"
                    m_AutoMostrarHistorico = True
                    OnShowHistoricos(frmParent)
                Case "3"
                    m_AutoMostrarBusquedaFamilia = True
                    OnShowListaFamilia(frmParent)
                Case "4" '28 03 2006
                    m_AutoMostrarBusquedaListaArticulos = True
                    OnShowListaArticulos(frmParent)

            End Select
        Catch ex As System.Exception
            ' Exceptions from the handlers are published into the returned CErrorDesc rather than
            ' passed to the caller.
            Err.Publish(ex)
        End Try
        ' The result is returned by assigning it to the function name, so it carries either no
        ' error or the published exception.
        MostrarAyudaSeleccionArticulo = Err
    End Function

#End Region

#Region ""
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Cuando se cierra la ventana debemos hacer un flush de la Nota para que 
    ''' se guarden los cambios.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Sub frmVenta_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' The check lets Closing run even when Inicializar never created a note. Clearing the
        ' field afterwards means later code finds no note instead of a disposed one.
        If Not IsNothing(m_objNota) Then
            m_objNota.Dispose()
            m_objNota = Nothing
        End If
    End Sub


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Actualizar el Objeto NotaLineaInfo de la linea con la informacion que hay en
    ''' pantalla para esta linea.
    ''' </summary>
    ''' <param name="objNotaLineaInfo">Datos de la Linea</param>
    ''' <returns>CErrorDesc</returns>
    ''' -----------------------------------------------------------------------------
    Private Function ActualizarNotaLineaInfoConPantalla(ByRef objNotaLineaInfo As CNotaLineaInfo, _
                                                        Optional ByVal TipoLinea As Temporales.CNotaLineaData.eNotaLineaTipo = Temporales.CNotaLineaData.eNotaLineaTipo.eNLT_VentaNormal) As IErrorDesc

        Dim Err As New CErrorDesc
        ' StrNameFunction is set but not used further in this method.
        Dim StrNameFunction As String = "frmVenta::ActualizarNotaLineaInfoConPantalla()"
        Dim DescPort As String, PrecioPort As String

        Try

            ' Precio
            If txtPrecio.Text.Length = 0 Then
                ' An empty price box stores 0 without checking the permission rule below.
                objNotaLineaInfo.Precio = 0
            Else
                ' The price permission is worked out in steps. It starts as "D", article field 17
                ' replaces it when an article is present, and a "D" there (any case) falls back to
                ' note-type field 38. If the final value is "I", 0 is stored whatever was typed;
                ' otherwise the text is converted. For example, article "d", config "I" and text
                ' "12" gives a price of 0.
                PrecioPort = "D"
                If Not (objNotaLineaInfo.Articulo Is Nothing) Then
                    PrecioPort = CType(objNotaLineaInfo.Articulo.Value(17), String).Trim()
                End If
                If PrecioPort.ToUpper() = "D" Then
                    PrecioPort = CType(m_objNota.ConfigTipoNota.Value(38), String).Trim()
                End If
                If PrecioPort.ToUpper() = "I" Then
                    objNotaLineaInfo.Precio = 0
                Else
                    ' Convert.ToDecimal uses the current culture. Text it cannot parse throws,
                    ' which is published below, and any fields already written keep their new
                    ' values.
                    objNotaLineaInfo.Precio = Convert.ToDecimal(txtPrecio.Text)
                End If
            End If
            ' Desc1
            If txtDesc1.Text.Length = 0 Then
                objNotaLineaInfo.Desc1 = 0
            Else
                ' Desc1 uses the same rule as the price, with article field 18 and note-type field
                ' 39.
                DescPort = "D"
                If Not (objNotaLineaInfo.Articulo Is Nothing) Then
                    DescPort = CType(objNotaLineaInfo.Articulo.Value(18), String).Trim()
                End If
                If DescPort.ToUpper() = "D" Then
                    DescPort = CType(m_objNota.ConfigTipoNota.Value(39), String).Trim()
                End If
                If DescPort.ToUpper() = "I" Then
                    objNotaLineaInfo.Desc1 = 0
                Else
                    objNotaLineaInfo.Desc1 = Convert.ToDecimal(txtDesc1.Text)
                End If
            End If
            ' Desc2
            If txtDesc2.Text.Length = 0 Then
                objNotaLineaInfo.Desc2 = 0
            Else
                ' Desc2 uses the same rule, with article field 19 and note-type field 40.
                DescPort = "D"
                If Not (objNotaLineaInfo.Articulo Is Nothing) Then
                    DescPort = CType(objNotaLineaInfo.Articulo.Value(19), String).Trim()
                End If
                If DescPort.ToUpper() = "D" Then
                    DescPort = CType(m_objNota.ConfigTipoNota.Value(40), String).Trim()
                End If
                If DescPort.ToUpper() = "I" Then
                    objNotaLineaInfo.Desc2 = 0
                Else
                    objNotaLineaInfo.Desc2 = Convert.ToDecimal(txtDesc2.Text)
                End If
            End If
            ' Desc3
            If txtDesc3.Text.Length = 0 Then
                objNotaLineaInfo.Desc3 = 0
            Else
                ' Desc3 uses the same rule, with article field 20 and note-type field 41.
                DescPort = "D"
                If Not (objNotaLineaInfo.Articulo Is Nothing) Then
                    DescPort = CType(objNotaLineaInfo.Articulo.Value(20), String).Trim()
                End If
                If DescPort.ToUpper() = "D" Then
                    DescPort = CType(m_objNota.ConfigTipoNota.Value(41), String).Trim()
                End If
                If DescPort.ToUpper() = "I" Then
                    objNotaLineaInfo.Desc3 = 0
                Else
                    objNotaLineaInfo.Desc3 = Convert.ToDecimal(txtDesc3.Text)
                End If
            End If

            ' Unidades 1
            If txtUnidad1.Text.Length = 0 Then
                ' The unit fields have no permission rule. An empty box gives 0, and any other
                ' text must parse as a decimal.
                objNotaLineaInfo.Unidades1 = 0
            Else
                objNotaLineaInfo.Unidades1 = Convert.ToDecimal(txtUnidad1.Text)
            End If
            ' Unidades 2
            If txtUnidad2.Text.Length = 0 Then
                objNotaLineaInfo.Unidades2 = 0
            Else
                objNotaLineaInfo.Unidades2 = Convert.ToDecimal(txtUnidad2.Text)
            End If
            ' Unidades 3
            If txtUnidad3.Text.Length = 0 Then
                objNotaLineaInfo.Unidades3 = 0
            Else
                objNotaLineaInfo.Unidades3 = Convert.ToDecimal(txtUnidad3.Text)
            End If
            ' Unidades 4
            If txtUnidad4.Text.Length = 0 Then
                objNotaLineaInfo.Unidades4 = 0
            Else
                objNotaLineaInfo.Unidades4 = Convert.ToDecimal(txtUnidad4.Text)
            End If
            ' Observaciones
            objNotaLineaInfo.Observaciones = txtObservaciones.Text
            ' TipoLinea is the caller's value, or eNLT_VentaNormal when it is omitted.
            objNotaLineaInfo.TipoLinea = TipoLinea

        Catch ex As System.Exception
            Err.Publish(ex)
        End Try
        Return Err
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Actualizamos los controles de la pantalla según la
    ''' información del objeto LineaNota
    ''' </summary>
    ''' <param name="objNotaLineaInfo">Informacion de la linea.</param>
    ''' <returns>CErrorDesc</returns>
    ''' -----------------------------------------------------------------------------
    Private Function ActualizarPantallaConNotaLineaInfo(ByVal objNotaLineaInfo As CNotaLineaInfo, _
                                                        ByVal MostrarUnidades As Boolean) As IErrorDesc

        Dim Err As New CErrorDesc
        Dim StrNameFunction As String = "frmVenta::ActualizarPantallaConNotaLineaInfo()"

        Try

            ' Actualizamos el Articulo
            ' ========================
            If objNotaLineaInfo.Articulo Is Nothing Then
                ' With no article, only the description box changes and the other boxes keep their
                ' previous contents. Clearing m_objLineaNota leaves the form with no current line.
                txtDescArticulo.Text = Me.Traducir("ARTICULO NO ENCONTRADO")

                ' Anulamos las lineas 
                m_objLineaNota = Nothing
            Else
                ' A line that cannot be sold is handled the same way: a message in the description
                ' and no current line.
                If Not objNotaLineaInfo.SePuedeVender Then
                    txtDescArticulo.Text = Me.Traducir("NO SE PUEDE VENDER")
                    m_objLineaNota = Nothing
                Else
                    txtCodArticulo.Text = objNotaLineaInfo.CodArticulo.Trim()
                    txtDescArticulo.Text = CType(objNotaLineaInfo.Articulo.Value(2), String).Trim()
                    ' The price and each discount use -1 to mean "no value", which is shown as an
                    ' empty box rather than "-1".
                    If objNotaLineaInfo.Precio <> -1 Then
                        txtPrecio.Text = CType(objNotaLineaInfo.Precio, String)
                    Else
                        txtPrecio.Text = ""
                    End If
                    If objNotaLineaInfo.Desc1 <> -1 Then
                        txtDesc1.Text = CType(objNotaLineaInfo.Desc1, String)
                    Else
                        txtDesc1.Text = ""
                    End If
                    If objNotaLineaInfo.Desc2 <> -1 Then
                        txtDesc2.Text = CType(objNotaLineaInfo.Desc2, String)
                    Else
                        txtDesc2.Text = ""
                    End If
                    If objNotaLineaInfo.Desc3 <> -1 Then
                        txtDesc3.Text = CType(objNotaLineaInfo.Desc3, String)
                    Else
                        txtDesc3.Text = ""
                    End If
                    ' With MostrarUnidades, all four unit boxes are overwritten, zeros included.
                    ' Without it, only non-zero units are written, so the other boxes keep what
                    ' they had.
                    If MostrarUnidades Then
                        txtUnidad1.Text = CType(objNotaLineaInfo.Unidades1, String)
                        txtUnidad2.Text = CType(objNotaLineaInfo.Unidades2, String)
                        txtUnidad3.Text = CType(objNotaLineaInfo.Unidades3, String)
                        txtUnidad4.Text = CType(objNotaLineaInfo.Unidades4, String)
                    Else
                        If objNotaLineaInfo.Unidades1 <> 0 Then
                            txtUnidad1.Text = CType(objNotaLineaInfo.Unidades1, String)
                        End If
                        If objNotaLineaInfo.Unidades2 <> 0 Then
                            txtUnidad2.Text = CType(objNotaLineaInfo.Unidades2, String)
                        End If
                        If objNotaLineaInfo.Unidades3 <> 0 Then
                            txtUnidad3.Text = CType(objNotaLineaInfo.Unidades3, String)
                        End If
                        If objNotaLineaInfo.Unidades4 <> 0 Then
                            txtUnidad4.Text = CType(objNotaLineaInfo.Unidades4, String)
                        End If
                        ' Poner las unidades de venta
                        If objNotaLineaInfo.UnidadVenta <> 0 Then
                            If m_objNota.ModoPresentacion.Unidad3.Visible Then
                                txtUnidad3.Text = CType(objNotaLineaInfo.UnidadVenta, String)
                            Else
                                If m_objNota.ModoPresentacion.Unidad2.Visible Then
                                    txtUnidad2.Text = CType(objNotaLineaInfo.UnidadVenta, String)
                                Else
                                    If m_objNota.ModoPresentacion.Unidad1.Visible Then
                                        txtUnidad1.Text = CType(objNotaLineaInfo.UnidadVenta, String)
                                    End If
                                End If
                            End If
                        End If
                    End If

                    txtObservaciones.Text = objNotaLineaInfo.Observaciones
                    ' Actualizamos existencias s/Tipo de nota
                    Dim bConExistenciasTiponota As Boolean
                    ' Note-type field 13 equal to "N" (trimmed, any case) turns off the stock
                    ' display. Any other value turns it on.
                    If CType(m_objNota.ConfigTipoNota.Value(13), String).Trim().ToUpper() = "N" Then
                        bConExistenciasTiponota = False
                    Else
                        bConExistenciasTiponota = True
                    End If
                    ' miramos si esta lista por el resto de articulos
                    If bConExistenciasTiponota Then
                        Dim objStockData As Temporales.CStockData = Nothing
                        Dim unidades1 As Decimal
                        Dim unidades2 As Decimal
                        Dim unidades3 As Decimal
                        Dim objrCodigoStock As CFileRow
                        Dim bEncontrado As Boolean

                        Try
                            objStockData = New Temporales.CStockData()
                            ' The stock row is looked up by the code now in the article box. An
                            ' error returns at once, and the Finally still disposes objStockData.
                            Err = objStockData.BuscarPorCodigo(CType(txtCodArticulo.Text, String), objrCodigoStock, True)
                            If Err.IsError Then
                                Return Err
                            End If

                            If Not (objrCodigoStock Is Nothing) Then
                                ' Each stock label shows (a + b) - c from one column triple:
                                ' 2/5/8, then 3/6/9, then 4/7/10. For example, 10, 4 and 3 display
                                ' "11".
                                unidades1 = objrCodigoStock.Value(2)
                                unidades2 = objrCodigoStock.Value(5)
                                unidades3 = objrCodigoStock.Value(8)
                                lblExistencias1.Text = ((unidades1 + unidades2) - unidades3).ToString()
                                unidades1 = objrCodigoStock.Value(3)
                                unidades2 = objrCodigoStock.Value(6)
                                unidades3 = objrCodigoStock.Value(9)
                                lblExistencias2.Text = ((unidades1 + unidades2) - unidades3).ToString()
                                unidades1 = objrCodigoStock.Value(4)
                                unidades2 = objrCodigoStock.Value(7)
                                unidades3 = objrCodigoStock.Value(10)
                                lblExistencias3.Text = ((unidades1 + unidades2) - unidades3).ToString()

                            Else
                                ' With no stock row, all three labels show "0" so figures from a
                                ' previous article are not left on screen.
                                lblExistencias1.Text = "0"
                                lblExistencias2.Text = "0"
                                lblExistencias3.Text = "0"
                            End If
                        Catch ex As Exception
                            ' Errors here are published into the same Err that the method returns.
                            Err.Publish(ex)
                        Finally
                            If Not (objStockData Is Nothing) Then
                                objStockData.Dispose()
                                objStockData = Nothing
                            End If
                        End Try

                    End If


                End If
            End If

        Catch ex As System.Exception
            Err.Publish(ex)
        End Try
        Return Err
    End Function

    ''' <summary>
    ''' The method shows the extra data stored for the current client and article pair in the shared
    ''' frmVerDatosExtra form. It returns quietly when there is no note, no line or no decoded line
    ''' info. Exceptions at either level end it with no message, and the outer Finally always turns
    ''' off the wait cursor.
    ''' </summary>
    Private Sub MostrarDatosExtra()
        Dim CodCliente As String
        Dim CodArticulo As String

        Try
            If m_objNota Is Nothing OrElse m_objLineaNota Is Nothing Then
                Return
            End If

            If m_objLineaNota.DecodificadorCodArticulo.NotaLineaInfo Is Nothing Then
                Return
            End If

            PocketPC.Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(True)

            CodCliente = CType(m_objNota.Cliente.Value(0), String)
            CodArticulo = m_objLineaNota.DecodificadorCodArticulo.NotaLineaInfo.CodArticulo
            Dim objFile As Tablas.Importacion.CDatosArticuloData
            Try
                objFile = New Tablas.Importacion.CDatosArticuloData
                ' OpenOrCreate creates the data file if it is missing instead of failing.
                objFile.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)

                Dim rows As CFileRows
                objFile.BuscarDatosExtra(CodCliente, CodArticulo, rows)
                ' The file is closed straight after the search, because only the rows it returned
                ' are needed. Dispose in the Finally still runs if the search throws.
                objFile.CerrarFichero()

                ' The shared viewer is created only the first time it is needed and then reused.
                ' It is shown only when rows were found and Inicializado accepts them. Its title
                ' is "Articulo : " plus the code, a line break and the description on screen.
                If rows.Count > 0 Then
                    If IsNothing(frmVerDatosExtra.g_frmVerDatosExtra) Then
                        frmVerDatosExtra.g_frmVerDatosExtra = New frmVerDatosExtra()
                    End If
                    If frmVerDatosExtra.g_frmVerDatosExtra.Inicializado(rows, "Articulo : " & CodArticulo.Trim() & vbCrLf & Me.txtDescArticulo.Text.Trim()) Then
                        PocketPC.Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)
                        ' The wait cursor is turned off before the form opens so it does not stay
                        ' visible over the viewer.
                        frmVerDatosExtra.g_frmVerDatosExtra.MostrarForm(Me, True)
                    End If
                End If
            Catch ex As Exception
            Finally
                If Not (objFile Is Nothing) Then
                    objFile.Dispose()
                    objFile = Nothing
                End If
            End Try

        Catch ex As System.Exception

        Finally
            PocketPC.Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)
        End Try
    End Sub

    ''' <summary>
    ''' The method applies a presentation mode to the edit boxes. Captions are reassigned only when
    ''' they differ, and each box is read-only when its mode entry is not Enabled. m_objLineaNota
    ''' must be set, because EstaGrabada is read near the end. A null line is caught and published
    ''' only after the earlier settings have been applied.
    ''' </summary>
    Private Function ActualizarPantallaSegunModoDatos(ByVal ModoPresentacion As CModoDatoGrupo) As IErrorDesc
        Dim Err As New CErrorDesc
        Dim StrNameFunction As String = "frmVenta::ActualizarPantallaSegunModoDatos()"

        Try
            ' PRECIO
            If lblPrecio.Text <> ModoPresentacion.Precio.Text Then
                lblPrecio.Text = ModoPresentacion.Precio.Text
            End If
            txtPrecio.ReadOnly = Not ModoPresentacion.Precio.Enabled
            ' Price visibility is changed only when it differs. The discount boxes and their
            ' labels are assigned every time.
            If txtPrecio.Visible <> ModoPresentacion.Precio.Visible Then
                txtPrecio.Visible = ModoPresentacion.Precio.Visible
                lblPrecio.Visible = ModoPresentacion.Precio.Visible
            End If
            ' DESC1
            If lblDesc1.Text <> ModoPresentacion.Desc1.Text Then
                lblDesc1.Text = ModoPresentacion.Desc1.Text
            End If
            txtDesc1.ReadOnly = Not ModoPresentacion.Desc1.Enabled
            txtDesc1.Visible = ModoPresentacion.Desc1.Visible
            lblDesc1.Visible = ModoPresentacion.Desc1.Visible

            ' DESC2
            If lblDesc2.Text <> ModoPresentacion.Desc2.Text Then
                lblDesc2.Text = ModoPresentacion.Desc2.Text
            End If
            txtDesc2.ReadOnly = Not ModoPresentacion.Desc2.Enabled
            txtDesc2.Visible = ModoPresentacion.Desc2.Visible
            lblDesc2.Visible = ModoPresentacion.Desc2.Visible

            ' DESC3
            If lblDesc3.Text <> ModoPresentacion.Desc3.Text Then
                lblDesc3.Text = ModoPresentacion.Desc3.Text
            End If
            txtDesc3.ReadOnly = Not ModoPresentacion.Desc3.Enabled
            txtDesc3.Visible = ModoPresentacion.Desc3.Visible
            lblDesc3.Visible = ModoPresentacion.Desc3.Visible

            ' UNIDAD1
            txtUnidad1.Visible = ModoPresentacion.Unidad1.Visible
            lblUnidad1.Visible = ModoPresentacion.Unidad1.Visible
            ' A stock label is visible only when both its unit box and its Existencias entry are
            ' visible.
            lblExistencias1.Visible = ModoPresentacion.Unidad1.Visible And ModoPresentacion.Existencias1.Visible

            ' UNIDAD2
            txtUnidad2.Visible = ModoPresentacion.Unidad2.Visible
            lblUnidad2.Visible = ModoPresentacion.Unidad2.Visible
            lblExistencias2.Visible = ModoPresentacion.Unidad2.Visible And ModoPresentacion.Existencias2.Visible
            ' UNIDAD3
            txtUnidad3.Visible = ModoPresentacion.Unidad3.Visible
            lblUnidad3.Visible = ModoPresentacion.Unidad3.Visible
            lblExistencias3.Visible = ModoPresentacion.Unidad3.Visible And ModoPresentacion.Existencias3.Visible
            ' UNIDAD4
            ' No se puede aunmentar las Unidades de la 4, solo se consulta
            If Not m_objLineaNota.EstaGrabada Then
                If txtUnidad4.Visible <> ModoPresentacion.Unidad4.Visible Then
                    txtUnidad4.Visible = ModoPresentacion.Unidad4.Visible
                    lblUnidad3.Visible = ModoPresentacion.Unidad4.Visible
                End If
            Else
                txtUnidad4.Visible = False
                ' Si esta grabada l atenemos que hacer invisible la unidad visible mas bajo
                If Not (ModoPresentacion.Unidad3.Visible) Then
                    lblUnidad3.Visible = False
                End If
            End If

        Catch ex As System.Exception
            Err.Publish(ex)
        End Try
        Return Err
    End Function

#End Region

End Class
