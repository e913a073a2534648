' Lists stored load notes as headers and, on request, the lines of the selected note, switching
' between two list views in one form. Inicializar sets up the header columns and loads the header
' file through ActualizarCabecera; the accept menu then toggles to the line list built by
' ActualizarLineas and back, with m_bMostrarLineas as the only view state. The print menu looks
' for a temporary report file named after the note and sends it to the printer picked in
' frmSelInforme. The order-to-load menu copies the lines of a warehouse order note into the
' temporary load file through PedidoACarga and AgregarLineaCarga.
Imports PocketPC.Intersoft
Imports PocketPC.Intersoft.Preventa

Public Class frmVerNotasCarga

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        InicializarDisposicionControles()


        'Add any initialization after the InitializeComponent() call

        Traducir(mnuAceptar, "Aceptar")
        Traducir(mnuCancelar, "Salir")
        Traducir(mnuImprimir, "Imprimir")
        Traducir(Me, "Ver Notas")
        Traducir(mnuPedidoACarga, "Pasar Pedido a Carga")
        Traducir(mnuVarios, "Varios")
    End Sub

    ''' <summary>
    ''' Wrappers that bind the two designer list views to file rows; they are created in Inicializar
    ''' and must exist before ActualizarCabecera or ActualizarLineas fills them.
    ''' </summary>
    Dim WithEvents m_lvwContCabecera As PocketPC.Intersoft.Controls.ListViewTable
    Dim WithEvents m_lvwContLineas As PocketPC.Intersoft.Controls.ListViewTable
    Public Enum eExitSeleccion
        c_ES_CANCEL = 0
        c_ES_OK = 1
    End Enum
    ''' <summary>
    ''' Starts as cancel, and the cancel menu sets it again, so a caller reading ExitSeleccion sees
    ''' cancel unless something else changes it.
    ''' </summary>
    Dim m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL
    Public ReadOnly Property ExitSeleccion() As eExitSeleccion
        Get
            Return m_ExitSeleccion
        End Get
    End Property

    ''' <summary>
    ''' Returns False when loading the headers fails or throws; in both cases the error message has
    ''' already been shown to the user.
    ''' </summary>
    Function Inicializar() As Boolean
        Dim error_desc As New Errors.CErrorDesc
        Dim dbCabecera As Database.Tablas.Configuracion.CFormaPagoData

        Try
            Tools.PocketPC.CWaitCursor.ShowWaitCursor(True)

            m_lvwContCabecera = New Controls.ListViewTable(lvwCabecera)
            m_lvwContLineas = New Controls.ListViewTable(lvwLineas)

            lvwCabecera.Columns.Clear()
            lvwCabecera.Items.Clear()
            lvwCabecera.FullRowSelect = True
            lvwCabecera.View = System.Windows.Forms.View.Details
            m_lvwContCabecera.ListaMostrarColumnas.Clear()
            ' Numeric keys bind a file column directly (0 is the note, 4 the remarks), while the
            ' string keys TipoNota and HistFecha are filled row by row in
            ' m_lvwContCabecera_OnUnboundColumn.
            m_lvwContCabecera.ListaMostrarColumnas.Agregar(0, Traducir("Nota"), 110, "")
            m_lvwContCabecera.ListaMostrarColumnas.Agregar("TipoNota", Traducir("Tip"), 50, "")
            m_lvwContCabecera.ListaMostrarColumnas.Agregar("HistFecha", Traducir("Fecha"), 50, "")
            m_lvwContCabecera.ListaMostrarColumnas.Agregar(4, Traducir("Observaciones"), 200, "")


            lvwLineas.FullRowSelect = True
            lvwLineas.View = System.Windows.Forms.View.Details

            ' The form always opens on the header list, so the flag and the accept menu text are
            ' reset to match that view.
            lvwLineas.Visible = False
            lvwCabecera.Visible = True
            m_bMostrarLineas = False

            mnuAceptar.Text = Traducir("Ver Lineas")
            error_desc = ActualizarCabecera()
            If error_desc.IsError Then
                Inicializar = False
                Exit Function
            End If
        Catch ex As Exception
            error_desc.Publish(ex)
            error_desc.MsgBoxError()
            Return False
        Finally
            If dbCabecera IsNot Nothing Then
                dbCabecera.Dispose() : dbCabecera = Nothing
            End If
            Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)
        End Try

        Inicializar = True
    End Function
    Public Function ActualizarCabecera() As Errors.IErrorDesc
        Dim dbCabecera As Database.Tablas.Exportacion.CCargaCabeceraData
        Dim error_desc As New Errors.CErrorDesc
        Dim cte_mensaje As String = "frmVerNotasCarga::ActualizarCabecera()"

        Try
            dbCabecera = New Database.Tablas.Exportacion.CCargaCabeceraData()

            error_desc = dbCabecera.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If error_desc.IsError() Then
                error_desc.MsgBoxError()
                Return error_desc
            End If

            ' Binding the opened header table to the wrapper is what fills lvwCabecera; an open
            ' failure is shown here and returned to Inicializar.
            m_lvwContCabecera.FileTable = dbCabecera
        Catch ex As Exception
            error_desc.Publish(ex, cte_mensaje)
            error_desc.MsgBoxError()
            Return error_desc
        Finally
            If dbCabecera IsNot Nothing Then
                dbCabecera.Dispose() : dbCabecera = Nothing
            End If
        End Try

        Return error_desc
    End Function
    ''' <summary>
    ''' Rebuilds lvwLineas for one header: column 0 of the header is the delivery code and column 1
    ''' the second key part, and together they select the lines.
    ''' </summary>
    Public Function ActualizarLineas(ByVal drCabecera As Database.CFileRow) As Errors.IErrorDesc
        Dim dbCargaLinea As Database.Tablas.Exportacion.CCargaLineaData
        Dim dr As Database.CFileRow
        Dim error_desc As New Errors.CErrorDesc
        Dim isCargaEnFurgoneta As Boolean
        Dim cte_mensaje As String = "frmVerNotasCarga::ActualizarLineas()"
        Dim codFurgoneta As String = ""
        Dim bus As Database.Busqueda.CBusquedaTexto
        Dim pos As Integer = 0
        Dim drColeccion As Database.CFileRows

        Try
            Tools.PocketPC.CWaitCursor.ShowWaitCursor(True)

            lvwLineas.Items.Clear()
            lvwLineas.Columns.Clear()
            dbCargaLinea = New Database.Tablas.Exportacion.CCargaLineaData()

            Dim CodReparto As String = drCabecera.Value(0)
            Dim CodCliente As String = drCabecera.Value(1)

            m_lvwContLineas.ListaMostrarColumnas.Clear()
            m_lvwContLineas.ListaMostrarColumnas.Agregar(2, Traducir("Cod."), 100, "")

            ' Each of the three unit columns is added only when the flag tested after the call
            ' comes back true for that unit number, so the line list can show from one to four
            ' columns.
            Database.Tablas.Configuracion.CDatosConfigData.MostrarUnidadStock(1, isCargaEnFurgoneta)
            If isCargaEnFurgoneta Then
                m_lvwContLineas.ListaMostrarColumnas.Agregar(3, "Unidad 1", 70, "")
            End If

            Database.Tablas.Configuracion.CDatosConfigData.MostrarUnidadStock(2, isCargaEnFurgoneta)
            If isCargaEnFurgoneta Then
                m_lvwContLineas.ListaMostrarColumnas.Agregar(4, "Unidad 2", 70, "")
            End If

            Database.Tablas.Configuracion.CDatosConfigData.MostrarUnidadStock(3, isCargaEnFurgoneta)
            If isCargaEnFurgoneta Then
                m_lvwContLineas.ListaMostrarColumnas.Agregar(5, "Unidad 3", 70, "")
            End If

            'Buscamos todas las lineas con este cod. Reparto y Gas
            bus = New Database.Busqueda.CBusquedaTexto(Database.Tablas.Exportacion.CCargaLineaData.eKey.Unica, Database.Tablas.Exportacion.CCargaLineaData.eKeyPos.TipoCarga_CodRepGas_NumNota)
            ' The search text is the two header values joined, e.g. "R01" and "1" give "R011",
            ' matched on the key TipoCarga_CodRepGas_NumNota.
            bus.TextoABuscar = CodReparto & CodCliente

            drColeccion = New Database.CFileRows

            dbCargaLinea.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            error_desc = dbCargaLinea.BusquedaSecuencial(bus, dr, True)
            If error_desc.IsError Then
                Return error_desc
            End If
            ' Starting at the first match, rows are read by position one after another until the
            ' end of the file or the first row whose columns 0 and 1 differ, so only the
            ' contiguous run after the first match is collected.
            While dr IsNot Nothing
                drColeccion.Agregar(dr)
                pos = dr.Posicion + 1
                If pos >= dbCargaLinea.NumRegs Then Exit While
                error_desc = dbCargaLinea.LeerAleatorio(pos, dr)
                ' A row that could not be read leaves dr as Nothing, which also ends the loop
                ' through the While test.
                If dr IsNot Nothing AndAlso (dr.Value(0) <> CodReparto OrElse dr.Value(1) <> CodCliente) Then Exit While
            End While
            dbCargaLinea.CerrarFichero()
            m_lvwContLineas.FileRows = drColeccion

            ' Column 0 holds the article code and stays left aligned; every quantity column from
            ' index 1 on is right aligned.
            For iCols As Integer = 1 To lvwLineas.Columns.Count - 1
                lvwLineas.Columns.Item(iCols).TextAlign = HorizontalAlignment.Right
            Next

        Catch ex As Exception
            error_desc.Publish(ex, cte_mensaje)
        Finally
            If dbCargaLinea IsNot Nothing Then
                dbCargaLinea.Dispose() : dbCargaLinea = Nothing
            End If
            Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)
        End Try

        Return error_desc
    End Function
    Dim m_bMostrarLineas As Boolean
    ''' <summary>
    ''' Toggles between the two lists. Going to the lines needs a selected header and reloads its
    ''' lines each time; if loading fails the form stays on the headers. Going back only swaps
    ''' visibility, without reloading the headers.
    ''' </summary>
    Private Sub mnuAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
        Dim error_desc As New Errors.CErrorDesc

        If m_bMostrarLineas = False Then
            If lvwCabecera.SelectedIndices.Count = 0 Then
                MsgBox(Traducir("Debe seleccionar un elemento de la lista"))
            Else
                Dim drCabecera As Database.CFileRow
                drCabecera = m_lvwContCabecera.Item(lvwCabecera.SelectedIndices(0))

                error_desc = ActualizarLineas(drCabecera)
                If error_desc.MsgBoxError() Then Exit Sub

                m_bMostrarLineas = True

                Me.lvwLineas.Visible = True
                Me.lvwCabecera.Visible = False
                mnuAceptar.Text = Traducir("Ver Cabeceras")
            End If
        Else
            m_bMostrarLineas = False

            Me.lvwLineas.Visible = False
            Me.lvwCabecera.Visible = True

            mnuAceptar.Text = Traducir("Ver Lineas")
        End If

    End Sub

    Private Sub mnuCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click
        m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
        ' Closes with DialogResult.OK even on cancel, so the outcome is told apart only through
        ' ExitSeleccion.
        CerrarForm(System.Windows.Forms.DialogResult.OK)
    End Sub
    ''' <summary>
    ''' Supplies the text of the unbound header columns. For TipoNota, column 1 is trimmed and
    ''' mapped, e.g. " 4 " becomes "4" and shows "Ped."; a value outside 1 to 4 leaves Texto as it
    ''' came in.
    ''' </summary>
    Private Sub m_lvwContCabecera_OnUnboundColumn(ByVal Row As Database.CFileRow, ByVal KeyColumna As String, ByRef Texto As String) Handles m_lvwContCabecera.OnUnboundColumn
        Dim precioarticulo As Decimal = Decimal.Zero
        Dim pvpciva As Decimal = Decimal.Zero
        Dim total As Decimal = Decimal.Zero

        Dim TipoNota As String
        Dim FechaNota As Date

        Select Case KeyColumna
            Case "TipoNota"
                TipoNota = Row.Value(1).Trim

                Select Case TipoNota
                    Case "1" : Texto = "Car."
                    Case "2" : Texto = "Des."
                    Case "3" : Texto = "Inv."
                    Case "4" : Texto = "Ped."
                End Select

            Case "HistFecha"
                FechaNota = Row.Value(3)
                ' Column 3 is read as a date and shown as day and month only, e.g. 3 March gives
                ' "03-03".
                Texto = FechaNota.ToString("dd-MM")
        End Select
    End Sub

    Private Sub mnuImprimir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuImprimir.Click
        Dim error_desc As New Errors.CErrorDesc

        If lvwCabecera.SelectedIndices.Count = 0 Then
            MsgBox(Traducir("Debe seleccionar un elemento de la lista"))
        Else
            Dim drCabecera As Database.CFileRow
            ' Takes the row from the selected list item itself rather than through the wrapper's
            ' Item lookup used by the other menus.
            drCabecera = CType(lvwCabecera.Items(CType(lvwCabecera.SelectedIndices.Item(0), Integer)), Controls.ListViewItemData).FileRow

            error_desc = Imprimir(drCabecera)
            error_desc.MsgBoxError()
        End If
    End Sub

    ''' <summary>
    ''' Prints the saved report of a note: the file must exist, the user picks a report for the
    ''' document type derived from the note type, and column 2 of the chosen row gives the printer
    ''' code. A cancelled choice or an empty printer code returns without printing.
    ''' </summary>
    Private Function Imprimir(ByVal drCabecera As Database.CFileRow) As Errors.IErrorDesc
        Dim error_desc As New Errors.CErrorDesc
        Dim cte_msgError As String = "frmVerNotas::Imprimir"
        Dim drImpresion As Database.CFileRow
        Dim isOK As Boolean
        Dim NomFichero As String
        Dim NumNota As String
        Dim TipoNota As String

        Try
            Tools.PocketPC.CWaitCursor.ShowWaitCursor(True)

            If ExisteFicheroTemporalImpresion(drCabecera, False, NomFichero, NumNota, TipoNota) = False Then
                MsgBox(Traducir("No existe el archivo temporal de impresion"))
                Return error_desc
            End If

            Dim tpDoc As Database.Tablas.Configuracion.CDocImprimirData.eTipoDocumento
            tpDoc = Database.Tablas.Configuracion.CDocImprimirData.GetTipoDocPorTipoCarga(TipoNota)
            error_desc = frmSelInforme.SelInforme(Me, tpDoc, drImpresion, isOK)
            If error_desc.IsError() Then Return error_desc
            If isOK = False Then Return error_desc

            Dim codImpresora As String
            Dim codDocumento As String
            codDocumento = drImpresion.Value(3).Trim
            codImpresora = drImpresion.Value(2).Trim

            If codImpresora.Length = 0 Then Return error_desc

            error_desc = Print.CImpresoraEngine.ImprimirDocumento(codImpresora, NomFichero, 1, False, False)
            If error_desc.IsError() Then Return error_desc

            ' Holds for five seconds after the print job is handed over, keeping the wait cursor
            ' shown during that time.
            System.Threading.Thread.Sleep(5000)

        Catch ex As Exception
            error_desc.Publish(ex, cte_msgError)
        Finally
            Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)
        End Try

        Return error_desc
    End Function

    ''' <summary>
    ''' Builds the temporary report path for a note and reports whether it exists; any exception is
    ''' taken as "no file". Both branches of Temporales read the same columns.
    ''' </summary>
    Private Function ExisteFicheroTemporalImpresion(ByVal drCabeceraNota As Database.CFileRow, Optional ByVal Temporales As Boolean = False, Optional ByRef NombreFichero As String = Nothing, Optional ByRef NumNota As String = Nothing, Optional ByRef TipoNota As String = Nothing) As Boolean
        Try
            'Comprobamos que esta disponible el fichero que guardara lo que se envie a la impresora
            If Temporales = False Then
                NumNota = drCabeceraNota.Value(0).Trim
                TipoNota = drCabeceraNota.Value(1).Trim
            Else
                NumNota = drCabeceraNota.Value(0).Trim
                TipoNota = drCabeceraNota.Value(1).Trim
            End If

            'Borramos los carateres no validos para un directorio de nombre
            Dim Longitud As Integer
            Dim Buffer As New System.Text.StringBuilder(20)
            ' Keeps only the digits of the note number, e.g. "A-0012/B" becomes "0012".
            For Longitud = 0 To NumNota.Length - 1
                If Char.IsDigit(NumNota.Chars(Longitud)) Then
                    Buffer.Append(NumNota.Chars(Longitud))
                End If
            Next

            ' The path is the temp directory, "NC", the company code, the note digits, the note
            ' type and the report extension; with note "A-0012" and type "1" the name part after
            ' the company code is "00121".
            NombreFichero = Config.CConfigDir.GetDirectorio(Config.CConfigDir.eCodDir.c_DIR_TEMP) _
                          & "NC" _
                          & Database.Tablas.Configuracion.CEmpresaData.CodigoEmpresa _
                          & Buffer.ToString() & TipoNota _
                          & "." & Config.CConfigExtension.GetExtension(Config.CConfigExtension.eCodExtension.c_DIR_INFORME)

            Return System.IO.File.Exists(NombreFichero)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub mnuPedidoACarga_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPedidoACarga.Click
        Dim error_desc As New Errors.CErrorDesc

        If lvwCabecera.SelectedIndices.Count = 0 Then
            MsgBox(Traducir("Debe seleccionar un elemento de la lista"))
        Else
            Dim drCabecera As Database.CFileRow
            drCabecera = m_lvwContCabecera.Item(Me.lvwCabecera.SelectedIndices(0))

            Dim tpCarga As Database.Tablas.Temporales.CCargaLineaData.eTipoCarga
            ' Column 1 of the header is read as the load type; only a warehouse order can be
            ' turned into a load.
            tpCarga = drCabecera.Value(1)

            If tpCarga <> Database.Tablas.Temporales.CCargaLineaData.eTipoCarga.c_Pedido_Almacen Then
                MsgBox(Traducir("Debe seleccionar un Pedido Almacen"))
            Else
                error_desc = PedidoACarga(drCabecera)
                If error_desc.MsgBoxError Then Exit Sub

                ' The form closes only after the copy succeeded; an error shown by MsgBoxError
                ' keeps it open.
                Me.CerrarForm(System.Windows.Forms.DialogResult.OK)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies every line of the order note into the temporary load file, one article row per line.
    ''' </summary>
    Private Function PedidoACarga(ByVal drCabecera As Database.CFileRow) As Errors.CErrorDesc
        Dim dbCargaLinea As Database.Tablas.Exportacion.CCargaLineaData
        Dim dbTemporal As Database.Tablas.Temporales.CCargaLineaData
        Dim dr As Database.CFileRow
        Dim error_desc As New Errors.CErrorDesc

        Try
            Tools.PocketPC.CWaitCursor.ShowWaitCursor(True)

            If drCabecera Is Nothing Then Return error_desc

            Dim Reparto As String = drCabecera.Value(0)
            Dim Cliente As String = drCabecera.Value(1)
            Dim pos As Integer
            '-----------------------------------------------------------------
            'MIRAMOS SI EXISTE LA CARGA, Y SI EXISTE ALGUNA LINEA EN ESTADO PENDIENTE 
            'DE TRATAR

            dbTemporal = New Database.Tablas.Temporales.CCargaLineaData(Database.Tablas.Temporales.CCargaLineaData.eTipoCarga.c_Carga)
            dbTemporal.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)


            ' Any record already in the temporary load file counts as an open, unconfirmed load,
            ' and nothing is copied while it is there.
            If dbTemporal.NumRegs > 0 Then
                MsgBox(Traducir("Hay una carga abierta sin confirmar") & vbNewLine & Traducir("No se puede Continuar"))
                Return error_desc
            End If

            '-----------------------------------------------------------------
            'TRATAMOS LAS LINEAS DE LA CARGA 
            dbCargaLinea = New Database.Tablas.Exportacion.CCargaLineaData()
            dbCargaLinea.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If dbCargaLinea.NumRegs = 0 Then Return error_desc

            Dim bus As New Database.Busqueda.CBusquedaTexto(Database.Tablas.Exportacion.CCargaLineaData.eKey.Unica, Database.Tablas.Exportacion.CCargaLineaData.eKeyPos.TipoCarga_CodRepGas_NumNota)
            bus.TextoABuscar = Reparto & Cliente
            error_desc = dbCargaLinea.BusquedaSecuencial(bus, dr, True)
            If error_desc.IsError Then Return error_desc

            ' Same contiguous-run walk as in ActualizarLineas; the first line that fails to be
            ' added stops the copy and returns its error, leaving the lines added before it in the
            ' file.
            While dr IsNot Nothing
                error_desc = AgregarLineaCarga(dr, dbTemporal)
                If error_desc.IsError() Then Return error_desc

                pos = dr.Posicion + 1
                If pos >= dbCargaLinea.NumRegs Then Exit While

                error_desc = dbCargaLinea.LeerAleatorio(pos, dr)
                If dr IsNot Nothing AndAlso (dr.Value(0) <> Reparto OrElse dr.Value(1) <> Cliente) Then
                    Exit While
                End If
            End While

        Catch ex As Exception
            error_desc.Publish(ex)
            Return error_desc
        Finally
            If dbCargaLinea IsNot Nothing Then
                dbCargaLinea.Dispose() : dbCargaLinea = Nothing
            End If
            If dbTemporal IsNot Nothing Then dbTemporal.Dispose()
            Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)
        End Try

        Return error_desc
    End Function
    ''' <summary>
    ''' Turns one exported load line into a temporary load row: column 2 of the line is the article
    ''' code looked up in the article file; an unknown article skips the line without an error.
    ''' </summary>
    Private Function AgregarLineaCarga(ByVal drExportacion As Database.CFileRow, ByVal dbTemporal As Database.Tablas.Temporales.CCargaLineaData) As Errors.CErrorDesc
        Dim drImportacion As Database.CFileRow
        Dim error_desc As New Errors.CErrorDesc
        Dim dbImportacion As Database.Tablas.Importacion.CArticuloData

        Try
            Dim sCodArticulo As String = drExportacion.Value(2)
            dbImportacion = New Database.Tablas.Importacion.CArticuloData
            dbImportacion.BuscarPorCodigo(sCodArticulo, drImportacion, True)
            If drImportacion Is Nothing Then Exit Try

            ' The description is read from the article row before CrearFileRow is given the same
            ' variable, and is then written into column 6 of the row that gets appended.
            Dim sDesArticulo As String = drImportacion.Value(2)
            dbTemporal.CrearFileRow(drImportacion)

            drImportacion.Value(5) = sCodArticulo
            drImportacion.Value(6) = sDesArticulo
            ' Columns 3 to 5 of the exported line, the same ones shown as Unidad 1 to 3 in the
            ' line list, go into columns 7 to 9 of the new row.
            drImportacion.Value(7) = drExportacion.Value(3)
            drImportacion.Value(8) = drExportacion.Value(4)
            drImportacion.Value(9) = drExportacion.Value(5)
            dbTemporal.AgregarAlFinal(drImportacion)

        Catch ex As Exception
            error_desc.Publish(ex)
            Return error_desc
        Finally
            If dbImportacion IsNot Nothing Then
                dbImportacion.Dispose() : dbImportacion = Nothing
            End If
        End Try

        Return error_desc
    End Function

End Class
