' Produces a stock report from rows of a CStockData file, rendering every section through an XML
' template that cConfig finds by label. The constructor opens the file, loads the template and
' takes encoding and page metrics from it, and for the "stock2" template it also reads and stores
' a counter. Linea reads one row per call, derives three stock columns and adds every quantity
' into m_TotalCampos. PieInforme and PiePagina print those running totals, so footer figures cover
' only the rows Linea has already processed. CampoIndex links template element names to column
' positions for both lines and footers.
Imports System.Text
Imports Microsoft.VisualBasic
Imports System
Imports System.Xml

Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Tablas.Temporales
Imports PocketPC.Intersoft.Print
Imports PocketPC.Intersoft.Print.IPrintDoc

Imports PocketPC.Intersoft.Text
Imports PocketPC.Intersoft.Print.ePrint
Imports System.IO

''' <summary>
''' Overrides the CPrintDocBase section functions, with each one selecting its template section from
''' m_objConfig before rendering it.
''' </summary>
Public Class CInformeStock
    Inherits PocketPC.Intersoft.Print.CPrintDocBase


    Protected m_CodEmpresa As String
    Private m_db As PocketPC.Intersoft.Database.Tablas.Temporales.CStockData
    Private m_objConfig As cConfig
    ''' <summary>
    ''' Printed by the CONTADOR header element; set to empty for every label other than "stock2".
    ''' </summary>
    Private m_Contador As String
    ''' <summary>
    ''' Running totals indexed like the row columns; slots 0 and 1 stay unused, and nothing in this
    ''' class resets them between Linea calls.
    ''' </summary>
    Private m_TotalCampos(28) As Decimal
    Public Sub New(ByVal FilePath As String, _
            ByVal CodEmpresa As String, ByVal Etiqueta As String)
        ' The encoding and line counts given to the base here are replaced by the template values
        ' once the template is found.
        MyBase.New(FilePath, New PocketPC.Intersoft.Text.StarEncoding, 48, 40, 40)

        Dim objError As New PocketPC.Intersoft.Errors.CErrorDesc

        Try

            Me.m_CodEmpresa = CodEmpresa
            m_db = New CStockData
            ' Any failure to open is turned into an exception so the Catch below can release m_db
            ' before rethrowing.
            objError = m_db.AbrirFichero(True, FileMode.OpenOrCreate)
            If objError.IsError Then
                Throw New Exception("Informe (Error al abrir el fichero): " + objError.ToString)
            End If

            Me.m_objConfig = New PocketPC.cConfig(m_CodEmpresa)
            m_objConfig.BuscarDocumento(Etiqueta)

            ' A missing template is fatal, because every section function reads objXMLSeccion from
            ' this configuration.
            If Not (m_objConfig.objXMLDocumento Is Nothing) Then

                ' The comparison ignores case, so "star" and "Star" also choose StarEncoding; any
                ' other value, including empty, selects FileEncoding.
                Select Case m_objConfig.Encoding.ToUpper
                    Case "STAR"
                        m_encod = New PocketPC.Intersoft.Text.StarEncoding
                    Case Else
                        m_encod = New PocketPC.Intersoft.Text.FileEncoding
                End Select

                m_iNumLineasPorPagina = m_objConfig.LineasPagina
                m_iNumLineasHastaPie = m_objConfig.LineasHastaPie
                m_iNumLineasSaltoPagina = m_objConfig.LineasSaltoPagina

            Else
                Throw New Exception("Informe (No existe la plantilla: " + Etiqueta + " )")
            End If


            Dim Valor As Integer

            ' The label test ignores case; only this template fetches the stock counter and then
            ' stores Valor back through SetValor.
            If Etiqueta.ToLower = "stock2" Then
                'Mostrar el número del contador asociado a la plantilla
                objError = PocketPC.Intersoft.Database.Tablas.Configuracion.CContadorData.GetValor( _
                PocketPC.Intersoft.Database.Tablas.Configuracion.CContadorData.CodContador.c_CONTADOR_STOCK, _
                Me.m_Contador, Valor)

                'Incrementar el contador
                objError = PocketPC.Intersoft.Database.Tablas.Configuracion.CContadorData.SetValor( _
                PocketPC.Intersoft.Database.Tablas.Configuracion.CContadorData.CodContador.c_CONTADOR_STOCK, Valor)

            Else
                Me.m_Contador = ""
            End If

        Catch ex As Exception
            ' Runs for any failure in the constructor, so a half-built object never leaves the
            ' data file open; Throw rethrows the original exception.
            If m_db Is Nothing = False Then
                Me.m_db.Dispose()
                Me.m_db = Nothing
            End If

            Throw
        End Try


    End Sub

    ''' <summary>
    ''' Returns an empty string when the template has no report-header section; otherwise Cabecera
    ''' renders it with page number 0.
    ''' </summary>
    Protected Overloads Overrides Function CabeceraInforme() As String
        Me.m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.CabeceraInforme)

        If m_objConfig.objXMLSeccion Is Nothing Then
            Return ""
        Else
            Return Cabecera()
        End If
    End Function

    ''' <summary>
    ''' Same pattern as CabeceraInforme, passing the page number so NUM_PAGINA can print it.
    ''' </summary>
    Protected Overloads Overrides Function CabeceraPagina(ByVal NumPagina As Integer) As String
        Me.m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.CabeceraPagina)

        If m_objConfig.objXMLSeccion Is Nothing Then
            Return ""
        Else
            Return Cabecera(NumPagina)
        End If
    End Function

    ''' <summary>
    ''' NumLinea is 1-based and maps to record NumLinea - 1. bFinal is set only when the template
    ''' has no line section or no record exists at that position. A row whose printed quantities are
    ''' all zero returns an empty string, but it has still been added to the totals.
    ''' </summary>
    Protected Overloads Overrides Function Linea(ByVal NumLinea As Integer, ByRef bFinal As Boolean) As String
        Dim objRecord As PocketPC.Intersoft.Database.CFileRow
        Dim objError As New PocketPC.Intersoft.Errors.CErrorDesc
        Dim myXmlNode As XmlNode
        Dim myXmlElement As XmlElement
        Dim iCampo As Integer


        Dim valor As Decimal

        ' Uses the same indexing as the record: column 0 is the code and column 1 the name (both
        ' read straight from the record), columns 2 to 25 are copied, and 26 to 28 are computed.
        Dim aCampos(28) As Decimal

        Dim strLinea As New StringBuilder(1000)
        Dim strCodigo As String

        Dim bContenido As Boolean

        bContenido = False

        Try
            Me.m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.Linea)

            If m_objConfig.objXMLSeccion Is Nothing Then
                bFinal = True
                Return ""
            End If

             
            'Comprobación fin de página o imprimir resto líneas
            objError = m_db.LeerAleatorio(NumLinea - 1, objRecord)
            ' On a read error the function returns a bare line break and leaves bFinal unchanged,
            ' so that row produces a blank line and nothing is added to the totals.
            If objError.MsgBoxError Then
                Return vbCrLf
            End If


            If objRecord Is Nothing Then
                bFinal = True
                Return ""
            End If

            'Calcular las diferencias
            aCampos(2) = objRecord.Value(2)
            aCampos(3) = objRecord.Value(3)
            aCampos(4) = objRecord.Value(4)

            ' Totals are added before any template element is processed, so suppressed rows still
            ' count toward the footer figures.
            m_TotalCampos(2) += aCampos(2)
            m_TotalCampos(3) += aCampos(3)
            m_TotalCampos(4) += aCampos(4)

            aCampos(5) = objRecord.Value(5)
            aCampos(6) = objRecord.Value(6)
            aCampos(7) = objRecord.Value(7)

            m_TotalCampos(5) += aCampos(5)
            m_TotalCampos(6) += aCampos(6)
            m_TotalCampos(7) += aCampos(7)

            aCampos(8) = objRecord.Value(8)
            aCampos(9) = objRecord.Value(9)
            aCampos(10) = objRecord.Value(10)

            m_TotalCampos(8) += aCampos(8)
            m_TotalCampos(9) += aCampos(9)
            m_TotalCampos(10) += aCampos(10)

            aCampos(11) = objRecord.Value(11)
            aCampos(12) = objRecord.Value(12)
            aCampos(13) = objRecord.Value(13)

            m_TotalCampos(11) += aCampos(11)
            m_TotalCampos(12) += aCampos(12)
            m_TotalCampos(13) += aCampos(13)

            aCampos(14) = objRecord.Value(14)
            aCampos(15) = objRecord.Value(15)
            aCampos(16) = objRecord.Value(16)

            m_TotalCampos(14) += aCampos(14)
            m_TotalCampos(15) += aCampos(15)
            m_TotalCampos(16) += aCampos(16)

            aCampos(17) = objRecord.Value(17)
            aCampos(18) = objRecord.Value(18)
            aCampos(19) = objRecord.Value(19)

            m_TotalCampos(17) += aCampos(17)
            m_TotalCampos(18) += aCampos(18)
            m_TotalCampos(19) += aCampos(19)

            aCampos(20) = objRecord.Value(20)
            aCampos(21) = objRecord.Value(21)
            aCampos(22) = objRecord.Value(22)

            m_TotalCampos(20) += aCampos(20)
            m_TotalCampos(21) += aCampos(21)
            m_TotalCampos(22) += aCampos(22)

            aCampos(23) = objRecord.Value(23)
            aCampos(24) = objRecord.Value(24)
            aCampos(25) = objRecord.Value(25)

            m_TotalCampos(23) += aCampos(23)
            m_TotalCampos(24) += aCampos(24)
            m_TotalCampos(25) += aCampos(25)

            ' Stock for each of the three units is load plus initial minus sales; for example
            ' initial 10, load 5 and sales 3 give stock 12. Returns, defective, expired and credit
            ' columns are totalled but never enter this formula.
            aCampos(26) = aCampos(5) + aCampos(2) - aCampos(8)
            aCampos(27) = aCampos(6) + aCampos(3) - aCampos(9)
            aCampos(28) = aCampos(7) + aCampos(4) - aCampos(10)

            m_TotalCampos(26) += aCampos(26)
            m_TotalCampos(27) += aCampos(27)
            m_TotalCampos(28) += aCampos(28)


            ' Output is built in template order; ITEM, CODIGO and NOMBRE add text but never mark
            ' the line as having content.
            For Each myXmlNode In Me.m_objConfig.objXMLSeccion
                If myXmlNode.NodeType = System.Xml.XmlNodeType.Element Then
                    myXmlElement = CType(myXmlNode, XmlElement)
                    Select Case myXmlElement.Name
                        Case "ITEM"
                            strLinea.Append(m_objConfig.ProcesarElementoItem(myXmlElement))

                        Case "CODIGO"
                            strCodigo = objRecord.Value(0)
                            strLinea.Append(m_objConfig.ProcesarElementoDato(myXmlElement, strCodigo))

                        Case "NOMBRE"
                            strCodigo = objRecord.Value(1)
                            strLinea.Append(m_objConfig.ProcesarElementoDato(myXmlElement, strCodigo))

                        Case "DIFERENCIA1"
                            ' Counted inventory minus computed stock; with inventory 11 and stock
                            ' 12 the value is -1, which is nonzero, so the line is kept.
                            valor = aCampos(23) - aCampos(26)
                            strLinea.Append(m_objConfig.ProcesarElementoDato(myXmlElement, valor))

                            If valor <> 0 Then
                                bContenido = True
                            End If

                        Case "DIFERENCIA2"
                            valor = aCampos(24) - aCampos(27)
                            strLinea.Append(m_objConfig.ProcesarElementoDato(myXmlElement, valor))

                            If valor <> 0 Then
                                bContenido = True
                            End If

                        Case "DIFERENCIA3"
                            valor = aCampos(25) - aCampos(28)
                            strLinea.Append(m_objConfig.ProcesarElementoDato(myXmlElement, valor))

                            If valor <> 0 Then
                                bContenido = True
                            End If

                        Case Else
                            ' Element names that CampoIndex does not know return -1 and are
                            ' skipped without output.
                            iCampo = Me.CampoIndex(myXmlElement.Name)
                            If iCampo <> -1 Then
                                strLinea.Append(m_objConfig.ProcesarElementoDato(myXmlElement, aCampos(iCampo)))
                                If aCampos(iCampo) <> 0 Then
                                    bContenido = True
                                End If
                            End If
                    End Select

                End If
            Next

        Catch ex As Exception
            ' An exception here shows a message box and yields an empty line without setting
            ' bFinal; totals added before the failure stay in m_TotalCampos.
            MsgBox(ex.ToString)
            Return ""
        End Try

        ' A line is emitted only if at least one difference or mapped quantity on it was nonzero.
        If bContenido Then
            Return strLinea.ToString
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Renders the report footer from the totals accumulated across every processed row.
    ''' </summary>
    Protected Overloads Overrides Function PieInforme() As String
        Me.m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.PieInforme)

        If m_objConfig.objXMLSeccion Is Nothing Then
            Return ""
        Else
            Return Pie()
        End If
    End Function

    ''' <summary>
    ''' Uses the same Pie renderer as the report footer, so a page footer shows cumulative totals up
    ''' to that page rather than a per-page subtotal; NumPagina is not used.
    ''' </summary>
    Protected Overloads Overrides Function PiePagina(ByVal NumPagina As Integer) As String
        Me.m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.PiePagina)

        If m_objConfig.objXMLSeccion Is Nothing Then
            Return ""
        Else
            Return Pie()
        End If
    End Function


    '-------------------------------------------------------
    ' Procesar Cabecera
    '-------------------------------------------------------
    Private Function Cabecera(Optional ByVal NumPagina As Integer = 0) As String
        ' Fills header elements from the section currently selected; element names not listed
        ' below are ignored. FECHA uses the clock at the moment of rendering, so each page header
        ' can show a different time.
        Dim myXmlNode As XmlNode
        Dim myXmlElement As XmlElement
        Dim strCab As New StringBuilder(1000)

        Try
            For Each myXmlNode In Me.m_objConfig.objXMLSeccion
                If myXmlNode.NodeType = System.Xml.XmlNodeType.Element Then
                    myXmlElement = CType(myXmlNode, XmlElement)
                    Select Case myXmlElement.Name
                        Case "ITEM"
                            strCab.Append(m_objConfig.ProcesarElementoItem(myXmlElement))

                        Case "CODIGO_AGENTE"
                            strCab.Append(m_objConfig.ProcesarElementoDato(myXmlElement, PocketPC.Intersoft.Database.Tablas.Configuracion.CAgenteData.CodigoAgente))

                        Case "NOMBRE_AGENTE"
                            strCab.Append(m_objConfig.ProcesarElementoDato(myXmlElement, PocketPC.Intersoft.Database.Tablas.Configuracion.CAgenteData.NombreAgente))

                        Case "FECHA"
                            strCab.Append(m_objConfig.ProcesarElementoDato(myXmlElement, Date.Now))

                        Case "NUM_PAGINA"
                            strCab.Append(m_objConfig.ProcesarElementoDato(myXmlElement, NumPagina))

                        Case "CONTADOR"
                            strCab.Append(m_objConfig.ProcesarElementoDato(myXmlElement, Me.m_Contador))
                    End Select

                End If
            Next


        Catch ex As Exception
            MsgBox(ex.ToString)
            Return ""
        End Try

        Return strCab.ToString
    End Function


    '-------------------------------------------------------
    ' Procesar Pie
    '-------------------------------------------------------
    Private Function Pie() As String

        ' Footer differences are taken from the totals. Because subtraction distributes over sums,
        ' each one equals the sum of that difference over all counted rows, including rows that
        ' were suppressed.
        Dim myXmlNode As XmlNode
        Dim myXmlElement As XmlElement
        Dim iCampo As Integer
        Dim strPie As New StringBuilder(1000)

        Try
            For Each myXmlNode In Me.m_objConfig.objXMLSeccion
                If myXmlNode.NodeType = System.Xml.XmlNodeType.Element Then
                    myXmlElement = CType(myXmlNode, XmlElement)
                    Select Case myXmlElement.Name
                        Case "ITEM"
                            strPie.Append(m_objConfig.ProcesarElementoItem(myXmlElement))

                        Case "DIFERENCIA1"
                            ' For example, total inventory 30 against total stock 32 prints -2.
                            strPie.Append(m_objConfig.ProcesarElementoDato(myXmlElement, (m_TotalCampos(23) - m_TotalCampos(26))))

                        Case "DIFERENCIA2"
                            strPie.Append(m_objConfig.ProcesarElementoDato(myXmlElement, (m_TotalCampos(24) - m_TotalCampos(27))))

                        Case "DIFERENCIA3"
                            strPie.Append(m_objConfig.ProcesarElementoDato(myXmlElement, (m_TotalCampos(25) - m_TotalCampos(28))))

                        Case Else
                            iCampo = Me.CampoIndex(myXmlElement.Name)
                            If iCampo <> -1 Then
                                ' Quantity elements print their running total using the same
                                ' column mapping as Linea.
                                strPie.Append(m_objConfig.ProcesarElementoDato(myXmlElement, Me.m_TotalCampos(iCampo)))
                            End If
                    End Select

                End If
            Next

        Catch ex As Exception
            MsgBox(ex.ToString)
            Return ""
        End Try

        Return strPie.ToString

    End Function


    '-------------------------------------------------------
    ' CampoIndex ()
    '-------------------------------------------------------
    Private Function CampoIndex(ByVal Item As String) As Integer

        ' Each concept has three consecutive slots, one for each of the suffixes 1, 2 and 3,
        ' starting at 2 for INICIAL and ending at 26 to 28 for STOCK; any other name gives -1,
        ' which both callers treat as an element to skip.
        Dim iCampo As Integer

        Select Case Item
            Case "INICIAL1"
                iCampo = 2

            Case "INICIAL2"
                iCampo = 3

            Case "INICIAL3"
                iCampo = 4

            Case "CARGA1"
                iCampo = 5

            Case "CARGA2"
                iCampo = 6

            Case "CARGA3"
                iCampo = 7

            Case "VENTA1"
                iCampo = 8

            Case "VENTA2"
                iCampo = 9

            Case "VENTA3"
                iCampo = 10

            Case "DEVOLUCION1"
                iCampo = 11

            Case "DEVOLUCION2"
                iCampo = 12

            Case "DEVOLUCION3"
                iCampo = 13

            Case "DEFECTUOSO1"
                iCampo = 14

            Case "DEFECTUOSO2"
                iCampo = 15

            Case "DEFECTUOSO3"
                iCampo = 16

            Case "CADUCADO1"
                iCampo = 17

            Case "CADUCADO2"
                iCampo = 18

            Case "CADUCADO3"
                iCampo = 19

            Case "ABONO1"
                iCampo = 20

            Case "ABONO2"
                iCampo = 21

            Case "ABONO3"
                iCampo = 22

            Case "INVENTARIO1"
                iCampo = 23

            Case "INVENTARIO2"
                iCampo = 24

            Case "INVENTARIO3"
                iCampo = 25

            Case "STOCK1"
                iCampo = 26

            Case "STOCK2"
                iCampo = 27

            Case "STOCK3"
                iCampo = 28

            Case Else
                iCampo = -1
        End Select

        Return iCampo
    End Function

    '-------------------------------------------------------
    ' Dispose
    '-------------------------------------------------------
    Public Overrides Sub Dispose()

        ' The check and the reset to Nothing make a second Dispose call do nothing; the
        ' constructor's failure path follows the same rule.
        If m_db Is Nothing = False Then
            Me.m_db.Dispose()
            Me.m_db = Nothing
        End If

    End Sub

End Class
