' A form that lists the note headers from the note header file, fills computed columns for each
' one, and can switch to the lines of the selected note or print the checked notes. Inicializar
' must run before the form is used. It reads the payment-type table into EsCobrado and
' NombreFPago, creates the two ListViewTable controllers, defines the header columns and binds the
' header file through ActualizarCabecera. mnuAceptar_Click switches between the header and lines
' views, loading lines with ActualizarLineas, and the two OnUnboundColumn handlers fill the keyed
' columns as rows are shown. mnuImprimir_Click reprints each checked note from its existing print
' file through Imprimir, while the shared ImprimirNota generates a note's document and prints it.
Imports PocketPC.Intersoft.Controls
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database.Tablas.Exportacion
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Tools
Imports PocketPC.Intersoft.Tools.PocketPC
Imports PocketPC.Intersoft.Preventa
Imports PocketPC.Intersoft.Preventa.Config
Imports PocketPC.Intersoft.Print

''' <summary>
''' State is shared by the handlers: the payment-type flags used by the header columns, the two list
''' controllers, and the flag that says which list is visible.
''' </summary>
Public Class frmVerNotas

    ''' <summary>
    ''' Indexed by Convertir of a payment-type code. A slot is True when that payment type's field
    ''' 3, trimmed, is "1". Slots never filled stay False, so a note paid with an unknown code
    ''' counts as pending. The upper bound of 256 gives slots 0 to 256.
    ''' </summary>
    Private EsCobrado(256) As Boolean
    ''' <summary>
    ''' Holds field 1 of each payment-type record, in the same slot as EsCobrado.
    ''' </summary>
    Private NombreFPago(256) As String

    Enum eExitSeleccion
        c_ES_CANCEL = 0
        c_ES_OK = 1
    End Enum
    ''' <summary>
    ''' Starts as Cancel; mnuCancelar_Click sets it to Cancel again before closing.
    ''' </summary>
    Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL
    Private m_drCliente As CFileRow
    Private m_drArticulo As CFileRow
    ''' <summary>
    ''' True while lvwLineas is visible. mnuAceptar_Click uses it to decide which way to switch.
    ''' </summary>
    Private m_bMostrarLineas As Boolean


    ''' <summary>
    ''' Only the menu texts and the caption are translated here; no data is loaded until Inicializar
    ''' is called.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        InicializarDisposicionControles()

        Traducir(mnuAceptar, "Aceptar")
        Traducir(mnuCancelar, "Salir")
        Traducir(mnuImprimir, "Imprimir")
        Traducir(mnuSeleccionar, "Seleccionar")
        Traducir(mnuSelTodas, "Todas")
        Traducir(mnuSelNinguna, "Ninguna")
        Traducir(Me, "Ver Notas")

    End Sub

#Region " PROPIEDADES "

    Public ReadOnly Property ExitSeleccion() As eExitSeleccion
        Get
            Return m_ExitSeleccion
        End Get
    End Property
    Public ReadOnly Property Articulo() As CFileRow
        Get
            Return m_drArticulo
        End Get
    End Property
    ''' <summary>
    ''' Declared WithEvents so the OnUnboundColumn handlers below can fill the string-keyed columns.
    ''' Both controllers are created in Inicializar, so the handlers and ActualizarCabecera need
    ''' Inicializar to have run first.
    ''' </summary>
    Private WithEvents m_lvwContCabecera As ListViewTable
    Private WithEvents m_lvwContLineas As ListViewTable

#End Region


#Region " METODOS "
    ''' <summary>
    ''' Returns True when the lists are ready and False after the error has been shown. The payment
    ''' types are loaded first because the Cobrado and Pendiente columns read EsCobrado as soon as
    ''' ActualizarCabecera binds the header file.
    ''' </summary>
    Public Function Inicializar() As Boolean

        Dim oErr As New CErrorDesc

        Dim oFPago As CFormaPagoData
        Dim iTipoPago As Integer
        Dim oRegFPago As CFileRow
        Dim i As Integer

        Try
            CWaitCursor.ShowWaitCursor(True)

            'Inicializar el vector de tipo pago
            oFPago = New CFormaPagoData

            oErr = oFPago.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If (oErr.IsError) Then
                oErr.MsgBoxError()

                Inicializar = False
                Exit Function
            End If

            ' Every record is read by position, from 0 to NumRegistros - 1, and records that come
            ' back as Nothing are skipped. When two codes convert to the same slot, the later
            ' record overwrites the earlier one; for example "A" and "1" both land in slot 1.
            If (oFPago.NumRegistros > 0) Then

                For i = 0 To oFPago.NumRegistros - 1

                    oErr = oFPago.LeerAleatorio(i, oRegFPago)


                    If Not (oRegFPago Is Nothing) Then
                        ' Field 0 is the payment code. A record with code "C" and field 3 set to
                        ' "1" sets EsCobrado(3) to True.
                        iTipoPago = Convertir(CStr(oRegFPago(0)))
                        NombreFPago(iTipoPago) = CStr(oRegFPago(1))
                        EsCobrado(iTipoPago) = (CStr(oRegFPago(3)).Trim = "1")
                    End If

                Next i


            End If

            'Mostrar las notas
            m_lvwContCabecera = New ListViewTable(Me.lvwCabecera)
            m_lvwContLineas = New ListViewTable(Me.lvwLineas)

            '-----------------------------------------------------------
            ' CABECERA
            '-----------------------------------------------------------
            'Limpiar los controles
            Me.lvwCabecera.Columns.Clear()
            Me.lvwCabecera.Items.Clear()
            Me.lvwCabecera.FullRowSelect = True
            Me.lvwCabecera.View = View.Details
            ' The check boxes mark the notes that mnuImprimir_Click prints. mnuSelTodas_Click
            ' checks only the notes that have a print file.
            Me.lvwCabecera.CheckBoxes = True

            m_lvwContCabecera.ListaMostrarColumnas.Clear()
            ' Numeric keys bind record fields directly, so field 0 shows as Cliente and field 1 as
            ' Nota. The string keys added next are filled by m_lvwContCabecera_OnUnboundColumn.
            ' The columns are added in order 0 to 6, which puts Cobrado at 5 and Pendiente at 6.
            m_lvwContCabecera.ListaMostrarColumnas.Agregar(0, _
                                                    Traducir("Cliente"), 70, "")
            m_lvwContCabecera.ListaMostrarColumnas.Agregar(1, _
                                                    Traducir("Nota"), 80, "")
            m_lvwContCabecera.ListaMostrarColumnas.Agregar("TipoNota", _
                                                    Traducir("Tip"), 30, "")
            m_lvwContCabecera.ListaMostrarColumnas.Agregar("HistFecha", _
                                                    Traducir("Fecha"), 50, "")
            m_lvwContCabecera.ListaMostrarColumnas.Agregar("Importe", _
                                                    Traducir("Importe"), 70, "")
            m_lvwContCabecera.ListaMostrarColumnas.Agregar("Cobrado", _
                                                    Traducir("Cobrado"), 70, "")
            m_lvwContCabecera.ListaMostrarColumnas.Agregar("Pendiente", _
                                                    Traducir("Pendiente"), 70, "")

            '-----------------------------------------------------------
            ' LINEAS
            '-----------------------------------------------------------
            'Limpiar los controles
            Me.lvwLineas.FullRowSelect = True
            Me.lvwLineas.View = View.Details

            ' The form opens in the header view, and the mnuAceptar caption always names the other
            ' view.
            Me.lvwLineas.Visible = False
            Me.lvwCabecera.Visible = True
            m_bMostrarLineas = False
            Me.mnuAceptar.Text = Traducir("Ver Lineas")

            oErr = ActualizarCabecera()
            If (oErr.IsError) Then
                oErr.MsgBoxError()
                Return False
            End If

        Catch e As Exception
            oErr.Publish(e)
            oErr.MsgBoxError()

            Inicializar = False
            Exit Function

        Finally
            If Not (oFPago Is Nothing) Then
                oFPago.Dispose()
                oFPago = Nothing
            End If
            CWaitCursor.ShowWaitCursor(False)
        End Try

        Inicializar = True
    End Function
    Private Function Convertir(ByVal Codigo As String) As Integer
        ' Empty code maps to 0. A first character at or above "A" maps to its offset from "A" plus
        ' one, so "C" gives 3. Otherwise Val reads the leading digits, so "12" gives 12 and "3X"
        ' gives 3. Only the first character counts for letters, and a letter and a digit can share
        ' a slot ("A" and "1" both give 1).
        If Codigo.Length = 0 Then
            Convertir = 0
        ElseIf Asc(Codigo) >= Asc("A") Then
            Convertir = Asc(Codigo) - Asc("A") + 1
        Else
            Convertir = CInt(Val(Codigo))
        End If
    End Function
    ''' <summary>
    ''' Opens the note header file and hands it to the header controller, which fills lvwCabecera.
    ''' The column alignment and sizing are applied after that binding. An error opening the file is
    ''' shown here and also returned to the caller. The data object is disposed in the Finally block
    ''' once the list is filled.
    ''' </summary>
    Public Function ActualizarCabecera() As IErrorDesc
        Dim oErr As New CErrorDesc
        Dim oNotaCab As CNotaCabeceraData

        Const cClassName As String = "frmVerNotas::ActualizarCabecera()"

        Try
            CWaitCursor.ShowWaitCursor(True)
            oNotaCab = New CNotaCabeceraData

            oErr = oNotaCab.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If (oErr.IsError) Then
                oErr.MsgBoxError()
                Return oErr
            End If

            'Asignar los datos
            m_lvwContCabecera.FileTable = oNotaCab

            ' Indices 5 and 6 are the Cobrado and Pendiente columns, in the order Inicializar
            ' added them.
            Me.lvwCabecera.Columns(5).TextAlign = HorizontalAlignment.Right
            Me.lvwCabecera.Columns(6).TextAlign = HorizontalAlignment.Right

            'Ajustar los tamaños de las columnas
            cUtilidadesListView.ReSizeColumns(Me.lvwCabecera, cUtilidadesListView.eTipoAjuste.AnchoCabecera)

        Catch e As Exception
            oErr.Publish(e, cClassName)
            oErr.MsgBoxError()

            Return oErr

        Finally
            If Not (oNotaCab Is Nothing) Then
                oNotaCab.Dispose()
                oNotaCab = Nothing
            End If
            CWaitCursor.ShowWaitCursor(False)

        End Try

        Return oErr
    End Function
    ''' <summary>
    ''' Loads the lines of one note. Header field 1 (series) and field 2 (note type) form the key.
    ''' The first line with that key is found by a sequential search, and records are then read
    ''' forward while fields 0 and 1 still match. The method therefore relies on all lines of a note
    ''' lying next to each other in the file. Errors are returned without being shown, so the caller
    ''' must show them.
    ''' </summary>
    Public Function ActualizarLineas(ByVal drCabecera As CFileRow) As IErrorDesc
        Dim oErr As New CErrorDesc
        Dim oNotaLin As CNotaLineaData
        Dim drLin As CFileRow

        Const cClassName As String = "frmHistorico::ActualizarLineas()"

        Dim strSerieBusq As String
        Dim strTipoNotaBusq As String
        Dim drTipoNota As CFileRow
        Dim oTipoNota As CTipoNotaData

        Dim lngPosReg As Integer = 0
        Dim oBusqueda As CBusquedaTexto
        Dim drLineas As CFileRows

        Dim strUniVenta As String = ""


        Try
            CWaitCursor.ShowWaitCursor(True)

            Me.lvwLineas.Items.Clear()
            Me.lvwLineas.Columns.Clear()

            oNotaLin = New CNotaLineaData

            strSerieBusq = CStr(drCabecera(1))
            strTipoNotaBusq = CStr(drCabecera(2))

            'Leer el tipo de nota
            oTipoNota = New CTipoNotaData

            ' The note type is read before the columns are built because its unit settings supply
            ' the Unidad column caption.
            oErr = oTipoNota.BuscarPorCodigo(strTipoNotaBusq, drTipoNota, True)
            If (oErr.IsError) Then
                Return oErr
            End If

            m_lvwContLineas.ListaMostrarColumnas.Clear()

            m_lvwContLineas.ListaMostrarColumnas.Agregar(2, _
                                                    Traducir("Cod."), 60, "")
            m_lvwContLineas.ListaMostrarColumnas.Agregar("Nombre", _
                                                    Traducir("Nombre"), 100, "")
            m_lvwContLineas.ListaMostrarColumnas.Agregar(3, _
                                                    Traducir("Precio"), 60, "")

            ' Field 44 holds the unit flags, and each later test overwrites the earlier one. If
            ' units 1 and 3 are both set, the caption comes from field 57. If no unit is set, the
            ' caption stays empty.
            If (CTools.TieneUnidadVenta(CInt(drTipoNota(44)), CTools.eUnidadVenta.UV_Unidad_1)) Then
                strUniVenta = CStr(drTipoNota(55)).Trim
            End If
            If (CTools.TieneUnidadVenta(CInt(drTipoNota(44)), CTools.eUnidadVenta.UV_Unidad_2)) Then
                strUniVenta = CStr(drTipoNota(56)).Trim
            End If
            If (CTools.TieneUnidadVenta(CInt(drTipoNota(44)), CTools.eUnidadVenta.UV_Unidad_3)) Then
                strUniVenta = CStr(drTipoNota(57)).Trim
            End If

            m_lvwContLineas.ListaMostrarColumnas.Agregar("Unidad", _
                                                strUniVenta, 60, "")

            oBusqueda = New CBusquedaTexto(0, 11)
            ' The search text is the series followed by the note type code, both untrimmed from
            ' the header.
            oBusqueda.TextoABuscar = strSerieBusq & strTipoNotaBusq

            drLineas = New CFileRows
            oNotaLin.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            ' drLin receives the first matching line, or Nothing when there is none. In that case
            ' the loop does not run and the list is bound empty.
            oErr = oNotaLin.BusquedaSecuencial(oBusqueda, drLin, True)
            If (oErr.IsError) Then
                Return oErr
            End If

            ' Example: the first match is at position 10, NumRegs is 14, positions 11 and 12 match
            ' and 13 does not. Positions 10, 11 and 12 are collected, and the loop exits when 13
            ' is compared. A read that returns Nothing also ends the loop, through the While test.
            Do While Not drLin Is Nothing
                drLineas.Agregar(drLin)

                ' Verificar si se ha llegado al final del fichero
                lngPosReg = drLin.Posicion + 1
                If lngPosReg >= oNotaLin.NumRegs Then
                    Exit Do
                End If

                ' Leer el siguiente registro
                oErr = oNotaLin.LeerAleatorio(lngPosReg, drLin)

                ' Verificar si se ha llegado al final de la nota
                If Not (drLin Is Nothing) Then
                    ' Compares the line's fields 0 and 1 against the header's series and type as
                    ' read, without trimming.
                    If (drLin(0) <> strSerieBusq) _
                       Or (drLin(1) <> strTipoNotaBusq) Then
                        Exit Do
                    End If
                End If
            Loop

            ' The file is closed before binding because every matching row has already been
            ' gathered into drLineas.
            oNotaLin.CerrarFichero()

            m_lvwContLineas.FileRows = drLineas

            'Ajustar la alineación y los tamaños de las columnas
            For lngPosReg = 2 To Me.lvwLineas.Columns.Count - 1
                Me.lvwLineas.Columns(lngPosReg).TextAlign = HorizontalAlignment.Right
            Next

            cUtilidadesListView.ReSizeColumns(Me.lvwLineas, cUtilidadesListView.eTipoAjuste.AnchoCabecera)

        Catch e As Exception
            oErr.Publish(e, cClassName)

        Finally
            If Not (oNotaLin Is Nothing) Then
                oNotaLin.Dispose()
                oNotaLin = Nothing
            End If
            CWaitCursor.ShowWaitCursor(False)

        End Try

        Return oErr

    End Function
    ''' <summary>
    ''' Switches between the two views. Going to lines needs a selected header, and the lines of the
    ''' first selected one are loaded. If loading fails the header view stays. Printing and
    ''' selection are disabled while the lines show because they work on the header check boxes.
    ''' </summary>
    Private Sub mnuAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
        Dim oErr As New CErrorDesc

        Dim drCabecera As CFileRow

        If m_bMostrarLineas = False Then

            If Me.lvwCabecera.SelectedIndices.Count = 0 Then
                MsgBox(Traducir("Debe seleccionar un elemento de la lista"))
                Exit Sub
            End If

            ' The selected index is used to fetch the header record from the controller.
            ' m_lvwContLineas_OnUnboundColumn later reads the same selection again.
            drCabecera = m_lvwContCabecera(Me.lvwCabecera.SelectedIndices.Item(0))

            oErr = ActualizarLineas(drCabecera)
            ' MsgBoxError is used as the test here: when it yields True, the error has been shown
            ' and the view does not change.
            If (oErr.MsgBoxError) Then
                Exit Sub
            End If

            m_bMostrarLineas = True
            Me.lvwLineas.Visible = True
            Me.lvwCabecera.Visible = False
            Me.mnuAceptar.Text = Traducir("Ver Cabeceras")

            Me.mnuImprimir.Enabled = False
            Me.mnuSeleccionar.Enabled = False

        Else
            m_bMostrarLineas = False
            Me.lvwLineas.Visible = False
            Me.lvwCabecera.Visible = True
            Me.mnuAceptar.Text = Traducir("Ver Lineas")

            Me.mnuImprimir.Enabled = True
            Me.mnuSeleccionar.Enabled = True

        End If
    End Sub

    ''' <summary>
    ''' Leaves ExitSeleccion as Cancel and closes the form with DialogResult.OK.
    ''' </summary>
    Private Sub mnuCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click

        m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
        CerrarForm(DialogResult.OK)

    End Sub

    ''' <summary>
    ''' Fills the computed header columns. Field 32 is the total and field 33 is the first payment
    ''' amount, whose type is in field 34. The rest of the total (32 minus 33) goes to the second
    ''' payment type in field 35, when there is one. Each part counts as collected or pending
    ''' according to EsCobrado. Example: total 100, field 33 is 60, type "A" is collected and type
    ''' "2" is not, giving Cobrado 60 and Pendiente 40. When field 35 is empty, only field 33 is
    ''' counted.
    ''' </summary>
    Private Sub m_lvwContCabecera_OnUnboundColumn(ByVal Row As CFileRow, ByVal KeyColumna As String, ByRef Texto As String) Handles m_lvwContCabecera.OnUnboundColumn

        Dim strTipoNota As String
        Dim dtFecha As DateTime
        Dim strTipoPago As String
        Dim iPago As Integer
        Dim Cobrado As Decimal = System.Decimal.Zero
        Dim Pendiente As Decimal = System.Decimal.Zero
        Dim Total As Decimal = System.Decimal.Zero

        Select Case KeyColumna
            Case "TipoNota"
                strTipoNota = CStr(Row(2)).Trim
                CTipoNotaData.NombreTipoNota(strTipoNota, Texto)
                ' The Tip column is 30 wide, so only the first three characters of the name are
                ' shown; a shorter or missing name shows as it is.
                If Texto.Length > 3 Then Texto = Texto.Substring(0, 3)

            Case "HistFecha"
                ' Field 36 is the note date, shown as day and month only.
                dtFecha = CDate(Row(36))
                Texto = dtFecha.ToString("dd-MM")

            Case "Importe"
                Total = CDec(Row(32))
                Texto = CEmpresaData.FormatImporte(Total)

            Case "Cobrado"

                strTipoPago = CStr(Row(34))
                ' An empty first payment type converts to slot 0, so its amount counts as
                ' collected only if a payment type was loaded into slot 0.
                iPago = Convertir(strTipoPago)
                If EsCobrado(iPago) Then
                    Cobrado = CDec(Row(33))
                End If

                strTipoPago = CStr(Row(35))
                If strTipoPago.Length > 0 Then
                    iPago = Convertir(strTipoPago)
                    If EsCobrado(iPago) Then
                        Cobrado += (Row(32) - Row(33))
                    End If
                End If

                Texto = CEmpresaData.FormatImporte(Cobrado)

            Case "Pendiente"

                strTipoPago = CStr(Row(34))
                iPago = Convertir(strTipoPago)
                ' Mirrors the Cobrado case with the test inverted, so each amount falls into
                ' exactly one of the two columns.
                If EsCobrado(iPago) = False Then
                    Pendiente = CDec(Row(33))
                End If

                strTipoPago = CStr(Row(35))
                If strTipoPago.Length > 0 Then
                    iPago = Convertir(strTipoPago)
                    If EsCobrado(iPago) = False Then
                        Pendiente += (Row(32) - Row(33))
                    End If
                End If

                Texto = CEmpresaData.FormatImporte(Pendiente)


        End Select
    End Sub

    ''' <summary>
    ''' Generates and prints one note's document; it needs no form instance. Steps: find the working
    ''' header by numeric ID, get its print directory, map TipoNota "1" to "9" to a document type,
    ''' let the user pick a report, generate the document, then print NumCopias copies. It returns
    ''' without printing and without an error when the user picks no report or the report lacks a
    ''' file or a printer.
    ''' </summary>
    Public Shared Function ImprimirNota( _
                                        ByVal frmParent As Form, _
                                        ByVal NumNota As String, _
                                        ByVal TipoNota As String, _
                                        ByVal bCerrada As Boolean, _
                                        ByVal NumCopias As Integer _
                                        ) As IErrorDesc
        Dim oErr As New CErrorDesc
        Dim oTabla As CDocImprimirData
        Dim drInforme As CFileRow
        Dim bInforme As Boolean
        Dim strDirTemporal As String
        Dim aoParams(6) As Object
        Dim aParams() As Object

        Dim strFicheroImpresion As String
        Dim strImpresora As String
        Dim drNota As CFileRow

        Dim strClassName As String = "CMain::Imprimir"

        Try
            ' The document goes into the note's print file, named as the reprint looks for it
            ' (CNota.ExisteFicheroTemporalImpresion over the working header of the note ID).
            Using oCabecera As New Intersoft.Database.Tablas.Temporales.CNotaCabeceraData
                ' CInt raises on a non-numeric NumNota. The exception is caught below and returned
                ' as the error.
                oErr = oCabecera.BuscarPorID(CInt(NumNota), drNota, True)
            End Using
            If (oErr.IsError) Then
                Return oErr
            End If
            CNota.ExisteFicheroTemporalImpresion(drNota, True, strDirTemporal)

            Dim itipo As CDocImprimirData.eTipoDocumento
            'Antes de imprimir seleccionar el informe a utilizar
            Select Case TipoNota
                Case "1" : itipo = CDocImprimirData.eTipoDocumento.c_Factura
                Case "2" : itipo = CDocImprimirData.eTipoDocumento.c_Albaran
                Case "3" : itipo = CDocImprimirData.eTipoDocumento.c_Adicional
                Case "4" : itipo = CDocImprimirData.eTipoDocumento.c_Indirecto
                Case "5" : itipo = CDocImprimirData.eTipoDocumento.c_Pedidos_Factura
                Case "6" : itipo = CDocImprimirData.eTipoDocumento.c_Pedidos_Albaran
                Case "7" : itipo = CDocImprimirData.eTipoDocumento.c_Pedidos_Adicional
                Case "8" : itipo = CDocImprimirData.eTipoDocumento.c_Pedidos_Indirecto
                Case "9" : itipo = CDocImprimirData.eTipoDocumento.c_Pedidos_General
                Case Else 'No puede suceder
                    ' Any type outside "1" to "9" raises here, and the Catch below turns the
                    ' exception into the returned error.
                    Throw New Exception("El tipo de nota ('" & TipoNota & "') No tiene documento asociado")
            End Select
            oErr = frmSelInforme.SelInforme(frmParent, itipo, drInforme, bInforme)

            If (oErr.IsError) Then
                Return oErr
            End If
            If Not bInforme Then
                Return oErr
            End If

            ' In the report record, field 3 is the report file and field 2 is the printer. Both
            ' must be non-empty to print.
            strFicheroImpresion = CStr(drInforme(3)).Trim
            strImpresora = CStr(drInforme(2)).Trim
            If (strFicheroImpresion.Length = 0) _
                Or (strImpresora.Length = 0) Then
                Return oErr
            End If

            'Generar los parámetros de la impresión
            aoParams(0) = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_APP)
            aoParams(1) = strDirTemporal
            aoParams(2) = CEmpresaData.CodigoEmpresa
            aoParams(3) = CDocImprimirData.GetCodigoDocPorTipo(itipo)
            aoParams(4) = NumNota
            aoParams(5) = TipoNota
            aoParams(6) = CConversion.FromBoolToChar(bCerrada)

            ' The seven values are wrapped as one element of an outer array, so they reach the
            ' engine as a single argument.
            aParams = New Object() {aoParams}

            ' The report file name from the record is relative to the report directory.
            strFicheroImpresion = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_INFORME) & strFicheroImpresion

            oErr = CImpresoraEngine.GenerarDocumento(strFicheroImpresion, strDirTemporal, aParams)
            If (oErr.IsError) Then
                Return oErr
            End If
            ' The document is generated into the print file first and printed from there, in the
            ' note type's number of copies; the file is kept for the reprint (frmVerNotas.Imprimir).
            oErr = CImpresoraEngine.ImprimirDocumento(strImpresora, strDirTemporal, NumCopias, False, True)
            If (oErr.IsError) Then
                Return oErr
            End If

        Catch e As Exception
            oErr.Publish(e, strClassName)

        Finally
            If Not (oTabla Is Nothing) Then
                oTabla.Dispose()
                oTabla = Nothing
            End If

        End Try

        Return oErr

    End Function

    ''' <summary>
    ''' Fills the Unidad and Nombre columns of the lines list. For Unidad, each row reads the header
    ''' still selected in the hidden header list, then its note type and the line's article. Line
    ''' fields 7 to 9 are passed with these to CTools.UnidadVenta. Errors are shown in a message box
    ''' while the row is being filled.
    ''' </summary>
    Private Sub m_lvwContLineas_OnUnboundColumn(ByVal Row As CFileRow, ByVal KeyColumna As String, ByRef Texto As String) Handles m_lvwContLineas.OnUnboundColumn
        Dim oErr As New CErrorDesc
        Dim strCodArt As String
        Dim drCabe As CFileRow
        Dim oArticulo As CArticuloData
        Dim drArt As CFileRow
        Dim oTipoNota As CTipoNotaData
        Dim drTipoNota As CFileRow
        Dim rUniVenta As Decimal

        Dim strCodTipoNota As String
        Dim strUdPrecio1 As String
        Dim strUdPrecio2 As String
        Dim strUdPrecio3 As String

        Try

            Select Case KeyColumna
                Case "Unidad"

                    'Leer la unidad de venta
                    drCabe = Me.m_lvwContCabecera(Me.lvwCabecera.SelectedIndices.Item(0))
                    If (drCabe Is Nothing) Then
                        Exit Sub
                    End If

                    oTipoNota = New CTipoNotaData
                    strCodTipoNota = CStr(drCabe(2))
                    oErr = oTipoNota.BuscarPorCodigo(strCodTipoNota, drTipoNota, True)

                    If oErr.MsgBoxError Then
                        Exit Sub
                    End If

                    If (drTipoNota Is Nothing) Then
                        Throw New Exception("No se encontro el tipo de nota con codigo: '" & strCodTipoNota & "'")
                    End If

                    oArticulo = New CArticuloData

                    strCodArt = CStr(Row(2)).Trim
                    oErr = oArticulo.BuscarPorCodigo(strCodArt, drArt, True)
                    If oErr.MsgBoxError Then
                        Exit Sub
                    End If

                    If (drArt Is Nothing) Then
                        Throw New Exception("No se encontro el articulo con codigo: '" & strCodArt & "'")
                    End If

                    strUdPrecio1 = CStr(Row(7))
                    strUdPrecio2 = CStr(Row(8))
                    strUdPrecio3 = CStr(Row(9))
                    oErr = CTools.UnidadVenta(drTipoNota, drArt, strUdPrecio1, strUdPrecio2, strUdPrecio3, rUniVenta)
                    If oErr.MsgBoxError Then
                        Exit Sub
                    End If
                    Texto = rUniVenta.ToString

                Case "Nombre"

                    oArticulo = New CArticuloData

                    strCodArt = CStr(Row(2)).Trim
                    oErr = oArticulo.BuscarPorCodigo(strCodArt, drArt, True)
                    ' Field 2 of the article record is its name. The article code comes from line
                    ' field 2, the same field shown as Cod.
                    Texto = CStr(drArt(2)).Trim

            End Select

        Catch e As Exception
            oErr.Publish(e)
            oErr.MsgBoxError()

        Finally
            ' Both data objects are disposed here, which also covers the Exit Sub paths above.
            If Not (oArticulo Is Nothing) Then
                oArticulo.Dispose()
                oArticulo = Nothing
            End If
            If Not (oTipoNota Is Nothing) Then
                oTipoNota.Dispose()
                oTipoNota = Nothing
            End If
        End Try

    End Sub

    ' Imprimir una nota
    Private Function Imprimir(ByVal drCabecera As CFileRow) As IErrorDesc

        ' Reprints a note from its existing print file without generating it again. The report
        ' chosen by the user supplies only the printer, and one copy is sent. It returns no error
        ' when the file is missing or no report or printer is chosen, so mnuImprimir_Click shows
        ' nothing more in those cases.
        Dim oErr As New CErrorDesc

        Dim strClassName As String = "frmVerNotas::Imprimir"

        Dim strFicheroImpresion As String ' Directorio y Nombre del archivo de impresión
        Dim strNombreFichero As String ' Nombre del archivo de impresión en el directorio temporal
        Dim strNombreImpr As String ' Nombre del informe
        Dim strImpresora As String ' Nombre de la impresora
        Dim strTipoNota As String ' Tipo de Nota
        Dim bInforme As Boolean ' Existencia del nombre del informe/impresora
        Dim drInforme As CFileRow
        Dim itipo As CDocImprimirData.eTipoDocumento

        Try

            CWaitCursor.ShowWaitCursor(True)

            ' Comprobar si existe el archivo temporal de impresión de la nota
            If Not (CNota.ExisteFicheroTemporalImpresion(drCabecera, False, strFicheroImpresion, strNombreFichero, strTipoNota)) Then
                MsgBox(Traducir("No existe el archivo temporal de impresion"))
                Return oErr
            End If

            ' Antes de imprimir seleccionar el informe a utilizar
            itipo = CDocImprimirData.GetTipoDocPorTipoNota(strTipoNota)
            oErr = frmSelInforme.SelInforme(Me, itipo, drInforme, bInforme)

            If (oErr.IsError) Then
                Return oErr
            End If

            If Not bInforme Then
                Return oErr
            End If

            strNombreImpr = CStr(drInforme(3)).Trim
            strImpresora = CStr(drInforme(2)).Trim
            If (strImpresora.Length = 0) Then
                Return oErr
            End If

            oErr = CImpresoraEngine.ImprimirDocumento(strImpresora, strFicheroImpresion, 1, False, False)

            If (oErr.IsError) Then
                Return oErr
            End If

            ' Each printed note holds the form for five seconds, with the wait cursor still shown,
            ' before the next checked note is handled.
            Threading.Thread.Sleep(5000)

        Catch e As Exception
            oErr.Publish(e, strClassName)

        Finally

            CWaitCursor.ShowWaitCursor(False)

        End Try

        Return oErr

    End Function

    ''' <summary>
    ''' Clears every check, so mnuImprimir_Click then prints nothing.
    ''' </summary>
    Private Sub mnuSelNinguna_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSelNinguna.Click
        Dim oErr As New CErrorDesc
        Dim datItem As ListViewItemData

        For Each datItem In Me.lvwCabecera.Items
            datItem.Checked = False
        Next
    End Sub

    ''' <summary>
    ''' Checks only the notes whose print file exists and unchecks the rest, so "Todas" means every
    ''' note that Imprimir can print.
    ''' </summary>
    Private Sub mnuSelTodas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSelTodas.Click
        Dim oErr As New CErrorDesc

        CWaitCursor.ShowWaitCursor(True)

        Dim drCabecera As CFileRow
        Dim datItem As ListViewItemData
        Dim strFicheroImpresion As String
        Dim strNombreFichero As String
        Dim strTipoNota As String

        For Each datItem In Me.lvwCabecera.Items
            drCabecera = datItem.FileRow
            ' Makes the same check Imprimir makes, with the same outputs, which are discarded
            ' here.
            datItem.Checked = (CNota.ExisteFicheroTemporalImpresion(drCabecera, False, strFicheroImpresion, strNombreFichero, strTipoNota))
        Next

        CWaitCursor.ShowWaitCursor(False)

    End Sub

    ''' <summary>
    ''' Prints the checked notes in list order, one at a time. Each note's error is shown on its
    ''' own, and a failure does not stop the notes after it.
    ''' </summary>
    Private Sub mnuImprimir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuImprimir.Click
        Dim oErr As New CErrorDesc
        Dim datItem As ListViewItemData
        Dim drCabecera As CFileRow

        For Each datItem In Me.lvwCabecera.Items
            If datItem.Checked Then
                drCabecera = datItem.FileRow
                oErr = Imprimir(drCabecera)
                oErr.MsgBoxError()

            End If
        Next

    End Sub

#End Region

End Class
