' Describes one fixed-width text column (index, position, width, data type, required flag, default
' text and alignment) and converts values to and from that column's text. FormatToString turns a
' typed value into text padded to the column width. StringToFormat parses column text back into a
' typed value, returning a sentinel for empty input when the column is not required. Both go
' through the same Shared per-type helpers. Dates are written as year/month/day with a time part
' chosen by width, and decimals always use '.' as separator, so text written by one side can be
' read by the other whatever the culture's decimal separator.
Namespace Intersoft.Database
    Public Class CFileColumn : Implements ICloneable
        Public Enum eAlineacion
            Izquierda
            Derecha
        End Enum
        ''' <summary>
        ''' Column number; it only identifies the column in the exception messages thrown by this
        ''' class.
        ''' </summary>
        Protected m_Index As Integer
        Protected m_Posicion As Integer
        ''' <summary>
        ''' Width in characters: the length Alinear pads to, and for date columns also the selector
        ''' of the text format (10, 16 or 19).
        ''' </summary>
        Protected m_Ancho As Integer
        Private m_Tipo As System.Data.DbType
        Protected m_Default As String
        Protected m_Obligatorio As Boolean
        Protected m_Align As eAlineacion
        ReadOnly Property Index() As Integer
            Get
                Return m_Index
            End Get
        End Property
        ReadOnly Property Posicion() As Integer
            Get
                Return m_Posicion
            End Get
        End Property
        ReadOnly Property Ancho() As Integer
            Get
                Return m_Ancho
            End Get
        End Property
        ReadOnly Property Tipo() As System.Data.DbType
            Get
                Return m_Tipo
            End Get
        End Property
        ''' <summary>
        ''' Maps the DbType to a CLR type. Date and DateTime both give DateTime, and any DbType
        ''' other than the six listed throws.
        ''' </summary>
        ReadOnly Property Type() As Type
            Get
                Select Case m_Tipo
                    Case DbType.Date
                        Return Type.GetType("System.DateTime")
                    Case DbType.DateTime
                        Return Type.GetType("System.DateTime")
                    Case DbType.Decimal
                        Return Type.GetType("System.Decimal")
                    Case DbType.Double
                        Return Type.GetType("System.Double")
                    Case DbType.Int32
                        Return Type.GetType("System.Int32")
                    Case DbType.String
                        Return Type.GetType("System.String")
                    Case Else
                        Throw New Exception("Tipo no sosportado para la columna: '" & m_Index & "'")
                End Select
            End Get
        End Property
        ReadOnly Property ValorPorDefecto() As String
            Get
                Return m_Default
            End Get
        End Property
        ReadOnly Property Obligatorio() As Boolean
            Get
                Return m_Obligatorio
            End Get
        End Property
        ReadOnly Property Alineacion() As eAlineacion
            Get
                Return m_Align
            End Get
        End Property
        Public Sub New(ByVal Index As Integer, ByVal Posicion As Integer, ByVal Ancho As Integer, _
                        ByVal Tipo As System.Data.DbType, ByVal Obligatorio As Boolean, _
                        Optional ByVal Defecto As String = "", Optional ByVal Align As eAlineacion = eAlineacion.Izquierda)
            m_Index = Index
            m_Posicion = Posicion
            m_Tipo = Tipo
            m_Ancho = Ancho
            m_Obligatorio = Obligatorio
            m_Default = Defecto
            m_Align = Align
        End Sub
        ''' <summary>
        ''' Pads with spaces to m_Ancho: Izquierda keeps the text at the left and Derecha at the
        ''' right. For example, "ab" at width 5 becomes "ab   " or "   ab". Padding never truncates,
        ''' so text longer than the width comes back unchanged.
        ''' </summary>
        Protected Function Alinear(ByVal Texto As String) As String
            Dim strNewText As String
            Dim strZ As String = ""
            Dim strBL As String = ""
            'Completar con Zeros o espacios a derecha (antes del texto):
            Select Case m_Align
                Case eAlineacion.Izquierda
                    strNewText = Texto.PadRight(m_Ancho)
                Case eAlineacion.Derecha
                    strNewText = Texto.PadLeft(m_Ancho)
            End Select
            'Fin de la alineación a aplicar:
            Return strNewText
        End Function
        ''' <summary>
        ''' Builds the column text for a typed value and throws for an unsupported DbType or a
        ''' required column given Nothing.
        ''' </summary>
        Public Function FormatToString(ByVal Value As Object) As String
            Dim strText As String = ""
            If Value IsNot Nothing Then
                Select Case m_Tipo
                    Case DbType.Date
                        ' The width picks the format, so a date column whose width is not 10, 16
                        ' or 19 throws here.
                        strText = FechaToString(CDate(Value), Me.Ancho)
                    Case DbType.DateTime
                        strText = FechaToString(CDate(Value), Me.Ancho)
                    Case DbType.Decimal
                        strText = DecimalToString(CDec(Value))
                    Case DbType.Double
                        ' Double values are converted to Decimal first, so they are written by the
                        ' same '.'-separated routine as Decimal.
                        strText = DecimalToString(CDec(Value))
                    Case DbType.Int32
                        strText = Int32ToString(CInt(Value))
                    Case DbType.String
                        strText = CStr(Value.ToString)
                    Case Else
                        Throw New Exception("Tipo no soportado para la columna: '" & m_Index & "'")
                End Select
            Else
                ' A missing value in an optional column leaves strText empty, which Alinear then
                ' turns into a run of spaces as wide as the column.
                If m_Obligatorio Then
                    Throw New Exception("Se debe especificar un valor para la columna: '" & m_Index & "'")
                End If
            End If
            ' Only text of the wrong length is padded, and text longer than m_Ancho stays as it
            ' is.
            If strText.Length <> m_Ancho Then
                strText = Me.Alinear(strText)
            End If
            Return strText
        End Function
        ''' <summary>
        ''' Parses one column's text into a typed value. Empty input yields a per-type sentinel
        ''' unless the column is required and ChequearRequerido is True, in which case it throws.
        ''' </summary>
        Public Function StringToFormat(ByVal Value As String, Optional ByVal ChequearRequerido As Boolean = True) As Object
            Dim Val As Object
            ' String columns count any non-empty text, even all spaces, as a value, while other
            ' types need some non-blank character. For example, "   " is parsed for a String
            ' column but takes the empty branch for Int32.
            If Value.Length > 0 AndAlso (m_Tipo = DbType.String OrElse Value.Trim().Length > 0) Then
                Select Case m_Tipo
                    Case DbType.DateTime
                        ' A DateTime column only 10 characters wide holds a date with no time, so
                        ' the time part is not read.
                        If m_Ancho = 10 Then
                            Val = StringToFecha(Value, False)
                        Else
                            Val = StringToFecha(Value, True)
                        End If
                    Case DbType.Date
                        Val = StringToFecha(Value, False)
                    Case DbType.Decimal
                        Val = StringToDecimal(Value)
                    Case DbType.Double
                        Val = StringToDecimal(Value)
                    Case DbType.Int32
                        Val = StringToInt32(Value)
                    Case DbType.String
                        ' String values are returned padded to the column width, so the result
                        ' always has at least m_Ancho characters.
                        Val = Me.Alinear(Value)
                    Case Else
                        Throw New Exception("Tipo no soportado para la columna: '" & m_Index & "'")
                End Select
            Else
                ' Passing ChequearRequerido as False lets a required column read empty text and
                ' get the sentinel instead of an exception.
                If ChequearRequerido And Me.Obligatorio Then
                    Throw New Exception("Se debe especificar un valor para la columna: '" & m_Index & "'")
                Else
                    ' Sentinels for "no value": Date.MinValue, -1 for Decimal, Double.MinValue,
                    ' Integer.MinValue, or a blank padded string.
                    Select Case m_Tipo
                        Case DbType.Date
                            Val = Date.MinValue
                        Case DbType.DateTime
                            Val = Date.MinValue
                        Case DbType.Decimal
                            Val = Decimal.MinusOne
                        Case DbType.Double
                            Val = Double.MinValue
                        Case DbType.Int32
                            Val = Integer.MinValue
                        Case DbType.String
                            Val = Me.Alinear("")
                        Case Else
                            Throw New Exception("Tipo no soportado para la columna: '" & m_Index & "'")
                    End Select
                End If
            End If
            Return Val
        End Function
        ''' <summary>
        ''' The "/" in these patterns is the .NET date-separator placeholder, so the current
        ''' culture's separator is written. For example, 5 March 2008 14:07 at width 16 gives
        ''' "2008/03/05 14:07" under a "/" culture.
        ''' </summary>
        Public Shared Function FechaToString(ByVal Fecha As Date, ByVal Ancho As Integer) As String
            Dim strText As String
            Select Case Ancho
                Case 10
                    strText = Fecha.ToString("yyyy/MM/dd")
                Case 16
                    strText = Fecha.ToString("yyyy/MM/dd HH:mm")
                Case 19
                    strText = Fecha.ToString("yyyy/MM/dd HH:mm:ss")
                Case Else
                    Throw New Exception("El ancho de la columna de Fecha/Hora tiene un valor no soportado: " & Ancho)
            End Select
            Return strText
        End Function
        ''' <summary>
        ''' Writes the Decimal in the current culture and then swaps the culture's separator for
        ''' '.'. For example, 3.5 under a "," culture is first "3,5", then "3.5".
        ''' </summary>
        Public Shared Function DecimalToString(ByVal Val As Decimal) As String
            Dim strText As String
            Dim chrDec As Char = CChar(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
            'La salida en texto siempre la pasaremos a '.' (punto), 
            'que es el decimal separator como en el resto de los lenguajes. Por ejemplo para BD:
            If chrDec = "." Then
                strText = Val.ToString
            Else
                strText = Val.ToString.Replace(chrDec, ".")
            End If
            Return strText
        End Function
        Public Shared Function Int32ToString(ByVal Val As Integer) As String
            Dim strText As String
            strText = Val.ToString
            Return strText
        End Function
        ''' <summary>
        ''' Reads text laid out as FechaToString writes it, by fixed positions: year 0-3, month 5-6,
        ''' day 8-9, hour 11-12, minute 14-15, second 17-18. It rebuilds the text as day-abbreviated
        ''' month-year and lets Convert.ToDateTime parse that in the current culture. The separator
        ''' characters themselves are never checked.
        ''' </summary>
        Public Shared Function StringToFecha(ByVal val As String, ByVal bConHora As Boolean) As Date
            Dim chrDec As Char = CChar(System.Globalization.CultureInfo.CurrentUICulture.NumberFormat.CurrencyDecimalSeparator)
            Dim dt As Date
            ' The month is read before any length check, so text shorter than 7 characters throws
            ' here.
            Dim iMonth As Int32 = Convert.ToInt32(val.Substring(5, 2))
            Dim strText As String
            If bConHora Then
                'Puede ser una fecha con o sin segundos:
                If val.Length > 10 Then
                    If val.Length > 16 Then
                        strText = val.Substring(8, 2) & "-" & MonthName(iMonth) & "-" & _
                                val.Substring(0, 4) & " " & _
                                val.Substring(11, 2) & ":" & _
                                val.Substring(14, 2) & ":" & _
                                val.Substring(17, 2)
                    Else
                        strText = val.Substring(8, 2) & "-" & MonthName(iMonth) & "-" & _
                                val.Substring(0, 4) & " " & _
                                val.Substring(11, 2) & ":" & _
                                val.Substring(14, 2)
                    End If
                Else
                    strText = val.Substring(8, 2) & "-" & MonthName(iMonth) & "-" & _
                                val.Substring(0, 4)
                End If
            Else
                strText = val.Substring(8, 2) & "-" & MonthName(iMonth) & "-" & _
                            val.Substring(0, 4)
            End If
            dt = Convert.ToDateTime(strText)
            Return dt
        End Function
        ''' <summary>
        ''' Uses the number as both month and day of a date in 2000, so the day always exists in
        ''' that month and day-first versus month-first reading gives the same date. It returns the
        ''' current culture's abbreviated name, for example 3 gives "Mar" in English.
        ''' </summary>
        Public Shared Function MonthName(ByVal Month As Integer) As String
            Dim dte As Date = CDate("#" & Month & "/" & Month & "/2000#")
            Return dte.ToString("MMM")
        End Function
        ''' <summary>
        ''' Reverses DecimalToString by turning '.' back into the culture's separator before parsing
        ''' in the current culture. For example, "3.5" under a "," culture is parsed as "3,5".
        ''' </summary>
        Public Shared Function StringToDecimal(ByVal Val As String) As Decimal
            Dim dc As Decimal
            Dim chrDec As Char = CChar(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
            'La salida en texto siempre la pasaremos a '.' (punto), 
            'que es el decimal separator como en el resto de los lenguajes. Por ejemplo para BD:
            If chrDec = "." Then
                dc = Convert.ToDecimal(Val)
            Else
                dc = Convert.ToDecimal(Val.Replace(".", chrDec))
            End If
            Return dc
        End Function
        ''' <summary>
        ''' Convert.ToInt32 accepts leading and trailing spaces, so right-aligned text such as "
        ''' 42" parses as 42, while non-numeric text throws FormatException.
        ''' </summary>
        Public Shared Function StringToInt32(ByVal Val As String) As Integer
            Dim i As Integer
            i = Convert.ToInt32(Val)
            Return i
        End Function
        ''' <summary>
        ''' Builds a new column from every field, all of which are value types or strings, so the
        ''' copy shares no mutable state with the original.
        ''' </summary>
        Function Clone() As Object Implements System.ICloneable.Clone
            Clone = New CFileColumn( _
                        Me.m_Index, _
                        Me.m_Posicion, _
                        Me.m_Ancho, _
                        Me.m_Tipo, _
                        Me.m_Obligatorio, _
                        Me.m_Default, _
                        Me.m_Align)
        End Function
    End Class
End Namespace
