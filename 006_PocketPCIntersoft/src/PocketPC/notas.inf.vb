' Builds the printable text of one note from the temporary note tables: its header row, its detail
' lines, and the client, supplier and lot rows linked to them, laid out by an XML template taken
' from cConfig. The constructor loads the header by ID and opens the line and lot files. It then
' looks up the client and, when one is set, the supplier. Finally it picks the template from the
' note type and the valued flag, and copies the encoding and page metrics into the base class. The
' inherited hooks then produce text: CabeceraPagina renders the company and client sections, Linea
' turns a 1-based line number into a record and sets bFinal past the last one, and PieInforme
' renders the discount, VAT breakdown and totals. Every BuscarSeccion call replaces cConfig's
' current section, so each block searches its own section before reading objXMLSeccion; errors are
' shown with MsgBox and the text built so far is kept.
Imports PocketPC.Intersoft
Namespace Global.PocketPC
''' <summary>
''' Supplies the page header, line and report footer texts for CPrintDocBase; the page metrics the
''' base class uses are only set once a template has been found in the constructor.
''' </summary>
Public Class CInformeNotas
    Inherits PocketPC.Intersoft.Print.CPrintDocBase

#Region " Campos "
    Protected m_CodEmpresa As String
    ''' <summary>
    ''' Read from column 1 of the company configuration row, not from CodEmpresa.
    ''' </summary>
    Protected m_NomEmpresa As String
    Protected m_IDNota As Long
    Private m_dbCabecera As Intersoft.Database.Tablas.Temporales.CNotaCabeceraData
    ''' <summary>
    ''' Header row of the note, loaded once in the constructor; every hook reads its columns by
    ''' index (type, dates, bases, totals, payment codes), so it must exist before any printing
    ''' happens.
    ''' </summary>
    Private m_drCabecera As Intersoft.Database.CFileRow
    Private m_dbLinea As Intersoft.Database.Tablas.Temporales.CNotaLineaData

    'CLIENTE DE LA NOTA
    Private m_dbCliente As Database.Tablas.Importacion.CClienteData
    ''' <summary>
    ''' Stays Nothing when the code in header column 1 matches no client; every client field in
    ''' CabeceraPagina is then skipped instead of printed.
    ''' </summary>
    Private m_drCliente As Intersoft.Database.CFileRow

    'PROVEEDOR DE LA NOTA
    Private m_dbProveedor As Database.Tablas.Importacion.CProveedorData
    ''' <summary>
    ''' Only searched when header column 7 is not blank, so for any other note this stays Nothing
    ''' and the supplier fields print nothing.
    ''' </summary>
    Private m_drProveedor As Intersoft.Database.CFileRow

    Private m_dbLotes As Database.Tablas.Temporales.CNotaLoteLineaData
    ''' <summary>
    ''' Set to each lot row in turn while ImprimeLote walks the matches; after a call it holds the
    ''' last lot printed.
    ''' </summary>
    Private m_drLotes As Intersoft.Database.CFileRow
    Private m_Totales(2) As Decimal
    Private m_CodCliente As String
    ''' <summary>
    ''' Taken from header column 46 in the constructor: False only when that column is "N". It gates
    ''' the discount and amount lines that Linea appends after each product.
    ''' </summary>
    Private m_Valorada As Boolean = True
    Private m_objConfig As cConfig
    ''' <summary>
    ''' Sort keys built by OrdenaLineasVenta; each key minus its first character is a 0-based record
    ''' number, and the sorted order is the print order. Filled only when AgruparPorTipoLinea is
    ''' "S", which is also the only case where Linea reads it.
    ''' </summary>
    Private m_OrdenLineas() As String
    ''' <summary>
    ''' Line type (column 12) of the last line printed. Linea compares against it so the TIPO_LINEA
    ''' label appears only when the type changes, which with grouping means once per group.
    ''' </summary>
    Private m_TipoLineaAnterior As String = ""
#End Region ' Campos

#Region " Constructor "
    ''' <summary>
    ''' IdNota is converted with CLng and also used as the file key for the line and lot tables;
    ''' NumNota, TipoNota and Abierta are not read here.
    ''' </summary>
    Public Sub New(ByVal FilePath As String, _
    ByVal CodEmpresa As String, ByVal NumNota As String, ByVal IdNota As String, _
    ByVal TipoNota As String, ByVal Abierta As String)
        ' The base class starts with zero line counts; the real page, footer and page-break counts
        ' are copied from the template further down, so they stay zero if no template is found.
        MyBase.New(FilePath, Nothing, 0, 0, 0)

        Dim objError As New Intersoft.Errors.CErrorDesc
        Try

            Me.m_CodEmpresa = CodEmpresa
            ' Company name comes from the shared company row, so it does not depend on CodEmpresa.
            Dim objRow As Database.CFileRow = Database.Tablas.Configuracion.CEmpresaData.Empresa
            Me.m_NomEmpresa = CStr(objRow.Value(1))
            Me.m_IDNota = CLng(IdNota)

            m_objConfig = New cConfig(CodEmpresa)
            Me.m_dbCabecera = New Database.Tablas.Temporales.CNotaCabeceraData
            ' The header must be loaded first, because the client lookup, the supplier test and
            ' the template choice below all read its columns.
            Me.m_dbCabecera.BuscarPorID(IdNota, Me.m_drCabecera, True)

            Me.m_dbLinea = New Database.Tablas.Temporales.CNotaLineaData(CLng(IdNota))
            ' OpenOrCreate lets a note with no line file still print; NumRegs is then 0 and Linea
            ' ends at once.
            Me.m_dbLinea.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)

            Me.m_dbLotes = New Database.Tablas.Temporales.CNotaLoteLineaData(CLng(IdNota))
            ' Opened the same way as the lines, so ImprimeLote can rely on NumRegs being readable
            ' even when the note has no lots.
            Me.m_dbLotes.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)


            'BUSCAMOS EL CLIENTE QUE PUEDE SER QUE NO ESTÉ RELLENO 
            'EN EL TIPO DE MOVIMIENTO...
            Me.m_dbCliente = New Database.Tablas.Importacion.CClienteData
            ' Client code is header column 1; when it is not found m_drCliente stays Nothing
            ' rather than raising.
            Me.m_dbCliente.BuscarPorCodigo(CStr(Me.m_drCabecera.Value(1)), Me.m_drCliente, True)

            ' Column 7 is both the supplier code and, for types 4 and 8, a suffix of the template
            ' key, so it is trimmed the same way in both places.
            If CStr(Me.m_drCabecera.Value(7)).Trim.Length > 0 Then
                Me.m_dbProveedor = New Database.Tablas.Importacion.CProveedorData
                Me.m_dbProveedor.BuscarPorCodigo(CStr(Me.m_drCabecera.Value(7)).Trim, Me.m_drProveedor, True)
            End If

            If objError.IsError Then
                Throw New Exception("Informe (Error al abrir el fichero): " & objError.ToString)
            End If

            Dim Tipo As String = CStr(Me.m_drCabecera.Value(5))
            ' Uppercased so "n" and "N" both select the unvalued layout; any other value counts as
            ' valued.
            Dim Valorada As String = CStr(Me.m_drCabecera.Value(46)).ToUpper

            Dim ClaveInforme As String
            ' Maps the note type in header column 5 to a template key. Types 4 and 8 append the
            ' trimmed supplier code, so type 4 with supplier "P01" gives "INDIRECTOP01". A type
            ' outside 1 to 9 leaves the key Nothing, and the suffix below turns it into just "S"
            ' or "N".
            Select Case Tipo
                Case "1"
                    ClaveInforme = "FACTURA"
                Case "2"
                    ClaveInforme = "ALBARAN"
                Case "3"
                    ClaveInforme = "ADICIONAL"
                Case "4"
                    ClaveInforme = "INDIRECTO"
                    ClaveInforme &= CStr(Me.m_drCabecera.Value(7)).Trim
                Case "5"
                    ClaveInforme = "PEDIDO_FACTURA"
                Case "6"
                    ClaveInforme = "PEDIDO_ALBARAN"
                Case "7"
                    ClaveInforme = "PEDIDO_ADICIONAL"
                Case "8"
                    ClaveInforme = "PEDIDO_INDIRECTO"
                    ClaveInforme &= CStr(Me.m_drCabecera.Value(7)).Trim
                Case "9"
                    ClaveInforme = "PEDIDO"
            End Select

            Dim seccionNota As String
            ' Appends the valued flag to the key: type 2 unvalued becomes "ALBARANN", valued
            ' becomes "ALBARANS". seccionNota is the generic fallback for the same flag.
            If Valorada = "N" Then
                ClaveInforme &= "N"
                seccionNota = "NOTAN"
                Me.m_Valorada = False
            Else
                ClaveInforme &= "S"
                seccionNota = "NOTAS"
                Me.m_Valorada = True
            End If

            ' The specific template is tried first; only when it is absent is the generic NOTAN or
            ' NOTAS template used. When neither exists, the exception below is raised.
            Me.m_objConfig.BuscarDocumento(ClaveInforme)

            If Me.m_objConfig.objXMLDocumento Is Nothing Then
                Me.m_objConfig.BuscarDocumento(seccionNota)
            End If

            If Not (Me.m_objConfig.objXMLDocumento Is Nothing) Then
                ' "STAR" in any case selects StarEncoding; every other value, including an empty
                ' one, falls back to FileEncoding.
                Select Case Me.m_objConfig.Encoding.ToUpper
                    Case "STAR"
                        Me.m_encod = New Intersoft.Text.StarEncoding
                    Case Else
                        Me.m_encod = New Intersoft.Text.FileEncoding
                End Select
                Me.m_iNumLineasPorPagina = Me.m_objConfig.LineasPagina
                Me.m_iNumLineasHastaPie = Me.m_objConfig.LineasHastaPie
                Me.m_iNumLineasSaltoPagina = Me.m_objConfig.LineasSaltoPagina
            Else
                'ERROR...
                Throw New Exception("Informe (No existe las plantillas: " & ClaveInforme & " | " & seccionNota & " )")
            End If

            ' Must run after the template is loaded, because the flag is read from it. Linea reads
            ' the same flag to decide whether to use m_OrdenLineas, so both see the same value
            ' only while the config object is unchanged.
            If Me.m_objConfig.AgruparPorTipoLinea = "S" Then
                OrdenaLineasVenta()
            End If

        Catch ex As Exception
            ' The constructor never rethrows. A missing template or a failed read is only shown,
            ' and the instance is still created with whatever state was set before the failure.
            MsgBox("CInformeNotas::New: " & ex.ToString)
        End Try
    End Sub

#End Region ' Constructor

#Region " Funciones heredadas "
    Protected Overrides Function CabeceraInforme() As String
        Dim RV As String = ""

        Return RV
    End Function
    ''' <summary>
    ''' Builds two blocks in order: the company section, then the client section with note, client,
    ''' supplier and delivery fields. Each template element is formatted through cConfig, and
    ''' elements it does not know are ignored.
    ''' </summary>
    Protected Overrides Function CabeceraPagina( _
    ByVal NumPagina As Integer) As String

        Dim objError As New Intersoft.Errors.CErrorDesc

        Dim sValor As String
        Dim dFecha As Date
        Dim RV As New System.Text.StringBuilder(1000)
        Try
            'PARA LA CABECERA BUSCAMOS LA EMPRESA...
            Me.m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.Cabecera_Empresa)
            If Not (Me.m_objConfig.objXMLSeccion Is Nothing) Then
                Dim objXMLSeccion As Xml.XmlElement
                For Each objXMLSeccion In Me.m_objConfig.objXMLSeccion.SelectNodes("*")
                    If objXMLSeccion.NodeType = Xml.XmlNodeType.Element Then
                        If objXMLSeccion.Name = "ITEM" Then
                            RV.Append(m_objConfig.ProcesarElementoItem(objXMLSeccion))
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ' A failure in the company block discards its partial text, so the page header then
            ' starts directly with the client section.
            RV.Length = 0
            MsgBox(ex.ToString)
        End Try

        Try
            ' Without a client section, the company text built above is the whole page header.
            Me.m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.Cabecera_Cliente)
            If Me.m_objConfig.objXMLSeccion Is Nothing Then
                'SIN SECCION NO PROCESAMOS NADA... 
                Return RV.ToString
            End If

            Dim objXMLSeccion As Xml.XmlElement
            For Each objXMLSeccion In Me.m_objConfig.objXMLSeccion.SelectNodes("*")
                If objXMLSeccion.NodeType = Xml.XmlNodeType.Element Then

                    ' Each template element name selects one value; note fields come from the
                    ' header row, client fields from m_drCliente and supplier fields from
                    ' m_drProveedor, and a missing row just skips its fields.
                    Select Case objXMLSeccion.Name
                        Case "ITEM"
                            RV.Append(m_objConfig.ProcesarElementoItem(objXMLSeccion))

                        Case "TIPO"
                            sValor = CStr(Me.m_drCabecera.Value(6)).Trim
                            RV.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, sValor))

                        Case "NUMERO"
                            sValor = CStr(Me.m_drCabecera.Value(4)).Trim
                            RV.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, sValor))

                        Case "FECHA"
                            ' Header column 40 is converted with CDate and passed as a Date, so
                            ' its format is up to ProcesarElementoDato.
                            dFecha = CDate(Me.m_drCabecera.Value(40))
                            RV.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dFecha))

                        Case "NOMBRE"
                            If Not (Me.m_drCliente Is Nothing) Then
                                sValor = CStr(Me.m_drCliente.Value(1)).Trim
                                RV.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, sValor))
                            End If

                        Case "RAZON"
                            If Not (Me.m_drCliente Is Nothing) Then
                                sValor = CStr(Me.m_drCliente.Value(2)).Trim
                                RV.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, sValor))
                            End If

                        Case "DIRECCION"
                            If Not (Me.m_drCliente Is Nothing) Then
                                sValor = CStr(Me.m_drCliente.Value(3)).Trim
                                RV.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, sValor))
                            End If

                        Case "POBLACION"
                            If Not (Me.m_drCliente Is Nothing) Then
                                sValor = CStr(Me.m_drCliente.Value(4)).Trim
                                RV.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, sValor))
                            End If

                        Case "CIF"
                            If Not (Me.m_drCliente Is Nothing) Then
                                sValor = CStr(Me.m_drCliente.Value(5)).Trim
                                RV.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, sValor))
                            End If

                        Case "TELEFONO"
                            If Not (Me.m_drCliente Is Nothing) Then
                                sValor = CStr(Me.m_drCliente.Value(6)).Trim
                                RV.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, sValor))
                            End If

                        Case "CONTACTO"
                            If Not (Me.m_drCliente Is Nothing) Then
                                sValor = CStr(Me.m_drCliente.Value(7)).Trim
                                RV.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, sValor))
                            End If

                        Case "GRUPO"
                            If Not (Me.m_drCliente Is Nothing) Then
                                sValor = CStr(Me.m_drCliente.Value(15)).Trim
                                RV.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, sValor))
                            End If

                        ' The code printed here is the raw header column 1, so it still prints
                        ' when the client lookup found nothing.
                        Case "CODIGO"
                            sValor = CStr(Me.m_drCabecera.Value(1)).Trim
                            RV.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, sValor))

                        Case "SU_PEDIDO"
                            sValor = CStr(Me.m_drCabecera.Value(10)).Trim
                            RV.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, sValor))

                        Case "SU_PROVEEDOR"
                            sValor = CStr(Me.m_drCabecera.Value(11)).Trim
                            RV.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, sValor))

                        Case "FECHA_ENTREGA"
                            ' Delivery date comes from header column 41 and goes through the same
                            ' Date overload as FECHA.
                            dFecha = CDate(Me.m_drCabecera.Value(41))
                            RV.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dFecha))

                        Case "REPARTIDOR"
                            sValor = CStr(Me.m_drCabecera.Value(42)).Trim
                            RV.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, sValor))

                        Case "COD_PROVEEDOR"
                            ' Supplier fields print only when the supplier lookup in the
                            ' constructor ran and found a row.
                            If Not (Me.m_drProveedor Is Nothing) Then
                                sValor = CStr(Me.m_drProveedor.Value(0)).Trim
                                RV.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, sValor))
                            End If

                        Case "RAZON_PROVEEDOR"
                            If Not (Me.m_drProveedor Is Nothing) Then
                                sValor = CStr(Me.m_drProveedor.Value(1)).Trim
                                RV.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, sValor))
                            End If

                        Case "DIRECCION_PROVEEDOR"
                            If Not (Me.m_drProveedor Is Nothing) Then
                                sValor = CStr(Me.m_drProveedor.Value(2)).Trim
                                RV.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, sValor))
                            End If

                        Case "POBLACION_PROVEEDOR"
                            If Not (Me.m_drProveedor Is Nothing) Then
                                sValor = CStr(Me.m_drProveedor.Value(3)).Trim
                                RV.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, sValor))
                            End If

                        Case "CIF_PROVEEDOR"
                            If Not (Me.m_drProveedor Is Nothing) Then
                                sValor = CStr(Me.m_drProveedor.Value(4)).Trim
                                RV.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, sValor))
                            End If

                    End Select
                End If
            Next

        Catch ex As Exception
            ' A failure part way through keeps the fields already appended rather than clearing
            ' the page header.
            MsgBox(ex.ToString)
            Return RV.ToString
        End Try

        Return RV.ToString
    End Function
    ''' <summary>
    ''' NumLinea is 1-based. The text can hold up to four blocks: the product line, a discount
    ''' summary, a gift line with its amount label, and a return line with its amount label. bFinal
    ''' is set only when NumLinea passes NumRegs or the record cannot be read.
    ''' </summary>
    Protected Overrides Function Linea(ByVal NumLinea As Integer, _
    ByRef bFinal As Boolean) As String

        Dim bDescuentoImpreso1, bDescuentoImpreso2, bDescuentoImpreso3 As Boolean
        Dim dDescuento1, dDescuento2, dDescuento3 As Decimal
        Dim sTemp As String
        Dim dPrecio, dNumero As Decimal

        Dim RV As String = ""

        Dim sbLinea As New System.Text.StringBuilder(600)
        Dim sbDescuentos As New System.Text.StringBuilder(100)

        bDescuentoImpreso1 = False
        bDescuentoImpreso2 = False
        bDescuentoImpreso3 = False

        Dim objError As New Intersoft.Errors.CErrorDesc

        Try
            ' Ends the body once every record has been printed; with 3 records, a call with
            ' NumLinea 4 sets bFinal and returns empty text.
            If NumLinea > Me.m_dbLinea.NumRegs Then
                'HE TERMINADO DE IMPRIMIR...
                bFinal = True
                RV = ""
                Exit Try
            End If

            Dim objRow As Database.CFileRow = Nothing
            If Me.m_objConfig.AgruparPorTipoLinea = "S" Then
                NumLinea = CInt(Me.m_OrdenLineas(NumLinea - 1).Substring(1))
            Else
                NumLinea = NumLinea - 1
            End If

            objError = Me.m_dbLinea.LeerAleatorio(NumLinea, objRow)
            ' A read error yields a blank line but does not set bFinal, so printing continues with
            ' the next number.
            If objError.MsgBoxError Then

                RV = vbCrLf
                Exit Try
            End If
            If objRow Is Nothing Then
                'HE TERMINADO DE IMPRIMIR...
                bFinal = True
                RV = ""
                Exit Try
            End If


            'PREPARAMOS LOS DATOS, PARA SIMPLIFICAR EL CÓDIGO DE LA FUNCIÓN...
            Dim dCantidad As Decimal
            Dim dUnidadVenta As Decimal

            ' Picks the quantity by the flags in column 10: unit 3 wins over unit 2, and both over
            ' the default column 7. If both flags are set, column 9 is used.
            If Preventa.CTools.TieneUnidadVenta(CInt(objRow.Value(10)), Preventa.CTools.eUnidadVenta.UV_Unidad_3) Then
                dUnidadVenta = CDec(objRow.Value(9))
            ElseIf Preventa.CTools.TieneUnidadVenta(CInt(objRow.Value(10)), Preventa.CTools.eUnidadVenta.UV_Unidad_2) Then
                dUnidadVenta = CDec(objRow.Value(8))
            Else
                dUnidadVenta = CDec(objRow.Value(7))
            End If

            dNumero = CDec(objRow.Value(3))
            dDescuento1 = CDec(objRow.Value(4))
            dDescuento2 = CDec(objRow.Value(5))
            dDescuento3 = CDec(objRow.Value(6))

            Dim tmpDesc As Decimal = 0.0

            ' The discount amount is the stored line amount (column 39) minus the rounded quantity
            ' times the unit price in column 3. For example, 4 units at 2.50 give 10.00, and a
            ' stored 9.00 gives -1.00. Only its being non-zero matters below, plus its formatted
            ' value.
            tmpDesc = dNumero * dUnidadVenta
            Intersoft.Preventa.CTools.Redondear(tmpDesc, Database.Tablas.Configuracion.CEmpresaData.CampoIndex.c_NUM_DECIMALES_1, tmpDesc)
            tmpDesc = CDec(objRow.Value(39) - tmpDesc)

            'EL DESCUENTO...
            Dim dDescuento As Decimal = CDec(objRow.Value(29))
            ' Discount for the product block is column 29 plus column 54; it is added back to
            ' column 39 for IMPORTE.
            dDescuento += objRow.Value(54)

            'IMPRESION 1: ASPECTO DEL PRODUCTO

            Try
                ' A zero price first tries the Linea_SinPrecio section. With a non-zero price, or
                ' when that section is missing, Linea_VENTA is used.
                If dNumero = 0 Then
                    'PARA 0 UNIDADES BUSCAMOS SU SECCIÓN...
                    Me.m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.Linea_SinPrecio)
                End If
                ' When the price is non-zero, no section was searched above, so objXMLSeccion may
                ' still hold a section from a previous block or line; searching Linea_VENTA here
                ' replaces it.
                If dNumero <> 0 OrElse Me.m_objConfig.objXMLSeccion Is Nothing Then
                    Me.m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.Linea_VENTA)
                End If
                If Me.m_objConfig.objXMLSeccion Is Nothing Then


                    'PUEDE SER QUE NO EXISTA LA SECCION
                    'NO PROCESA NADA...
                    Return sbLinea.ToString
                End If

                Dim objXMLSeccion As Xml.XmlElement
                For Each objXMLSeccion In Me.m_objConfig.objXMLSeccion.SelectNodes("*")
                    If objXMLSeccion.NodeType = Xml.XmlNodeType.Element Then

                        Select Case objXMLSeccion.Name
                            Case "ITEM"
                                sbLinea.Append(m_objConfig.ProcesarElementoItem(objXMLSeccion))
                            Case "TIPO_LINEA"

                                ' The label is written only when the line type differs from the
                                ' previous line's; types other than 2, 3 and 4 never print one,
                                ' but they still update m_TipoLineaAnterior at the end.
                                If Me.m_TipoLineaAnterior <> CStr(objRow.Value(12)).Trim Then
                                    Select Case CStr(objRow.Value(12)).Trim

                                        Case "2"
                                            sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, "DEFECTUOSO"))
                                        Case "3"
                                            sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, "CADUCADO"))
                                        Case "4"
                                            sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, "ABONO"))
                                    End Select
                                End If

                            Case "ALTERNATIVO"
                                sTemp = CStr(objRow.Value(16)).Trim()
                                sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, sTemp))

                            Case "CODIGO"
                                sTemp = CStr(objRow.Value(1)).Trim()
                                sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, sTemp))

                            Case "LOTE"
                                ' Column 65 is the line number the lot table is keyed on; CInt
                                ' then CStr normalises it, so a value like "07" becomes "7" before
                                ' the search.
                                Me.ImprimeLote(sbLinea, CStr(CInt(objRow.Value(65))), Database.Tablas.Temporales.CNotaLoteLineaData.eSubNumeroLinea.Venta, objXMLSeccion)

                            Case "NOMBRE"
                                sTemp = CStr(objRow.Value(2)).Trim()
                                sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, sTemp))

                            Case "OBSERVACIONES"
                                If CStr(objRow.Value(15)).Trim.Length > 0 Then
                                    sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, CStr(objRow.Value(15)).Trim))
                                End If

                            Case "UNIDAD1"
                                dCantidad = objRow.Value(7)
                                sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dCantidad))
                            Case "UNIDAD2"
                                dCantidad = objRow.Value(8)
                                sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dCantidad))
                            Case "UNIDAD3"
                                dCantidad = objRow.Value(9)
                                sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dCantidad))

                            Case "UNIDADVENTA"
                                sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dUnidadVenta))

                            Case "PRECIO"
                                dPrecio = objRow.Value(3)
                                sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dPrecio))
                            Case "DESCUENTO1"
                                ' A TAMAÑO of 0 in the template hides the column, and the flag
                                ' stays False, so the discount appears instead in the summary
                                ' block below.
                                If CInt(objXMLSeccion.Attributes("TAMAÑO").Value.Trim) <> 0 Then
                                    dPrecio = objRow.Value(4)
                                    sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dPrecio))
                                    bDescuentoImpreso1 = True
                                End If
                            Case "DESCUENTO2"
                                If CInt(objXMLSeccion.Attributes("TAMAÑO").Value.Trim) <> 0 Then
                                    dPrecio = objRow.Value(5)
                                    sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dPrecio))
                                    bDescuentoImpreso2 = True
                                End If
                            Case "DESCUENTO3"
                                If CInt(objXMLSeccion.Attributes("TAMAÑO").Value.Trim) <> 0 Then
                                    dPrecio = objRow.Value(6)
                                    sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dPrecio))
                                    bDescuentoImpreso3 = True
                                End If
                            Case "IMPORTE"
                                ' Prints the line amount before the discount, which is the stored
                                ' amount plus the discount computed above.
                                dPrecio = objRow.Value(39) + dDescuento
                                sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dPrecio))
                            Case "TIPO_IVA"
                                sTemp = CStr(objRow.Value(13)).Trim()
                                sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, sTemp))
                        End Select
                    End If
                Next
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try


            'IMPRESION 2
            If tmpDesc <> 0 And Me.m_Valorada Then
                ' The summary only lists discounts that the product line did not already show: the
                ' first with " Eur.", the second and third with "%". It prints only if at least
                ' one is left, followed by the formatted difference from tmpDesc.
                sbDescuentos.Length = 0
                If dDescuento1 <> 0 AndAlso Not bDescuentoImpreso1 Then
                    sbDescuentos.Append(dDescuento1.ToString & " Eur.")
                End If
                If dDescuento2 <> 0 AndAlso Not bDescuentoImpreso2 Then
                    sbDescuentos.Append(" " & dDescuento2.ToString & "%")
                End If
                If dDescuento3 <> 0 AndAlso Not bDescuentoImpreso3 Then
                    sbDescuentos.Append(" " & dDescuento3.ToString & "%")
                End If
                If sbDescuentos.Length > 0 Then
                    sbLinea.Append("DESCUENTO : ")
                    sbLinea.Append(sbDescuentos.ToString)
                    sbLinea.Append("   Desc: " & Database.Tablas.Configuracion.CEmpresaData.FormatImporteTemp(tmpDesc))
                    sbLinea.Append(vbCrLf)
                End If
            End If

            'IMPRESIÓN DE REGALO...
            Try
                Me.m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.Linea_REGALO)

                Dim dUnidadesReg As Decimal

                ' A gift needs a positive column 25, which also prevents a division by zero, and a
                ' Linea_REGALO section. For example, with 25 units sold, column 25 at 10 and
                ' column 26 at 1, Fix gives 2, so 2 gift units print.
                If CDec(objRow.Value(25)) > 0 AndAlso Not (Me.m_objConfig.objXMLSeccion Is Nothing) Then
                    dUnidadesReg = Fix(dUnidadVenta / CDec(objRow.Value(25)))
                    dUnidadesReg = dUnidadesReg * CDec(objRow.Value(26))
                    If dUnidadesReg <> 0 Then

                        Dim objXMLSeccion As Xml.XmlElement
                        For Each objXMLSeccion In Me.m_objConfig.objXMLSeccion.SelectNodes("*")
                            If objXMLSeccion.NodeType = Xml.XmlNodeType.Element Then

                                Select Case objXMLSeccion.Name
                                    Case "ITEM"
                                        sbLinea.Append(m_objConfig.ProcesarElementoItem(objXMLSeccion))
                                    Case "CODIGO"
                                        sTemp = CStr(objRow.Value(23)).Trim
                                        sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, sTemp))
                                    Case "LOTE"
                                        Me.ImprimeLote(sbLinea, CStr(CInt(objRow.Value(65))), Database.Tablas.Temporales.CNotaLoteLineaData.eSubNumeroLinea.Regalo, objXMLSeccion)
                                    Case "NOMBRE"
                                        sTemp = CStr(objRow.Value(24)).Trim
                                        sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, sTemp))
                                    Case "UNIDADVENTA"
                                        sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dUnidadesReg))
                                    Case "TIPO_IVA"
                                        sTemp = CStr(objRow.Value(64)).Trim
                                        sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, sTemp))

                                End Select
                            End If
                        Next
                    End If
                End If

            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
            'IMPRESIÓN 3: IMPORTE
            dDescuento = CDec(objRow.Value(29))
            dDescuento += objRow.Value(54)

            If dDescuento <> 0 And Me.m_Valorada Then
                sbLinea.Append(CStr(objRow.Value(30)).Trim & " : ")
                sbLinea.Append(Database.Tablas.Configuracion.CEmpresaData.FormatImporte(dDescuento))
                sbLinea.Append(vbCrLf)
            End If

            'LÍNEAS DE DEVOLUCIÓN...

            Try
                ' From here the return block uses column 42 as its discount, both for its IMPORTE
                ' and for the amount line after it, replacing the product discount.
                dDescuento = objRow.Value(42)
                bDescuentoImpreso1 = False
                bDescuentoImpreso2 = False
                bDescuentoImpreso3 = False
                ' A return line exists only when column 17 has a code. It uses the same
                ' price-based section choice as the product, with column 19 as the price.
                If CStr(objRow.Value(17)).Trim.Length > 0 Then

                    dPrecio = objRow.Value(19)
                    If dPrecio = 0 Then
                        Me.m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.Linea_SinPrecio)
                    End If
                    ' As with the product, a non-zero price must search Linea_VENTA explicitly,
                    ' because objXMLSeccion still holds whatever the gift block searched.
                    If dPrecio <> 0 OrElse Me.m_objConfig.objXMLSeccion Is Nothing Then
                        Me.m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.Linea_VENTA)
                    End If


                    Dim objXMLSeccion As Xml.XmlElement
                    For Each objXMLSeccion In Me.m_objConfig.objXMLSeccion.SelectNodes("*")
                        If objXMLSeccion.NodeType = Xml.XmlNodeType.Element Then

                            Select Case objXMLSeccion.Name
                                Case "ITEM"
                                    sbLinea.Append(m_objConfig.ProcesarElementoItem(objXMLSeccion))
                                Case "ALTERNATIVO"
                                    sTemp = CStr(objRow.Value(17)).Trim()
                                    sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, sTemp))
                                Case "CODIGO"
                                    sTemp = CStr(objRow.Value(17)).Trim
                                    sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, sTemp))

                                Case "LOTE"
                                    Me.ImprimeLote(sbLinea, CStr(CInt(objRow.Value(65))), Database.Tablas.Temporales.CNotaLoteLineaData.eSubNumeroLinea.Envase, objXMLSeccion)

                                Case "NOMBRE"
                                    sTemp = CStr(objRow.Value(18)).Trim
                                    sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, sTemp))

                                Case "UNIDAD1"
                                    dCantidad = objRow.Value(7)
                                    sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dCantidad))
                                Case "UNIDAD2"
                                    dCantidad = objRow.Value(8)
                                    sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dCantidad))
                                Case "UNIDAD3"
                                    dCantidad = objRow.Value(9)
                                    sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dCantidad))

                                Case "UNIDADVENTA"
                                    sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dUnidadVenta))

                                Case "PRECIO"
                                    sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dPrecio))

                                ' In the return block, discount columns with a non-zero TAMAÑO
                                ' print an empty value, which keeps the template's columns
                                ' aligned.
                                Case "DESCUENTO1", "DESCUENTO2", "DESCUENTO3"
                                    If CInt(objXMLSeccion.Attributes("TAMAÑO").Value.Trim) <> 0 Then
                                        sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, ""))
                                    End If
                                Case "IMPORTE"
                                    ' Return amount is column 21 plus column 42.
                                    dCantidad = objRow.Value(21) + dDescuento
                                    sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dCantidad))

                                Case "TIPO_IVA"
                                    sTemp = CStr(objRow.Value(20)).Trim()
                                    sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, sTemp))
                            End Select
                        End If
                    Next
                End If
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
            'IMPRESION 3: IMPORTE
            If dDescuento <> 0 AndAlso Me.m_Valorada Then
                ' Uses the label in column 43, and prints only on valued notes with a non-zero
                ' column 42.
                sbLinea.Append(CStr(objRow.Value(43)).Trim & " : ")
                sbLinea.Append(Database.Tablas.Configuracion.CEmpresaData.FormatImporte(dDescuento))
                sbLinea.Append(vbCrLf)
            End If

            ' Stored only after the whole line is built, so the next call compares its type with
            ' this one.
            Me.m_TipoLineaAnterior = CStr(objRow.Value(12)).Trim
            RV = sbLinea.ToString

        Catch ex As Exception
            MsgBox(ex.ToString)
            RV = sbLinea.ToString
        End Try
        Return RV
    End Function
    ''' <summary>
    ''' Prints three template sections in order: Pie1 for the discount summary and notes, Pie2
    ''' repeated for each of the five VAT slots with a non-zero base, and Pie3 for totals and
    ''' payment methods. Every value comes from the header row, apart from the VAT rate.
    ''' </summary>
    Protected Overrides Function PieInforme() As String
        Dim oIva As New Intersoft.Database.Tablas.Configuracion.CIVAData
        Dim drIva As Intersoft.Database.CFileRow
        Dim dDescuento As Decimal
        Dim dDto1 As Decimal
        Dim dDto2 As Decimal
        Dim sPuntosVerdes As String
        Dim dPV As Decimal
        Dim dImporteBruto As Decimal
        Dim dImporteDto As Decimal
        Dim dSubTotal As Decimal
        Dim sbLinea As New System.Text.StringBuilder(800)

        'DESCUENTOS...
        dDescuento = CDec(Me.m_drCabecera.Value(12))
        dDto1 = CDec(Me.m_drCabecera.Value(13))
        dDto2 = CDec(Me.m_drCabecera.Value(14))

        'Puntos verdes...
        sPuntosVerdes = CStr(Me.m_drCabecera.Value(35)).ToUpper
        ' Points total is the sum of header columns 47 to 51; column 35 being "S" decides whether
        ' it is shown apart or taken off the discount.
        dPV = CDec(Me.m_drCabecera.Value(47))
        dPV += CDec(m_drCabecera.Value(48))
        dPV += CDec(m_drCabecera.Value(49))
        dPV += CDec(m_drCabecera.Value(50))
        dPV += CDec(m_drCabecera.Value(51))

        Dim nNumTiposDto As Integer

        ' When all three discounts are zero, the jump leaves dImporteBruto, dSubTotal and
        ' dImporteDto at 0, so BRUTO, TIPO_DESC, IMPORTE_DESC and SUBTOTAL print nothing.
        If dDescuento <> 0 OrElse dDto1 <> 0 Then
            'existe al menos 1 descuento
        ElseIf dDto2 = 0 Then
            GoTo NoCalculaDto
        End If


        'CÁLCULO DE LOS DESCUENTOS...
        dImporteBruto = CDec(Me.m_drCabecera.Value(15))
        dImporteBruto += CDec(Me.m_drCabecera.Value(16))
        dImporteBruto += CDec(Me.m_drCabecera.Value(17))
        dImporteBruto += CDec(Me.m_drCabecera.Value(18))
        dImporteBruto += CDec(Me.m_drCabecera.Value(19))

        ' Subtotal is the sum of columns 20 to 24, the same five bases that Pie2 prints per VAT
        ' slot.
        dSubTotal = CDec(Me.m_drCabecera.Value(20))
        dSubTotal += CDec(Me.m_drCabecera.Value(21))
        dSubTotal += CDec(Me.m_drCabecera.Value(22))
        dSubTotal += CDec(Me.m_drCabecera.Value(23))
        dSubTotal += CDec(Me.m_drCabecera.Value(24))
        ' With gross 100, subtotal 90 and points 2: if points are shown apart ("S"), the discount
        ' is 10; otherwise it is 100 - 90 - 2 = 8, and SUBTOTAL later prints 88.
        If sPuntosVerdes = "S" Then
            dImporteDto = dImporteBruto - (dSubTotal)

        Else

            dImporteDto = dImporteBruto - dSubTotal
            dImporteDto -= dPV
        End If


        nNumTiposDto = 0
        'IMPRESIÓN...
NoCalculaDto:

        Try
            ' If Pie1 is missing, SelectNodes on Nothing raises, and the catch below only shows
            ' it, so the footer continues with Pie2.
            Me.m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.Pie1)

            Dim objXMLSeccion As Xml.XmlElement
            For Each objXMLSeccion In Me.m_objConfig.objXMLSeccion.SelectNodes("*")
                If objXMLSeccion.NodeType = Xml.XmlNodeType.Element Then

                    Select Case objXMLSeccion.Name
                        Case "ITEM"
                            sbLinea.Append(m_objConfig.ProcesarElementoItem(objXMLSeccion))
                        Case "BRUTO"
                            ' All discount fields depend on dImporteDto being non-zero, not on the
                            ' individual discounts.
                            If dImporteDto <> 0 Then
                                sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dImporteBruto))
                            End If
                        Case "TIPO_DESC"
                            If dImporteDto <> 0 Then
                                If dDescuento <> 0 Then
                                    sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dDescuento))
                                Else
                                    nNumTiposDto += 1
                                End If
                                If dDto1 <> 0 Then
                                    sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dDto1))
                                Else
                                    nNumTiposDto += 1
                                End If
                                If dDto2 <> 0 Then
                                    sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dDto2))
                                Else
                                    nNumTiposDto += 1
                                End If


                                ' Pads 7 spaces for each discount that was not printed, so later
                                ' columns line up. For example, only dDto1 set gives 14 spaces.
                                sbLinea.Append(New String(" "c, 7 * nNumTiposDto))
                            End If
                        Case "IMPORTE_DESC"
                            If dImporteDto <> 0 Then
                                sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dImporteDto))
                            End If

                        Case "SUBTOTAL"
                            If dImporteDto <> 0 Then
                                If sPuntosVerdes = "S" Then
                                    sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dSubTotal))
                                Else
                                    sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dSubTotal - dPV))

                                End If
                            End If

                        Case "PUNTO_VERDE"
                            ' Points print apart only when the header says "S"; otherwise they
                            ' were already taken off the discount amount.
                            If dPV <> 0 And sPuntosVerdes = "S" Then
                                sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dPV))
                            End If


                        Case "OBSERVACIONES"
                            If CStr(Me.m_drCabecera.Value(45)).Trim.Length > 0 Then
                                sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, CStr(Me.m_drCabecera.Value(45)).Trim))
                            End If
                    End Select
                End If
            Next

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

        Try
            Me.m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.Pie2)


            Dim dAuxIva As Decimal
            Dim NumRow As Integer = 0
            ' Walks VAT slots 0 to 4; slot n reads its base at column 20+n, VAT at 25+n and
            ' surcharge at 30+n, and uses code n+1. For example, slot 2 uses columns 22, 27 and 32
            ' with code "3". Slots with a zero base are skipped.
            Do
                dAuxIva = Me.m_drCabecera.Value(20 + NumRow)
                If dAuxIva <> 0 Then
                    Dim objXMLSeccion As Xml.XmlElement
                    For Each objXMLSeccion In Me.m_objConfig.objXMLSeccion.SelectNodes("*")
                        If objXMLSeccion.NodeType = Xml.XmlNodeType.Element Then

                            Select Case objXMLSeccion.Name
                                Case "ITEM"
                                    sbLinea.Append(m_objConfig.ProcesarElementoItem(objXMLSeccion))
                                Case "TIPO_IVA"
                                    sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, NumRow + 1))
                                Case "VALOR_IVA"
                                    ' VAT rate comes from the VAT table's column 1 for code n+1;
                                    ' an unknown code prints 0.
                                    oIva.BuscarPorCodigo((NumRow + 1).ToString, drIva, True)
                                    Dim dIva As Decimal
                                    If Not drIva Is Nothing Then
                                        dIva = CDec(drIva.Value(1))
                                    End If
                                    sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dIva))
                                Case "BASE"
                                    dAuxIva = Me.m_drCabecera.Value(20 + NumRow)
                                    sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dAuxIva))
                                Case "IVA"
                                    dAuxIva = Me.m_drCabecera.Value(25 + NumRow)
                                    sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dAuxIva))
                                Case "RE"
                                    dAuxIva = Me.m_drCabecera.Value(30 + NumRow)
                                    sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dAuxIva))
                                Case "TOTAL"
                                    dAuxIva = Me.m_drCabecera.Value(20 + NumRow)
                                    dAuxIva += Me.m_drCabecera.Value(25 + NumRow)
                                    dAuxIva += Me.m_drCabecera.Value(30 + NumRow)
                                    sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dAuxIva))
                                Case "TOTAL_NOTA"
                                    ' Inside Pie2 the note total (column 36) repeats for every
                                    ' printed VAT slot.
                                    dAuxIva = Me.m_drCabecera.Value(36)
                                    sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dAuxIva))
                            End Select
                        End If
                    Next
                End If
                NumRow += 1
            Loop While NumRow <= 4

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

        Try
            ' Final totals block; as with Pie1, a missing section only results in a MsgBox.
            Me.m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.Pie3)

            Dim objXMLSeccion As Xml.XmlElement
            For Each objXMLSeccion In Me.m_objConfig.objXMLSeccion.SelectNodes("*")
                If objXMLSeccion.NodeType = Xml.XmlNodeType.Element Then

                    Select Case objXMLSeccion.Name
                        Case "ITEM"
                            sbLinea.Append(m_objConfig.ProcesarElementoItem(objXMLSeccion))
                        Case "TOTAL_NOTA"
                            Dim dAuxIva As Decimal = Me.m_drCabecera.Value(36)
                            sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dAuxIva))

                        Case "PUNTO_VERDE"
                            If dPV <> 0 And sPuntosVerdes = "S" Then
                                sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, dPV))
                            End If

                        Case "FPAGO1"
                            Dim oFPago As New Database.Tablas.Configuracion.CFormaPagoData
                            Dim drFPago As Intersoft.Database.CFileRow
                            ' The payment-method table is disposed right after the lookup, and the
                            ' found row is still read afterwards for its description. Columns 38
                            ' and 39 hold the two codes.
                            oFPago.BuscarPorCodigo(CStr(m_drCabecera.Value(38)), drFPago, True)
                            oFPago.Dispose()
                            oFPago = Nothing
                            If Not drFPago Is Nothing Then
                                sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, CStr(drFPago.Value(1)).Trim))
                            End If

                        Case "FPAGO2"
                            Dim oFPago As New Database.Tablas.Configuracion.CFormaPagoData
                            Dim drFPago As Intersoft.Database.CFileRow
                            oFPago.BuscarPorCodigo(CStr(m_drCabecera.Value(39)), drFPago, True)
                            oFPago.Dispose()
                            oFPago = Nothing
                            If Not drFPago Is Nothing Then
                                sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, CStr(drFPago.Value(1)).Trim))
                            End If

                        Case "OBSERVACIONES"
                            If CStr(Me.m_drCabecera.Value(45)).Trim.Length > 0 Then
                                sbLinea.Append(m_objConfig.ProcesarElementoDato(objXMLSeccion, CStr(Me.m_drCabecera.Value(45)).Trim))
                            End If
                    End Select
                End If
            Next

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

        ' Only the VAT table lives across the whole footer; it is released once all three sections
        ' are done.
        oIva.Dispose()
        Return sbLinea.ToString
    End Function
    Protected Overrides Function PiePagina( _
    ByVal NumPagina As Integer) As String

        Dim RV As String = ""

        Return RV
    End Function
    ''' <summary>
    ''' Disposes each table that is still open and sets it to Nothing, so calling this a second time
    ''' does nothing. The config object is only dropped, not disposed.
    ''' </summary>
    Public Overrides Sub Dispose()
        If Me.m_dbCabecera IsNot Nothing Then
            Me.m_dbCabecera.Dispose()
            Me.m_dbCabecera = Nothing
        End If
        If Me.m_dbLinea IsNot Nothing Then
            Me.m_dbLinea.Dispose()
            Me.m_dbLinea = Nothing
        End If
        If Me.m_dbCliente IsNot Nothing Then
            Me.m_dbCliente.Dispose()
            Me.m_dbCliente = Nothing
        End If
        If Me.m_dbProveedor IsNot Nothing Then
            Me.m_dbProveedor.Dispose()
            Me.m_dbProveedor = Nothing
        End If

        If Me.m_dbLotes IsNot Nothing Then
            Me.m_dbLotes.Dispose()
            Me.m_dbLotes = Nothing
        End If
        If Me.m_objConfig IsNot Nothing Then
            m_objConfig = Nothing
        End If
    End Sub
#End Region

#Region " Funciones privadas "
    ''' <summary>
    ''' Appends one formatted value per lot found for the given line number and sub-line kind (sale,
    ''' gift or container), all through the same template element. An empty lot table, a search
    ''' error or no matches append nothing.
    ''' </summary>
    Private Sub ImprimeLote(ByVal RV As System.Text.StringBuilder, _
    ByVal NumLinea As String, ByVal Tipo As Database.Tablas.Temporales.CNotaLoteLineaData.eSubNumeroLinea, _
    ByVal xmlElemento As Xml.XmlElement)

        If Me.m_dbLotes.NumRegs = 0 Then
            Exit Sub
        End If
        Dim objRows As Database.CFileRows
        Dim sValor As String
        Dim objError As Intersoft.Errors.CErrorDesc
        ' Searches by line number and kind; the matching rows come back as a collection, so one
        ' line can list several lots.
        objError = Me.m_dbLotes.BuscarPorNumLinea(NumLinea, Tipo, objRows, False)
        If objError.IsError Then
            Exit Sub
        End If
        If objRows Is Nothing OrElse objRows.Count = 0 Then
            Exit Sub
        End If
        Dim objl As Database.CFileRow
        For Each objl In objRows
            Me.m_drLotes = objl
            ' Column 7 of the lot row is the printed value; each lot is formatted separately, so
            ' the element's width applies to each one.
            sValor = CStr(Me.m_drLotes.Value(7)).Trim
            RV.Append(m_objConfig.ProcesarElementoDato(xmlElemento, sValor))
        Next
    End Sub
    ''' <summary>
    ''' Builds m_OrdenLineas so that a plain sort groups lines by type. Lines of types 2, 3 and 4
    ''' start with their type digit, and every other line starts with "0". For example, record 7 of
    ''' type 3 gets "30007" and record 7 of another type gets "00007".
    ''' </summary>
    Private Sub OrdenaLineasVenta()
        Dim objfRow As Intersoft.Database.CFileRow
        ' One key per record; NumRegs of 0 gives an empty array.
        ReDim Me.m_OrdenLineas(0 To Me.m_dbLinea.NumRegs - 1)

        Dim NumRegTmp As Integer
        For NumRegTmp = 0 To Me.m_dbLinea.NumRegs - 1
            Me.m_dbLinea.LeerAleatorio(NumRegTmp, objfRow)
            ' Stops at the first record that cannot be read, leaving the remaining keys Nothing.
            If objfRow Is Nothing Then
                Exit For
            End If
            ' Column 12 is compared without Trim here, while Linea trims it, so a padded type such
            ' as "2 " falls into the default group.
            Select Case CStr(objfRow.Value(12))
                Case "2", "3", "4"
                    'RETIRADA...
                    Me.m_OrdenLineas(NumRegTmp) = CStr(objfRow.Value(12)) & Right("000" & NumRegTmp.ToString, 4)
                Case Else
                    'AGRUPANDO POR TIPO...
                    Me.m_OrdenLineas(NumRegTmp) = Right("0000" & NumRegTmp.ToString, 5)
            End Select

        Next
        ' Ordinal order puts every "0" key first, then the 2, 3 and 4 groups; inside a group, the
        ' zero-padded number keeps the records in their original order.
        Array.Sort(Me.m_OrdenLineas)

    End Sub
#End Region

End Class
End Namespace
