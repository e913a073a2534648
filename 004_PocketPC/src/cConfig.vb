' Loads a per-company XML layout file found beside the running assembly and turns element
' attributes into fixed-width printable text. Callers work top-down: the constructor loads the
' file, BuscarDocumento picks a DOCUMENTO element by its TIPO, BuscarSeccion picks a named section
' inside it, and the ProcesarElemento methods format one element at a time. The three protected
' fields carry this selection between calls, so each step depends on the one before it having
' found a match. The constructor, BuscarDocumento and the formatting methods catch their own
' errors and show a message box or return empty text, while BuscarSeccion and Encoding let
' exceptions reach the caller.
Option Explicit On 
Option Strict On 
Imports System.IO
Imports System.Xml
Imports System.Text

Public Class cConfig

    ''' <summary>
    ''' Holds the whole parsed file, which stays an empty document if loading fails.
    ''' </summary>
    Protected m_objXMLDoc As Xml.XmlDocument
    ''' <summary>
    ''' Holds the DOCUMENTO element chosen by BuscarDocumento, and is Nothing until a match is
    ''' found.
    ''' </summary>
    Protected m_objXMLDocumento As Xml.XmlElement
    ''' <summary>
    ''' Holds the section inside that document, set by BuscarSeccion.
    ''' </summary>
    Protected m_objXMLSeccion As Xml.XmlElement

    Public ReadOnly Property objXMLDocumento() As Xml.XmlElement
        Get
            Return m_objXMLDocumento
        End Get
    End Property

    Public ReadOnly Property objXMLSeccion() As Xml.XmlElement
        Get
            Return m_objXMLSeccion
        End Get
    End Property

    ''' <summary>
    ''' Unlike the line-count properties this has no Try, so a selected DOCUMENTO without an
    ''' Encoding attribute raises a NullReferenceException to the caller.
    ''' </summary>
    Public ReadOnly Property Encoding() As String
        Get
            If m_objXMLDocumento Is Nothing Then
                Return ""
            Else
                Return m_objXMLDocumento.Attributes("Encoding").Value
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gives 0 when no document is selected, the attribute is missing, or its text is not numeric;
    ''' LineasHastaPie and LineasSaltoPagina follow the same rule.
    ''' </summary>
    Public ReadOnly Property LineasPagina() As Integer
        Get
            Try
                If m_objXMLDocumento Is Nothing Then Return 0
                Return CInt(m_objXMLDocumento.Attributes("LineasPagina").Value)
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property

    Public ReadOnly Property LineasHastaPie() As Integer
        Get
            Try
                If m_objXMLDocumento Is Nothing Then Return 0
                Return CInt(m_objXMLDocumento.Attributes("LineasHastaPie").Value)
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property

    Public ReadOnly Property LineasSaltoPagina() As Integer
        Get
            Try
                If m_objXMLDocumento Is Nothing Then Return 0
                Return CInt(m_objXMLDocumento.Attributes("LineasSaltoPagina").Value)
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Tries the company-specific file first and then the shared one; with the assembly at
    ''' Ventas.exe and Empresa "01", it tries Ventas01.PID and then Ventas.PID.
    ''' </summary>
    Public Sub New(ByVal Empresa As String)
        'Iniciamos las variables
        Dim fiInfo As FileInfo
        Dim sLVLFile As String
        Try
            m_objXMLDocumento = Nothing
            m_objXMLDoc = Nothing
            m_objXMLDoc = New Xml.XmlDocument

            fiInfo = New System.IO.FileInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)

            ' Cutting four characters drops a three-letter extension and its dot, while the
            ' fallback cuts three so the dot stays and "PID" takes the extension's place.
            sLVLFile = fiInfo.DirectoryName & "\" & fiInfo.Name.Substring(0, fiInfo.Name.Length - 4) & Empresa & ".PID"

            If Not File.Exists(sLVLFile) Then
                sLVLFile = fiInfo.DirectoryName & "\" & fiInfo.Name.Substring(0, fiInfo.Name.Length - 3) & "PID"
            End If

            ' A missing or malformed file ends in the message box, and BuscarDocumento then leaves
            ' m_objXMLDocumento as Nothing.
            m_objXMLDoc.Load(sLVLFile)
        Catch ex As Exception
            MsgBox("Motor::New: (" & sLVLFile & ")" & vbCrLf & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Selects the first DOCUMENTO child of the root whose TIPO equals Etiqueta, ignoring case,
    ''' while the element-name test is case-sensitive; with no match the field stays Nothing.
    ''' </summary>
    Public Sub BuscarDocumento(ByVal Etiqueta As String)
        Dim objNode As Xml.XmlNode
        Try
            m_objXMLDocumento = Nothing
            For Each objNode In m_objXMLDoc.DocumentElement
                ' A DOCUMENTO without TIPO raises inside this condition, which ends the search
                ' there and shows the message box.
                If objNode.NodeType = Xml.XmlNodeType.Element AndAlso objNode.Name = "DOCUMENTO" AndAlso _
                   objNode.Attributes("TIPO").Value.ToUpper = Etiqueta.ToUpper Then
                    m_objXMLDocumento = CType(objNode, Xml.XmlElement)
                    Exit For
                End If
            Next
        Catch ex As Exception
            MsgBox("Motor::BuscarDocumento: " & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' BuscarDocumento must have selected a document first: if m_objXMLDocumento is Nothing, the
    ''' loop below throws, and nothing here catches it.
    ''' </summary>
    Public Sub BuscarSeccion(ByVal Tipo As eTipoSeccion)
        Dim objNode As Xml.XmlNode
        Dim sTipo As String

        ' Each enum member maps to its section's XML element name; a member added to eTipoSeccion
        ' without a Case leaves sTipo as Nothing, and then no section matches.
        Select Case Tipo
            Case eTipoSeccion.CabeceraDetalle
                sTipo = "CABECERA_DETALLE"
            Case eTipoSeccion.CabeceraResumen
                sTipo = "CABECERA_RESUMEN"
            Case eTipoSeccion.CABECERA_NOTAS
                sTipo = "CABECERA_NOTAS"
            Case eTipoSeccion.CABECERA_COBROS
                sTipo = "CABECERA_COBROS"
            Case eTipoSeccion.CABECERA_GASTOS
                sTipo = "CABECERA_GASTOS"
            Case eTipoSeccion.CABECERA_INCIDENCIAS
                sTipo = "CABECERA_INCIDENCIAS"

            Case eTipoSeccion.CABECERA_ANULADAS
                sTipo = "CABECERA_ANULADAS"

            Case eTipoSeccion.LINEAS_NOTAS
                sTipo = "LINEAS_NOTAS"
            Case eTipoSeccion.LINEAS_COBROS
                sTipo = "LINEAS_COBROS"
            Case eTipoSeccion.LINEAS_GASTOS
                sTipo = "LINEAS_GASTOS"
            Case eTipoSeccion.LINEAS_INCIDENCIAS
                sTipo = "LINEAS_INCIDENCIAS"

            Case eTipoSeccion.LINEAS_ANULADAS
                sTipo = "LINEAS_ANULADAS"

            Case eTipoSeccion.PIE_NOTAS
                sTipo = "PIE_NOTAS"
            Case eTipoSeccion.PIE_COBROS
                sTipo = "PIE_COBROS"
            Case eTipoSeccion.PIE_GASTOS
                sTipo = "PIE_GASTOS"
            Case eTipoSeccion.PIE_INCIDENCIAS
                sTipo = "PIE_INCIDENCIAS"

            Case eTipoSeccion.PIE_ANULADAS
                sTipo = "PIE_ANULADAS"

            Case eTipoSeccion.NOTAS_RESUMEN
                sTipo = "NOTAS_RESUMEN"
            Case eTipoSeccion.FPAGO_RESUMEN
                sTipo = "FPAGO_RESUMEN"
            Case eTipoSeccion.PIE_RESUMEN
                sTipo = "PIE_RESUMEN"
            Case eTipoSeccion.CAB_FPAGO_RESUMEN
                sTipo = "CAB_FPAGO_RESUMEN"

        End Select

        m_objXMLSeccion = Nothing
        ' The first matching child wins, and because m_objXMLSeccion was reset just above, a
        ' failed search never leaves the previous section selected.
        For Each objNode In m_objXMLDocumento
            If objNode.NodeType = Xml.XmlNodeType.Element AndAlso objNode.Name = sTipo Then
                m_objXMLSeccion = CType(objNode, Xml.XmlElement)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads TAMAÑO, FORMATO and JUSTIFICAR from the element, formats and pads the value, then
    ''' wraps it with ProcesarElementoBasico; a Nothing value is treated as empty.
    ''' </summary>
    Public Function ProcesarElementoDato(ByVal xmlElemento As Xml.XmlElement, ByVal Value As String) As String
        Dim sFormato As String
        Dim sResult As String
        Dim sData As New StringBuilder(500)

        Try
            If Value Is Nothing Then Value = ""

            Dim lgt As Integer = CType(xmlElemento.Attributes("TAMAÑO").Value, Integer)

            If lgt = 0 Then Return ""    'Si la longitud es cero no hay dato.

            sFormato = xmlElemento.Attributes("FORMATO").Value
            sResult = Format(Value, sFormato)

            ' JUSTIFICAR "I" left-aligns and anything else right-aligns, and both cut to exactly
            ' lgt characters: with lgt 5, "ABC" becomes "ABC  " or "  ABC", and "ABCDEFG" becomes
            ' "ABCDE" or "CDEFG". A negative TAMAÑO skips this step.
            If lgt > 0 Then
                If xmlElemento.Attributes("JUSTIFICAR").Value = "I" Then
                    sResult = Left(sResult.PadRight(lgt), lgt)
                Else
                    sResult = Right(sResult.PadLeft(lgt), lgt)
                End If
            End If

            ' This check comes after padding, so an empty value gives no output at all: no blank
            ' field, literal or delimiters.
            If Value.Length = 0 Then Return ""    'Si el valor es cadena vacio no hay dato

            Return ProcesarElementoBasico(xmlElemento, sResult)

        Catch ex As Exception
            MsgBox("ProcesarElementoDato:String: " & vbCrLf & ex.ToString & vbCrLf & xmlElemento.Name & " / " & xmlElemento.ParentNode.Name)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Same steps as the String overload, but formatted with DateTime.ToString(FORMATO) and with no
    ''' empty-value check, so every date is printed.
    ''' </summary>
    Public Function ProcesarElementoDato(ByVal xmlElemento As Xml.XmlElement, ByVal Value As DateTime) As String
        Dim sFormato As String
        Dim sResult As String
        Dim sData As New StringBuilder(500)

        Try
            Dim lgt As Integer = CType(xmlElemento.Attributes("TAMAÑO").Value, Integer)

            If lgt = 0 Then Return ""    'Si la longitud es cero no hay dato.

            sFormato = xmlElemento.Attributes("FORMATO").Value
            sResult = Value.ToString(sFormato)

            If lgt > 0 Then
                If xmlElemento.Attributes("JUSTIFICAR").Value = "I" Then
                    sResult = Left(sResult.PadRight(lgt), lgt)
                Else
                    sResult = Right(sResult.PadLeft(lgt), lgt)
                End If
            End If

            Return ProcesarElementoBasico(xmlElemento, sResult)

        Catch ex As Exception
            MsgBox("ProcesarElementoDato:Date:" & ex.ToString)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' For example, 3.5 with FORMATO "0.00", TAMAÑO 8 and JUSTIFICAR not "I" gives "    3.50"
    ''' before the prefix and suffix are added, using the current culture's decimal separator.
    ''' </summary>
    Public Function ProcesarElementoDato(ByVal xmlElemento As Xml.XmlElement, ByVal Value As Decimal) As String
        Dim sFormato As String
        Dim sResult As String
        Dim sData As New StringBuilder(500)

        Try
            Dim lgt As Integer = CType(xmlElemento.Attributes("TAMAÑO").Value, Integer)

            If lgt = 0 Then Return ""    'Si la longitud es cero no hay dato.

            sFormato = xmlElemento.Attributes("FORMATO").Value
            sResult = Value.ToString(sFormato)

            If lgt > 0 Then
                If xmlElemento.Attributes("JUSTIFICAR").Value = "I" Then
                    sResult = Left(sResult.PadRight(lgt), lgt)
                Else
                    sResult = Right(sResult.PadLeft(lgt), lgt)
                End If
            End If

            Return ProcesarElementoBasico(xmlElemento, sResult)

        Catch ex As Exception
            MsgBox("ProcesarElementoDato:Decimal:" & ex.ToString)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Zero is still printed here, since only the String overload drops empty values.
    ''' </summary>
    Public Function ProcesarElementoDato(ByVal xmlElemento As Xml.XmlElement, ByVal Value As Integer) As String
        Dim sFormato As String
        Dim sResult As String
        Dim sData As New StringBuilder(500)

        Try
            Dim lgt As Integer = CType(xmlElemento.Attributes("TAMAÑO").Value, Integer)

            If lgt = 0 Then Return ""    'Si la longitud es cero no hay dato.

            sFormato = xmlElemento.Attributes("FORMATO").Value
            sResult = Value.ToString(sFormato)

            If lgt > 0 Then
                If xmlElemento.Attributes("JUSTIFICAR").Value = "I" Then
                    sResult = Left(sResult.PadRight(lgt), lgt)
                Else
                    sResult = Right(sResult.PadLeft(lgt), lgt)
                End If
            End If

            Return ProcesarElementoBasico(xmlElemento, sResult)

        Catch ex As Exception
            MsgBox("ProcesarElementoDato:Integer:" & ex.ToString)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Emits only the element's fixed parts, without any data value.
    ''' </summary>
    Public Function ProcesarElementoItem(ByVal xmlElemento As Xml.XmlElement) As String
        Dim sResult As String

        sResult = ProcesarElementoBasico(xmlElemento, "")

        Return sResult

    End Function

    ''' <summary>
    ''' Joins the prefix characters, ESPACIOS spaces, LITERAL, the value and the suffix characters
    ''' in that order; CHAR_INI empty, ESPACIOS "2", LITERAL "Total:", value "3.50" and CHAR_FIN
    ''' "13,10" give "  Total:3.50" and a line break. If any of these attributes is missing, the
    ''' message box appears and the result is empty.
    ''' </summary>
    Public Function ProcesarElementoBasico(ByVal xmlElemento As Xml.XmlElement, ByVal Value As String) As String
        Dim sData As New StringBuilder(500)

        Try
            sData.Append(ProcesarChar(xmlElemento.Attributes("CHAR_INI").Value))
            sData.Append(New String(CChar(" "), CType(xmlElemento.Attributes("ESPACIOS").Value, Integer)))
            sData.Append(xmlElemento.Attributes("LITERAL").Value)
            sData.Append(Value)
            sData.Append(ProcesarChar(xmlElemento.Attributes("CHAR_FIN").Value))

            Return sData.ToString
        Catch ex As Exception
            MsgBox("ProcesarElementoBasico:" & ex.ToString)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Turns a comma-separated list of decimal character codes into text, so "65,66" becomes "AB",
    ''' while "13,10" is returned directly as vbCrLf.
    ''' </summary>
    Public Function ProcesarChar(ByVal Valor As String) As String
        Dim sChar As String
        Dim sResult As String

        Try
            If Valor.Length = 0 Then Return ""
            If Valor = "13,10" Then Return vbCrLf    'Final de linea

            ' sResult starts as Nothing, which &= treats as empty; a code that is not numeric, or
            ' a Nothing Valor, goes to the Catch, and the whole result becomes empty.
            For Each sChar In Valor.Split(CType(",", Char))
                sResult &= Chr(Convert.ToInt32(sChar))
            Next
            Return sResult

        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' BuscarSeccion maps each member by name rather than by its number, so the XML element names
    ''' in that mapping are what tie a member to the file.
    ''' </summary>
    Public Enum eTipoSeccion
        CabeceraDetalle
        CabeceraResumen
        CABECERA_NOTAS
        LINEAS_NOTAS
        PIE_NOTAS
        CABECERA_COBROS
        LINEAS_COBROS
        PIE_COBROS
        CABECERA_GASTOS
        LINEAS_GASTOS
        PIE_GASTOS
        CABECERA_INCIDENCIAS
        LINEAS_INCIDENCIAS
        PIE_INCIDENCIAS
        CABECERA_ANULADAS
        LINEAS_ANULADAS
        PIE_ANULADAS
        NOTAS_RESUMEN
        CAB_FPAGO_RESUMEN
        FPAGO_RESUMEN
        PIE_RESUMEN
    End Enum

End Class
