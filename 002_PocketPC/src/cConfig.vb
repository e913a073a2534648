' Loads a company's XML print template and turns its elements into fixed-width text fragments. The
' constructor reads a .PID file kept beside the running assembly. BuscarDocumento then selects one
' DOCUMENTO by its TIPO, and BuscarSeccion selects one section inside that DOCUMENTO, storing each
' result in a field that callers read through objXMLDocumento and objXMLSeccion. Calls must follow
' that order, and each BuscarSeccion replaces the previous section. The ProcesarElementoDato
' overloads size a formatted value by the element's attributes, and ProcesarElementoBasico wraps
' it in control characters, spaces and a literal.
Option Strict On
Option Explicit On

Imports System
Imports System.IO
Imports System.Xml
Imports System.Text
Imports System.Reflection

Public Class cConfig

    ''' <summary>
    ''' BuscarSeccion maps each value to the upper-case element name of one section, for example
    ''' PiePagina to PIE_PAGINA.
    ''' </summary>
    Public Enum eTipoSeccion
        CabeceraInforme
        CabeceraPagina
        Linea
        PiePagina
        PieInforme
    End Enum

    Protected m_objXMLDoc As XmlDocument
    Protected m_objXMLDocumento As XmlElement
    Protected m_objXMLSeccion As XmlElement


    Public ReadOnly Property objXMLDocumento() As XmlElement
        Get
            Return m_objXMLDocumento
        End Get
    End Property

    Public ReadOnly Property objXMLSeccion() As XmlElement
        Get
            Return m_objXMLSeccion
        End Get
    End Property

    ''' <summary>
    ''' Empty when no DOCUMENTO is selected; otherwise the selected DOCUMENTO's Encoding attribute.
    ''' </summary>
    Public ReadOnly Property Encoding() As String
        Get
            If m_objXMLDocumento Is Nothing Then
                Return ""
            End If

            Return m_objXMLDocumento.Attributes("Encoding").Value

        End Get
    End Property

    ''' <summary>
    ''' Reads LineasPagina from the selected DOCUMENTO. It returns 0 when nothing is selected, the
    ''' attribute is missing or CInt cannot convert it.
    ''' </summary>
    Public ReadOnly Property LineasPagina() As Integer
        Get
            Try

                If m_objXMLDocumento Is Nothing Then
                    Return 0
                End If

                Return CInt(m_objXMLDocumento.Attributes("LineasPagina").Value)

            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Same fallback to 0 as LineasPagina, for the LineasHastaPie attribute.
    ''' </summary>
    Public ReadOnly Property LineasHastaPie() As Integer
        Get
            Try

                If m_objXMLDocumento Is Nothing Then
                    Return 0
                End If

                Return CInt(m_objXMLDocumento.Attributes("LineasHastaPie").Value)

            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Same fallback to 0 as LineasPagina, for the LineasSaltoPagina attribute.
    ''' </summary>
    Public ReadOnly Property LineasSaltoPagina() As Integer
        Get
            Try

                If m_objXMLDocumento Is Nothing Then
                    Return 0
                End If

                Return CInt(m_objXMLDocumento.Attributes("LineasSaltoPagina").Value)

            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Tries a company-specific template first and a shared one second. Any failure is only
    ''' reported in a message box, so the object is still constructed.
    ''' </summary>
    Public Sub New(ByVal Empresa As String)

        Dim FileInf As System.IO.FileInfo
        Dim strFileName As String

        Try

            m_objXMLDocumento = Nothing
            m_objXMLDoc = Nothing

            m_objXMLDoc = New XmlDocument
            FileInf = New System.IO.FileInfo(Reflection.Assembly.GetExecutingAssembly.Location)

            ' For an assembly App.exe and Empresa 01 this tries App01.PID, then App.PID. The first
            ' form drops the last four characters of the file name and the second drops three, so
            ' both rely on a three-letter extension.
            strFileName = FileInf.DirectoryName & "\" & FileInf.Name.Substring(0, FileInf.Name.Length - 4) & Empresa & ".PID"
            If Not IO.File.Exists(strFileName) Then
                strFileName = FileInf.DirectoryName & "\" & FileInf.Name.Substring(0, FileInf.Name.Length - 3) & "PID"
            End If

            ' If loading fails, the document stays empty with no root. A later BuscarDocumento
            ' then shows its own message and leaves objXMLDocumento as Nothing.
            m_objXMLDoc.Load(strFileName)

        Catch ex As Exception
            MsgBox("Motor::New: (" & strFileName & ")" & vbCrLf & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Clears the previous selection first, so a failed search leaves Nothing. It keeps the first
    ''' DOCUMENTO child of the root whose TIPO equals Etiqueta, ignoring case. A DOCUMENTO without
    ''' TIPO throws, which ends the search with a message box.
    ''' </summary>
    Public Sub BuscarDocumento(ByVal Etiqueta As String)

        Dim xmlNode As XmlNode

        Try

            m_objXMLDocumento = Nothing
            ' Se lee la sección DOCUMENTO
            For Each xmlNode In m_objXMLDoc.DocumentElement
                If xmlNode.NodeType = XmlNodeType.Element Then

                    If xmlNode.Name = "DOCUMENTO" Then
                        If xmlNode.Attributes("TIPO").Value.ToUpper = Etiqueta.ToUpper Then
                            m_objXMLDocumento = CType(xmlNode, Xml.XmlElement)
                            Exit For
                        End If
                    End If

                End If
            Next

        Catch ex As Exception
            MsgBox("Motor::BuscarDocumento: " & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Needs a DOCUMENTO already selected by BuscarDocumento. It looks only at that element's
    ''' direct children and keeps the first one with the mapped name, or Nothing if none matches.
    ''' </summary>
    Public Sub BuscarSeccion(ByVal Tipo As eTipoSeccion)

        Dim xmlNode As XmlNode
        Dim strTipo As String

        Select Case Tipo
            Case eTipoSeccion.CabeceraInforme
                strTipo = "CABECERA_INFORME"
            Case eTipoSeccion.CabeceraPagina
                strTipo = "CABECERA_PAGINA"
            Case eTipoSeccion.Linea
                strTipo = "LINEA"
            Case eTipoSeccion.PieInforme
                strTipo = "PIE_INFORME"
            Case eTipoSeccion.PiePagina
                strTipo = "PIE_PAGINA"
        End Select

        ' Se lee la sección indicada
        m_objXMLSeccion = Nothing
        For Each xmlNode In m_objXMLDocumento
            If xmlNode.NodeType = XmlNodeType.Element Then
                If xmlNode.Name = strTipo Then
                    m_objXMLSeccion = CType(xmlNode, Xml.XmlElement)
                    Exit For
                End If
            End If
        Next

    End Sub


    ''' <summary>
    ''' An empty value or a TAMAÑO of 0 returns "", so the element's literal and control characters
    ''' are not emitted either. A positive TAMAÑO fixes the width: JUSTIFICAR "I" pads right and
    ''' keeps the leftmost characters, while anything else pads left and keeps the rightmost. With
    ''' TAMAÑO 5, "AB" becomes "AB   " or "   AB", and "ABCDEFG" becomes "ABCDE" or "CDEFG". A
    ''' negative TAMAÑO leaves the formatted width unchanged.
    ''' </summary>
    Public Function ProcesarElementoDato(ByVal xmlElemento As Xml.XmlElement, ByVal Value As String) As String

        Dim strFormat As String
        Dim Buffer As New System.Text.StringBuilder(500)

        Try

            If Value.Length = 0 Then
                Return ""
            End If

            Dim TAMAÑO As Integer = CInt(xmlElemento.Attributes("TAMAÑO").Value)
            If TAMAÑO = 0 Then
                Return ""
            End If


            ' Se calcula el formateo y justificación.
            strFormat = xmlElemento.Attributes("FORMATO").Value

            ' Se calculan el número de carácteres.
            Dim strValue As String = Format$(Value, strFormat)
            ' El numero de caracteres viene determinado por el tamaño
            ' reservado (su valor absoluto) para la cadena
            If TAMAÑO > 0 Then
                If xmlElemento.Attributes("JUSTIFICAR").Value = "I" Then
                    strValue = Left$(strValue.PadRight(TAMAÑO), TAMAÑO)
                Else
                    strValue = Right$(strValue.PadLeft(TAMAÑO), TAMAÑO)
                End If
            End If

            Return ProcesarElementoBasico(xmlElemento, strValue)

        Catch ex As Exception
            MsgBox("ProcesarElementoDato:String:" & ex.ToString)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Same sizing rules as the String overload but with no empty-value check; FORMATO is applied
    ''' as a DateTime format string.
    ''' </summary>
    Public Function ProcesarElementoDato(ByVal xmlElemento As Xml.XmlElement, ByVal Value As DateTime) As String

        Dim strFormat As String
        Dim Buffer As New System.Text.StringBuilder(500)

        Try

            Dim TAMAÑO As Integer = CInt(xmlElemento.Attributes("TAMAÑO").Value)
            If TAMAÑO = 0 Then
                Return ""
            End If

            ' Se calcula el formateo y justificación.
            strFormat = xmlElemento.Attributes("FORMATO").Value
            Dim strValue As String = Value.ToString(strFormat)

            If TAMAÑO > 0 Then
                If xmlElemento.Attributes("JUSTIFICAR").Value = "I" Then
                    strValue = Left$(strValue.PadRight(TAMAÑO), TAMAÑO)
                Else
                    strValue = Right$(strValue.PadLeft(TAMAÑO), TAMAÑO)
                End If
            End If

            Return ProcesarElementoBasico(xmlElemento, strValue)

        Catch ex As Exception
            MsgBox("ProcesarElementoDato:Date:" & ex.ToString)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Same sizing rules, with FORMATO as a Decimal format string. Fitting to TAMAÑO can drop
    ''' digits: right-justified at width 3, "1234" becomes "234".
    ''' </summary>
    Public Function ProcesarElementoDato(ByVal xmlElemento As Xml.XmlElement, ByVal Value As Decimal) As String

        Dim strFormat As String
        Dim Buffer As New System.Text.StringBuilder(500)

        Try

            Dim TAMAÑO As Integer = CInt(xmlElemento.Attributes("TAMAÑO").Value)
            If TAMAÑO = 0 Then
                Return ""
            End If

            ' Se calcula el formateo y justificación.
            strFormat = xmlElemento.Attributes("FORMATO").Value
            Dim strValue As String = Value.ToString(strFormat)
            If TAMAÑO > 0 Then
                If xmlElemento.Attributes("JUSTIFICAR").Value = "I" Then
                    strValue = Left$(strValue.PadRight(TAMAÑO), TAMAÑO)
                Else
                    strValue = Right$(strValue.PadLeft(TAMAÑO), TAMAÑO)
                End If
            End If

            Return ProcesarElementoBasico(xmlElemento, strValue)

        Catch ex As Exception
            MsgBox("ProcesarElementoDato:Decimal:" & ex.ToString)
            Return ""
        End Try

    End Function


    ''' <summary>
    ''' Same sizing rules, with FORMATO as an Integer format string; this overload formats page
    ''' numbers in the report headers.
    ''' </summary>
    Public Function ProcesarElementoDato(ByVal xmlElemento As Xml.XmlElement, ByVal Value As Integer) As String

        Dim strFormat As String
        Dim Buffer As New System.Text.StringBuilder(500)

        Try

            Dim TAMAÑO As Integer = CInt(xmlElemento.Attributes("TAMAÑO").Value)
            If TAMAÑO = 0 Then
                Return ""
            End If

            ' Se calcula el formateo y justificación.
            strFormat = xmlElemento.Attributes("FORMATO").Value
            Dim strValue As String = Value.ToString(strFormat)
            If TAMAÑO > 0 Then
                If xmlElemento.Attributes("JUSTIFICAR").Value = "I" Then
                    strValue = Left$(strValue.PadRight(TAMAÑO), TAMAÑO)
                Else
                    strValue = Right$(strValue.PadLeft(TAMAÑO), TAMAÑO)
                End If
            End If

            Return ProcesarElementoBasico(xmlElemento, strValue)

        Catch ex As Exception
            MsgBox("ProcesarElementoDato:Integer:" & ex.ToString)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Used for fixed template text: the element's control characters, spaces and literal with no
    ''' value.
    ''' </summary>
    Public Function ProcesarElementoItem(ByVal xmlElemento As Xml.XmlElement) As String
        Return ProcesarElementoBasico(xmlElemento, "")
    End Function

    ''' <summary>
    ''' Concatenates, in order, the CHAR_INI characters, ESPACIOS spaces, LITERAL, the value and the
    ''' CHAR_FIN characters. Each of these attributes must be present, otherwise the resulting
    ''' exception shows a message box and returns "".
    ''' </summary>
    Public Function ProcesarElementoBasico(ByVal xmlElemento As Xml.XmlElement, _
                                           ByVal Value As String) As String

        Dim Buffer As New System.Text.StringBuilder(500)

        Try

            Buffer.Append(ProcesarChar(xmlElemento.Attributes("CHAR_INI").Value))
            Buffer.Append(New String(" "c, CInt(xmlElemento.Attributes("ESPACIOS").Value)))
            Buffer.Append(xmlElemento.Attributes("LITERAL").Value)
            Buffer.Append(Value)
            Buffer.Append(ProcesarChar(xmlElemento.Attributes("CHAR_FIN").Value))

            Return Buffer.ToString
        Catch ex As Exception
            MsgBox("ProcesarElementoBasico:" & ex.ToString)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Empty text gives no characters, and "13,10" is returned directly as vbCrLf. Otherwise each
    ''' comma-separated decimal code becomes one character through Chr, in order, so three codes
    ''' yield three characters. A code that fails to convert makes the whole result empty.
    ''' </summary>
    Public Function ProcesarChar(ByVal Valor As String) As String

        Dim strResult As String
        Dim i As String
        Dim strValor() As String

        Try

            If Valor.Length = 0 Then
                Return ""
            End If

            If Valor = "13,10" Then
                Return vbCrLf
            End If


            strValor = Valor.Split(","c)
            For Each i In strValor
                strResult = strResult & Chr(Convert.ToInt32(i))
            Next

            Return strResult

        Catch ex As Exception
            Return ""
        End Try

    End Function

End Class
