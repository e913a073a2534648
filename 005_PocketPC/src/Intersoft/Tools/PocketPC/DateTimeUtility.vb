' Sets the device's local clock. Every overload ends in the six-integer SetDateTime, which builds
' a SystemTime, calls SetLocalTime and returns its result. The date-only and time-only overloads
' take the missing parts from DateTime.Now.
Imports PocketPC.Intersoft.CEWinAPI

Namespace Intersoft.Tools.PocketPC
Public Class DateTimeUtility

    Public Shared Function SetDateTime(ByVal iYear As Integer, ByVal iMonth As Integer, _
            ByVal iDay As Integer, ByVal iHour As Integer, _
            ByVal iMinute As Integer, ByVal iSecond As Integer) As Boolean

        ' Convert.ToUInt16 throws OverflowException for negative or too large values. Apart from
        ' that, no range check is made here, so a month of 13 is passed on to SetLocalTime.
        Dim st As New Time.SystemTime( _
            Convert.ToUInt16(iYear), _
            Convert.ToUInt16(iMonth), _
            Convert.ToUInt16(iDay), _
            Convert.ToUInt16(iHour), _
            Convert.ToUInt16(iMinute), _
            Convert.ToUInt16(iSecond))
        Return Time.SetLocalTime(st)

    End Function


    Public Shared Function SetDateTime(ByVal dt As DateTime) As Boolean

        Return SetDateTime(dt.Year, dt.Month, dt.Day, _
            dt.Hour, dt.Minute, dt.Second)

    End Function


    Public Shared Function SetDate(ByVal iYear As Integer, ByVal iMonth As Integer, _
            ByVal iDay As Integer) As Boolean

        ' Now is read once, so hour, minute and second come from the same moment; milliseconds are
        ' not carried over.
        Dim dt As DateTime = DateTime.Now
        Return SetDateTime(iYear, iMonth, iDay, dt.Hour, dt.Minute, dt.Second)

    End Function

    Public Shared Function SetDate(ByVal fecha As DateTime) As Boolean
        Dim dt As DateTime = DateTime.Now
        Return SetDateTime(fecha.Year, fecha.Month, fecha.Day, dt.Hour, dt.Minute, dt.Second)
    End Function


    Public Shared Function SetTime(ByVal iHour As Integer, ByVal iMinute As Integer, _
            ByVal iSecond As Integer) As Boolean

        Dim dt As DateTime = DateTime.Now
        Return SetDateTime(dt.Year, dt.Month, dt.Day, iHour, iMinute, iSecond)

    End Function


    Public Shared Function SetTime(ByVal time As DateTime) As Boolean

        Dim dt As DateTime = DateTime.Now
        Return SetDateTime(dt.Year, dt.Month, dt.Day, _
            time.Hour, time.Minute, time.Second)

    End Function

End Class
End Namespace
