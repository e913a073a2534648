#Region "Imports"

Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Preventa
Imports PocketPC.Intersoft.Preventa.Config
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Database.Tablas
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Tools.PocketPC

#End Region

''' <summary>
''' The helpers of the sale screen: the article searches and lists, the client's history and
''' consumption, the gift and return lines, and the Varios menu (totals, photo, article and client
''' data, offer, calculator).
''' </summary>
Partial Public Class frmVenta
    Inherits frmBase

#Region "Vars"
    ''' <summary>
    ''' The line m_bRegalo was set for. A new line (another CLineaNota) starts as a normal sale.
    ''' </summary>
    Private m_objLineaRegalo As CLineaNota
#End Region

#Region "Mostrar Form"

    ''' <summary>
    ''' Shows the sale screen. The helper that the note type opens at the start of the screen
    ''' (field 5, MostrarAyudaSeleccionArticulo) is shown over it first.
    ''' </summary>
    Public Overrides Function MostrarForm(ByVal frmParent As System.Windows.Forms.Form, Optional ByVal bWaitLoop As Boolean = True) As System.Windows.Forms.DialogResult
        Dim oError As IErrorDesc

        MyBase.MostrarForm(frmParent, False)

        oError = MostrarAyudaSeleccionArticulo(Me)
        oError.MsgBoxError()

        ' The same wait as frmBase.MostrarForm: it ends when CerrarForm sets m_bExitForm.
        If bWaitLoop Then
            Do
                Threading.Thread.Sleep(100)
                Application.DoEvents()
            Loop While Not m_bExitForm
        End If
        Return m_eResultado
    End Function

#End Region

#Region "Busquedas de articulos"

    Private Sub mnuBuscarCodArticulo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBuscarCodArticulo.Click
        OnBuscarArticuloPor(frmBusca.FieldList.c_FL_CODIGO)
    End Sub

    Private Sub mnuBuscarDescripcion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBuscarDescripcion.Click
        OnBuscarArticuloPor(frmBusca.FieldList.c_FL_DESCRIPCION)
    End Sub

    Private Sub mnuBuscarCodFamilia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBuscarCodFamilia.Click
        OnBuscarArticuloPor(frmBusca.FieldList.c_FL_FAMILIA)
    End Sub

    Private Sub mnuBuscarListaFamilias_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBuscarListaFamilias.Click
        OnShowListaFamilia(Me)
    End Sub

    Private Sub mnuBuscarListaArticulos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBuscarListaArticulos.Click
        OnShowListaArticulos(Me)
    End Sub

    ''' <summary>
    ''' The article search (frmBusca on the articles) on the field Campo; the chosen article is
    ''' loaded.
    ''' </summary>
    Private Sub OnBuscarArticuloPor(ByVal Campo As frmBusca.FieldList)
        Dim oError As IErrorDesc
        Dim drArticulo As CFileRow = Nothing
        Dim bOk As Boolean

        oError = frmBusca.BuscarArticulo(Me, Campo, drArticulo, bOk)
        If Not oError.IsError AndAlso bOk Then
            oError = CargarArticuloSeleccionado(drArticulo)
        End If
        oError.MsgBoxError()
    End Sub

    ''' <summary>
    ''' The family list (frmArticuloBuscarFamilia on the first family); the chosen article is
    ''' loaded.
    ''' </summary>
    Private Sub OnShowListaFamilia(ByVal frmParent As Form)
        OnShowListaArticulosFamilia(frmParent, False)
    End Sub

    ''' <summary>
    ''' The list of all the articles (frmArticuloBuscarFamilia on "&lt; TODOS &gt;"); the chosen
    ''' article is loaded.
    ''' </summary>
    Private Sub OnShowListaArticulos(ByVal frmParent As Form)
        OnShowListaArticulosFamilia(frmParent, True)
    End Sub

    ''' <summary>
    ''' frmArticuloBuscarFamilia on the first family, or on every article when bTodos; the chosen
    ''' article is loaded.
    ''' </summary>
    Private Sub OnShowListaArticulosFamilia(ByVal frmParent As Form, ByVal bTodos As Boolean)
        Dim oError As IErrorDesc
        Dim drArticulo As CFileRow = Nothing
        Dim bOk As Boolean

        oError = frmArticuloBuscarFamilia.BuscarArticulo(frmParent, bTodos, drArticulo, bOk)
        If Not oError.IsError AndAlso bOk Then
            oError = CargarArticuloSeleccionado(drArticulo)
        End If
        oError.MsgBoxError()
    End Sub

    ''' <summary>
    ''' Loads an article row chosen in a search screen, with its prices worked out as for a typed
    ''' code, and moves the focus on from the code.
    ''' </summary>
    Private Function CargarArticuloSeleccionado(ByVal drArticulo As CFileRow) As IErrorDesc
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "frmVenta::CargarArticuloSeleccionado()"

        Try
            ' Same guard as OnBuscarArticulo while the price combo is refilled.
            m_bLoadingCombo = True
            CWaitCursor.ShowWaitCursor(True)

            oError = CargarNuevoArticulo(drArticulo)
            If oError.IsError Then Return oError
        Catch ex As Exception
            oError.Publish(ex, cFunctionName)
        Finally
            m_bLoadingCombo = False
            CWaitCursor.ShowWaitCursor(False)
        End Try

        If Not m_objLineaNota Is Nothing Then m_ControlFocus.Siguiente(m_ControlFocus.Indice(txtCodArticulo))
        Return oError
    End Function

    ''' <summary>
    ''' Loads the article with this code, as the history and consumption screens give it. A price
    ''' or discount of -1 takes the article's own (worked out as for a typed code); with a price
    ''' the line keeps the given values.
    ''' </summary>
    Private Function CargarArticuloSeleccionado(ByVal CodArticulo As String, _
                                                ByVal Precio As Decimal, _
                                                ByVal Desc1 As Decimal, _
                                                ByVal Desc2 As Decimal, _
                                                ByVal Desc3 As Decimal) As IErrorDesc
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "frmVenta::CargarArticuloSeleccionado(Codigo)"

        Try
            m_bLoadingCombo = True
            CWaitCursor.ShowWaitCursor(True)

            ' As if the code had been typed, so an unknown code is reported in the description.
            txtCodArticulo.Text = CodArticulo.Trim
            oError = CargarNuevoArticulo(CodArticulo.Trim, Precio, Desc1, Desc2, Desc3)
            If oError.IsError Then Return oError
        Catch ex As Exception
            oError.Publish(ex, cFunctionName)
        Finally
            m_bLoadingCombo = False
            CWaitCursor.ShowWaitCursor(False)
        End Try

        If Not m_objLineaNota Is Nothing Then m_ControlFocus.Siguiente(m_ControlFocus.Indice(txtCodArticulo))
        Return oError
    End Function

#End Region

#Region "Historico y Consumos"

    Private Sub picHistorico_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHistorico.MouseDown
        'Simulamos el efecto de boton pulsado
        Dim oPoint As Point = picHistorico.Location
        m_bHistoricosPressed = True
        picHistorico.Location = New Point(oPoint.X + 1, oPoint.Y + 1)
        picHistorico.Refresh()
        System.Windows.Forms.Application.DoEvents() 'Esto hace que tb.procese otros eventos 
    End Sub

    Private Sub picHistorico_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHistorico.MouseUp
        Dim oPoint As Point

        ' Only a release that follows a press on the picture acts, so the image moves back once.
        If Not m_bHistoricosPressed Then Return
        m_bHistoricosPressed = False

        oPoint = picHistorico.Location
        picHistorico.Location = New Point(oPoint.X - 1, oPoint.Y - 1)
        picHistorico.Refresh()
        System.Windows.Forms.Application.DoEvents() 'Esto hace que tb.procese otros eventos 

        OnShowHistoricos(Me)
    End Sub

    Private Sub picConsumos_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picConsumos.MouseDown
        'Simulamos el efecto de boton pulsado
        Dim oPoint As Point = picConsumos.Location
        picConsumos.Location = New Point(oPoint.X + 1, oPoint.Y + 1)
        picConsumos.Refresh()
        System.Windows.Forms.Application.DoEvents() 'Esto hace que tb.procese otros eventos 
    End Sub

    Private Sub picConsumos_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picConsumos.MouseUp
        Dim oPoint As Point
        Dim oError As IErrorDesc = New CErrorDesc
        Try
            oPoint = picConsumos.Location
            OnShowConsumos(Me)
        Catch ex As Exception
            oError.Publish(ex)
        Finally
            picConsumos.Location = New Point(oPoint.X - 1, oPoint.Y - 1)
            picConsumos.Refresh()
            System.Windows.Forms.Application.DoEvents() 'Esto hace que tb.procese otros eventos 
        End Try
        oError.MsgBoxError()
    End Sub

    ''' <summary>
    ''' The client's past notes (frmHistorico: headers from CHistoricoCabeceraData, then the lines
    ''' of the chosen one); the article of the chosen line is loaded. Note type field 16 "C" keeps
    ''' the line's price and discounts; otherwise the article's own apply.
    ''' </summary>
    Private Sub OnShowHistoricos(ByVal frmParent As Form)
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "frmVenta::OnShowHistoricos()"
        Dim objCabeceras As CHistoricoCabeceraData = Nothing
        Dim drs As CFileRows = Nothing
        Dim dr As CFileRow
        Dim CodArticulo As String

        Try
            CWaitCursor.ShowWaitCursor(True)
            objCabeceras = New CHistoricoCabeceraData
            oError = objCabeceras.BuscarPorCliente(CStr(m_objNota.Cliente.Value(CClienteData.CampoIndex.c_CODIGO)), drs, True)
            If oError.IsError Then Exit Try

            If m_frmHistorico Is Nothing Then m_frmHistorico = New frmHistorico
            If m_frmHistorico.Inicializar(drs) Then
                CWaitCursor.ShowWaitCursor(False)
                m_frmHistorico.MostrarForm(frmParent, True)

                If m_frmHistorico.ExitSeleccion = frmHistorico.eExitSeleccion.c_ES_OK Then
                    dr = m_frmHistorico.Articulo
                    CodArticulo = CStr(dr.Value(CHistoricoLineasData.CampoIndex.c_COD_ARTICULO))
                    If m_TipoAceptarHistorico = "C" Then
                        oError = CargarArticuloSeleccionado(CodArticulo, _
                                                            CDec(dr.Value(CHistoricoLineasData.CampoIndex.c_PRECIO)), _
                                                            CDec(dr.Value(CHistoricoLineasData.CampoIndex.c_DESC1)), _
                                                            CDec(dr.Value(CHistoricoLineasData.CampoIndex.c_DESC2)), _
                                                            CDec(dr.Value(CHistoricoLineasData.CampoIndex.c_DESC3)))
                    Else
                        oError = CargarArticuloSeleccionado(CodArticulo, -1, -1, -1, -1)
                    End If
                End If
            End If
        Catch ex As Exception
            oError.Publish(ex, cFunctionName)
        Finally
            If Not objCabeceras Is Nothing Then
                objCabeceras.Dispose()
                objCabeceras = Nothing
            End If
            CWaitCursor.ShowWaitCursor(False)
        End Try
        oError.MsgBoxError()
    End Sub

    ''' <summary>
    ''' What the client has bought (frmConsumo: the client's CConsumoData rows, by consumption
    ''' group); the article of the chosen row is loaded. Note type field 17 "C" keeps the row's
    ''' price; otherwise the article's own applies.
    ''' </summary>
    Private Sub OnShowConsumos(ByVal frmParent As Form)
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "frmVenta::OnShowConsumos()"
        Dim objConsumos As CConsumoData = Nothing
        Dim objBusqueda As CBusquedaCampo
        Dim drs As CFileRows = Nothing
        Dim dr As CFileRow
        Dim CodArticulo As String

        Try
            CWaitCursor.ShowWaitCursor(True)
            objConsumos = New CConsumoData
            oError = objConsumos.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If oError.IsError Then Exit Try

            ' The file comes sorted on the client, so its rows are found by bisection.
            objBusqueda = New CBusquedaCampo(objConsumos.Columnas(CConsumoData.CampoIndex.c_COD_CLIENTE))
            objBusqueda.Valor = CStr(m_objNota.Cliente.Value(CClienteData.CampoIndex.c_CODIGO)).Trim
            oError = objConsumos.Index(0).BuscarTodos(objBusqueda, drs)
            If oError.IsError Then Exit Try
            objConsumos.CerrarFichero()

            If m_frmConsumo Is Nothing Then m_frmConsumo = New frmConsumo
            If m_frmConsumo.Inicializar(drs, m_objNota.Cliente) Then
                CWaitCursor.ShowWaitCursor(False)
                m_frmConsumo.MostrarForm(frmParent, True)

                If m_frmConsumo.ExitSeleccion = frmConsumo.eExitSeleccion.c_ES_OK Then
                    dr = m_frmConsumo.Articulo
                    CodArticulo = CStr(dr.Value(CConsumoData.CampoIndex.c_COD_ARTICULO))
                    If m_TipoAceptarConsumo = "C" Then
                        oError = CargarArticuloSeleccionado(CodArticulo, CDec(dr.Value(CConsumoData.CampoIndex.c_PRECIO)), -1, -1, -1)
                    Else
                        oError = CargarArticuloSeleccionado(CodArticulo, -1, -1, -1, -1)
                    End If
                End If
            End If
        Catch ex As Exception
            oError.Publish(ex, cFunctionName)
        Finally
            If Not objConsumos Is Nothing Then
                objConsumos.Dispose()
                objConsumos = Nothing
            End If
            CWaitCursor.ShowWaitCursor(False)
        End Try
        oError.MsgBoxError()
    End Sub

#End Region

#Region "Regalo y Devoluciones"

    Private Sub picRegalo_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picRegalo.MouseDown
        'Simulamos el efecto de boton pulsado
        Dim oPoint As Point = picRegalo.Location
        picRegalo.Location = New Point(oPoint.X + 1, oPoint.Y + 1)
        picRegalo.Refresh()
        System.Windows.Forms.Application.DoEvents() 'Esto hace que tb.procese otros eventos 
    End Sub

    Private Sub picRegalo_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picRegalo.MouseUp
        Dim oPoint As Point
        Dim oError As IErrorDesc = New CErrorDesc
        Try
            oPoint = picRegalo.Location
            oError = OnRegalo()
        Catch ex As Exception
            oError.Publish(ex)
        Finally
            picRegalo.Location = New Point(oPoint.X - 1, oPoint.Y - 1)
            picRegalo.Refresh()
            System.Windows.Forms.Application.DoEvents() 'Esto hace que tb.procese otros eventos 
        End Try
        oError.MsgBoxError()
    End Sub

    ''' <summary>
    ''' Makes the line being entered a return or a gift line, or (pressed again, or on a return
    ''' line) a normal sale line again. The return types the note type offers (fields 45 to 50) are
    ''' chosen in frmSelTipoDevolucion; with none, the line is a gift: a normal sale line at price
    ''' 0. The type goes into the line's NotaLineaInfo.TipoLinea, which the line keeps when its
    ''' article changes and which the line is saved with. Without a line there is nothing to mark.
    ''' </summary>
    Private Function OnRegalo() As IErrorDesc
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "frmVenta::OnRegalo()"
        Dim objInfo As CNotaLineaInfo
        Dim frm As frmSelTipoDevolucion = Nothing

        Try
            If m_objLineaNota Is Nothing Then Return oError
            objInfo = m_objLineaNota.DecodificadorCodArticulo.NotaLineaInfo

            If (m_bRegalo AndAlso m_objLineaRegalo Is m_objLineaNota) _
               OrElse objInfo.TipoLinea <> Temporales.CNotaLineaData.eNotaLineaTipo.eNLT_VentaNormal Then
                ' Back to a normal sale; a gift gets the line's price back.
                If objInfo.TipoLinea = Temporales.CNotaLineaData.eNotaLineaTipo.eNLT_VentaNormal Then
                    If objInfo.Precio <> -1 Then
                        txtPrecio.Text = CType(objInfo.Precio, String)
                    Else
                        txtPrecio.Text = ""
                    End If
                End If
                objInfo.TipoLinea = Temporales.CNotaLineaData.eNotaLineaTipo.eNLT_VentaNormal
                m_bRegalo = False
                m_objLineaRegalo = Nothing
            Else
                frm = New frmSelTipoDevolucion
                frm.Inicializar(m_objNota.ConfigTipoNota)
                If frm.listDevolucion.Items.Count > 0 Then
                    frm.MostrarForm(Me, True)
                    ' A cancel leaves the line as it was.
                    If frm.ExitSeleccion <> frmSelTipoDevolucion.eExitSeleccion.c_ES_OK Then Return oError
                    objInfo.TipoLinea = frm.TipoDevolucion
                Else
                    txtPrecio.Text = "0"
                End If
                m_bRegalo = True
                m_objLineaRegalo = m_objLineaNota
            End If

            m_bModificado = True
            ActualizarMenuMantenimiento()
        Catch ex As Exception
            oError.Publish(ex, cFunctionName)
        Finally
            If Not frm Is Nothing Then
                frm.Dispose()
                frm = Nothing
            End If
        End Try

        Return oError
    End Function

#End Region

#Region "Menu Varios"

    Private Sub mnuTotales_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTotales.Click
        Dim oError As IErrorDesc = New CErrorDesc
        Dim frm As frmVerTotales = Nothing

        Try
            If m_objNota Is Nothing Then Exit Try

            ' The note's header, with the totals its saved lines left in it (CNota.ActualizarTotales).
            frm = New frmVerTotales
            ' Nothing in the configuration says the taxes are IGIC, so VAT with surcharge is shown.
            If frm.Inicializar(m_objNota.Cabecera, False) Then
                frm.MostrarForm(Me, True)
            End If
        Catch ex As Exception
            oError.Publish(ex, "frmVenta::mnuTotales_Click()")
        Finally
            If Not frm Is Nothing Then
                frm.Dispose()
                frm = Nothing
            End If
        End Try
        oError.MsgBoxError()
    End Sub

    Private Sub mnuVerFoto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVerFoto.Click
        Dim oError As IErrorDesc = New CErrorDesc
        Dim frm As frmImagen = Nothing

        Try
            ' The menu is enabled only when the line's article has a photo (CLineaNota.TieneImagen).
            If m_objLineaNota Is Nothing Then Exit Try

            frm = New frmImagen
            If frm.Inicializar(m_objLineaNota.RutaImagen) Then
                frm.MostrarForm(Me, True)
            End If
        Catch ex As Exception
            oError.Publish(ex, "frmVenta::mnuVerFoto_Click()")
        Finally
            If Not frm Is Nothing Then
                frm.Dispose()
                frm = Nothing
            End If
        End Try
        oError.MsgBoxError()
    End Sub

    Private Sub mnuVerDatosExtra_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVerDatosExtra.Click
        MostrarDatosExtra()
    End Sub

    ''' <summary>
    ''' The client's data in frmVerDatosExtra, which lists fields 2 to 5 of the rows it gets:
    ''' company name, address, town and CIF.
    ''' </summary>
    Private Sub mnuDatosClientes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDatosClientes.Click
        Dim oError As IErrorDesc = New CErrorDesc
        Dim drs As New CFileRows

        Try
            If m_objNota Is Nothing Then Exit Try

            drs.Agregar(m_objNota.Cliente)
            If IsNothing(frmVerDatosExtra.g_frmVerDatosExtra) Then
                frmVerDatosExtra.g_frmVerDatosExtra = New frmVerDatosExtra()
            End If
            If frmVerDatosExtra.g_frmVerDatosExtra.Inicializado(drs, Traducir("Cliente:") & " " & CStr(m_objNota.Cliente.Value(CClienteData.CampoIndex.c_CODIGO)).Trim() & vbCrLf & CStr(m_objNota.Cliente.Value(CClienteData.CampoIndex.c_NOMBRE)).Trim()) Then
                frmVerDatosExtra.g_frmVerDatosExtra.MostrarForm(Me, True)
            End If
        Catch ex As Exception
            oError.Publish(ex, "frmVenta::mnuDatosClientes_Click()")
        End Try
        oError.MsgBoxError()
    End Sub

    ''' <summary>
    ''' Lets the user choose another of the article's offers (CCalculoPrecio.SeleccionarOferta) for
    ''' the sale units on screen, and works the line's price and discounts out again.
    ''' </summary>
    Private Sub mnuCambiarOferta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCambiarOferta.Click
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "frmVenta::mnuCambiarOferta_Click()"
        Dim objDecodificador As CLineaNota.CDecodificadorCodArticulo
        Dim objInfo As CNotaLineaInfo
        Dim Cantidad As Decimal = 0
        ' A single offer that does not depend on the quantity is taken without asking and leaves
        ' bOk as it is, so it counts as chosen.
        Dim bOk As Boolean = True

        Try
            If m_objLineaNota Is Nothing Then Exit Try
            objDecodificador = m_objLineaNota.DecodificadorCodArticulo
            objInfo = objDecodificador.NotaLineaInfo

            oError = CTools.UnidadVenta(m_objNota.ConfigTipoNota, objInfo.Articulo, txtUnidad1.Text, txtUnidad2.Text, txtUnidad3.Text, Cantidad)
            If oError.IsError Then Exit Try

            m_bLoadingCombo = True
            oError = objDecodificador.SeleccionarOferta(Me, Cantidad, bOk)
            If oError.IsError OrElse Not bOk Then Exit Try

            oError = objDecodificador.ActualizarValores(Me, cmbPrecios, txtPrecio)
            If oError.IsError Then Exit Try

            objInfo.Precio = objDecodificador.FinalPrecio
            objInfo.Desc1 = objDecodificador.FinalDesc1
            objInfo.Desc2 = objDecodificador.FinalDesc2
            objInfo.Desc3 = objDecodificador.FinalDesc3

            oError = ActualizarPantallaConNotaLineaInfo(objInfo, False)
            If oError.IsError Then Exit Try

            m_bModificado = True
            ActualizarMenuMantenimiento()
        Catch ex As Exception
            oError.Publish(ex, cFunctionName)
        Finally
            m_bLoadingCombo = False
        End Try
        oError.MsgBoxError()
    End Sub

    Private Sub mnuCalculadora_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCalculadora.Click
        CMain.Calculadora(Me).MsgBoxError()
    End Sub

#End Region

End Class
