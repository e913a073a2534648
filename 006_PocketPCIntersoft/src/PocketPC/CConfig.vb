' Loads a print layout definition from an XML file next to the running assembly and turns its
' elements into formatted text fragments. The constructor loads the file. BuscarDocumento then
' selects a DOCUMENTO element by its TIPO, and BuscarSeccion picks a section inside that document,
' so the calls must come in that order. The ProcesarElementoDato overloads size and justify a
' value according to the element's attributes, and ProcesarElementoBasico wraps the result with
' control characters, spaces and a literal. Most methods show errors in a message box and return
' empty or default values instead of throwing.
Option Strict Off

Imports PocketPC.Intersoft
Imports System.Text
Imports System.IO

Namespace Global.PocketPC
Public Class cConfig

    ''' <summary>
    ''' BuscarSeccion maps each value to the upper-case element name it looks for, for example
    ''' Linea_SinPrecio to LINEA_SINPRECIO.
    ''' </summary>
    Public Enum eTipoSeccion
        Cabecera_Empresa = 0
        Cabecera_Cliente = 1
        Linea_VENTA = 2
        Linea_SinPrecio = 3
        Linea_REGALO = 4
        Pie1 = 5
        Pie2 = 6
        Pie3 = 7
    End Enum

    Protected m_objXMLDoc As System.Xml.XmlDocument
    Protected m_objXMLDocumento As System.Xml.XmlElement
    Protected m_objXMLSeccion As System.Xml.XmlElement

    Public ReadOnly Property objXMLDocumento() As System.Xml.XmlElement
        Get
            Return m_objXMLDocumento
        End Get
    End Property
    Public ReadOnly Property objXMLSeccion() As System.Xml.XmlElement
        Get
            Return m_objXMLSeccion
        End Get
    End Property

    Public ReadOnly Property Encoding() As String
        Get
            ' Returns an empty string when no document is selected. Unlike the line-count
            ' properties, this one has no Try, so a missing Encoding attribute raises to the
            ' caller.
            If m_objXMLDocumento Is Nothing Then Return ""
            Return m_objXMLDocumento.Attributes("Encoding").Value
        End Get
    End Property
    Public ReadOnly Property LineasPagina() As Integer
        Get
            ' The attribute text is converted to Integer implicitly under Option Strict Off. A
            ' missing attribute or non-numeric text falls into the Catch and gives 0.
            Try
                If m_objXMLDocumento Is Nothing Then Return 0
                Return m_objXMLDocumento.Attributes("LineasPagina").Value
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property
    Public ReadOnly Property LineasHastaPie() As Integer
        Get
            Try
                If m_objXMLDocumento Is Nothing Then Return 0
                Return m_objXMLDocumento.Attributes("LineasHastaPie").Value
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property
    Public ReadOnly Property LineasSaltoPagina() As Integer
        Get
            Try
                If m_objXMLDocumento Is Nothing Then Return 0
                Return m_objXMLDocumento.Attributes("LineasSaltoPagina").Value
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property

    Public ReadOnly Property AgruparPorTipoLinea() As String
        Get
            Try
                ' "N" is the default both with no document selected and with the attribute absent.
                If m_objXMLDocumento Is Nothing Then Return "N"
                Return m_objXMLDocumento.Attributes("AgruparPorTipoLinea").Value
            Catch ex As Exception
                Return "N"
            End Try
        End Get
    End Property

    Public Sub New(ByVal Empresa As String)
        Dim objFichero As FileInfo
        Dim strPath As String
        Dim ex As Exception
        Try
            Me.m_objXMLDocumento = Nothing
            Me.m_objXMLDoc = Nothing

            Me.m_objXMLDoc = New System.Xml.XmlDocument()
            objFichero = New FileInfo(System.Reflection.Assembly.GetExecutingAssembly().Location)
            ' Drops the last four characters of the assembly file name (the extension and its dot)
            ' and appends Empresa and ".PID". For example, App.exe with Empresa 01 gives
            ' App01.PID.
            strPath = objFichero.DirectoryName & "\" & (objFichero.Name.Substring(0, objFichero.Name.Length - 4)) & Empresa & ".PID"
            If System.IO.File.Exists(strPath) = False Then
                ' The fallback keeps the dot and swaps the three-letter extension, so App.exe
                ' gives App.PID.
                strPath = objFichero.DirectoryName & "\" & (objFichero.Name.Substring(0, objFichero.Name.Length - 3)) & "PID"
            End If
            Me.m_objXMLDoc.Load(strPath)
        Catch ex
            ' After a load failure, m_objXMLDoc is an empty document, so a later BuscarDocumento
            ' call fails and shows its own message box.
            MsgBox("Motor::New: " & ex.ToString)
        End Try
    End Sub
    Public Sub BuscarDocumento(ByVal Etiqueta As String)
        Dim objXMLElemento As System.Xml.XmlNode
        Dim ex As Exception
        Try
            ' Cleared first so that a failed search leaves no document, and the properties then
            ' return their defaults.
            Me.m_objXMLDocumento = Nothing

            For Each objXMLElemento In Me.m_objXMLDoc.DocumentElement
                If objXMLElemento.NodeType = Xml.XmlNodeType.Element Then

                    If objXMLElemento.Name = "DOCUMENTO" Then
                        ' TIPO is compared without regard to case, and the first matching
                        ' DOCUMENTO wins. A DOCUMENTO with no TIPO attribute raises into the
                        ' Catch.
                        If objXMLElemento.Attributes("TIPO").Value.ToUpper = Etiqueta.ToUpper Then
                            Me.m_objXMLDocumento = objXMLElemento
                            Exit For
                        End If
                    End If
                End If
            Next
        Catch ex
            MsgBox("Motor::BuscarDocumento: " & ex.ToString)
        End Try
    End Sub

    Public Sub BuscarSeccion(ByVal Tipo As eTipoSeccion)
        Dim strSeccion As String
        Dim objXMLElemento As System.Xml.XmlNode
        Select Case Tipo
            Case eTipoSeccion.Cabecera_Empresa
                strSeccion = "CABECERA_EMPRESA"
            Case eTipoSeccion.Cabecera_Cliente
                strSeccion = "CABECERA_CLIENTE"
            Case eTipoSeccion.Linea_VENTA
                strSeccion = "LINEA_VENTA"
            Case eTipoSeccion.Linea_SinPrecio
                strSeccion = "LINEA_SINPRECIO"
            Case eTipoSeccion.Linea_REGALO
                strSeccion = "LINEA_REGALO"
            Case eTipoSeccion.Pie1
                strSeccion = "PIE1"
            Case eTipoSeccion.Pie2
                strSeccion = "PIE2"
            Case eTipoSeccion.Pie3
                strSeccion = "PIE3"
        End Select
        ' Requires a document selected by BuscarDocumento. With none, the loop below runs over
        ' Nothing and raises, because this method has no Try.
        Me.m_objXMLSeccion = Nothing
        ' The first child element with the mapped name wins. If none matches, the section stays
        ' Nothing.
        For Each objXMLElemento In Me.m_objXMLDocumento
            If objXMLElemento.NodeType = Xml.XmlNodeType.Element Then
                If objXMLElemento.Name = strSeccion Then
                    Me.m_objXMLSeccion = objXMLElemento
                    Exit For
                End If
            End If
        Next
    End Sub

    Public Function ProcesarElementoDato(ByVal xmlElemento As System.Xml.XmlElement, ByVal Value As String) As String
        Dim strFormat As String
        Dim sb As New StringBuilder(500)
        Dim ex As Exception
        Dim intTamano As Integer
        Try
            ' TAMAÑO 0 suppresses the whole element, literal and control characters included. A
            ' negative value skips padding and truncation. A positive value forces exactly that
            ' width.
            intTamano = CType(xmlElemento.Attributes("TAMAÑO").Value, Integer)

            If intTamano = 0 Then Return ""
            strFormat = xmlElemento.Attributes("FORMATO").Value
            ' Uses the Visual Basic Format function on the string with the FORMATO pattern.
            Value = Format(Value, strFormat)
            If intTamano > 0 Then
                ' "I" pads on the right and keeps the leftmost characters; any other value pads on
                ' the left and keeps the rightmost. With width 5, "ABCDEFG" gives "ABCDE" or
                ' "CDEFG", and "AB" gives "AB   " or "   AB".
                If xmlElemento.Attributes("JUSTIFICAR").Value = "I" Then
                    Value = Left(Value.PadRight(intTamano), intTamano)
                Else
                    Value = Right(Value.PadLeft(intTamano), intTamano)
                End If
            End If
            Return Me.ProcesarElementoBasico(xmlElemento, Value)
        Catch ex
            MsgBox("ProcesarElementoDato:String:" & ex.ToString)
            Return ""
        End Try
    End Function
    Public Function ProcesarElementoDato(ByVal xmlElemento As System.Xml.XmlElement, ByVal Value As Date) As String
        Dim strFormat As String
        Dim sb As New StringBuilder(500)
        Dim ex As Exception
        Dim intTamano As Integer
        Try
            intTamano = CType(xmlElemento.Attributes("TAMAÑO").Value, Integer)

            If intTamano = 0 Then Return ""
            ' strFormat holds the formatted date text, not the pattern; FORMATO is passed to
            ' Date.ToString as a .NET format string.
            strFormat = Value.ToString(xmlElemento.Attributes("FORMATO").Value)
            If intTamano > 0 Then
                If xmlElemento.Attributes("JUSTIFICAR").Value = "I" Then
                    strFormat = Left(strFormat.PadRight(intTamano), intTamano)
                Else
                    strFormat = Right(strFormat.PadLeft(intTamano), intTamano)
                End If
            End If
            Return Me.ProcesarElementoBasico(xmlElemento, strFormat)
        Catch ex
            MsgBox("ProcesarElementoDato:Date:" & ex.ToString)
            Return ""
        End Try
    End Function
    Public Function ProcesarElementoDato(ByVal xmlElemento As System.Xml.XmlElement, ByVal Value As Decimal) As String
        Dim strFormat As String
        Dim sb As New StringBuilder(500)
        Dim ex As Exception
        Dim intTamano As Integer
        Try
            intTamano = CType(xmlElemento.Attributes("TAMAÑO").Value, Integer)

            If intTamano = 0 Then Return ""
            ' Same sizing rules as the string overload, with FORMATO passed to Decimal.ToString.
            strFormat = Value.ToString(xmlElemento.Attributes("FORMATO").Value)
            If intTamano > 0 Then
                If xmlElemento.Attributes("JUSTIFICAR").Value = "I" Then
                    strFormat = Left(strFormat.PadRight(intTamano), intTamano)
                Else
                    strFormat = Right(strFormat.PadLeft(intTamano), intTamano)
                End If
            End If
            Return Me.ProcesarElementoBasico(xmlElemento, strFormat)
        Catch ex
            MsgBox("ProcesarElementoDato:Decimal:" & ex.ToString)
            Return ""
        End Try
    End Function
    Public Function ProcesarElementoDato(ByVal xmlElemento As System.Xml.XmlElement, ByVal Value As Integer) As String
        Dim strFormat As String
        Dim sb As New StringBuilder(500)
        Dim ex As Exception
        Dim intTamano As Integer
        Try
            intTamano = CType(xmlElemento.Attributes("TAMAÑO").Value, Integer)

            If intTamano = 0 Then Return ""
            ' Same sizing rules again, with FORMATO passed to Integer.ToString.
            strFormat = Value.ToString(xmlElemento.Attributes("FORMATO").Value)
            If intTamano > 0 Then
                If xmlElemento.Attributes("JUSTIFICAR").Value = "I" Then
                    strFormat = Left(strFormat.PadRight(intTamano), intTamano)
                Else
                    strFormat = Right(strFormat.PadLeft(intTamano), intTamano)
                End If
            End If
            Return Me.ProcesarElementoBasico(xmlElemento, strFormat)
        Catch ex
            MsgBox("ProcesarElementoDato:Integer:" & ex.ToString)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' For elements that print only their fixed parts: control characters, spaces and literal, with
    ''' no value.
    ''' </summary>
    Public Function ProcesarElementoItem(ByVal xmlElemento As System.Xml.XmlElement) As String
        Return Me.ProcesarElementoBasico(xmlElemento, "")
    End Function

    ''' <summary>
    ''' Output order is CHAR_INI, then ESPACIOS spaces, LITERAL, the value and CHAR_FIN. For
    ''' example, ESPACIOS 2, LITERAL "Total:" and value "   12" give "  Total:   12" between the
    ''' control characters. Each of these attributes must be present, or the Catch returns "".
    ''' </summary>
    Public Function ProcesarElementoBasico(ByVal xmlElemento As System.Xml.XmlElement, ByVal Value As String) As String
        Dim sb As New StringBuilder(500)
        Dim ex As Exception
        Try
            sb.Append(Me.ProcesarChar(xmlElemento.Attributes("CHAR_INI").Value))
            sb.Append(New String(" "c, CType(xmlElemento.Attributes("ESPACIOS").Value, Integer)))
            sb.Append(xmlElemento.Attributes("LITERAL").Value)
            sb.Append(Value)
            sb.Append(Me.ProcesarChar(xmlElemento.Attributes("CHAR_FIN").Value))
            Return sb.ToString
        Catch ex
            MsgBox("ProcesarElementoBasico:" & ex.ToString)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Converts a comma-separated list of decimal character codes into the characters they stand
    ''' for, so "65,66" gives "AB". An empty string gives "", and any non-numeric entry makes the
    ''' whole result "".
    ''' </summary>
    Public Function ProcesarChar(ByVal Valor As String) As String
        Dim strtmp As String
        Dim elemento As String
        Dim strValues() As String
        Dim ex As Exception
        Try
            If Valor.Length = 0 Then Return ""
            ' The carriage return and line feed pair is returned directly as vbCrLf, without
            ' splitting.
            If Valor = "13,10" Then Return vbCrLf

            strValues = Valor.Split(",")
            For Each elemento In strValues
                ' strtmp starts as Nothing, which Visual Basic string concatenation treats as
                ' empty.
                strtmp += Chr(Convert.ToInt32(elemento))
            Next
            Return strtmp
        Catch ex
            Return ""
        End Try
    End Function
End Class
End Namespace
