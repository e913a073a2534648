' Builds the printed receipt report for one receipt number from the collections file, laying out
' every section with the template named Recibo from the company's PID configuration. The
' constructor opens the collections data and loads that template, replacing the encoding and page
' sizes the base class was given. Each overridden section method first asks cConfig to select its
' XML section, then a private builder walks that section's elements and appends formatted fields.
' Detail lines are read record by record from the given position until the receipt number changes,
' and each amount is added into m_Cobrado, which the footers print. Because the selected section
' is held inside cConfig, each BuscarSeccion call must come right before the builder that reads
' it.
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas
Imports PocketPC.Intersoft.Print
Imports PocketPC.Intersoft.Errors
Imports System.Text
Imports PocketPC.Intersoft.Print.Licencias.Transcend
Imports PocketPC.Intersoft.Preventa.Config
Imports System.Xml


Imports System.IO

Public Class CInformeRecibo
    Inherits PocketPC.Intersoft.Print.CPrintDocBase

    'Valores de entrada
    Protected m_CodEmpresa As String
    ''' <summary>
    ''' Receipt number that the detail lines must carry in column 5; the first record whose column 5
    ''' differs ends the report.
    ''' </summary>
    Protected m_NumRecibo As String
    'Objetos internos
    Private m_db As Intersoft.Database.Tablas.Exportacion.CCobroData
    Private m_dbCliente As Intersoft.Database.Tablas.Importacion.CClienteData
    ''' <summary>
    ''' Client row found by Cabecera for the header's client fields; each client field is printed
    ''' only while this is not Nothing.
    ''' </summary>
    Private m_drCliente As PocketPC.Intersoft.Database.CFileRow
    Private m_objConfig As cConfig
    ''' <summary>
    ''' Record index in the collections file where the receipt starts; Cabecera reads this record
    ''' for the header and Linea counts its records from it.
    ''' </summary>
    Private m_Posi As Decimal
    ''' <summary>
    ''' Running sum of every detail amount read so far; it is never reset, so a footer prints the
    ''' total as it stands when that footer is built.
    ''' </summary>
    Private m_Cobrado As Decimal
    Private m_CodCliente As String

    Public Sub New(ByVal FilePath As String, ByVal CodEmpresa As String, ByVal NumRecibo As String, ByVal Posicion As Integer)
        MyBase.New(FilePath, New Intersoft.Text.StarEncoding, 48, 40, 40)
        Dim Err As Intersoft.Errors.CErrorDesc = New CErrorDesc
        Dim Documento As String = "Recibo"
        Try
            m_CodEmpresa = CodEmpresa
            m_NumRecibo = NumRecibo
            m_Posi = Posicion
            m_db = New Intersoft.Database.Tablas.Exportacion.CCobroData
            m_dbCliente = New Intersoft.Database.Tablas.Importacion.CClienteData
            ' Opens the collections file, creating it if absent; if this fails, construction is
            ' aborted through the Catch below, which releases the file.
            Err = m_db.AbrirFichero(True, IO.FileMode.OpenOrCreate)

            If Err.IsError Then
                Throw New System.Exception("Informe (Error al abrir el fichero): " & Err.ToString)
            End If

            m_objConfig = New cConfig(m_CodEmpresa)
            ' The template is matched by TIPO ignoring case; if none matches, objXMLDocumento
            ' stays Nothing and the Else branch throws.
            m_objConfig.BuscarDocumento(Documento)
            If m_objConfig.objXMLDocumento IsNot Nothing Then

                ' Only the value STAR, in any case, keeps the Star encoding; any other value
                ' switches to the file encoding.
                Dim sEncoding As String = m_objConfig.Encoding.ToUpper
                If sEncoding = "STAR" Then
                    m_encod = New Intersoft.Text.StarEncoding
                Else
                    m_encod = New Intersoft.Text.FileEncoding
                End If

                ' These overwrite the page sizes given to the base constructor; a missing or
                ' non-numeric attribute comes back from cConfig as 0.
                m_iNumLineasPorPagina = m_objConfig.LineasPagina
                m_iNumLineasHastaPie = m_objConfig.LineasHastaPie
                m_iNumLineasSaltoPagina = m_objConfig.LineasSaltoPagina
            Else
                Throw New System.Exception("Informe (No existe la plantilla: " & Documento & " )")
            End If

        Catch excepcion As Exception
            ' Releases the opened file before the exception leaves, because a failed constructor
            ' returns no object whose Dispose could do it.
            If m_db IsNot Nothing Then
                Call m_db.Dispose()
                m_db = Nothing
            End If
            ' Every failure in the Try, including a missing template, is passed on to the caller.
            Throw
        End Try
    End Sub

    Protected Overrides Function CabeceraInforme() As String
        ' The section is selected first because Cabecera reads whichever section cConfig currently
        ' holds; an absent section gives an empty header.
        m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.CabeceraInforme)
        If m_objConfig.objXMLSeccion Is Nothing Then
            Return ""
        End If

        Return Cabecera(0)
    End Function

    Protected Overrides Function CabeceraPagina(ByVal NumPagina As Integer) As String
        ' Same pattern as the report header, with the page number passed on for the NUM_PAGINA
        ' field.
        m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.CabeceraPagina)
        If m_objConfig.objXMLSeccion Is Nothing Then
            Return ""
        End If

        Return Cabecera(NumPagina)
    End Function

    Protected Overrides Function Linea(ByVal NumLinea As Integer, ByRef bFinal As Boolean) As String
        Dim strLinea As New System.Text.StringBuilder(500)
        Dim dr As PocketPC.Intersoft.Database.CFileRow = Nothing
        Dim objError As CErrorDesc = New CErrorDesc
        Dim Importe As Decimal
        Dim Fecha As DateTime
        Dim TipoNota As String
        Dim NombreTipo As String
        Dim Str As String
        Try
            ' A template with no LINEA section ends the report at once by setting bFinal.
            m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.Linea)
            If m_objConfig.objXMLSeccion Is Nothing Then
                bFinal = True
                Return ""
            End If

            objError = m_db.LeerAleatorio(CInt(m_Posi + NumLinea - 1), dr)
            ' When MsgBoxError returns True the line is only a line break and bFinal is left as it
            ' was.
            If objError.MsgBoxError Then
                Return vbCrLf
            End If
            ' Reading past the last record gives no row, which ends the report.
            If dr Is Nothing Then
                bFinal = True
                Return ""
            End If

            ' The first record of another receipt ends the report, so a receipt's records must sit
            ' together starting at m_Posi.
            If CType(dr.Value(5), String) <> m_NumRecibo Then
                bFinal = True
                Return ""
            End If

            TipoNota = CStr(dr.Value(2))
            Configuracion.CTipoNotaData.NombreTipoNota(TipoNota, NombreTipo)

            Importe = CDec(dr.Value(6))
            ' The amount is added before the template is walked, so the footer total counts it
            ' even when the LINEA section has no COBRADO field.
            m_Cobrado = m_Cobrado + Importe


            ' Only the element children of the section are walked, so a comment or text node among
            ' them is skipped. Element names not listed below are skipped too.
            For Each xmlElemento As Xml.XmlElement In m_objConfig.objXMLSeccion.SelectNodes("*")
                If xmlElemento.NodeType = Xml.XmlNodeType.Element Then
                    Select Case xmlElemento.Name
                        Case "ITEM"
                            strLinea.Append(m_objConfig.ProcesarElementoItem(xmlElemento))
                        Case "NUM_NOTA"
                            Str = CStr(dr.Value(1))
                            strLinea.Append(m_objConfig.ProcesarElementoDato(xmlElemento, Str))
                        Case "TIPO_NOMBRE"
                            strLinea.Append(m_objConfig.ProcesarElementoDato(xmlElemento, NombreTipo))
                        Case "FECHA"
                            Fecha = CDate(dr.Value(4))
                            strLinea.Append(m_objConfig.ProcesarElementoDato(xmlElemento, Fecha))
                        Case "COBRADO"
                            strLinea.Append(m_objConfig.ProcesarElementoDato(xmlElemento, Importe))
                        Case "REMESA"
                            Str = CStr(dr.Value(3))
                            strLinea.Append(m_objConfig.ProcesarElementoDato(xmlElemento, Str))
                    End Select
                End If
            Next
        Catch ex As Exception
            ' Any failure is shown and this line prints empty while bFinal stays unchanged.
            MsgBox(ex.ToString)
            Return ""
        End Try


        Return strLinea.ToString
    End Function

    Protected Overrides Function PieInforme() As String
        m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.PieInforme)
        If m_objConfig.objXMLSeccion Is Nothing Then
            Return ""
        End If

        ' Report and page footers share this builder, and both print m_Cobrado as it is at the
        ' moment of the call.
        Return Pie()
    End Function

    Protected Overrides Function PiePagina(ByVal NumPagina As Integer) As String
        m_objConfig.BuscarSeccion(cConfig.eTipoSeccion.PiePagina)
        If m_objConfig.objXMLSeccion Is Nothing Then
            Return ""
        End If

        Return Pie()
    End Function

    Private Function Cabecera(ByVal NumPagina As Integer) As String
        Dim dr As PocketPC.Intersoft.Database.CFileRow = Nothing
        Dim Str As String
        Dim Fecha As DateTime
        Dim strCab As New System.Text.StringBuilder(1000)
        Try
            Dim objError As New CErrorDesc
            ' The header always takes its data from the receipt's first record, whatever page is
            ' being built.
            objError = m_db.LeerAleatorio(CInt(m_Posi), dr)
            ' Column 0 of the collections record is the client code for the lookup; on error the
            ' message is shown and the header is still built.
            objError = m_dbCliente.BuscarPorCodigo(CStr(dr.Value(0)), m_drCliente, True)
            If objError.IsError Then
                objError.MsgBoxError()
            End If

            ' Fields come out in the order the template lists them; the header date is column 7,
            ' while detail lines use column 4.
            For Each xmlElemento As Xml.XmlElement In m_objConfig.objXMLSeccion.SelectNodes("*")
                If xmlElemento.NodeType = Xml.XmlNodeType.Element Then
                    Select Case xmlElemento.Name
                        Case "ITEM"
                            strCab.Append(m_objConfig.ProcesarElementoItem(xmlElemento))
                        Case "CODIGO_AGENTE"
                            strCab.Append(m_objConfig.ProcesarElementoDato(xmlElemento, Configuracion.CAgenteData.CodigoAgente))
                        Case "NOMBRE_AGENTE"
                            strCab.Append(m_objConfig.ProcesarElementoDato(xmlElemento, Configuracion.CAgenteData.NombreAgente))
                        Case "NUM_PAGINA"
                            strCab.Append(m_objConfig.ProcesarElementoDato(xmlElemento, NumPagina))
                        Case "NUM_RECIBO"
                            Str = CStr(dr.Value(5))
                            strCab.Append(m_objConfig.ProcesarElementoDato(xmlElemento, Str))
                        Case "FECHA"
                            Fecha = CDate(dr.Value(7))
                            strCab.Append(m_objConfig.ProcesarElementoDato(xmlElemento, Fecha))
                        Case "COD_CLIENTE"
                            Str = CStr(dr.Value(0))
                            strCab.Append(m_objConfig.ProcesarElementoDato(xmlElemento, Str))
                        Case "RAZON"
                            ' While no client row is held, the element is skipped entirely, so its
                            ' literal and surrounding chars disappear as well.
                            If m_drCliente IsNot Nothing Then
                                Str = CStr(m_drCliente.Value(2))
                                strCab.Append(m_objConfig.ProcesarElementoDato(xmlElemento, Str))
                            End If
                        Case "NOMBRE"
                            If m_drCliente IsNot Nothing Then
                                Str = CStr(m_drCliente.Value(1))
                                strCab.Append(m_objConfig.ProcesarElementoDato(xmlElemento, Str))
                            End If
                        Case "DIRECCION"
                            If m_drCliente IsNot Nothing Then
                                Str = CStr(m_drCliente.Value(3))
                                strCab.Append(m_objConfig.ProcesarElementoDato(xmlElemento, Str))
                            End If
                        Case "POBLACION"
                            If m_drCliente IsNot Nothing Then
                                Str = CStr(m_drCliente.Value(4))
                                strCab.Append(m_objConfig.ProcesarElementoDato(xmlElemento, Str))
                            End If
                        Case "CIF"
                            If m_drCliente IsNot Nothing Then
                                Str = CStr(m_drCliente.Value(5))
                                strCab.Append(m_objConfig.ProcesarElementoDato(xmlElemento, Str))
                            End If
                    End Select
                End If
            Next
        Catch ex As Exception
            ' If the first record can't be read or converted, the error is shown and the whole
            ' header becomes an empty string.
            MsgBox(ex.ToString)
            Return ""
        End Try

        Return strCab.ToString()
    End Function

    Private Function Pie() As String

        Dim strPie As New System.Text.StringBuilder(200)
        Try
            For Each xmlElemento As Xml.XmlElement In m_objConfig.objXMLSeccion.SelectNodes("*")
                If xmlElemento.NodeType = Xml.XmlNodeType.Element Then
                    Select Case xmlElemento.Name
                        Case "ITEM"
                            strPie.Append(m_objConfig.ProcesarElementoItem(xmlElemento))
                        Case "COBRADO"
                            ' m_Cobrado is Decimal, so the Decimal overload applies and FORMATO is
                            ' a .NET numeric format string.
                            strPie.Append(m_objConfig.ProcesarElementoDato(xmlElemento, m_Cobrado))
                    End Select
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return ""
        End Try

        Return strPie.ToString
    End Function

    Public Overrides Sub Dispose()
        ' Only the collections file is released here.
        If m_db IsNot Nothing Then
            Call m_db.Dispose()
            m_db = Nothing
        End If
    
    End Sub

End Class
