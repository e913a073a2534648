' Renders one note of a CCargaLineaData.eTipoCarga kind as printable text by supplying the section
' hooks that CPrintDocBase calls. The constructor opens the CCargaLineaData line file for that
' note type. It also loads the matching DOCUMENTO template through cConfig, whose page attributes
' set the base class's layout. Each hook first asks cConfig to locate its section element and then
' reads objXMLSeccion, walking the child elements in template order and formatting each one
' through cConfig. Linea reads one stored row per call and adds its three unit columns to running
' totals, and both footers print those totals.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Text
Imports System.Xml

Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Print
Imports PocketPC.Intersoft.Database.Tablas
Imports PocketPC.Intersoft.Database.Tablas.Temporales

Public Class CInformeNotaCarga

    Inherits Intersoft.Print.CPrintDocBase

    ''' <summary>
    ''' Company code handed to cConfig, which uses it to choose a company-specific template file
    ''' before falling back to a shared one.
    ''' </summary>
    Protected m_CodEmpresa As String
    Protected m_TipoNota As Intersoft.Database.Tablas.Temporales.CCargaLineaData.eTipoCarga
    Protected m_NumNota As String
    '
    Private m_db As CCargaLineaData
    '
    Private m_objConfig As cConfig
    ''' <summary>
    ''' Running totals of the three unit columns over every row Linea has printed; nothing resets
    ''' them, so a page footer shows the totals so far rather than that page's own sum.
    ''' </summary>
    Private m_Total1 As Decimal
    Private m_Total2 As Decimal
    Private m_Total3 As Decimal


    'Constructor
    Public Sub New(ByVal FilePath As String, _
                    ByVal CodEmpresa As String, _
                    ByVal TipoNota As CCargaLineaData.eTipoCarga, _
                    ByVal NumNota As String)

        ' The encoding passed here is replaced further down, once the template's Encoding
        ' attribute has been read.
        MyBase.New(FilePath, New Intersoft.Text.StarEncoding, 48, 40, 40)

        Dim objError As New CErrorDesc
        Dim EtiquetaDocumento As String

        Try

            m_CodEmpresa = CodEmpresa
            m_NumNota = NumNota

            ' Chooses the TIPO of the template DOCUMENTO to load, so each of the four note kinds
            ' is laid out by its own template.
            Select Case TipoNota
                Case CCargaLineaData.eTipoCarga.c_Carga
                    EtiquetaDocumento = "NotaCarga"
                Case CCargaLineaData.eTipoCarga.c_Descarga
                    EtiquetaDocumento = "NotaDescarga"
                Case CCargaLineaData.eTipoCarga.c_Pedido_Almacen
                    EtiquetaDocumento = "NotaPedido"
                Case CCargaLineaData.eTipoCarga.c_Inventario
                    EtiquetaDocumento = "NotaInventario"
            End Select

            'Abrir el fichero
            m_db = New CCargaLineaData(TipoNota)
            ' Opens the line file for this note type, creating it if absent; a reported error
            ' aborts construction with the error text in the message.
            objError = CType(m_db.AbrirFichero(True, FileMode.OpenOrCreate), CErrorDesc)
            If objError.IsError = True Then
                Throw New Exception("Informe (Error al abrir el fichero): " & objError.ToString)
            End If

            ' If the template file failed to load or has no DOCUMENTO with this TIPO,
            ' objXMLDocumento stays Nothing and construction fails below.
            m_objConfig = New cConfig(m_CodEmpresa)
            m_objConfig.BuscarDocumento(EtiquetaDocumento)

            If m_objConfig.objXMLDocumento Is Nothing Then
                Throw New Exception("Informe (No existe la plantilla: " & EtiquetaDocumento & " )")
            End If

            'Selecciono el encoding a utilizar
            Select Case m_objConfig.Encoding.ToUpper
                ' ToUpper makes the match case-insensitive; every other value selects
                ' FileEncoding.
                Case "STAR"
                    m_Encod = New Intersoft.Text.StarEncoding()
                Case Else
                    m_Encod = New Intersoft.Text.FileEncoding()
            End Select

            ' Recojo los datos de configuracion
            m_iNumLineasPorPagina = m_objConfig.LineasPagina
            ' cConfig returns 0 for any of these three attributes that is missing or not an
            ' integer.
            m_iNumLineasHastaPie = m_objConfig.LineasHastaPie
            m_iNumLineasSaltoPagina = m_objConfig.LineasSaltoPagina

        Catch ex As Exception
            ' A caller never receives an object to Dispose when the constructor throws, so the
            ' open file is released here before rethrowing with the same message.
            If Not (m_db Is Nothing) Then
                m_db.Dispose()
                m_db = Nothing
            End If
            Throw New Exception(ex.Message, ex)
        End Try

    End Sub

    ''' <summary>
    ''' The report header reuses Cabecera with page 0, so a NUM_PAGINA element there prints 0; a
    ''' template without CABECERA_INFORME yields no text.
    ''' </summary>
    Protected Overloads Overrides Function CabeceraInforme() As String

        m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.CabeceraInforme)

        If m_objConfig.objXMLSeccion Is Nothing Then
            Return ""
        End If

        Return Cabecera(0)

    End Function

    ''' <summary>
    ''' Same elements as the report header, but NUM_PAGINA prints the real page number.
    ''' </summary>
    Protected Overrides Function CabeceraPagina(ByVal NumPagina As Integer) As String

        m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.CabeceraPagina)

        If m_objConfig.objXMLSeccion Is Nothing Then
            Return ""
        End If

        Return Cabecera(NumPagina)

    End Function

    ''' <summary>
    ''' NumLinea is treated as 1-based and maps to stored row NumLinea - 1. bFinal is set only when
    ''' the template has no LINEA section or the rows have run out.
    ''' </summary>
    Protected Overloads Overrides Function Linea(ByVal NumLinea As Integer, ByRef bFinal As Boolean) As String

        Dim objError As New CErrorDesc
        Dim sBuffer As String
        Dim sLinea As New System.Text.StringBuilder(500)
        Dim row As Intersoft.Database.CFileRow = Nothing

        Dim UnidadesComerciarl1 As Decimal
        Dim UnidadesComerciarl2 As Decimal
        Dim UnidadesComerciarl3 As Decimal

        Try
            m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.Linea)
            ' Se asume que el formato de la sección Linea ha sido
            ' establecido como tamaño fijo, para que cada vez que se
            ' llame ésta rutina, el procesamiento se realice línea a
            ' línea y de forma secuencial.

            ' No existe la definición de la sección
            If m_objConfig.objXMLSeccion Is Nothing Then
                bFinal = True
                Return ""
            End If

            ' Se lee la fila correspondiente al número de la línea actual
            ' que se está maquetando.

            objError = CType(m_db.LeerAleatorio(NumLinea - 1, row), CErrorDesc)
            ' A read error yields just a line break in place of the row, and bFinal is left
            ' unchanged.
            If objError.MsgBoxError = True Then
                Return vbCrLf
            End If

            ' Si es final de fichero => linea total del informe
            '    - Se marca la pagina como última
            '    - Se asume que el formato de la sección Final es de tamaño
            '      dinámico para que solo se realice una llamada por aquí.
            If row Is Nothing Then
                bFinal = True
                Return ""
            End If


            ' Columns 7 to 9 hold the three unit quantities, 5 the code, 6 the name and 10 the
            ' observations. A value that cannot convert to Decimal lands in the catch below, which
            ' gives an empty line after a message box.
            UnidadesComerciarl1 = CType(row.Value(7), Decimal)
            UnidadesComerciarl2 = CType(row.Value(8), Decimal)
            UnidadesComerciarl3 = CType(row.Value(9), Decimal)


            'Si no hay unidades en es columna, no proceso la linea
            If CType(UnidadesComerciarl1, Decimal) = 0 AndAlso _
                    CType(UnidadesComerciarl2, Decimal) = 0 AndAlso _
                    CType(UnidadesComerciarl3, Decimal) = 0 Then
                ' A skipped row still uses up its row number and adds nothing to the totals; for
                ' example, a row with units 0, 0, 0 produces "".
                Return ""
            End If

            ' Totals are added before any formatting, so a row whose later field conversion throws
            ' is still counted.
            m_Total1 = m_Total1 + UnidadesComerciarl1
            m_Total2 = m_Total2 + UnidadesComerciarl2
            m_Total3 = m_Total3 + UnidadesComerciarl3

            '********************
            ' LECTURA DE LA FILA
            '********************

            Dim xmlElemento As System.Xml.XmlElement
            ' Output follows the element order of the LINEA section, and element names not handled
            ' here are ignored.
            For Each xmlElemento In m_objConfig.objXMLSeccion.SelectNodes("*")
                If xmlElemento.NodeType = XmlNodeType.Element Then
                    Select Case xmlElemento.Name
                        Case "ITEM"
                            sLinea.Append(m_objConfig.ProcesarElementoItem(xmlElemento))

                        Case "CODIGO"
                            ' An empty code or name drops the whole element, its literal included,
                            ' because the String overload returns "" for an empty value.
                            sBuffer = CType(row.Value(5), String)
                            sLinea.Append(m_objConfig.ProcesarElementoDato(xmlElemento, sBuffer))

                        Case "NOMBRE"
                            sBuffer = CType(row.Value(6), String)
                            sLinea.Append(m_objConfig.ProcesarElementoDato(xmlElemento, sBuffer))

                        Case "UNIDADES1"
                            sLinea.Append(m_objConfig.ProcesarElementoDato(xmlElemento, UnidadesComerciarl1))

                        Case "UNIDADES2"
                            sLinea.Append(m_objConfig.ProcesarElementoDato(xmlElemento, UnidadesComerciarl2))

                        Case "UNIDADES3"
                            sLinea.Append(m_objConfig.ProcesarElementoDato(xmlElemento, UnidadesComerciarl3))

                        Case "OBSERVACIONES"
                            ' Trimming first means observations made only of spaces are also
                            ' dropped.
                            sBuffer = CType(row.Value(10), String).Trim

                            ' No se introducen los valores nulos
                            If sBuffer.Length > 0 Then
                                sLinea.Append(m_objConfig.ProcesarElementoDato(xmlElemento, sBuffer))
                            End If

                    End Select
                End If
            Next
            ' No se llama a m_db.LeerSiguiente() ya que es la
            ' funcionalidad maneja internamente éste método

        Catch ex As Exception
            ' Any exception here shows its full text in a message box and returns an empty line
            ' for this row.
            MsgBox(ex.ToString)
            Return ""
        End Try

        Return sLinea.ToString


    End Function

    ''' <summary>
    ''' The report footer and the page footer both render through Pie with the running totals as
    ''' they stand.
    ''' </summary>
    Protected Overrides Function PieInforme() As String

        m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.PieInforme)

        If m_objConfig.objXMLSeccion Is Nothing Then
            Return ""
        End If

        Return Pie()

    End Function

    Protected Overrides Function PiePagina(ByVal NumPagina As Integer) As String

        m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.PiePagina)

        If m_objConfig.objXMLSeccion Is Nothing Then
            Return ""
        End If

        Return Pie()

    End Function


    ''' <summary>
    ''' Builds header text from whichever section BuscarSeccion last selected, so it must run right
    ''' after that call. FECHA takes the clock at render time.
    ''' </summary>
    Private Function Cabecera(ByVal NumPagina As Integer) As String

        Dim xmlElemento As System.Xml.XmlElement
        Dim Buffer As New System.Text.StringBuilder(1000)

        Try

            For Each xmlElemento In m_objConfig.objXMLSeccion.SelectNodes("*")
                If xmlElemento.NodeType = XmlNodeType.Element Then

                    Select Case xmlElemento.Name

                        Case "ITEM"
                            Buffer.Append(m_objConfig.ProcesarElementoItem(xmlElemento))
                        Case "CODIGO_AGENTE"
                            Buffer.Append(m_objConfig.ProcesarElementoDato(xmlElemento, Configuracion.CAgenteData.CodigoAgente))
                        Case "NOMBRE_AGENTE"
                            Buffer.Append(m_objConfig.ProcesarElementoDato(xmlElemento, Configuracion.CAgenteData.NombreAgente))
                        Case "FECHA"
                            Buffer.Append(m_objConfig.ProcesarElementoDato(xmlElemento, DateTime.Now))
                        Case "NUM_PAGINA"
                            Buffer.Append(m_objConfig.ProcesarElementoDato(xmlElemento, NumPagina))
                        Case "NUM_NOTA"
                            Buffer.Append(m_objConfig.ProcesarElementoDato(xmlElemento, m_NumNota))

                    End Select
                End If
            Next

        Catch ex As Exception
            MsgBox(ex.ToString)
            Return ""
        End Try

        Return Buffer.ToString

    End Function

    ''' <summary>
    ''' Only ITEM and the three UNIDADES elements are recognised here; their totals are whatever
    ''' Linea has accumulated up to this call.
    ''' </summary>
    Private Function Pie() As String
        Dim xmlElemento As System.Xml.XmlElement
        Dim Buffer As New System.Text.StringBuilder(200)

        Try

            For Each xmlElemento In m_objConfig.objXMLSeccion.SelectNodes("*")
                If xmlElemento.NodeType = XmlNodeType.Element Then

                    Select Case xmlElemento.Name

                        Case "ITEM"
                            Buffer.Append(m_objConfig.ProcesarElementoItem(xmlElemento))

                        Case "UNIDADES1"
                            Buffer.Append(m_objConfig.ProcesarElementoDato(xmlElemento, m_Total1))

                        Case "UNIDADES2"
                            Buffer.Append(m_objConfig.ProcesarElementoDato(xmlElemento, m_Total2))

                        Case "UNIDADES3"
                            Buffer.Append(m_objConfig.ProcesarElementoDato(xmlElemento, m_Total3))

                    End Select
                End If
            Next

        Catch ex As Exception
            MsgBox(ex.ToString)
            Return ""
        End Try

        Return Buffer.ToString

    End Function


    ''' <summary>
    ''' Setting m_db to Nothing after disposing makes a second Dispose call do nothing.
    ''' </summary>
    Public Overrides Sub Dispose()
        ' Destrucción de la base de datos
        If Not (m_db Is Nothing) Then
            m_db.Dispose()
            m_db = Nothing
        End If
    End Sub
End Class
