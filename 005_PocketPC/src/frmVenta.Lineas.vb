Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Controls
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Preventa
Imports PocketPC.Intersoft.Tools.PocketPC
Imports Temporales = PocketPC.Intersoft.Database.Tablas.Temporales

''' <summary>
''' The line work of the sale screen: moving through the fields, saving, loading, adding and deleting
''' lines, cancelling and finishing the note, and the handlers of the fields, menus, toolbar and
''' scroll bar that drive them.
''' </summary>
Partial Public Class frmVenta
    Inherits frmBase

#Region "Vars"
    ''' <summary>
    ''' Text of the box that has the focus as it was when the box got it (the price keeps its own in
    ''' m_strPrecio), so that leaving the box marks the line changed only when the text changed.
    ''' </summary>
    Private m_strTextoAlEntrar As String = ""

    ''' <summary>
    ''' The numeric box that last got the focus: the one the keypad's OK key moves on from.
    ''' </summary>
    Private m_objCampoTeclado As Control

    Private m_bNotaFinalizada As Boolean = False
#End Region

#Region "Propiedades"
    ''' <summary>
    ''' True once the note has been finished (saved as a finished note); False while it is open or
    ''' after it was cancelled.
    ''' </summary>
    Public ReadOnly Property NotaFinalizada() As Boolean
        Get
            Return m_bNotaFinalizada
        End Get
    End Property
#End Region

#Region "Metodos"

    ''' <summary>
    ''' Creates the keypad the numeric boxes share (their TextBoxController shows it under the box
    ''' that has the focus, in front of the other controls); its OK key acts as Enter. Runs before
    ''' ConfigurarTextBox binds the boxes.
    ''' </summary>
    Private Sub CrearTeclado()
        teclado = New Intersoft.Controls.NumberPanel
        Me.Controls.Add(teclado)
        AddHandler teclado.OnOkPressed, AddressOf teclado_OnOkPressed
        AddHandler teclado.VisibleChanged, AddressOf teclado_VisibleChanged
    End Sub

    ''' <summary>
    ''' Enter in a field: the article code is looked up first (focus stays on it when no article is
    ''' found), then the focus moves to the next field that can be typed in; past the last one the
    ''' line is saved.
    ''' </summary>
    Private Sub SiguienteControl(ByVal obj As Control)
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "frmVenta::SiguienteControl"
        Dim bOk As Boolean

        Try
            If txtCodArticulo.Equals(obj) Then
                ' OnBuscarArticulo shows its own errors.
                OnBuscarArticulo(bOk)
                If Not bOk Then Exit Sub
                MarcarModificado()
            End If

            If m_ControlFocus.Siguiente(obj) = -1 Then
                GrabarLinea()
            End If
        Catch ex As Exception
            oError.Publish(ex, cFunctionName)
        End Try
        oError.MsgBoxError()
    End Sub

    ''' <summary>
    ''' Saves the line on screen into the note (the screen's values are copied into its
    ''' NotaLineaInfo first, keeping its line type), brings the note's totals up to date and leaves
    ''' the screen on a new line. Without an
    ''' article there is nothing to save. Returns whether the line was saved.
    ''' </summary>
    Private Function GrabarLinea() As Boolean
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "frmVenta::GrabarLinea()"
        Dim objInfo As CNotaLineaInfo

        Try
            If m_objLineaNota Is Nothing Then
                MsgBox(Traducir("Debe introducir un articulo"))
                txtCodArticulo.Focus()
                Return False
            End If

            CWaitCursor.ShowWaitCursor(True)
            objInfo = m_objLineaNota.DecodificadorCodArticulo.NotaLineaInfo
            oError = ActualizarNotaLineaInfoConPantalla(objInfo, objInfo.TipoLinea)
            If oError.IsError Then Return False

            oError = m_objLineaNota.Grabar()
            If oError.IsError Then Return False
            oError = m_objNota.ActualizarTotales()
            If oError.IsError Then Return False

            NuevaLinea()
            Return True
        Catch ex As Exception
            oError.Publish(ex, cFunctionName)
            Return False
        Finally
            CWaitCursor.ShowWaitCursor(False)
            oError.MsgBoxError()
        End Try
    End Function

    ''' <summary>
    ''' Shows saved line Posicion (0 = first) of the note: its article, price, discounts, units and
    ''' remarks, with the field layout and stock of its article.
    ''' </summary>
    Private Function CargarLinea(ByVal Posicion As Integer) As IErrorDesc
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "frmVenta::CargarLinea()"

        Try
            CWaitCursor.ShowWaitCursor(True)
            ' Filling the tariffs must not overwrite the saved price.
            m_bLoadingCombo = True

            VaciarControles()
            m_objLineaNota = Nothing
            m_objLineaNota = New CLineaNota(Me, m_objNota, Posicion, cmbPrecios, txtPrecio)
            m_iCurLinea = Posicion
            m_bModificado = False

            oError = InicializarLinea()
            If oError.IsError Then Return oError

            oError = ActualizarPantallaConNotaLineaInfo(m_objLineaNota.DecodificadorCodArticulo.NotaLineaInfo, True)
            If oError.IsError Then Return oError
        Catch ex As Exception
            oError.Publish(ex, cFunctionName)
        Finally
            m_bLoadingCombo = False
            ActualizarNavegador()
            ActualizarMenuMantenimiento()
            CWaitCursor.ShowWaitCursor(False)
        End Try

        Return oError
    End Function

    ''' <summary>
    ''' Leaves the screen empty on a new line.
    ''' </summary>
    Private Sub NuevaLinea()
        m_objLineaNota = Nothing
        m_iCurLinea = -1
        m_bModificado = False
        VaciarControles()
        ActualizarNavegador()
        ActualizarMenuMantenimiento()
    End Sub

    ''' <summary>
    ''' Before the screen leaves its line: a new line with an article, or a saved line with changes,
    ''' asks whether to save it. Returns False when the user stays on the line (Cancel, or a save
    ''' that failed).
    ''' </summary>
    Private Function SalirDeLinea() As Boolean
        If m_objLineaNota Is Nothing Then Return True
        If m_iCurLinea <> -1 AndAlso Not m_bModificado Then Return True

        Select Case MsgBox(Traducir("La linea no esta grabada. ¿Desea grabarla?"), MsgBoxStyle.YesNoCancel)
            Case MsgBoxResult.Yes
                Return GrabarLinea()
            Case MsgBoxResult.No
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Marks the line on screen as changed ("*" in the caption).
    ''' </summary>
    Private Sub MarcarModificado()
        If m_objLineaNota Is Nothing Then Exit Sub
        m_bModificado = True
        ActualizarMenuMantenimiento()
    End Sub

    ''' <summary>
    ''' Deletes the line on screen from the note, after asking, and brings the note's totals up to
    ''' date; a line not yet saved is only cleared.
    ''' </summary>
    Private Sub BorrarLinea()
        Dim oError As IErrorDesc = New CErrorDesc

        If m_iCurLinea = -1 OrElse m_objLineaNota Is Nothing Then
            NuevaLinea()
            Exit Sub
        End If

        If MsgBox(Traducir("¿Desea borrar la linea?"), MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Sub

        oError = m_objLineaNota.Borrar()
        If oError.MsgBoxError Then Exit Sub
        NuevaLinea()

        m_objNota.ActualizarTotales().MsgBoxError()
    End Sub

    ''' <summary>
    ''' Cancels the note, after asking: its header, lines and lots are deleted and the screen closes.
    ''' </summary>
    Private Sub AnularNota()
        Dim oError As IErrorDesc

        If MsgBox(Traducir("¿Desea anular la nota?"), MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Sub

        oError = m_objNota.Borrar()
        If oError.MsgBoxError Then Exit Sub

        m_objLineaNota = Nothing
        CerrarForm(DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' For a note type field that reads "1"/"S" (always), "3" (ask) or anything else (never):
    ''' whether to do what Pregunta asks.
    ''' </summary>
    Private Function SegunTipoNota(ByVal Campo As CTipoNotaData.CampoIndex, ByVal Pregunta As String) As Boolean
        Select Case CStr(m_objNota.ConfigTipoNota.Value(Campo)).Trim.ToUpper
            Case "1", "S"
                Return True
            Case "3"
                Return MsgBox(Traducir(Pregunta), MsgBoxStyle.YesNo) = MsgBoxResult.Yes
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Finishes the note: the line on screen is saved if the user wants; a note with no lines cannot
    ''' be finished. When the note type asks for it (c_FIRMA) the client signs (frmFirma,
    ''' "&lt;company&gt;&lt;number&gt;&lt;type&gt;.BMP" in the signatures folder); cancelling the signature
    ''' leaves the note open. The note is then saved as finished (CNota.Finalizar), printed when the
    ''' note type asks for it (c_IMPRIMIR, through frmVerNotas.ImprimirNota and the notes plug-in,
    ''' which reads the note by its ID), the route moves on past a client taken from it, and the
    ''' screen closes.
    ''' </summary>
    Private Sub FinalizarNota()
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "frmVenta::FinalizarNota()"
        Dim frm As frmFirma = Nothing
        Dim strNumNota As String
        Dim strTipoNota As String
        Dim iPosRuta As Integer

        Try
            If Not SalirDeLinea() Then Exit Sub

            If CInt(m_objNota.Lineas.NumRegistros) = 0 Then
                MsgBox(Traducir("La nota no tiene lineas"))
                Exit Sub
            End If

            strNumNota = CStr(m_objNota.Cabecera.Value(Temporales.CNotaCabeceraData.CampoIndex.c_NUM_NOTA)).Trim
            strTipoNota = CStr(m_objNota.Cabecera.Value(Temporales.CNotaCabeceraData.CampoIndex.c_COD_TIPO_NOTA)).Trim

            If SegunTipoNota(CTipoNotaData.CampoIndex.c_FIRMA, "¿Desea firmar la nota?") Then
                frm = New frmFirma
                If Not frm.Inicializar(CEmpresaData.CodigoEmpresa & strNumNota & strTipoNota) Then Exit Sub
                frm.MostrarForm(Me, True)
                If frm.ExitSeleccion <> frmFirma.eExitSeleccion.c_ES_OK Then Exit Sub
            End If

            CWaitCursor.ShowWaitCursor(True)
            oError = m_objNota.Finalizar()
            CWaitCursor.ShowWaitCursor(False)
            If oError.IsError Then Exit Sub
            m_bNotaFinalizada = True

            If SegunTipoNota(CTipoNotaData.CampoIndex.c_IMPRIMIR, "¿Desea imprimir la nota?") Then
                frmVerNotas.ImprimirNota(Me, CStr(m_objNota.Cabecera.Value(Temporales.CNotaCabeceraData.CampoIndex.c_IDNOTA)), strTipoNota, True, _
                                         CInt(m_objNota.ConfigTipoNota.Value(CTipoNotaData.CampoIndex.c_NUM_COPIAS))).MsgBoxError()
            End If

            If m_posClienteDeRuta >= 0 Then
                CDatosConfigData.IncrementarRutaActual(m_posClienteDeRuta, iPosRuta).MsgBoxError()
            End If

            CerrarForm(DialogResult.OK)
        Catch ex As Exception
            oError.Publish(ex, cFunctionName)
        Finally
            If Not frm Is Nothing Then frm.Dispose()
            CWaitCursor.ShowWaitCursor(False)
            oError.MsgBoxError()
        End Try
    End Sub

    ''' <summary>
    ''' Shows the note as it stands: number and type, each saved line (code, name, units 1/2/3,
    ''' price, amount) and the total with VAT the saved lines give.
    ''' </summary>
    Private Sub VerNota()
        Dim oError As IErrorDesc = New CErrorDesc
        Const cFunctionName As String = "frmVenta::VerNota()"
        Dim sb As New System.Text.StringBuilder
        Dim dr As CFileRow = Nothing
        Dim i As Integer

        Try
            sb.Append(Traducir("Nota") & ": " & CStr(m_objNota.Cabecera.Value(Temporales.CNotaCabeceraData.CampoIndex.c_NUM_NOTA)).Trim)
            sb.Append(" (" & lblTipoNota.Text & ")" & vbCrLf)

            For i = 0 To CInt(m_objNota.Lineas.NumRegistros) - 1
                oError = m_objNota.Lineas.LeerAleatorio(i, dr)
                If oError.IsError Then Exit Try
                If Not dr Is Nothing Then
                    sb.Append(CStr(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_COD_ARTICULO)).Trim & " " & _
                              CStr(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_NOMBRE)).Trim & vbCrLf)
                    sb.Append("  " & CDec(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_UNIDADES1)).ToString & "/" & _
                              CDec(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_UNIDADES2)).ToString & "/" & _
                              CDec(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_UNIDADES3)).ToString & " x " & _
                              CDec(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_PRECIO)).ToString & " = " & _
                              CEmpresaData.FormatImporte(CDec(dr.Value(Temporales.CNotaLineaData.CampoIndex.c_IMPORTE))) & vbCrLf)
                End If
            Next

            sb.Append(Traducir("Total:") & " " & CEmpresaData.FormatImporte(CDec(m_objNota.Cabecera.Value(Temporales.CNotaCabeceraData.CampoIndex.c_IMPORTE))))

            MsgBox(sb.ToString, MsgBoxStyle.OkOnly, Traducir("Ver Nota"))
        Catch ex As Exception
            oError.Publish(ex, cFunctionName)
        End Try
        oError.MsgBoxError()
    End Sub

#End Region

#Region "Eventos"

    Private Sub teclado_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If teclado.Visible Then teclado.BringToFront()
    End Sub

    Private Sub teclado_OnOkPressed()
        If Not m_objCampoTeclado Is Nothing Then SiguienteControl(m_objCampoTeclado)
    End Sub

    Private Sub cmbObservaciones_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbObservaciones.SelectedIndexChanged
        If m_bLoadingCombo OrElse cmbObservaciones.SelectedIndex = -1 Then Exit Sub
        ' The remark chosen goes into the text box lying over the list, which is what the line keeps.
        txtObservaciones.Text = CStr(cmbObservaciones.SelectedItem)
        MarcarModificado()
    End Sub

    Private Sub cmbPrecios_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPrecios.SelectedIndexChanged
        Dim objItem As CListItem

        If m_bLoadingCombo Then Exit Sub
        objItem = TryCast(cmbPrecios.SelectedItem, CListItem)
        If objItem Is Nothing Then Exit Sub
        ' The tariff chosen gives the price.
        txtPrecio.Text = CDec(objItem.m_ItemData).ToString
        MarcarModificado()
    End Sub

    Private Sub mnuAnular_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAnular.Click
        AnularNota()
    End Sub

    Private Sub mnuNota_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNota.Click
        VerNota()
    End Sub

    Private Sub mnuNavPrimero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNavPrimero.Click
        If SalirDeLinea() Then CargarLinea(0).MsgBoxError()
    End Sub

    Private Sub mnuNavAnterior_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNavAnterior.Click
        ' Saving the line on screen moves no other line, so the target is taken before.
        Dim iPos As Integer = m_iCurLinea - 1
        If m_iCurLinea = -1 Then iPos = CInt(m_objNota.Lineas.NumRegistros) - 1
        If SalirDeLinea() Then CargarLinea(iPos).MsgBoxError()
    End Sub

    Private Sub mnuNavNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNavNuevo.Click
        If SalirDeLinea() Then NuevaLinea()
    End Sub

    Private Sub mnuNavSiguiente_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNavSiguiente.Click
        Dim iPos As Integer = m_iCurLinea + 1
        If SalirDeLinea() Then CargarLinea(iPos).MsgBoxError()
    End Sub

    Private Sub mnuNavUltimo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNavUltimo.Click
        If SalirDeLinea() Then CargarLinea(CInt(m_objNota.Lineas.NumRegistros) - 1).MsgBoxError()
    End Sub

    ''' <summary>
    ''' The scroll bar runs over the saved lines, its last position being the new line.
    ''' </summary>
    Private Sub sbrNav_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles sbrNav.ValueChanged
        Dim iPos As Integer
        Dim iNumLineas As Integer

        If m_bLoadingScrollBar OrElse m_bLoadingScrollBarByCancelChanges Then Exit Sub

        iPos = sbrNav.Value
        iNumLineas = CInt(m_objNota.Lineas.NumRegistros)
        If iPos = m_iCurLinea OrElse (m_iCurLinea = -1 AndAlso iPos >= iNumLineas) Then Exit Sub

        If Not SalirDeLinea() Then
            ' The bar goes back to the line still on screen.
            m_bLoadingScrollBarByCancelChanges = True
            If m_iCurLinea = -1 Then sbrNav.Value = iNumLineas Else sbrNav.Value = m_iCurLinea
            m_bLoadingScrollBarByCancelChanges = False
            Exit Sub
        End If

        If iPos >= CInt(m_objNota.Lineas.NumRegistros) Then
            NuevaLinea()
        Else
            CargarLinea(iPos).MsgBoxError()
        End If
    End Sub

    Private Sub tbMain_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbMain.ButtonClick
        If e.Button Is tbBuscar Then
            ' As the search picture: the code typed is looked up.
            SiguienteControl(txtCodArticulo)
        ElseIf e.Button Is tbAgregar Then
            GrabarLinea()
        ElseIf e.Button Is tbBorrar Then
            BorrarLinea()
        ElseIf e.Button Is tbFinalizarNota Then
            FinalizarNota()
        End If
    End Sub

    Private Sub txtCodArticulo_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCodArticulo.GotFocus
        Intersoft.Tools.PocketPC.InputPanel.ShowInputPanel(True)
    End Sub

    Private Sub txtCodArticulo_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCodArticulo.LostFocus
        Intersoft.Tools.PocketPC.InputPanel.ShowInputPanel(False)
    End Sub

    Private Sub txtCodArticulo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCodArticulo.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            e.Handled = True
            SiguienteControl(txtCodArticulo)
        End If
    End Sub

    Private Sub txtPrecio_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPrecio.GotFocus
        m_strPrecio = txtPrecio.Text
        m_objCampoTeclado = txtPrecio
    End Sub

    Private Sub txtPrecio_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPrecio.LostFocus
        If txtPrecio.Text <> m_strPrecio Then MarcarModificado()
    End Sub

    ''' <summary>
    ''' Discounts, units and remarks: the text is remembered when the box gets the focus. The
    ''' numeric boxes have the keypad of their TextBoxController; the remarks the input panel.
    ''' </summary>
    Private Sub txtCampo_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDesc1.GotFocus, txtDesc2.GotFocus, txtDesc3.GotFocus, _
                                                                                            txtUnidad1.GotFocus, txtUnidad2.GotFocus, txtUnidad3.GotFocus, txtUnidad4.GotFocus, _
                                                                                            txtObservaciones.GotFocus
        m_strTextoAlEntrar = CType(sender, TextBox).Text
        If sender Is txtObservaciones Then
            Intersoft.Tools.PocketPC.InputPanel.ShowInputPanel(True)
        Else
            m_objCampoTeclado = CType(sender, Control)
        End If
    End Sub

    Private Sub txtCampo_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDesc1.LostFocus, txtDesc2.LostFocus, txtDesc3.LostFocus, _
                                                                                             txtUnidad1.LostFocus, txtUnidad2.LostFocus, txtUnidad3.LostFocus, txtUnidad4.LostFocus, _
                                                                                             txtObservaciones.LostFocus
        If sender Is txtObservaciones Then Intersoft.Tools.PocketPC.InputPanel.ShowInputPanel(False)
        If CType(sender, TextBox).Text <> m_strTextoAlEntrar Then MarcarModificado()
    End Sub

    Private Sub txtCampo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPrecio.KeyPress, txtDesc1.KeyPress, txtDesc2.KeyPress, txtDesc3.KeyPress, _
                                                                                                             txtUnidad1.KeyPress, txtUnidad2.KeyPress, txtUnidad3.KeyPress, txtUnidad4.KeyPress, _
                                                                                                             txtObservaciones.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            e.Handled = True
            SiguienteControl(CType(sender, Control))
        End If
    End Sub

#End Region

End Class
