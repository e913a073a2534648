' Builds a text report for one company and an inclusive date range from the note-header,
' CCobroData, CGastoData and CIncidenciaData files, laid out by the XML template that cConfig
' loads for the document "Liquidacion". The constructor loads payment-method names and flags, then
' runs LeerNotas, LeerCobros, LeerGastos and LeerIncidencias in that order. Each one filters its
' records by date, adds to shared totals such as m_NumNotas, m_Importe and m_FormaPago, and,
' unless bResumen is set, appends detail lines to the m_Lineas buffer through WriteLine. Output is
' handed out one line per call to the Linea override, which serves the detail buffer, then calls
' LeerResumen to refill the same buffer with summary lines. All template access goes through the
' single current section held in m_objConfig, so every BuscarSeccion call repoints what the next
' loop over objXMLSeccion reads.
Option Explicit On 

Imports Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Text

Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Database.Tablas.Exportacion

Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Text

Imports System.Xml

Public Class CInformeLiquidaciondetallada
    Inherits PocketPC.Intersoft.Print.CPrintDocBase

    ''' <summary>
    ''' Every reader compares only the .Date part of record dates against these two values, so the
    ''' time of day is ignored at both ends of the range.
    ''' </summary>
    Dim m_FechaIni As Date
    Dim m_FechaFin As Date
    ''' <summary>
    ''' Passed to cConfig to pick the template for this company.
    ''' </summary>
    Protected m_CodEmpresa As String
    ''' <summary>
    ''' Per note type, indexed by type number: note count, total amount (field 32), and that amount
    ''' split into collected and pending parts by the payment-method flag. LeerNotas fills types 1
    ''' to 9, LeerResumen reads 1 to 10, and slot 0 stays unused.
    ''' </summary>
    Dim m_NumNotas As Integer() = New Integer(10) {}
    Dim m_Importe As Decimal() = New Decimal(10) {}
    Dim m_Cobrado As Decimal() = New Decimal(10) {}
    Dim m_Pendiente As Decimal() = New Decimal(10) {}
    ''' <summary>
    ''' Running total per payment-method slot as given by Convertir, shared by LeerNotas and
    ''' LeerCobros. LeerResumen prints slots 1 to m_MaxCodFPago, and slot 0 collects amounts whose
    ''' method code is blank.
    ''' </summary>
    Dim m_FormaPago As Decimal() = New Decimal(40) {}
    ''' <summary>
    ''' Name and collected flag per payment-method slot, loaded once in the constructor. Slots with
    ''' no record in the payment file keep Nothing and False.
    ''' </summary>
    Dim m_NombreFPago As String() = New String(40) {}
    Dim m_EsCobrado As Boolean() = New Boolean(40) {}
    ''' <summary>
    ''' Totals over the date range. m_TotalGastos is also subtracted from slot 1 and from the
    ''' ENTREGAR figure in LeerResumen.
    ''' </summary>
    Dim m_TotalCobros As Decimal
    Dim m_TotalGastos As Decimal
    Dim m_NumCobros As Integer
    Dim m_NumIncidencias As Integer
    Dim m_NumGastos As Integer
    ''' <summary>
    ''' Highest payment-method slot seen in the payment file. It bounds the payment-method loop in
    ''' LeerResumen.
    ''' </summary>
    Dim m_MaxCodFPago As Integer
    ''' <summary>
    ''' Line buffer written by WriteLine and read by Linea. m_NLineas counts the filled entries at
    ''' indices 0 to m_NLineas-1, and the array keeps one spare slot after them. m_NumImpreLinea is
    ''' Linea's 1-based read position.
    ''' </summary>
    Dim m_Lineas As String() = New String(1) {}
    Dim m_NLineas As Integer
    Dim m_NumImpreLinea As Integer
    Private Contador As String

    ''' <summary>
    ''' When True, the readers only total and write no detail lines, so the output holds just the
    ''' summary.
    ''' </summary>
    Dim m_bResumen As Boolean
    Dim m_objConfig As cConfig
    ''' <summary>
    ''' Tells Linea which buffer it is serving: Detalle until the detail lines run out, then Resumen
    ''' once LeerResumen has refilled the buffer. CabeceraPagina also reads it to choose the page
    ''' header section.
    ''' </summary>
    Dim m_Estado As eTipoEstado = eTipoEstado.Detalle
    Private Enum eTipoEstado
        Detalle = 0
        Resumen = 1
        Fin = 2
    End Enum

    ''' <summary>
    ''' Does all data gathering up front: payment methods, then template and page settings, then the
    ''' four readers that fill the totals and the detail buffer. Any failure ends construction with
    ''' an exception.
    ''' </summary>
    Public Sub New( _
            ByVal RutaFichero As String, _
            ByVal CodEmpresa As String, _
            ByVal FechaInicial As Date, _
            ByVal FechaFinal As Date, _
            ByVal bResumen As Boolean)

        ' The encoding and page sizes passed here are replaced by the template's values further
        ' down, once the template has been found.
        MyBase.New(RutaFichero, New PocketPC.Intersoft.Text.StarEncoding, 48, 40, 40)
        Dim Err As PocketPC.Intersoft.Errors.CErrorDesc = New CErrorDesc
        Dim sErr As String
        Dim FPA As CFormaPagoData = Nothing
        Dim drFPA As PocketPC.Intersoft.Database.CFileRow
        Dim sNomDoc As String = "Liquidacion"

        Try
            Dim i As Integer
            Dim j As Integer

            m_CodEmpresa = CodEmpresa

            m_FechaIni = FechaInicial
            m_FechaFin = FechaFinal

            m_bResumen = bResumen

            'Inicialización de campos members
            For i = 0 To 10
                ' Only slots 0 to 10 are reset here. Slots 11 to 40 of m_FormaPago and m_EsCobrado
                ' are left alone and keep the defaults of the newly created arrays.
                m_NumNotas(i) = 0
                m_Importe(i) = 0
                m_Cobrado(i) = 0
                m_Pendiente(i) = 0
                m_FormaPago(i) = 0
                m_EsCobrado(i) = False
            Next

            m_TotalCobros = 0

            'leemos forma de pago

            FPA = New CFormaPagoData
            ' An error opening the payment-method file stops construction; the Throw is caught
            ' below and rethrown.
            Err = FPA.AbrirFichero(True, FileMode.OpenOrCreate)

            If Err.IsError Then
                Throw New Exception(Err.ToString)
            End If

            'añadido 22/05/2006
            j = 0

            ' Reads payment methods by record number over every record in the file; empty rows
            ' are skipped.
            Do
                Err = FPA.LeerAleatorio(j, drFPA)

                If Err.IsError Then
                    Throw New Exception(Err.ToString)
                End If

                If Not (drFPA Is Nothing) Then
                    ' Field 0 holds the method code, and Convertir turns it into a slot, so code
                    ' "B" fills slot 2 and code "7" fills slot 7. sErr keeps that number as text,
                    ' and CInt converts it back for each use. The slot must lie within 0 to 40,
                    ' the bounds of the payment arrays.
                    sErr = Convertir(drFPA.Value(0))

                    m_NombreFPago(CInt(sErr)) = drFPA.Value(1)
                    ' Field 3 equal to "1" after trimming counts the method's amounts as collected
                    ' and toward Entregar. Any other value puts them under pending.
                    m_EsCobrado(CInt(sErr)) = (CType(drFPA.Value(3), String).Trim = "1")

                    ' Holds the largest code read. LeerResumen lists payment methods 1 up to this
                    ' value only.
                    If CInt(sErr) > m_MaxCodFPago Then m_MaxCodFPago = CInt(sErr)
                End If

                ' Tenemos que o bien es el último registro o es una forma de pago.
                ' Seguimos el bucle hasta el último registro del fichero.
                j += 1
            Loop While j < FPA.NumRegs

            ' Loads this company's template. When no "Liquidacion" document is found,
            ' objXMLDocumento stays Nothing and the Else branch below throws.
            m_objConfig = New cConfig(m_CodEmpresa)

            Call m_objConfig.BuscarDocumento(sNomDoc)
            If Not m_objConfig.objXMLDocumento Is Nothing Then
                'establemos el encoding
                Dim sAux As String
                ' ToUpper makes the comparison case-insensitive. Any value other than STAR selects
                ' FileEncoding.
                sAux = m_objConfig.Encoding.ToUpper
                Select Case sAux
                    Case "STAR"
                        m_encod = New PocketPC.Intersoft.Text.StarEncoding
                    Case Else
                        m_encod = New PocketPC.Intersoft.Text.FileEncoding
                End Select

                'establecemos tamaño de pagina
                m_iNumLineasPorPagina = m_objConfig.LineasPagina
                m_iNumLineasHastaPie = m_objConfig.LineasHastaPie
                m_iNumLineasSaltoPagina = m_objConfig.LineasSaltoPagina

            Else
                Throw New System.Exception("Informe (No existe la plantilla: " & sNomDoc & " )")
            End If

            'Leemos notas
            Call LeerNotas()

            'leemos cobros
            Call LeerCobros()

            'leemos gastos
            Call LeerGastos()

            'leemos incidencias
            Call LeerIncidencias()

        Catch e As Exception
            ' Every failure in the block, the missing template included, is rethrown as a new
            ' exception. Its text is built from Err, the status last returned by the
            ' payment-method file, rather than from the caught exception.
            Throw New System.Exception("Informe (Error al abrir el fichero): " & Err.ToString)
        Finally
            If Not FPA Is Nothing Then
                ' Runs on success and on failure alike, so the payment-method file is closed
                ' before the constructor returns or throws.
                FPA.Dispose()
                FPA = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Turns a stored code into an array index. Blank gives 0. A first character above "@",
    ''' lowercase included, gives its character code minus 64, so "A" gives 1 and "B" gives 2.
    ''' Anything else goes through Val, so "12" gives 12 and " 3" gives 3.
    ''' </summary>
    Private Function Convertir(ByVal Codigo As String) As Integer
        ' A blank code maps to slot 0, which LeerResumen never lists because its payment-method
        ' loop starts at 1.
        If Codigo.Trim.Length = 0 Then
            Convertir = 0
        ElseIf Asc(Codigo) > 64 Then
            Convertir = Asc(Codigo) - 64
        Else
            Convertir = CInt(Val(Codigo))
        End If
    End Function

#Region "implementamos las clases necesarias para imprimir el informe"

    Protected Overrides Function CabeceraInforme() As String
        'no imprimimos cabecera de informe, la sacamos con la cabecera de pagina
        CabeceraInforme = ""

    End Function

    ''' <summary>
    ''' Builds one page header from the current header section. BuscarSeccion repoints m_objConfig's
    ''' shared section, so whatever section was current before this call is no longer current
    ''' afterwards.
    ''' </summary>
    Protected Overrides Function CabeceraPagina(ByVal NumPagina As Integer) As String

        ' Recorrer XML para extraer contenido de la cabecera segun platilla ...

        Dim elemRaiz As XmlElement
        Dim sbCabeceraPagina As New StringBuilder(500)

        Try
            'comprobamos en que estado estamos
            'leemos nombre de empresa y fecha , pag
            If m_Estado = eTipoEstado.Resumen OrElse m_Estado = eTipoEstado.Fin OrElse m_bResumen Then
                ' The summary header is used once Linea has switched to the summary, and on every
                ' page when only the summary is printed. Otherwise the detail header is used.
                m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.CabeceraResumen)
            ElseIf Not m_bResumen Then
                m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.CabeceraDetalle)
            End If

            ' A template without this section gives an empty header instead of an error.
            If m_objConfig.objXMLSeccion Is Nothing Then
                CabeceraPagina = ""
                Exit Function
            End If

            ' Each child element adds one piece in document order. Tags not listed below add
            ' nothing.
            For Each elemRaiz In m_objConfig.objXMLSeccion.SelectNodes("*")
                If elemRaiz.NodeType = XmlNodeType.Element Then
                    Select Case elemRaiz.Name
                        Case "ITEM"
                            'obtiene la cadena a partir de los nodos item hijos del passed elemnt
                            sbCabeceraPagina.Append(m_objConfig.ProcesarElementoItem(elemRaiz))

                        Case "CODIGO_AGENTE"
                            sbCabeceraPagina.Append(m_objConfig.ProcesarElementoDato(elemRaiz, CAgenteData.CodigoAgente))

                        Case "NOMBRE_AGENTE"
                            sbCabeceraPagina.Append(m_objConfig.ProcesarElementoDato(elemRaiz, CAgenteData.NombreAgente))

                        Case "FECHA"
                            ' FECHA prints the current clock date, unlike FECHA_INICIAL and
                            ' FECHA_FINAL, which print the report range.
                            sbCabeceraPagina.Append(m_objConfig.ProcesarElementoDato(elemRaiz, Date.Now()))

                        Case "FECHA_INICIAL"
                            sbCabeceraPagina.Append(m_objConfig.ProcesarElementoDato(elemRaiz, m_FechaIni))

                        Case "FECHA_FINAL"
                            sbCabeceraPagina.Append(m_objConfig.ProcesarElementoDato(elemRaiz, m_FechaFin))

                        Case "NUM_PAGINA"
                            sbCabeceraPagina.Append(m_objConfig.ProcesarElementoDato(elemRaiz, NumPagina))

                        Case Else

                    End Select

                End If

            Next elemRaiz

        Catch e As Exception
            ' Errors are shown in a message box, and the header built so far is still returned
            ' below.
            MsgBox("CabeceraPagina: " & e.ToString)
        End Try

        CabeceraPagina = sbCabeceraPagina.ToString

    End Function

    Protected Overrides Function Linea(ByVal NumLinea As Integer, ByRef bFinal As Boolean) As String
        Try
            'devolvemos   una linea de detalle o de resumen
            m_NumImpreLinea += 1

            If m_Estado = eTipoEstado.Detalle And m_NumImpreLinea <= m_NLineas Then
                Linea = m_Lineas(m_NumImpreLinea - 1)

            ElseIf m_Estado = eTipoEstado.Detalle AndAlso m_NumImpreLinea > m_NLineas Then
                ' Resetting the read position and the count before LeerResumen makes WriteLine
                ' store the summary from index 0, over the detail lines.
                m_NumImpreLinea = 0
                m_NLineas = 0

                System.Array.Clear(m_Lineas, 0, m_NLineas)
                ' The state changes before LeerResumen runs, so from here on CabeceraPagina picks
                ' the summary header section.
                m_Estado = eTipoEstado.Resumen
                LeerResumen()

                'saltamos de pagina porque no es resumen y no queremos dos hojas
                If Not m_bResumen Then SaltarPagina = True

                ' This call yields a blank line. Summary lines start with the next call, when the
                ' read position becomes 1 again.
                Linea = ""

            ElseIf m_Estado = eTipoEstado.Resumen AndAlso m_NumImpreLinea <= m_NLineas Then
                Linea = m_Lineas(m_NumImpreLinea - 1)

            Else
                ' Past the end of the summary, or in a state other than Detalle and Resumen,
                ' output ends.
                bFinal = True
                Linea = ""

            End If
        Catch e As Exception
            MsgBox("Linea: " & e.ToString)
        End Try

    End Function

    Protected Overrides Function PieInforme() As String
        'no imprime pie informe en esta versión
        PieInforme = ""
    End Function

    Protected Overrides Function PiePagina(ByVal NumPagina As Integer) As String
        'no imprime pie pagina en esta versión
        PiePagina = ""
    End Function

#End Region


    ''' <summary>
    ''' For each note type in turn, scans every note-header record and keeps those dated within the
    ''' range (field 36) whose type field (2) equals the type number. It adds them to the per-type
    ''' and per-payment-method totals. Unless only the summary is wanted, each type gets a header
    ''' before its first note, one template line per note, and a footer with its totals. Grouping by
    ''' type comes from rescanning the whole file once per type.
    ''' </summary>
    Private Sub LeerNotas()

        Dim Err As PocketPC.Intersoft.Errors.CErrorDesc = New PocketPC.Intersoft.Errors.CErrorDesc
        Dim CliAux As String

        Dim drNC As PocketPC.Intersoft.Database.CFileRow
        Dim drCliente As PocketPC.Intersoft.Database.CFileRow
        Dim dFecha As Date
        Dim iIndex As Integer
        Dim jIndex As Integer
        Dim CodNota As String
        Dim Importe As Decimal
        Dim CodTipoNota As Integer
        Dim CodFormaPago2 As Integer

        Dim sCobrado As Decimal
        Dim sPendiente As Decimal

        Dim TiposCliente As Boolean()
        Dim NC As CNotaCabeceraData = Nothing
        Dim Cli As CClienteData = Nothing
        Dim elemRaiz As XmlElement

        Dim sbLineaNota As New StringBuilder(500)

        Try

            CodTipoNota = 0
            CliAux = ""
            sCobrado = 0
            sPendiente = 0

            'Inicialización de campos members
            ReDim TiposCliente(10)

            NC = New CNotaCabeceraData
            Err = NC.AbrirFichero(True, FileMode.OpenOrCreate)
            ' Open and read errors end the method quietly. Totals gathered so far remain, and the
            ' report continues without further notes.
            If Err.IsError Then Exit Sub

            If NC.NumRegistros = 0 Then
                'no hay notas, salimos
                Exit Sub
            End If

            Cli = New CClienteData
            Cli.AbrirFichero(True, FileMode.OpenOrCreate)

            'pasamos las lineas segun primer codigo tipo de nota
            jIndex = 1
            ' Outer loop: one full pass over the file per note type, starting with type 1.
            Do
                For iIndex = 0 To NC.NumRegs - 1

                    Err = NC.LeerAleatorio(iIndex, drNC)
                    If Err.IsError Then Exit Sub

                    If (drNC Is Nothing) Then Continue For

                    If jIndex = 1 Then
                        ' Only the first pass records which type numbers occur, whatever their
                        ' dates, and the advance at the bottom uses this to skip absent types.
                        ' Type values index TiposCliente, so they must lie in 0 to 10.
                        TiposCliente(drNC.Value(2)) = True
                    End If

                    'cogemos los del tipo correspondiente
                    If (CDate(drNC.Value(36)).Date >= m_FechaIni.Date) And (CDate(drNC.Value(36)).Date <= m_FechaFin.Date) And (drNC.Value(2) = jIndex.ToString) Then

                        ' Reached only for notes in the range whose type matches this pass. Field
                        ' 32 is the note's amount and counts toward the type total.
                        m_Importe(jIndex) += drNC.Value(32)
                        'numero de notas en este tipo
                        m_NumNotas(jIndex) += 1

                        'miro si es cobrado o no
                        sCobrado = 0
                        sPendiente = 0

                        ' Field 34 is the first payment method, and field 33 is the part of the
                        ' amount paid with it. That part goes to the method's slot and, by the
                        ' method's flag, to this type's collected or pending total.
                        CodTipoNota = Convertir(drNC.Value(34))
                        m_FormaPago(CodTipoNota) += drNC.Value(33)
                        If m_EsCobrado(CodTipoNota) Then
                            sCobrado = drNC.Value(33)

                            'añadido 20/09/2006
                            m_Cobrado(jIndex) += CDec(drNC.Value(33))
                        Else
                            sPendiente = drNC.Value(33)

                            'añadido 20/09/2006
                            m_Pendiente(jIndex) += CDec(drNC.Value(33))
                        End If
                        'añadido taula IMPORTECOBRADO  03/05/2005
                        CodFormaPago2 = Convertir(drNC.Value(35))
                        ' A second method (field 35) takes the rest of the amount, field 32 minus
                        ' field 33. Example: amount 100, with 60 by a collected method and a
                        ' pending second method: the first slot gets 60, the second gets 40, and
                        ' the type gets 60 collected and 40 pending. With no second method, the
                        ' remainder goes to no slot.
                        If CodFormaPago2 > 0 Then
                            m_FormaPago(CodFormaPago2) += drNC.Value(32) - drNC.Value(33)


                            If m_EsCobrado(CodFormaPago2) Then
                                sCobrado += drNC.Value(32) - drNC.Value(33)

                                'añadido taula custom TABNOTASCAB.IMPORTECOBRADO  06/09/2006
                                m_Cobrado(jIndex) += drNC.Value(32) - drNC.Value(33)
                            Else
                                sPendiente += drNC.Value(32) - drNC.Value(33)

                                'añadido taula custom TABNOTASCAB.IMPORTECOBRADO y TABNOTASCAB.IMPORTECOBRADO  06/09/2006
                                m_Pendiente(jIndex) += drNC.Value(32) - drNC.Value(33)
                            End If
                        End If

                        ' Transportamos los datos de la nota al fichero de impresion.
                        If Not m_bResumen Then

                            ' IMPRIMIMOS cabecera de nota si existe
                            If m_NumNotas(jIndex) = 1 Then
                                ' Runs on the first matching note of each type. Besides printing
                                ' the header, CabeceraLineas leaves LINEAS_NOTAS selected for the
                                ' loop below. The footer written after the previous type moved the
                                ' selection to PIE_NOTAS, so this call is what restores it.
                                Call CabeceraLineas(cConfig.eTipoSeccion.CABECERA_NOTAS, cConfig.eTipoSeccion.LINEAS_NOTAS)
                            End If

                            sbLineaNota.Length = 0
                            ' Cleared per note, so the client row is looked up at most once per
                            ' line, and only if the template asks for a client field.
                            drCliente = Nothing

                            ' IMPRIMIMOS lineas de nota
                            For Each elemRaiz In m_objConfig.objXMLSeccion.SelectNodes("*")
                                If elemRaiz.NodeType = XmlNodeType.Element Then
                                    Select Case elemRaiz.Name

                                        Case "ITEM"
                                            'obtiene la cadena a partir de los nodos item hijos del passed elemnt
                                            sbLineaNota.Append(m_objConfig.ProcesarElementoItem(elemRaiz))

                                        Case "CODIGO"
                                            CodNota = CStr(drNC.Value(0)).Trim
                                            sbLineaNota.Append(m_objConfig.ProcesarElementoDato(elemRaiz, CodNota))

                                        Case "NOMBRE", "RAZON", "DIRECCION", "POBLACION", "CIF"
                                            If drCliente Is Nothing Then
                                                ' The lookup uses the note's field 0, the same value
                                                ' printed for CODIGO. When no client is found, the
                                                ' client tags add nothing.
                                                Call Cli.BuscarPorCodigo(CStr(drNC.Value(0)), drCliente, False)
                                            End If
                                            If Not drCliente Is Nothing Then
                                                CliAux = DatosCliente(elemRaiz.Name, drCliente)
                                                sbLineaNota.Append(m_objConfig.ProcesarElementoDato(elemRaiz, CliAux))
                                            End If

                                        Case "NUM_NOTA"
                                            CodNota = CStr(drNC.Value(1)).Trim
                                            sbLineaNota.Append(m_objConfig.ProcesarElementoDato(elemRaiz, CodNota))

                                        Case "FECHA"
                                            dFecha = CDate(drNC.Value(36))
                                            sbLineaNota.Append(m_objConfig.ProcesarElementoDato(elemRaiz, dFecha))

                                        Case "IMPORTE"
                                            Importe = CDec(drNC.Value(32))
                                            sbLineaNota.Append(m_objConfig.ProcesarElementoDato(elemRaiz, Importe))

                                        Case "COBRADO"
                                            sbLineaNota.Append(m_objConfig.ProcesarElementoDato(elemRaiz, sCobrado))

                                        Case "PENDIENTE"
                                            sbLineaNota.Append(m_objConfig.ProcesarElementoDato(elemRaiz, sPendiente))

                                        Case "FPAGO1"
                                            ' CodTipoNota and CodFormaPago2 still hold the slots
                                            ' computed above for this same note.
                                            sbLineaNota.Append(m_objConfig.ProcesarElementoDato(elemRaiz, m_NombreFPago(CodTipoNota)))

                                        Case "FPAGO2"
                                            sbLineaNota.Append(m_objConfig.ProcesarElementoDato(elemRaiz, m_NombreFPago(CodFormaPago2)))

                                    End Select

                                End If
                            Next elemRaiz
                            ' grabamos la linea de nota en el fichero de informe.
                            Call WriteLine(sbLineaNota.ToString)

                        End If

                    End If ' If Del tipo de nota en curso

                Next iIndex

                'leemos el pie tipo nota
                If Not m_bResumen Then

                    'Leer PIE NOTAS
                    If m_NumNotas(jIndex) > 0 Then
                        ' Only types with at least one note in the range get a footer.
                        m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.PIE_NOTAS)

                        ' A missing footer section only leaves this type without its footer line.
                        If Not m_objConfig.objXMLSeccion Is Nothing Then

                        sbLineaNota.Length = 0

                        ' CONTADOR DE NOTAS 
                        For Each elemRaiz In m_objConfig.objXMLSeccion.SelectNodes("*")

                            If elemRaiz.NodeType = XmlNodeType.Element Then
                                Select Case elemRaiz.Name
                                    Case "ITEM"
                                        'obtiene la cadena a partir de los nodos item hijos del passed elemnt
                                        sbLineaNota.Append(m_objConfig.ProcesarElementoItem(elemRaiz))

                                    Case "NUMERO"
                                        'contador/indice de tipos de notas actual
                                        sbLineaNota.Append(m_objConfig.ProcesarElementoDato(elemRaiz, m_NumNotas(jIndex)))

                                    Case "TIPO"
                                        'nombre del tipo de nota actual
                                        Call CTipoNotaData.NombreTipoNota(jIndex.ToString, CliAux)
                                        ' CliAux is reused here to carry the type name from
                                        ' NombreTipoNota.
                                        sbLineaNota.Append(m_objConfig.ProcesarElementoDato(elemRaiz, CliAux))

                                    Case "IMPORTE"
                                        ' Importe de la nota en curso
                                        sbLineaNota.Append(m_objConfig.ProcesarElementoDato(elemRaiz, m_Importe(jIndex)))

                                    Case "COBRADO"
                                        sbLineaNota.Append(m_objConfig.ProcesarElementoDato(elemRaiz, m_Cobrado(jIndex)))

                                    Case "PENDIENTE"
                                        sbLineaNota.Append(m_objConfig.ProcesarElementoDato(elemRaiz, m_Pendiente(jIndex)))


                                End Select
                            End If
                        Next elemRaiz
                        'grabamos la línea de cabecera
                        Call WriteLine(sbLineaNota.ToString)
                        End If

                    End If
                End If

                ' Advances to the next type seen in the first pass, and the outer loop ends once
                ' jIndex passes 9. Example: with types 1, 3 and 7 in the file, passes run for 1, 3
                ' and 7, and the search from 8 runs past 9 and stops. Type 10 is never given a
                ' pass.
                Do
                    jIndex = jIndex + 1

                Loop Until (jIndex > 9) Or TiposCliente(jIndex)
            Loop Until jIndex > 9
        Catch e As Exception
            ' Errors are published and shown, then the files are closed. Totals reached before the
            ' failure stay in the fields and still appear in the summary.
            Err.Publish(e, Nothing)
            MsgBox("leerNotas:" & e.ToString)
        Finally
            If Not NC Is Nothing Then
                NC.Dispose()
                NC = Nothing
            End If

            If Not Cli Is Nothing Then
                Cli.Dispose()
                Cli = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Scans every cobro record and counts and totals those dated in the range (field 7). It
    ''' credits each amount (field 6) to its payment-method slot (field 8). Unless only the summary
    ''' is wanted, it writes a header, one template line per record, and a footer with the count and
    ''' total. These amounts feed m_FormaPago but not the per-type collected and pending totals.
    ''' </summary>
    Private Sub LeerCobros()

        Dim Err As PocketPC.Intersoft.Errors.CErrorDesc = New PocketPC.Intersoft.Errors.CErrorDesc
        Dim drCliente As PocketPC.Intersoft.Database.CFileRow
        Dim drCobro As PocketPC.Intersoft.Database.CFileRow

        Dim Cobros As CCobroData = Nothing
        Dim Cli As CClienteData = Nothing
        Dim dFecha As Date
        Dim Lindex As Integer
        Dim CodFormaPago As Integer
        Dim Importe As Decimal
        Dim Tipo As String
        Dim elemRaiz As XmlElement

        Dim sbLineaCobro As New Text.StringBuilder(3000)

        Try
            Cobros = New CCobroData
            Err = Cobros.AbrirFichero(True, FileMode.OpenOrCreate)
            If Err.IsError Then Exit Sub

            'seguimos solo si hay cobros
            If Cobros.NumRegs = 0 Then Exit Sub

            Cli = New CClienteData
            Cli.AbrirFichero(True, FileMode.OpenOrCreate)

            For Lindex = 0 To Cobros.NumRegs - 1

                Err = Cobros.LeerAleatorio(Lindex, drCobro)
                If Err.IsError Then Exit Sub

                If drCobro Is Nothing Then Continue For

                ' Both ends of the range are inclusive: a record dated on m_FechaIni or on
                ' m_FechaFin is kept.
                If CDate(drCobro.Value(7)).Date < m_FechaIni.Date Then Continue For

                If CDate(drCobro.Value(7)).Date > m_FechaFin.Date Then Continue For

                m_NumCobros += 1
                m_TotalCobros += drCobro.Value(6)

                ' Uses the same slot mapping as the payment-method file, so the name printed for
                ' FPAGO and the slot credited always refer to the same method.
                CodFormaPago = Convertir(drCobro.Value(8))
                m_FormaPago(CodFormaPago) += drCobro.Value(6)

                If Not m_bResumen Then

                    ' The first record in range prints the header and, through CabeceraLineas,
                    ' selects LINEAS_COBROS. The template loop below needs that section current,
                    ' because the note reader may have left another section selected.
                    If (m_NumCobros = 1) Then
                        ' IMPRIMIMOS cabecera de nota si existe
                        Call CabeceraLineas(cConfig.eTipoSeccion.CABECERA_COBROS, cConfig.eTipoSeccion.LINEAS_COBROS)

                    End If

                    sbLineaCobro.Length = 0
                    ' Cleared per record, so each line looks up its own client at most once.
                    drCliente = Nothing

                    ' IMPRIMIMOS lineas de nota
                    For Each elemRaiz In m_objConfig.objXMLSeccion.SelectNodes("*")
                        If elemRaiz.NodeType = XmlNodeType.Element Then
                            Select Case elemRaiz.Name

                                Case "ITEM"
                                    'obtiene la cadena a partir de los nodos item hijos del passed elemnt
                                    sbLineaCobro.Append(m_objConfig.ProcesarElementoItem(elemRaiz))

                                Case "CODIGO"
                                    Tipo = CStr(drCobro.Value(0)).Trim
                                    sbLineaCobro.Append(m_objConfig.ProcesarElementoDato(elemRaiz, Tipo))

                                Case "NOMBRE", "RAZON", "DIRECCION", "POBLACION", "CIF"
                                    If drCliente Is Nothing Then
                                        ' The client is looked up by the record's field 0, and
                                        ' only when a client tag appears.
                                        Call Cli.BuscarPorCodigo(CStr(drCobro.Value(0)), drCliente, False)
                                    End If
                                    If Not drCliente Is Nothing Then
                                        Tipo = DatosCliente(elemRaiz.Name, drCliente)
                                        sbLineaCobro.Append(m_objConfig.ProcesarElementoDato(elemRaiz, Tipo))
                                    End If

                                Case "NUM_NOTA"
                                    Tipo = CType(drCobro.Value(1), String).Trim
                                    sbLineaCobro.Append(m_objConfig.ProcesarElementoDato(elemRaiz, Tipo))

                                Case "NUM_RECIBO"
                                    Tipo = CType(drCobro.Value(5), String).Trim
                                    sbLineaCobro.Append(m_objConfig.ProcesarElementoDato(elemRaiz, Tipo))

                                Case "FECHA"
                                    dFecha = CDate(drCobro.Value(7))
                                    sbLineaCobro.Append(m_objConfig.ProcesarElementoDato(elemRaiz, dFecha))

                                Case "FECHA_NOTA"
                                    dFecha = CDate(drCobro.Value(4))
                                    sbLineaCobro.Append(m_objConfig.ProcesarElementoDato(elemRaiz, dFecha))

                                Case "IMPORTE"
                                    Importe = CDec(drCobro.Value(6))
                                    sbLineaCobro.Append(m_objConfig.ProcesarElementoDato(elemRaiz, Importe))


                                Case "TIPO"
                                    ' Field 2 holds the record's note type; the printed name comes
                                    ' from CTipoNotaData.
                                    Call CTipoNotaData.NombreTipoNota(CStr(drCobro.Value(2)).Trim, Tipo)
                                    sbLineaCobro.Append(m_objConfig.ProcesarElementoDato(elemRaiz, Tipo))

                                Case "FPAGO"
                                    sbLineaCobro.Append(m_objConfig.ProcesarElementoDato(elemRaiz, m_NombreFPago(CodFormaPago)))

                            End Select

                        End If
                    Next elemRaiz
                    ' grabamos la linea de nota en el fichero de informe.
                    Call WriteLine(sbLineaCobro.ToString)
                End If
            Next Lindex

            'grabamos pie de cobro
            If Not m_bResumen Then
                ' The footer is written only when at least one record was in range. A missing
                ' PIE_COBROS section just leaves it out.
                If m_NumCobros > 0 Then

                    m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.PIE_COBROS)

                    If m_objConfig.objXMLSeccion Is Nothing Then
                        Exit Sub
                    End If

                    sbLineaCobro.Length = 0

                    ' CONTADOR DE cobros 
                    For Each elemRaiz In m_objConfig.objXMLSeccion.SelectNodes("*")
                        If elemRaiz.NodeType = XmlNodeType.Element Then
                            Select Case elemRaiz.Name
                                Case "ITEM"
                                    'obtiene la cadena a partir de los nodos item hijos del passed elemnt
                                    sbLineaCobro.Append(m_objConfig.ProcesarElementoItem(elemRaiz))

                                Case "NUMERO"
                                    'contador/indice de tipos de cobros actual
                                    sbLineaCobro.Append(m_objConfig.ProcesarElementoDato(elemRaiz, m_NumCobros))

                                Case "IMPORTE"
                                    ' Importe de la nota en curso
                                    sbLineaCobro.Append(m_objConfig.ProcesarElementoDato(elemRaiz, m_TotalCobros))

                            End Select
                        End If
                    Next elemRaiz
                    'grabamos la línea de cabecera
                    Call WriteLine(sbLineaCobro.ToString)

                End If
            End If

        Catch e As Exception
            Err.Publish(e, Nothing)
            MsgBox("LeerCobros: " & e.ToString)
        Finally
            If Not Cobros Is Nothing Then
                Cobros.Dispose()
                Cobros = Nothing
            End If

            If Not Cli Is Nothing Then
                Cli.Dispose()
                Cli = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Scans every gasto record and totals the amounts (field 2) of those dated in the range (field
    ''' 3). Unless only the summary is wanted, it writes a header, one template line per record, and
    ''' a footer with the count and total. m_TotalGastos is later taken off payment slot 1 and off
    ''' ENTREGAR in LeerResumen.
    ''' </summary>
    Private Sub LeerGastos()

        Dim Tmp As String
        Dim Err As PocketPC.Intersoft.Errors.CErrorDesc = New PocketPC.Intersoft.Errors.CErrorDesc

        Dim G As CGastoData = Nothing
        Dim TG As CTipoGastoData = Nothing

        Dim drG As PocketPC.Intersoft.Database.CFileRow
        Dim drTG As PocketPC.Intersoft.Database.CFileRow
        Dim TipoGasto As String

        Dim dFecha As Date
        Dim Lindex As Integer
        Dim Importe As Decimal
        Dim elemRaiz As XmlElement

        Dim sbLineaGasto As New Text.StringBuilder(3000)

        Try
            TG = New CTipoGastoData
            G = New CGastoData

            Err = G.AbrirFichero(True, FileMode.OpenOrCreate)
            If Err.IsError Then Exit Sub

            If G.NumRegistros = 0 Then Exit Sub

            For Lindex = 0 To G.NumRegs - 1

                Err = G.LeerAleatorio(Lindex, drG)
                If Err.IsError Then Exit Sub

                If drG Is Nothing Then Continue For

                If (CDate(drG.Value(3)).Date >= m_FechaIni.Date) And (CDate(drG.Value(3)).Date <= m_FechaFin.Date) Then

                    m_TotalGastos = m_TotalGastos + drG.Value(2)
                    m_NumGastos += 1

                    If m_bResumen = False Then

                        'buscamos la descripcion del tipo de gasto
                        Err = TG.BuscarPorCodigo(CStr(drG.Value(1)), drTG, True)
                        ' When BuscarPorCodigo leaves drTG Nothing, CONCEPTO shows a row of dashes
                        ' instead.
                        If drTG Is Nothing Then
                            TipoGasto = "------------"
                        Else
                            TipoGasto = drTG.Value(1)
                        End If

                        ' The first in-range record prints the header and selects LINEAS_GASTOS
                        ' for the template loop below.
                        If (m_NumGastos = 1) Then
                            ' IMPRIMIMOS cabecera de nota si existe
                            Call CabeceraLineas(cConfig.eTipoSeccion.CABECERA_GASTOS, cConfig.eTipoSeccion.LINEAS_GASTOS)

                        End If

                        sbLineaGasto.Length = 0

                        ' IMPRIMIMOS lineas de nota
                        For Each elemRaiz In m_objConfig.objXMLSeccion.SelectNodes("*")
                            If elemRaiz.NodeType = XmlNodeType.Element Then
                                Select Case elemRaiz.Name

                                    Case "ITEM"
                                        'obtiene la cadena a partir de los nodos item hijos del passed elemnt
                                        sbLineaGasto.Append(m_objConfig.ProcesarElementoItem(elemRaiz))

                                    Case "TIPO"
                                        ' TIPO prints the raw type code from field 1, while
                                        ' CONCEPTO prints the description looked up above.
                                        Tmp = CStr(drG.Value(1)).Trim
                                        sbLineaGasto.Append(m_objConfig.ProcesarElementoDato(elemRaiz, Tmp))

                                    Case "CONCEPTO"
                                        sbLineaGasto.Append(m_objConfig.ProcesarElementoDato(elemRaiz, TipoGasto))

                                    Case "FECHA"
                                        dFecha = CDate(drG.Value(3))
                                        sbLineaGasto.Append(m_objConfig.ProcesarElementoDato(elemRaiz, dFecha))

                                    Case "IMPORTE"
                                        Importe = CDec(drG.Value(2))
                                        sbLineaGasto.Append(m_objConfig.ProcesarElementoDato(elemRaiz, Importe))

                                    Case Else

                                End Select

                            End If
                        Next elemRaiz
                        ' grabamos la linea de nota en el fichero de informa.
                        Call WriteLine(sbLineaGasto.ToString)

                    End If

                End If

            Next Lindex

            'imprimimos pie de gastos
            If m_bResumen = False Then
                ' The footer appears only when at least one record was in range; a missing
                ' PIE_GASTOS section leaves it out.
                If m_NumGastos > 0 Then


                    m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.PIE_GASTOS)

                    If m_objConfig.objXMLSeccion Is Nothing Then
                        Exit Sub
                    End If

                    sbLineaGasto.Length = 0

                    ' CONTADOR DE gastos 
                    For Each elemRaiz In m_objConfig.objXMLSeccion.SelectNodes("*")
                        If elemRaiz.NodeType = XmlNodeType.Element Then
                            Select Case elemRaiz.Name
                                Case "ITEM"
                                    'obtiene la cadena a partir de los nodos item hijos del passed elemnt
                                    sbLineaGasto.Append(m_objConfig.ProcesarElementoItem(elemRaiz))

                                Case "NUMERO"
                                    'contador/indice de tipos de gstos actual
                                    sbLineaGasto.Append(m_objConfig.ProcesarElementoDato(elemRaiz, m_NumGastos))

                                Case "IMPORTE"
                                    ' Importe de la nota en curso
                                    sbLineaGasto.Append(m_objConfig.ProcesarElementoDato(elemRaiz, m_TotalGastos))

                            End Select

                        End If
                    Next elemRaiz

                    'grabamos la línea de pie
                    Call WriteLine(sbLineaGasto.ToString)

                End If
            End If

        Catch e As Exception
            Err.Publish(e, Nothing)
            MsgBox("LeerGastos:" & e.ToString())
        Finally
            If Not G Is Nothing Then
                G.Dispose()
                G = Nothing
            End If

            If Not TG Is Nothing Then
                TG.Dispose()
                TG = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Scans every incidencia record and counts those dated in the range (field 2). Unless only the
    ''' summary is wanted, it writes a header, one line per record with the type description and
    ''' client data, and a count-only footer. Only the count is kept, and LeerResumen prints nothing
    ''' for incidencias.
    ''' </summary>
    Private Sub LeerIncidencias()

        Dim Tmp As String
        Dim Err As PocketPC.Intersoft.Errors.CErrorDesc = New PocketPC.Intersoft.Errors.CErrorDesc

        Dim Inci As CIncidenciaData = Nothing
        Dim TInc As CTipoIncidenciasData = Nothing
        Dim Cli As CClienteData = Nothing
        Dim dFecha As Date
        Dim iIndex As Integer

        Dim drInci As PocketPC.Intersoft.Database.CFileRow
        Dim drTipoInci As PocketPC.Intersoft.Database.CFileRow

        Dim sbLineaIncidencia As New Text.StringBuilder(3000)
        Dim TipoIncidencia As String
        Dim drCliente As PocketPC.Intersoft.Database.CFileRow
        Dim elemRaiz As XmlElement

        Try
            TInc = New CTipoIncidenciasData
            Inci = New CIncidenciaData

            Err = Inci.AbrirFichero(True, FileMode.OpenOrCreate)
            If Err.IsError Then Exit Sub

            'seguimos solo si hay incidencias
            If Inci.NumRegistros = 0 Then Exit Sub

            drCliente = Nothing
            Cli = New CClienteData
            Cli.AbrirFichero(True, FileMode.OpenOrCreate)

            For iIndex = 0 To Inci.NumRegs - 1

                Err = Inci.LeerAleatorio(iIndex, drInci)
                If Err.IsError Then Exit Sub

                ' AndAlso skips the date checks entirely for an empty slot.
                If (Not drInci Is Nothing) AndAlso ((CDate(drInci.Value(2)).Date >= m_FechaIni.Date) And _
                                                   (CDate(drInci.Value(2)).Date <= m_FechaFin.Date)) Then

                    m_NumIncidencias = m_NumIncidencias + 1 'añadido taula IMPORTECOCOBRADO 03/05/2005

                    If m_bResumen = False Then

                        'buscamos la descripcion del tipo de incidencia
                        Err = TInc.BuscarPorCodigo(CStr(drInci.Value(1)), drTipoInci, True)

                        ' When BuscarPorCodigo leaves drTipoInci Nothing, CONCEPTO shows a row of
                        ' dashes.
                        If drTipoInci Is Nothing Then
                            TipoIncidencia = "------------"
                        Else
                            TipoIncidencia = drTipoInci.Value(1)
                        End If

                        ' The first in-range record prints the header and selects
                        ' LINEAS_INCIDENCIAS for the template loop below.
                        If (m_NumIncidencias = 1) Then
                            ' IMPRIMIMOS cabecera de nota si existe
                            Call CabeceraLineas(cConfig.eTipoSeccion.CABECERA_INCIDENCIAS, cConfig.eTipoSeccion.LINEAS_INCIDENCIAS)

                        End If

                        sbLineaIncidencia.Length = 0
                        drCliente = Nothing

                        For Each elemRaiz In m_objConfig.objXMLSeccion.SelectNodes("*")
                            If elemRaiz.NodeType = XmlNodeType.Element Then
                                Select Case elemRaiz.Name
                                    Case "ITEM"
                                        sbLineaIncidencia.Append(m_objConfig.ProcesarElementoItem(elemRaiz))

                                    Case "CODIGO"
                                        Tmp = CType(drInci.Value(0), String).Trim
                                        sbLineaIncidencia.Append(m_objConfig.ProcesarElementoDato(elemRaiz, Tmp))

                                    Case "NOMBRE", "RAZON", "DIRECCION", "POBLACION", "CIF"
                                        If drCliente Is Nothing Then
                                            ' The client is looked up by the record's field 0, at
                                            ' most once per line.
                                            Call Cli.BuscarPorCodigo(CStr(drInci.Value(0)), drCliente, False)
                                        End If
                                        If Not drCliente Is Nothing Then
                                            Tmp = DatosCliente(elemRaiz.Name, drCliente)
                                            sbLineaIncidencia.Append(m_objConfig.ProcesarElementoDato(elemRaiz, Tmp))
                                        End If


                                    Case "TIPO"
                                        ' TIPO prints the raw code from field 1, and CONCEPTO
                                        ' prints its description.
                                        Tmp = CType(drInci.Value(1), String).Trim
                                        sbLineaIncidencia.Append(m_objConfig.ProcesarElementoDato(elemRaiz, Tmp))

                                    Case "CONCEPTO"
                                        sbLineaIncidencia.Append(m_objConfig.ProcesarElementoDato(elemRaiz, TipoIncidencia))

                                    Case "FECHA"
                                        dFecha = CDate(drInci.Value(2))
                                        sbLineaIncidencia.Append(m_objConfig.ProcesarElementoDato(elemRaiz, dFecha))


                                End Select
                            End If
                        Next elemRaiz
                        ' grabamos la linea de nota en el fichero de informa.
                        Call WriteLine(sbLineaIncidencia.ToString)

                    End If
                End If
            Next iIndex

            'grabamos pie
            If Not m_bResumen Then
                ' NUMERO is the only data tag this footer fills, since no amounts are kept for
                ' incidencias.
                If m_NumIncidencias > 0 Then

                    m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.PIE_INCIDENCIAS)

                    If m_objConfig.objXMLSeccion Is Nothing Then
                        Exit Sub
                    End If

                    sbLineaIncidencia.Length = 0

                    ' CONTADOR DE incidencias 
                    For Each elemRaiz In m_objConfig.objXMLSeccion.SelectNodes("*")
                        If elemRaiz.NodeType = XmlNodeType.Element Then
                            Select Case elemRaiz.Name
                                Case "ITEM"
                                    'obtiene la cadena a partir de los nodos item hijos del passed elemnt
                                    sbLineaIncidencia.Append(m_objConfig.ProcesarElementoItem(elemRaiz))

                                Case "NUMERO"
                                    'contador/indice de tipos de incidencias actual
                                    sbLineaIncidencia.Append(m_objConfig.ProcesarElementoDato(elemRaiz, m_NumIncidencias))

                            End Select

                        End If
                    Next elemRaiz

                    'grabamos la línea de pie
                    Call WriteLine(sbLineaIncidencia.ToString)

                End If
            End If

        Catch e As Exception
            Err.Publish(e, Nothing)
            MsgBox("LeerIncidencias:" & e.ToString)
        Finally

            If Not TInc Is Nothing Then
                TInc.Dispose()
                TInc = Nothing
            End If

            If Not Inci Is Nothing Then
                Inci.Dispose()
                Inci = Nothing
            End If

            If Not Cli Is Nothing Then
                Cli.Dispose()
                Cli = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Fills the line buffer with the summary, using template sections in this order: NOTAS_RESUMEN
    ''' lines for each note type with notes, one line each for cobros and gastos in the same layout,
    ''' the CAB_FPAGO_RESUMEN header, one FPAGO_RESUMEN line per payment method with a nonzero
    ''' total, and the PIE_RESUMEN totals. It relies on the totals left by the four readers and
    ''' expects m_NLineas to have been reset, as Linea does before calling it. A missing section
    ''' stops the summary at that point.
    ''' </summary>
    Public Sub LeerResumen()

        Dim Err As PocketPC.Intersoft.Errors.CErrorDesc = New PocketPC.Intersoft.Errors.CErrorDesc
        Dim Cabe As String
        Dim Lindex As Integer
        Dim Entregar As Decimal
        Dim sTotalVenta As Decimal
        Dim sbLineaRes As New Text.StringBuilder(3000)

        Dim elemCabe As XmlElement
        Dim elemFpago As XmlElement
        Dim elemTotal As XmlElement
        Dim elemRaiz As XmlElement
        Dim re As cConfig
        Dim strNomEtiq As String

        'add 14/09/2006  TOTAL VENTAS
        Entregar = 0
        sTotalVenta = 0

        Try
            'en la seccion NOTAS_RESUMEN tenemos contadores de las notas
            'y definiciones de las notas
            re = m_objConfig
            ' re refers to m_objConfig itself, so its BuscarSeccion calls move the same shared
            ' section as everywhere else.
            re.BuscarSeccion(cConfig.eTipoSeccion.NOTAS_RESUMEN)
            If re.objXMLSeccion Is Nothing Then Exit Sub

            ' CONTADOR DE TIPO DE NOTAS 
            For Lindex = 1 To 10
                ' Types without notes in the range give no line. sTotalVenta, printed as
                ' TOTAL_VENTA, sums m_Importe over the types listed; for example, types 1 and 2
                ' with 500 and 200 give 700.
                If Me.m_NumNotas(Lindex) > 0 Then
                    'obtenemos la descripcion del tipo de nota en curso
                    Err = CTipoNotaData.NombreTipoNota(Lindex.ToString, Cabe)

                    'acumumos para que nos den el total de la venta
                    ' 14/09/2006
                    sTotalVenta += Me.m_Importe(Lindex)

                    sbLineaRes.Length = 0

                    ' The same NOTAS_RESUMEN template is walked once per line, so every type line
                    ' and the cobros and gastos lines below share one layout.
                    For Each elemRaiz In re.objXMLSeccion.SelectNodes("*")
                        If elemRaiz.NodeType = XmlNodeType.Element Then
                            strNomEtiq = elemRaiz.Name
                            Select Case strNomEtiq
                                Case "ITEM"
                                    'obtiene la cadena a partir de los nodos item hijos del passed elemnt
                                    sbLineaRes.Append(m_objConfig.ProcesarElementoItem(elemRaiz))

                                Case "NUMERO"
                                    'contador/indice de tipos de notas actual
                                    sbLineaRes.Append(m_objConfig.ProcesarElementoDato(elemRaiz, Me.m_NumNotas(Lindex)))

                                Case "TIPO"
                                    'nombre del tipo de nota actual
                                    sbLineaRes.Append(m_objConfig.ProcesarElementoDato(elemRaiz, Cabe))

                                Case "IMPORTE"
                                    ' Importe de la nota en curso
                                    sbLineaRes.Append(m_objConfig.ProcesarElementoDato(elemRaiz, Me.m_Importe(Lindex)))

                                Case "COBRADO"
                                    sbLineaRes.Append(m_objConfig.ProcesarElementoDato(elemRaiz, m_Cobrado(Lindex)))

                                Case "PENDIENTE"
                                    sbLineaRes.Append(m_objConfig.ProcesarElementoDato(elemRaiz, m_Pendiente(Lindex)))


                            End Select
                        End If
                    Next elemRaiz
                    'grabamos la línea de resumen
                    Call WriteLine(sbLineaRes.ToString)

                End If
            Next Lindex

            'hacemos los COBROS
            If Me.m_NumCobros > 0 Then
                ' One cobros line, written only when some cobro fell in the range.
                sbLineaRes.Length = 0
                For Each elemRaiz In re.objXMLSeccion.SelectNodes("*")

                    If elemRaiz.NodeType = XmlNodeType.Element Then
                        strNomEtiq = elemRaiz.Name
                        Select Case strNomEtiq
                            Case "ITEM"
                                'obtiene la cadena a partir de los nodos item hijos del passed elemnt
                                sbLineaRes.Append(m_objConfig.ProcesarElementoItem(elemRaiz))

                            Case "NUMERO"
                                'CONTADOR DE COBROS
                                sbLineaRes.Append(m_objConfig.ProcesarElementoDato(elemRaiz, m_NumCobros))

                            ' The label comes from CIdiomaData.TRANS, not from the note-type file.
                            Case "TIPO"
                                'se indica en el informe para saber imprimir cabecera y pie
                                sbLineaRes.Append(m_objConfig.ProcesarElementoDato(elemRaiz, CIdiomaData.TRANS("COBROS")))

                            Case "IMPORTE"
                                ' Importe  de cobros realizados
                                sbLineaRes.Append(m_objConfig.ProcesarElementoDato(elemRaiz, m_TotalCobros))

                            ' Cobros and gastos are not split by the collected flag, so these tags
                            ' get an empty value.
                            Case "COBRADO", "PENDIENTE"

                                sbLineaRes.Append(m_objConfig.ProcesarElementoDato(elemRaiz, ""))

                        End Select

                    End If
                Next elemRaiz
                'grabamos la línea de resumen
                WriteLine(sbLineaRes.ToString)
            End If

            'hacemos los GASTOS
            If Me.m_NumGastos > 0 Then
                ' One gastos line in the same layout. Its IMPORTE is the plain total, not netted
                ' against anything.
                sbLineaRes.Length = 0
                For Each elemRaiz In re.objXMLSeccion.SelectNodes("*")
                    If elemRaiz.NodeType = XmlNodeType.Element Then
                        strNomEtiq = elemRaiz.Name
                        Select Case strNomEtiq
                            Case "ITEM"
                                'obtiene la cadena a partir de los nodos item hijos del passed elemnt
                                sbLineaRes.Append(m_objConfig.ProcesarElementoItem(elemRaiz))

                            Case "NUMERO"
                                'CONTADOR DE GASTOS
                                sbLineaRes.Append(m_objConfig.ProcesarElementoDato(elemRaiz, m_NumGastos))

                            Case "TIPO"
                                'se indica en el informe para saber imprimir cabecera y pie
                                sbLineaRes.Append(m_objConfig.ProcesarElementoDato(elemRaiz, CIdiomaData.TRANS("GASTOS")))

                            Case "IMPORTE"
                                ' Importe  de la importe  GASTOS en curso
                                sbLineaRes.Append(m_objConfig.ProcesarElementoDato(elemRaiz, m_TotalGastos))

                            Case "COBRADO", "PENDIENTE"

                                sbLineaRes.Append(m_objConfig.ProcesarElementoDato(elemRaiz, ""))

                        End Select

                    End If
                Next elemRaiz
                'grabamos la línea de gastos
                Call WriteLine(sbLineaRes.ToString)
            End If


            'SACAMOS CABECERA DEL TOTAL
            re.BuscarSeccion(cConfig.eTipoSeccion.CAB_FPAGO_RESUMEN)
            If re.objXMLSeccion Is Nothing Then Exit Sub
            sbLineaRes.Length = 0
            ' Only ITEM elements count in this header; data tags are ignored.
            For Each elemCabe In re.objXMLSeccion.SelectNodes("*")
                If elemCabe.NodeType = XmlNodeType.Element Then
                    strNomEtiq = elemCabe.Name
                    If strNomEtiq = "ITEM" Then
                        Call sbLineaRes.Append(m_objConfig.ProcesarElementoItem(elemCabe))
                    End If
                End If
            Next elemCabe
            'grabamos cabecra total
            Call WriteLine(sbLineaRes.ToString)

            'REO SACAMOS DIFERENTES TIPO A PAGAR
            re.BuscarSeccion(cConfig.eTipoSeccion.FPAGO_RESUMEN)
            If re.objXMLSeccion Is Nothing Then Exit Sub

            ' Methods run from slot 1 up to the highest code in the payment file. Slot 0 and any
            ' slot above m_MaxCodFPago are never printed.
            For Lindex = 1 To m_MaxCodFPago

                ' Slots with a zero total print nothing and add nothing to Entregar.
                If Me.m_FormaPago(Lindex) = 0 Then Continue For

                'acumulamos lo cobrado para el importe a entregar
                ' 14/09/2006
                If Me.m_EsCobrado(Lindex) Then Entregar = Entregar + Me.m_FormaPago(Lindex)

                ' Entregar has already been increased above, so a method with no name in the
                ' payment file still counts toward ENTREGAR but gets no line.
                If m_NombreFPago(Lindex) Is Nothing Then
                Else
                    sbLineaRes.Length = 0
                    For Each elemFpago In re.objXMLSeccion.SelectNodes("*")
                        If elemFpago.NodeType = XmlNodeType.Element Then
                            strNomEtiq = elemFpago.Name
                            Select Case strNomEtiq
                                Case "ITEM"
                                    'obtiene la cadena a partir de los nodos item hijos del passed elemnt
                                    sbLineaRes.Append(m_objConfig.ProcesarElementoItem(elemFpago))

                                Case "TIPO"
                                    'nombre de la forma de pago actual
                                    sbLineaRes.Append(m_objConfig.ProcesarElementoDato(elemFpago, m_NombreFPago(Lindex)))

                                Case "IMPORTE"
                                    'para el caso de efectivo hay que restar los pequeños gastos
                                    If Lindex = 1 Then
                                        ' Slot 1 is printed net of all gastos: a total of 300 with
                                        ' 40 of gastos prints 260. The stored m_FormaPago(1)
                                        ' itself is unchanged.
                                        sbLineaRes.Append(m_objConfig.ProcesarElementoDato(elemFpago, m_FormaPago(Lindex) - m_TotalGastos))
                                    Else
                                        sbLineaRes.Append(m_objConfig.ProcesarElementoDato(elemFpago, Me.m_FormaPago(Lindex)))
                                    End If

                            End Select

                        End If
                    Next elemFpago
                    'grabamos la línea de cabecera
                    Call WriteLine(sbLineaRes.ToString)

                End If
            Next

            ' PIE DE RESUMEN
            'SACAMOS CABECERA DEL PIE
            re.BuscarSeccion(cConfig.eTipoSeccion.PIE_RESUMEN)
            If re.objXMLSeccion Is Nothing Then Exit Sub
            sbLineaRes.Length = 0
            For Each elemTotal In re.objXMLSeccion.SelectNodes("*")
                If elemTotal.NodeType = XmlNodeType.Element Then
                    strNomEtiq = elemTotal.Name
                    Select Case strNomEtiq
                        Case "ITEM"
                            sbLineaRes.Append(m_objConfig.ProcesarElementoItem(elemTotal)) '19/06/2005
                        ' ENTREGAR is the sum of the collected methods' totals minus all gastos.
                        ' Example: collected slot 1 with 300 and collected slot 2 with 150,
                        ' pending slot 3 with 250, gastos 40: Entregar is 450 and 410 is printed.
                        Case "ENTREGAR"

                            'add 15/09/2006  entregar = cobrado - gastos
                            sbLineaRes.Append(m_objConfig.ProcesarElementoDato(elemTotal, Entregar - m_TotalGastos))
                        Case "TOTAL_VENTA"

                            'add 14/09/2006  TOTAL VENTAS 
                            sbLineaRes.Append(m_objConfig.ProcesarElementoDato(elemTotal, sTotalVenta))


                    End Select
                End If
            Next elemTotal
            'grabamos la linea de resumen
            Call WriteLine(sbLineaRes.ToString)

        Catch e As Exception
            Err.Publish(e, Nothing)
            MsgBox("LeerResumen: " & e.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the header section's ITEM elements, then selects the detail section so the caller can
    ''' walk m_objConfig.objXMLSeccion as the line template. The detail section is selected in
    ''' Finally, so this happens even when the header section is missing or writing fails. Callers
    ''' call SelectNodes on it right away, so the detail section must exist in the template.
    ''' </summary>
    Private Sub CabeceraLineas(ByVal TipoSeccionCabecera As cConfig.eTipoSeccion, ByVal TipoSeccionDetalle As cConfig.eTipoSeccion)
        Dim newCabe As XmlElement

        'SACAMOS CABECERA DE NOTAS
        Try
            m_objConfig.BuscarSeccion(TipoSeccionCabecera)
            If m_objConfig.objXMLSeccion Is Nothing Then Exit Sub

            For Each newCabe In m_objConfig.objXMLSeccion.SelectNodes("*")
                If newCabe.NodeType = XmlNodeType.Element Then
                    ' Tags other than ITEM are ignored here. Each ITEM becomes a separate buffer
                    ' line, unlike the detail sections, where all tags join into one line.
                    If newCabe.Name = "ITEM" Then
                        'grabamos la linea de cabecera
                        Call WriteLine(m_objConfig.ProcesarElementoItem(newCabe))
                    End If
                End If
            Next newCabe

        Catch e As Exception
            MsgBox("CabeceraLineas: " & e.ToString)
        Finally
            m_objConfig.BuscarSeccion(TipoSeccionDetalle)
        End Try
    End Sub

#Region "funciones privadas"

    ''' <summary>
    ''' Maps a client tag to the client row, each value trimmed: NOMBRE field 1, RAZON 2, DIRECCION
    ''' 3, POBLACION 4, CIF 5. Any other tag gives an empty string.
    ''' </summary>
    Private Function DatosCliente(ByVal Etiqueta As String, ByVal drCliente As PocketPC.Intersoft.Database.CFileRow) As String

        Select Case Etiqueta
            Case "NOMBRE"
                DatosCliente = CType(drCliente.Value(1), String).Trim
            Case "RAZON"
                DatosCliente = CType(drCliente.Value(2), String).Trim
            Case "DIRECCION"
                DatosCliente = CType(drCliente.Value(3), String).Trim
            Case "POBLACION"
                DatosCliente = CType(drCliente.Value(4), String).Trim
            Case "CIF"
                DatosCliente = CType(drCliente.Value(5), String).Trim
            Case Else
                DatosCliente = ""
        End Select

    End Function

    ''' <summary>
    ''' Appends one line to m_Lineas. Linea reads it later at position m_NLineas, counted from 1.
    ''' </summary>
    Private Sub WriteLine(ByVal Texto As String)
        'redimensionamos
        m_NLineas += 1
        ' Grows the array to m_NLineas + 1 entries, keeping earlier ones up to the new size. After
        ' three calls, lines sit at 0 to 2 and index 3 is the spare slot. After Linea resets the
        ' count, this shrinks the array and the summary overwrites from index 0.
        ReDim Preserve m_Lineas(m_NLineas)

        ' A newline is added only when the text lacks one, so each stored entry ends in vbNewLine.
        If Not Texto.EndsWith(vbNewLine) Then
            m_Lineas(m_NLineas - 1) = Texto & vbNewLine
        Else
            m_Lineas(m_NLineas - 1) = Texto

        End If

    End Sub

    ''' <summary>
    ''' Does nothing. Each data object this class opens is disposed in the Finally block of the
    ''' method that opened it.
    ''' </summary>
    Public Overrides Sub Dispose()

    End Sub
#End Region

End Class
