' Loads the PID XML configuration next to the executing assembly, preferring a copy for the given
' company, and formats report fields from it. BuscarDocumento picks a DOCUMENTO template and
' BuscarSeccion then picks one of its sections; both keep their result in fields read through
' objXMLDocumento and objXMLSeccion, so the order of calls decides what later reads see. The
' ProcesarElemento functions turn one field element and a value into text: formatting and
' fixed-width justification first, then start chars, indent, literal and end chars wrapped around
' it. Most failures show a message box and return an empty result instead of raising.
Imports System.Xml
Public Class cConfig

    Public Enum eTipoSeccion
        CabeceraInforme
        CabeceraPagina
        Linea
        PiePagina
        PieInforme
    End Enum


    ''' <summary>
    ''' Whole loaded configuration; it stays an empty document when loading fails.
    ''' </summary>
    Protected m_objXMLDoc As XmlDocument

    ''' <summary>
    ''' Template chosen by BuscarDocumento; Nothing until a match is found.
    ''' </summary>
    Protected m_objXMLDocumento As XmlElement
    Public ReadOnly Property objXMLDocumento() As XmlElement
        Get
            Return m_objXMLDocumento
        End Get
    End Property

    ''' <summary>
    ''' Section chosen by the latest BuscarSeccion call, shared by every caller of this instance.
    ''' </summary>
    Protected m_objXMLSeccion As XmlElement
    Public ReadOnly Property objXMLSeccion() As XmlElement
        Get
            Return m_objXMLSeccion
        End Get
    End Property

    Public ReadOnly Property Encoding() As String
        Get
            If m_objXMLDocumento Is Nothing Then
                Return ""
            End If
            ' A template without an Encoding attribute makes this getter throw, since the
            ' attribute lookup returns Nothing for a missing name.
            Return m_objXMLDocumento.Attributes("Encoding").Value
        End Get
    End Property


    Public ReadOnly Property LineasPagina() As Integer
        Get
            Try
                If m_objXMLDocumento Is Nothing Then
                    Return 0
                End If
                ' A missing attribute or non-numeric text lands in the Catch and gives 0, the same
                ' as when no template is selected.
                Return CInt(m_objXMLDocumento.Attributes("LineasPagina").Value)
            Catch ex As Exception
                Return 0
            End Try

        End Get
    End Property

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

    Public Sub New(ByVal Empresa As String)
        Dim sPathFile As String = ""
        Dim objFile As IO.FileInfo
        Dim l_PathPIDEmp As String
        Dim l_PathPID As String
        Try
            m_objXMLDocumento = Nothing
            m_objXMLDoc = Nothing
            m_objXMLDoc = New XmlDocument

            objFile = New IO.FileInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)
            'Cargamos el fichero PID de la empresa
            Dim nombrefichero As String = objFile.Name.Substring(0, objFile.Name.Length - 4)
            l_PathPIDEmp = objFile.DirectoryName & "\" & nombrefichero & Empresa & ".PID"
            l_PathPID = objFile.DirectoryName & "\" & objFile.Name.Substring(0, objFile.Name.Length - 3) & "PID"

            ' The company file is used when it exists; otherwise the shared file is loaded.
            If System.IO.File.Exists(l_PathPIDEmp) = False Then
                sPathFile = l_PathPID
            Else
                sPathFile = l_PathPIDEmp
            End If

            Call m_objXMLDoc.Load(sPathFile)
        Catch ex As Exception
            ' On any load failure only a message is shown and m_objXMLDoc stays empty, so the next
            ' BuscarDocumento fails inside its own Catch and leaves no template.
            MsgBox("Motor::New: (" & sPathFile & ")" & vbCrLf & ex.ToString)
        End Try
    End Sub

    'Busca en la coleccion de documentos los que tengan la Etiqueta, sin tener en cuenta
    'las mayusculas y minusculas.
    Public Sub BuscarDocumento(ByVal Etiqueta As String)
        Try
            m_objXMLDocumento = Nothing
            ' Only direct children of the root are checked, and the first DOCUMENTO whose TIPO
            ' matches ignoring case is kept.
            For Each objxmlNodo As XmlNode In m_objXMLDoc.DocumentElement
                If objxmlNodo.NodeType = XmlNodeType.Element Then
                    If objxmlNodo.Name = "DOCUMENTO" Then
                        ' A DOCUMENTO without TIPO throws here; the Catch ends the search, so
                        ' later templates are not reached and the result stays Nothing.
                        If objxmlNodo.Attributes("TIPO").Value.ToUpper = Etiqueta.ToUpper Then
                            m_objXMLDocumento = objxmlNodo
                            Exit For
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            MsgBox("Motor::BuscarDocumento: " & ex.ToString)
        End Try
    End Sub

    Public Sub BuscarSeccion(ByVal Tipo As eTipoSeccion)
        Dim Etiqueta As String
        Select Case Tipo
            Case eTipoSeccion.CabeceraInforme
                Etiqueta = "CABECERA_INFORME"
            Case eTipoSeccion.CabeceraPagina
                Etiqueta = "CABECERA_PAGINA"
            Case eTipoSeccion.Linea
                Etiqueta = "LINEA"
            Case eTipoSeccion.PieInforme
                Etiqueta = "PIE_INFORME"
            Case eTipoSeccion.PiePagina
                Etiqueta = "PIE_PAGINA"
        End Select
        ' Reset first so that a missing section reads as Nothing rather than as the previous
        ' section.
        m_objXMLSeccion = Nothing
        ' Needs a template from BuscarDocumento; with none, this loop throws to the caller because
        ' nothing here catches it.
        For Each objxmlNodo As XmlNode In m_objXMLDocumento
            If objxmlNodo.NodeType = XmlNodeType.Element Then
                If objxmlNodo.Name = Etiqueta Then
                    m_objXMLSeccion = objxmlNodo
                    Exit For
                End If
            End If
        Next
    End Sub

    Public Function ProcesarElementoDato(ByVal xmlElemento As XmlElement, ByVal Value As String) As String
        Dim strElemento As New System.Text.StringBuilder(500)
        Dim iTamaño As Integer
        Dim strFormat As String
        Dim strValor As String
        Try
            ' An empty value drops the whole element, literal and surrounding chars included; only
            ' this String overload has that check.
            If Value.Length = 0 Then
                Return ""
            End If

            ' TAMAÑO 0 suppresses the element, while a negative size keeps the formatted text at
            ' its own length with no padding or cutting.
            iTamaño = CInt(xmlElemento.Attributes("TAMAÑO").Value)
            If iTamaño = 0 Then
                Return ""
            End If

            strFormat = xmlElemento.Attributes("FORMATO").Value
            strValor = Format(Value, strFormat)
            If iTamaño > 0 Then
                If xmlElemento.Attributes("JUSTIFICAR").Value = "I" Then
                    strValor = Left(strValor.PadRight(iTamaño), iTamaño)
                Else
                    strValor = Right(strValor.PadLeft(iTamaño), iTamaño)
                End If
            End If

            Return Me.ProcesarElementoBasico(xmlElemento, strValor)
        Catch ex As Exception
            MsgBox("ProcesarElementoDato:String:" & ex.ToString)
            Return ""
        End Try
    End Function


    Public Function ProcesarElementoDato(ByVal xmlElemento As XmlElement, ByVal Value As Date) As String
        Dim strElemento As New System.Text.StringBuilder(500)
        Dim iTamaño As Integer
        Dim strFormat As String
        Dim strValor As String

        Try
            iTamaño = CInt(xmlElemento.Attributes("TAMAÑO").Value)
            If iTamaño = 0 Then
                Return ""
            End If

            strFormat = xmlElemento.Attributes("FORMATO").Value
            ' Date.ToString with the template's FORMATO, so it takes .NET date format strings;
            ' size and justification then work as in the String overload.
            strValor = Value.ToString(strFormat)
            If iTamaño > 0 Then
                If xmlElemento.Attributes("JUSTIFICAR").Value = "I" Then
                    strValor = Left(strValor.PadRight(iTamaño), iTamaño)
                Else
                    strValor = Right(strValor.PadLeft(iTamaño), iTamaño)
                End If
            End If

            Return Me.ProcesarElementoBasico(xmlElemento, strValor)
        Catch ex As Exception
            MsgBox("ProcesarElementoDato:Date:" & ex.ToString)
            Return ""
        End Try
    End Function

    Public Function ProcesarElementoDato(ByVal xmlElemento As XmlElement, ByVal Value As Decimal) As String
        Dim strElemento As New System.Text.StringBuilder(500)
        Dim iTamaño As Integer
        Dim strFormat As String
        Dim strValor As String

        Try
            iTamaño = CInt(xmlElemento.Attributes("TAMAÑO").Value)
            If iTamaño = 0 Then
                Return ""
            End If

            strFormat = xmlElemento.Attributes("FORMATO").Value
            strValor = Value.ToString(strFormat)
            If iTamaño > 0 Then
                If xmlElemento.Attributes("JUSTIFICAR").Value = "I" Then
                    strValor = Left(strValor.PadRight(iTamaño), iTamaño)
                Else
                    strValor = Right(strValor.PadLeft(iTamaño), iTamaño)
                End If
            End If

            Return Me.ProcesarElementoBasico(xmlElemento, strValor)
        Catch ex As Exception
            MsgBox("ProcesarElementoDato:Decimal:" & ex.ToString)
            Return ""
        End Try

    End Function

    Public Function ProcesarElementoDato(ByVal xmlElemento As XmlElement, ByVal Value As Integer) As String
        Dim strElemento As New System.Text.StringBuilder(500)
        Dim iTamaño As Integer
        Dim strFormat As String
        Dim strValor As String

        Try
            iTamaño = CInt(xmlElemento.Attributes("TAMAÑO").Value)
            If iTamaño = 0 Then
                Return ""
            End If

            strFormat = xmlElemento.Attributes("FORMATO").Value
            ' Used for page numbers; unlike an empty string in the String overload, a zero value
            ' is still printed.
            strValor = Value.ToString(strFormat)
            If iTamaño > 0 Then
                If xmlElemento.Attributes("JUSTIFICAR").Value = "I" Then
                    strValor = Left(strValor.PadRight(iTamaño), iTamaño)
                Else
                    strValor = Right(strValor.PadLeft(iTamaño), iTamaño)
                End If
            End If

            Return Me.ProcesarElementoBasico(xmlElemento, strValor)
        Catch ex As Exception
            MsgBox("ProcesarElementoDato:Integer:" & ex.ToString)
            Return ""
        End Try

    End Function

    Public Function ProcesarElementoItem(ByVal xmlElemento As XmlElement) As String
        Dim strElemento As String
        ' An ITEM carries no data, so its output is only start chars, indent and literal.
        strElemento = Me.ProcesarElementoBasico(xmlElemento, "")
        Return strElemento
    End Function

    Public Function ProcesarElementoBasico(ByVal xmlElemento As XmlElement, ByVal Value As String) As String
        Dim strElemento As New System.Text.StringBuilder(500)
        Dim iEspacios As Integer
        Dim strCharINI As String
        Dim strLiteral As String
        Dim strCharFIN As String

        Try
            ' All four attributes must be present: a missing one throws, is shown, and the element
            ' yields an empty string.
            strCharINI = ProcesarChar(xmlElemento.Attributes("CHAR_INI").Value)
            iEspacios = CInt(xmlElemento.Attributes("ESPACIOS").Value)
            strLiteral = xmlElemento.Attributes("LITERAL").Value
            strCharFIN = ProcesarChar(xmlElemento.Attributes("CHAR_FIN").Value)

            ' Example: CHAR_INI empty, ESPACIOS 2, LITERAL 'Total: ', value '   12.50' and
            ' CHAR_FIN 13,10 give '  Total:    12.50' followed by a line break.
            strElemento.Append(strCharINI)
            strElemento.Append(New String(" "c, iEspacios))
            strElemento.Append(strLiteral)
            strElemento.Append(Value)
            strElemento.Append(strCharFIN)

            Return strElemento.ToString
        Catch ex As Exception
            MsgBox("ProcesarElementoBasico:" & ex.ToString)
            Return ""
        End Try


    End Function

    Public Function ProcesarChar(ByVal Valor As String) As String
        Dim Str As String
        Try

            If Valor.Length = 0 Then
                Return ""
            End If
            ' The line-break pair is returned directly; any other list is built code by code
            ' below.
            If Valor = "13,10" Then
                Return vbCrLf
            End If
            ' Each comma-separated decimal code becomes one character, so 65,66 gives AB; a
            ' non-numeric item lands in the Catch and the whole result is empty.
            Dim aryVariables() As String = Valor.Split(CChar(","))
            For Each Item As String In aryVariables
                Str = Str & Microsoft.VisualBasic.Chr(Convert.ToInt32(Item))
            Next
            Return Str

        Catch ex As Exception
            Return ""
        End Try
    End Function


End Class
