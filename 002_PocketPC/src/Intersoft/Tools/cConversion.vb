' Converts between the text forms used by the application and .NET values: "S" or "N" flags for
' Booleans, fixed-decimal strings, numbers written with either separator, and year-month-day
' "stream" dates with an optional time part.
Imports PocketPC.Intersoft.Errors

Namespace Intersoft.Tools
Friend Class CConversion

    ''' <summary>
    ''' The input is trimmed and upper-cased first, so " s " returns True. Any other text throws,
    ''' and the message quotes the original value.
    ''' </summary>
    Public Shared Function FromCharToBool(ByVal car As String) As Boolean
        Dim cad As String

        cad = car.Trim.ToUpper

        If cad = "S" Then
            FromCharToBool = True
        ElseIf cad = "N" Then
            FromCharToBool = False
        Else
            Throw New Exception("Caracter equivalente a Boolean con valor desconocido: '" + car + "'")
        End If
    End Function

    Public Shared Function FromBoolToChar(ByVal val As Boolean) As String
        If (val) Then
            FromBoolToChar = "S"
        Else
            FromBoolToChar = "N"
        End If
    End Function
    ''' <summary>
    ''' The value is formatted as "F" plus the number of decimals: 3.14159 with the default of 2
    ''' gives "3.14", using the current culture's separator.
    ''' </summary>
    Public Shared Function FromDoubleToString(ByVal val As Double, Optional ByVal NumDecimales As Long = 2) As String
        FromDoubleToString = val.ToString("F" & NumDecimales.ToString)
    End Function
    ''' <summary>
    ''' Both "." and "," become the UI culture's currency decimal separator, so "1,5" and "1.5"
    ''' parse alike. The input therefore must not contain digit-group separators.
    ''' </summary>
    Public Shared Function FromStringToDouble(ByVal val As String) As Double
        Dim Decimalseparator As Char
        Decimalseparator = System.Globalization.CultureInfo.CurrentUICulture.NumberFormat.CurrencyDecimalSeparator
        val = val.Replace(".", Decimalseparator)
        val = val.Replace(",", Decimalseparator)
        FromStringToDouble = System.Convert.ToDouble(val)
    End Function
    ''' <summary>
    ''' The input is read by position: year at 0–3, month at 5–6, day at 8–9. These are rebuilt as
    ''' day-abbreviated month-year. Any text after index 10, such as a time, is appended before
    ''' DateTime.Parse. The month abbreviation comes from the current culture.
    ''' </summary>
    Public Shared Function FromStreamDateToDate(ByVal val As String) As DateTime
        Dim ldate As String
        ldate = System.Convert.ToInt32(val.Substring(8, 2)) & "-" & MonthName(System.Convert.ToInt32(val.Substring(5, 2)), True) & "-" & System.Convert.ToInt32(val.Substring(0, 4))
        If (val.Length > 10) Then
            ldate = ldate + val.Substring(10)
        End If
        Return DateTime.Parse(ldate)
    End Function
    ''' <summary>
    ''' This produces the layout that FromStreamDateToDate reads back.
    ''' </summary>
    Public Shared Function FromDateToStreamDate(ByVal val As Date) As String
        Dim strValue As String
        strValue = val.ToString("yyyy-MM-dd HH:mm:ss")
        Return strValue
    End Function
End Class
End Namespace
