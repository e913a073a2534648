' Converts values to and from the text forms used for storage: "S"/"N" for booleans, fixed-decimal
' strings for numbers, and "yyyy-MM-dd HH:mm:ss" for dates. The two date methods are inverses, so
' text produced by FromDateToStreamDate parses back with FromStreamDateToDate.
Imports System.Globalization

Namespace Tools
Public Class CConversion

    ''' <summary>
    ''' Esta función siempre realizar Conversiones tomando como base el "Standard" del lenguaje
    ''' </summary>
    Public Shared Function FromCharToBool(ByVal car As String) As Boolean

        ' A null argument throws at Trim. An empty string or any text other than S or N after
        ' trimming reaches the exception below; " s " returns True.
        Dim strCar As String = car.Trim.ToUpper

        If strCar = "S" Then      ' En SQL-SERVER los bit siempre guardan 1 o 0
            Return True
        ElseIf strCar = "N" Then
            Return False
        Else
            Throw New Exception("Caracter equivalente a Boolean con valor desconocido: '" & car & "'")
        End If

    End Function

    Public Shared Function FromBoolToChar(ByVal val As Boolean) As String
        If val Then
            Return "S"
        Else
            Return "N"
        End If
    End Function

    Public Shared Function FromDoubleToString(ByVal val As Double, Optional ByVal NumDecimales As Long = 2) As String
        ' Uses format "F" plus the decimal count, so 3.14159 with the default 2 gives "3.14",
        ' written with the current culture's decimal separator.
        Return val.ToString("F" & NumDecimales.ToString)
    End Function

    Public Shared Function FromStringToDouble(ByVal val As String) As Double

        ' SOLO PARA "CAMUFLAR" 
        Dim sepDecimales As Char = CChar(System.Globalization.CultureInfo.CurrentUICulture.NumberFormat.CurrencyDecimalSeparator)

        ' Every "." and "," becomes the decimal separator, so the input must not contain group
        ' separators; "1,5" is read as 1.5.
        val = val.Replace(".", sepDecimales)
        val = val.Replace(",", sepDecimales)

        Return Convert.ToDouble(val)

    End Function

    Public Shared Function FromStreamDateToDate(ByVal val As String) As DateTime
        Dim fechaSalida As DateTime
        Dim strFecha As String
        ' Reads year, month and day from fixed positions 0-3, 5-6 and 8-9 and rebuilds them as
        ' day-month-year with an abbreviated month name. Leading zeros are dropped, so day "07"
        ' becomes 7, and input shorter than 10 characters throws.
        strFecha = Convert.ToInt32(val.Substring(8, 2)) & "-" & _
        DateAndTime.MonthName(Convert.ToInt32(val.Substring(5, 2)), True) & "-" & _
        Convert.ToInt32(val.Substring(0, 4))
        ' Anything after the date part, such as " HH:mm:ss", is appended unchanged.
        If val.Length > 10 Then strFecha &= val.Substring(10)
        ' ToLongDateString and ToLongTimeString are not working in .Net CF
        fechaSalida = DateTime.Parse(strFecha)
        Return fechaSalida
    End Function

    Public Shared Function FromDateToStreamDate(ByVal val As DateTime) As String
        Dim strDateToStream As String
        Dim strDateTmp As String
        strDateTmp = val.ToString("yyyy-MM-dd HH:mm:ss")
        strDateToStream = strDateTmp
        Return strDateToStream
    End Function

End Class
End Namespace
