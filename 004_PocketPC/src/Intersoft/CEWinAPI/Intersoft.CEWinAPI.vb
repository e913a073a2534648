' Wraps native Windows CE calls from aygshell.dll and coredll.dll as shared declarations, grouped
' by area: full-screen control, local and file time, and process launch. The SystemTime structure
' has two roles. It is the record passed by reference to SetLocalTime, and it also converts to and
' from a year-first timestamp text, so its field order and the parse format depend on each other.
' No state is kept between calls, and each declaration passes its arguments straight to the native
' function.
Option Strict On
Option Explicit On

Imports System
Imports System.Runtime.InteropServices
Imports PocketPC.Intersoft.CEWinAPI.WindowsUIServices

Namespace Intersoft.CEWinAPI
    '-----------------------------------------
    'fichero manejador de las ventanas windows
    '-----------------------------------------

    '-----------------------------------------
    'COREDLL USER INTERFACE
    '-----------------------------------------

    Public Class UI

        '-----------------------------------------
        'Windows Show.
        '-----------------------------------------
        <DllImport("aygshell.dll", EntryPoint:="SHFullScreen")> _
        Public Shared Function SHFullScreen(ByVal hwndRequester As IntPtr, ByVal dwState As Integer) As Boolean
        End Function

        ''' <summary>
        ''' The flags are separate bits meant to be combined with Or, and each show flag has a
        ''' matching hide flag; for example, SHFS_HIDETASKBAR Or SHFS_HIDESIPBUTTON gives &amp;HA.
        ''' </summary>
        Public Const SHFS_SHOWTASKBAR As Integer = &H1
        Public Const SHFS_HIDETASKBAR As Integer = &H2
        Public Const SHFS_SHOWSIPBUTTON As Integer = &H4
        Public Const SHFS_HIDESIPBUTTON As Integer = &H8
        Public Const SHFS_SHOWSTARTICON As Integer = &H10
        Public Const SHFS_HIDESTARTICON As Integer = &H20

    End Class
    '-----------------------------------------
    'COREDLL TIME
    '-----------------------------------------
    Public Class Time
        ''' <summary>
        ''' The eight fields follow the Win32 SYSTEMTIME order, which SetLocalTime reads by
        ''' reference, so reordering or retyping them would hand the native call scrambled values.
        ''' </summary>
        Public Structure SystemTime
            Public m_uYear As UShort
            Public m_uMonth As UShort
            Public m_uDayOfWeek As UShort
            Public m_uDay As UShort
            Public m_uHour As UShort
            Public m_uMinute As UShort
            Public m_uSecond As UShort
            Public m_uMilliseconds As UShort

            ''' <summary>
            ''' Day of week is left at zero rather than computed from the date, and milliseconds
            ''' also start at zero.
            ''' </summary>
            Public Sub New(ByVal uYear As UShort, ByVal uMonth As UShort, ByVal uDay As UShort, ByVal uHour As UShort, ByVal uMinute As UShort, ByVal uSecond As UShort)
                m_uYear = uYear
                m_uMonth = uMonth
                m_uDayOfWeek = Convert.ToUInt16(0)
                m_uDay = uDay
                m_uHour = uHour
                m_uMinute = uMinute
                m_uSecond = uSecond
                m_uMilliseconds = Convert.ToUInt16(0)
            End Sub

            Public Function ToDBString() As String
                ' Gives fixed-width, year-first text that sorts as a string; for example, 9 h, 5
                ' min, 3 s and 7 ms give "09:05:03.007" in the time part.
                Dim Pat0 As String = "{0:D4}-{1:D2}-{2:D2} {3:D2}:{4:D2}:{5:D2}.{6:D3}"
                Return String.Format(Pat0, m_uYear, m_uMonth, m_uDay, _
                              m_uHour, m_uMinute, m_uSecond, _
                              m_uMilliseconds)
            End Function

            ''' <summary>
            ''' The arguments are turned into strings before formatting, so the D4/D2/D3 widths do
            ''' not apply: each field appears unpadded, in day-month-year order, and 9 h 5 min gives
            ''' "9:5".
            ''' </summary>
            Public Function ToDateString() As String
                Dim Pat0 As String = "{0:D4}-{1:D2}-{2:D2} {3:D2}:{4:D2}:{5:D2}.{6:D3}"
                Return String.Format(Pat0, m_uDay.ToString, m_uMonth.ToString, m_uYear.ToString, _
                             m_uHour.ToString, m_uMinute.ToString, m_uSecond.ToString, _
                             m_uMilliseconds.ToString)
            End Function

            Public Function DBParse(ByVal s1 As String) As Boolean
                Try
                    ' Splitting on all four separators breaks ToDBString text into seven pieces,
                    ' in year, month, day, hour, minute, second, millisecond order.
                    Dim s2() As String = s1.Split("-"c, " "c, ":"c, "."c)

                    m_uYear = UShort.Parse(s2(0))
                    m_uMonth = UShort.Parse(s2(1))
                    m_uDay = UShort.Parse(s2(2))
                    m_uHour = UShort.Parse(s2(3))
                    m_uMinute = UShort.Parse(s2(4))
                    m_uSecond = UShort.Parse(s2(5))
                    m_uMilliseconds = UShort.Parse(s2(6))

                    Return True
                Catch ex As Exception
                    ' Fewer than seven pieces, or a piece that is not numeric, lands here, and
                    ' fields assigned before the failing piece keep their new values.
                    Return False
                Finally
                End Try
            End Function
        End Structure

        '-----------------------------------------
        'SET DATETIME
        '-----------------------------------------
        <DllImport("Coredll.dll", EntryPoint:="SetLocalTime")> _
        Public Shared Function SetLocalTime _
                        (ByRef st As SystemTime) _
                        As Boolean
        End Function

        ''' <summary>
        ''' Each Long holds the 64-bit FILETIME value by reference, and hFile is a handle to an open
        ''' file; the call returns True on success.
        ''' </summary>
        <DllImport("coredll.dll", EntryPoint:="SetFileTime")> _
        Public Shared Function SetFileTime(ByVal hFile As Integer, ByRef lpCreationTime As Long, ByRef lpLastAccessTime As Long, ByRef lpLastWriteTime As Long) As Boolean
        End Function

        <DllImport("coredll.dll", EntryPoint:="GetFileTime")> _
        Public Shared Function GetFileTime(ByVal hFile As Integer, ByRef lpCreationTime As Long, ByRef lpLastAccessTime As Long, ByRef lpLastWriteTime As Long) As Boolean
        End Function

    End Class
    Public Class Process

        ''' <summary>
        ''' The field order matches the native process-information record that CreateProcess fills
        ''' for the new process.
        ''' </summary>
        Public Class ProcessInfo
            Public hProcess As IntPtr
            Public hThread As IntPtr
            Public dwProcessId As IntPtr
            Public dwThreadId As IntPtr
        End Class

        ''' <summary>
        ''' Returns nonzero on success; the attribute, environment, directory and startup pointers
        ''' are passed as IntPtr values, IntPtr.Zero for none.
        ''' </summary>
        <DllImport("Coredll", EntryPoint:="CreateProcess")> _
        Public Shared Function CreateProcess( _
            ByVal imageName As String, _
            ByVal cmdLine As String, _
            ByVal lpProcessAttributes As IntPtr, _
            ByVal lpThreadAttributes As IntPtr, _
            ByVal boolInheritHandles As Integer, _
            ByVal dwCreationFlags As Integer, _
            ByVal lpEnvironment As IntPtr, _
            ByVal lpszCurrentDir As IntPtr, _
            ByVal si As IntPtr, _
            ByVal pi As ProcessInfo) _
            As Integer
        End Function

    End Class

End Namespace
