' Declares native coredll.dll entry points for hot keys, focus, cursors, mouse capture, window
' lookup and placement, and message sending, grouped into classes of shared members. Some native
' functions are declared more than once with different parameter types, so a caller picks the
' overload whose marshaling fits what it holds: a String, a Char array, an Integer handle or an
' IntPtr. MessageQueues.SystemTime carries date fields to SendMessageSystemTime and also converts
' them to and from year-first timestamp text. With Option Strict off, untyped constants such as
' WM_HOTKEY take the type of their literal.
Option Explicit ON

Imports System.Runtime.InteropServices

Namespace Intersoft.CEWinAPI.WindowsUIServices
    Public Class Keyboard

        'Opciones de Teclas
        Enum eKeyModifiers
            ''' <summary>
            ''' The modifier values are bits and can be combined with Or; for example, e_Control Or
            ''' e_Shift = &amp;H6, while e_Modkeyup is a separate high bit.
            ''' </summary>
            e_None = &H0
            e_Alt = &H1
            e_Control = &H2
            e_Shift = &H4
            e_Windows = &H8
            e_Modkeyup = &H1000
        End Enum

        ''' <summary>
        ''' These values match the Windows CE application-button virtual key codes VK_APP1 to
        ''' VK_APP5, for use as the key argument of RegisterHotKey.
        ''' </summary>
        Enum eKeysHardware
            e_Hardware1 = &HC1
            e_Hardware2 = &HC2
            e_Hardware3 = &HC3
            e_Hardware4 = &HC4
            e_Hardware5 = &HC5
        End Enum

        'Asociar Evento Ventana con una Tecla
        Public Const WM_HOTKEY = &H312

        ''' <summary>
        ''' Once a key is registered here, window hWnd receives WM_HOTKEY with id in wParam;
        ''' SetLastError lets a False result be explained through Marshal.GetLastWin32Error.
        ''' </summary>
        <DllImport("coredll.dll", EntryPoint:="RegisterHotKey", SetLastError:=True)> _
        Public Shared Function RegisterHotKey(ByVal hWnd As IntPtr, ByVal id As Integer, ByVal Modifiers As eKeyModifiers, ByVal key As Integer) As Boolean
        End Function

        <DllImport("coredll.dll", EntryPoint:="UnregisterFunc1")> _
        Public Shared Function UnregisterFunc1(ByVal modifiers As eKeyModifiers, ByVal keyID As Integer) As Boolean
        End Function

        ''' <summary>
        ''' Returns the focused window handle as an Integer, not an IntPtr, so convert it before
        ''' passing it to the IntPtr-based calls.
        ''' </summary>
        <DllImport("coredll.dll", EntryPoint:="GetFocus")> _
        Public Shared Function GetFocus() As Integer
        End Function

        <DllImport("coredll.dll", EntryPoint:="EnableWindow")> _
        Public Shared Function EnableWindow(ByVal hWnd As IntPtr, ByVal bEnable As Boolean) As Integer
        End Function

    End Class

    Public Class Cursors

        ''' <summary>
        ''' Passing 0 as zeroValue asks for a predefined system cursor chosen by cursorID, and the
        ''' handle comes back as an Integer.
        ''' </summary>
        <DllImport("coredll.dll", EntryPoint:="LoadCursor")> _
        Public Shared Function LoadCursor( _
                                                ByVal zeroValue As Integer, _
                                                ByVal cursorID As Integer) As Integer
        End Function

        ''' <summary>
        ''' Returns the previous cursor handle, which can be passed back later to restore the
        ''' earlier cursor.
        ''' </summary>
        <DllImport("coredll.dll", EntryPoint:="SetCursor")> _
        Public Shared Function SetCursor( _
                                                ByVal cursorHandle As Integer) As Integer
        End Function

    End Class


    Public Class MouseInputs
        ''' <summary>
        ''' Returns IntPtr.Zero when no window of the calling thread holds mouse capture.
        ''' </summary>
        <DllImport("coredll.dll", EntryPoint:="GetCapture")> _
        Public Shared Function GetCapture() As IntPtr
        End Function
    End Class

    'Declare functions searching for windows
    Public Class Windows
        ''' <summary>
        ''' The values match the native SW_ constants expected by ShowWindow.
        ''' </summary>
        Enum CmdShow
            SW_HIDE = 0
            SW_SHOWNORMAL = 1
            SW_SHOW = 5
        End Enum

        'CW includes
        'FindWindow overloads
        <DllImport("coredll.dll", EntryPoint:="FindWindow")> _
        Public Shared Function FindWindow _
            (ByVal lpClassName As String, _
                    ByVal lpWindowName As String) _
            As IntPtr
        End Function

        ''' <summary>
        ''' The same native FindWindow, taking Char arrays and returning an Integer; the native side
        ''' reads each array up to a terminating zero character, and the result is zero when no
        ''' window matches.
        ''' </summary>
        <DllImport("coredll.dll", EntryPoint:="FindWindow")> _
        Public Shared Function FindWindowChar _
            (ByVal lpClassName() As Char, _
                    ByVal lpWindowName() As Char) _
            As Integer
        End Function


        'SetForgroundWindow overloads
        <DllImport("coredll.dll", EntryPoint:="SetForegroundWindow")> _
        Public Shared Function SetForegroundWindowInteger _
            (ByVal hWnd As Integer) _
            As Boolean
        End Function

        ''' <summary>
        ''' Same native call as SetForegroundWindowInteger, but takes the IntPtr handle that the
        ''' String-based FindWindow returns.
        ''' </summary>
        <DllImport("coredll.dll", EntryPoint:="SetForegroundWindow")> _
        Public Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
        End Function

        'ShowWindow
        <DllImport("coredll.dll", EntryPoint:="ShowWindow")> _
        Public Shared Function ShowWindow(ByVal hWnd As IntPtr, ByVal nCmdShow As CmdShow) As Boolean
        End Function


        ''' <summary>
        ''' Returns nonzero when the window was destroyed.
        ''' </summary>
        Declare Function DestroyWindow Lib "Coredll" ( _
                          ByVal hwnd As IntPtr) _
                          As Integer

        ''' <summary>
        ''' Copies at most cch characters, terminator included, into lpString and returns how many
        ''' were copied, which is zero for an empty title or a failure.
        ''' </summary>
        Declare Function GetWindowText Lib "Coredll" Alias "GetWindowTextW" _
                    (ByVal hwnd As IntPtr, _
                    ByVal lpString() As Char, _
                    ByVal cch As Integer) _
                    As Integer

        ''' <summary>
        ''' wCmd chooses which related window to step to from hwnd, and IntPtr.Zero comes back when
        ''' there is none.
        ''' </summary>
        Declare Function GetWindow Lib "Coredll" Alias "GetWindow" _
            (ByVal hwnd As IntPtr, _
            ByVal wCmd As Integer) _
            As IntPtr

        ''' <summary>
        ''' Overloads the String-based FindWindow by taking Char arrays, calling the Unicode entry
        ''' FindWindowW.
        ''' </summary>
        Declare Function FindWindow Lib "Coredll" Alias "FindWindowW" _
            (ByVal lpClassName() As Char, _
            ByVal lpWindowName() As Char) _
            As IntPtr


        ''' <summary>
        ''' Returns nonzero on success; the insert-after handle and the positioning flags are passed
        ''' as plain Integers.
        ''' </summary>
        Declare Function SetWindowPos Lib "Coredll" ( _
            ByVal hwnd As IntPtr, _
            ByVal hWndInsertAfter As Integer, _
            ByVal X As Integer, _
            ByVal Y As Integer, _
            ByVal cx As Integer, _
            ByVal cy As Integer, _
            ByVal wFlags As Integer) _
            As Integer


        ''' <summary>
        ''' The class and window names are Char arrays, so each needs a trailing zero character; the
        ''' result is IntPtr.Zero when creation fails.
        ''' </summary>
        Declare Function CreateWindowEx Lib "Coredll" Alias "CreateWindowExW" ( _
            ByVal dwExStyle As Integer, _
            ByVal lpClassName() As Char, _
            ByVal lpWindowName() As Char, _
            ByVal dwStyle As Integer, _
            ByVal X As Integer, _
            ByVal Y As Integer, _
            ByVal nWidth As Integer, _
            ByVal nHeight As Integer, _
            ByVal hWndParent As IntPtr, _
            ByVal hMenu As Integer, _
            ByVal hInstance As Integer, _
            ByVal lpParam() As Char) _
            As IntPtr

    End Class

    Public Class MessageQueues
        ''' <summary>
        ''' Four declarations share the SendMessageW entry and differ only in how hWnd and lParam
        ''' are marshaled; this one takes Integers throughout.
        ''' </summary>
        Declare Function SendMessage Lib "coredll.dll" Alias "SendMessageW" ( _
                        ByVal hWnd As Integer, _
                        ByVal wMsg As Integer, _
                        ByVal wParam As Integer, _
                        ByVal lParam As Integer) _
                        As Integer

        ''' <summary>
        ''' Keeps the same field order as Time.SystemTime and offers the same text conversions, but
        ''' as a class with UInt16 fields.
        ''' </summary>
        Public Class SystemTime
            Public Year As UInt16
            Public Month As UInt16
            Public DayOfWeek As UInt16
            Public Day As UInt16
            Public Hour As UInt16
            Public Minute As UInt16
            Public Second As UInt16
            Public MilliSecond As UInt16

            Public Function ToDBString() As String
                Dim Pat0 As String = "{0:D4}-{1:D2}-{2:D2} {3:D2}:{4:D2}:{5:D2}.{6:D3}"
                Return String.Format(Pat0, Year, Month, Day, _
                              Hour, Minute, Second, _
                              MilliSecond)
            End Function

            Public Function ToDateString() As String
                ' As in Time.SystemTime, converting to strings first makes the width specifiers
                ' inert, so fields come out unpadded and in day-month-year order.
                Dim Pat0 As String = "{0:D4}-{1:D2}-{2:D2} {3:D2}:{4:D2}:{5:D2}.{6:D3}"
                Return String.Format(Pat0, Day.ToString, Month.ToString, Year.ToString, _
                             Hour.ToString, Minute.ToString, Second.ToString, _
                             MilliSecond.ToString)
            End Function

            Public Function DBParse(ByVal s1 As String) As Boolean
                Try
                    ' Accepts exactly the ToDBString layout; a missing or non-numeric piece makes
                    ' it return False, with earlier fields already overwritten.
                    Dim s2() As String = s1.Split("-"c, " "c, ":"c, "."c)

                    Year = UInt16.Parse(s2(0))
                    Month = UInt16.Parse(s2(1))
                    Day = UInt16.Parse(s2(2))
                    Hour = UInt16.Parse(s2(3))
                    Minute = UInt16.Parse(s2(4))
                    Second = UInt16.Parse(s2(5))
                    MilliSecond = UInt16.Parse(s2(6))

                    Return True
                Catch ex As Exception
                    Return False
                Finally
                End Try
            End Function
        End Class


        ''' <summary>
        ''' Declare Unicode marshals the Char array as wide characters, for messages whose lParam
        ''' must point to text.
        ''' </summary>
        Declare Unicode Function SendMessageSTR Lib "Coredll" Alias "SendMessageW" ( _
            ByVal hwnd As IntPtr, _
            ByVal wMsg As Integer, _
            ByVal wParam As Integer, _
            ByVal lParam() As Char) _
            As Integer

        Declare Function SendMessageLNG Lib "Coredll" Alias "SendMessageW" ( _
            ByVal hwnd As IntPtr, _
            ByVal wMsg As Integer, _
            ByVal wParam As Integer, _
            ByVal lParam As Integer) _
            As Integer

        ''' <summary>
        ''' Here lParam carries the SystemTime object, for messages that take a date record.
        ''' </summary>
        Declare Function SendMessageSystemTime Lib "Coredll" Alias "SendMessageW" ( _
            ByVal hwnd As IntPtr, _
            ByVal wMsg As Integer, _
            ByVal wParam As Integer, _
            ByVal lParam As SystemTime) _
            As Integer

    End Class

End Namespace
