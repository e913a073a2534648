' Creates a native Windows CE date-time picker (the SysDateTimePick32 common control) inside a
' host window, then reads or writes its value through window messages. The DT_Picker module works
' on handles that callers pass in, and it remembers a single picker in module state. CDTPicker
' instead owns one picker per instance, which its constructor creates over a Panel. Creation
' registers the date classes with InitCommonControlsEx, destroys any picker already held, then
' calls CreateWindowEx to make a visible, bordered child at 0,0 with the requested size. Values go
' in as a SystemTime filled from a Date and come out as a SystemTime rendered by its ToDBString or
' ToDateString.
Option Strict On
Option Explicit On


Imports System.Text
Imports System.Runtime.InteropServices
Imports PocketPC.Intersoft.CEWinAPI.WindowsUIServices.MessageQueues
Imports PocketPC.Intersoft.CEWinAPI.ShellCommonControls
Imports PocketPC.Intersoft.CEWinAPI.WindowsUIServices

Namespace Intersoft.Controls.DTPicker
''' <summary>
''' DT_Picker keeps a single picker handle in m_ret_hWnd, so each Load_DTPicker call replaces the
''' picker from the previous call, and an older handle held by a caller then refers to a destroyed
''' window.
''' </summary>
Friend Module DT_Picker
#Region " Declarations "
    'Date Time Picker Window Handle
    Private DTPicker_hWnd As Integer

    '---------------------------------------------------------------------------

    'DatePicker_API_Constantes:
    'API_Constants for Using Calendar Control
    Private Const DATETIMEPICK_CLASS As String = "SysDateTimePick32"
    ''' <summary>
    ''' Passed to InitCommonControlsEx so that the date-time picker and month calendar classes are
    ''' registered before CreateWindowEx names SysDateTimePick32.
    ''' </summary>
    Private Const ICC_DATE_CLASSES As Integer = &H100
    ''' <summary>
    ''' Index values for the wParam of DTM_SETMCCOLOR, choosing which part of the drop-down month
    ''' calendar receives the colour.
    ''' </summary>
    Private Const MCSC_BACKGROUND As Integer = (0)    'the background color (between months)
    Private Const MCSC_TEXT As Integer = (1)    'the dates
    Private Const MCSC_TITLEBK As Integer = (2)    'background of the title
    Private Const MCSC_TITLETEXT As Integer = (3)
    Private Const MCSC_MONTHBK As Integer = (4)    'background within the month cal
    Private Const MCSC_TRAILINGTEXT As Integer = (5)    'the text color of header & trailing days.

    Private Const DTS_UPDOWN As Integer = (&H1)      'use UPDOWN instead of MONTHCAL
    Private Const DTS_SHOWNONE As Integer = (&H2)      'allow a NONE selection
    Private Const DTS_SHORTDATEFORMAT As Integer = (&H0)      'Shortdate format
    Private Const DTS_LONGDATEFORMAT As Integer = (&H4)      'longdate format
    ''' <summary>
    ''' This value includes the DTS_UPDOWN bit, so a picker styled for time shows a spin control
    ''' rather than a drop-down calendar.
    ''' </summary>
    Private Const DTS_TIMEFORMAT As Integer = (&H9)      'Time Format
    Private Const DTS_APPCANPARSE As Integer = (&H10)     'allow user entered strings (app MUST respond to DTN_USERSTRING)
    Private Const DTS_RIGHTALIGN As Integer = (&H20)     'right-align popup instead of left-align it.

    ''' <summary>
    ''' Date-time picker messages sent through the SendMessage wrappers; get and set system time,
    ''' the wide set-format message and set-calendar-colour are the ones this file sends.
    ''' </summary>
    Private Const DTM_GETSYSTEMTIME As Integer = (4097)
    Private Const DTM_SETSYSTEMTIME As Integer = (4098)
    Private Const DTM_GETRANGE As Integer = (4099)
    Private Const DTM_SETRANGE As Integer = (4100)
    Private Const DTM_SETFORMATA As Integer = (4101)
    Private Const DTM_SETFORMATW As Integer = (4146)
    Private Const DTM_SETMCCOLOR As Integer = (4102)
    Private Const DTM_GETMCCOLOR As Integer = (4103)
    Private Const DTM_GETMONTHCAL As Integer = (4104)
    Private Const DTM_SETMCFONT As Integer = (4105)
    Private Const DTM_GETMCFONT As Integer = (4106)

    ''' <summary>
    ''' Month calendar messages; their numbers overlap the DTM_ values, so the window that receives
    ''' a message decides what it means.
    ''' </summary>
    Private Const MCM_GETCURSEL As Integer = (4097)
    Private Const MCM_SETCURSEL As Integer = (4098)
    Private Const MCM_GETMAXSELCOUNT As Integer = (4099)
    Private Const MCM_SETMAXSELCOUNT As Integer = (4100)
    Private Const MCM_GETSELRANGE As Integer = (4101)
    Private Const MCM_SETSELRANGE As Integer = (4102)
    Private Const MCM_GETMONTHRANGE As Integer = (4103)
    Private Const MCM_SETDAYSTATE As Integer = (4104)
    Private Const MCM_GETMINREQRECT As Integer = (4105)
    Private Const MCM_SETCOLOR As Integer = (4106)
    Private Const MCM_GETCOLOR As Integer = (4107)
    Private Const MCM_SETTODAY As Integer = (4108)
    Private Const MCM_GETTODAY As Integer = (4109)
    Private Const MCM_HITTEST As Integer = (4110)

    ''' <summary>
    ''' CreateWindowEx here combines WS_VISIBLE, WS_CHILD and WS_BORDER, so the picker appears at
    ''' once inside its parent with a thin border.
    ''' </summary>
    Private Const WS_POPUP As Integer = &H80000000
    Private Const WS_BORDER As Integer = &H800000
    Private Const WS_CHILD As Integer = &H40000000
    Private Const WS_VISIBLE As Integer = &H10000000

    Private Const SWP_NOSIZE As Integer = &H1
    Private Const SWP_NOMOVE As Integer = &H2
    Private Const SWP_NOZORDER As Integer = &H4
    Private Const SWP_NOREDRAW As Integer = &H8
    Private Const SWP_NOACTIVATE As Integer = &H10
    Private Const SWP_FRAMECHANGED As Integer = &H20
    Private Const SWP_SHOWWINDOW As Integer = &H40
    Private Const SWP_HIDEWINDOW As Integer = &H80
    Private Const SWP_NOCOPYBITS As Integer = &H100
    Private Const SWP_NOOWNERZORDER As Integer = &H200

    ''' <summary>
    ''' GetWindow relations; creeper descends the window tree with GW_CHILD and moves across
    ''' siblings with GW_HWNDNEXT.
    ''' </summary>
    Private Const GW_HWNDFIRST As Integer = 0
    Private Const GW_HWNDLAST As Integer = 1
    Private Const GW_HWNDNEXT As Integer = 2
    Private Const GW_HWNDPREV As Integer = 3
    Private Const GW_OWNER As Integer = 4
    Private Const GW_CHILD As Integer = 5


    '---------------------------------------------------------------------------

    Private pnlDateTimePickerText As String
    ''' <summary>
    ''' Holds the handle of the picker most recently created by either Load_DTPicker overload; it is
    ''' IntPtr.Zero until the first successful creation and is tested before a previous picker is
    ''' destroyed. pnlDateTimePickerText above holds the caption that the string overload searches
    ''' for and that isDTPicker compares against.
    ''' </summary>
    Private m_ret_hWnd As IntPtr
#End Region

#Region " Methodes "
    ''' <summary>
    ''' Sends DTM_SETMCCOLOR to the given picker, where iColor picks the calendar part (one of the
    ''' MCSC_ indices) and clr is the colour; the message result is returned unchanged. The
    ''' parameter hides the module field of the same name.
    ''' </summary>
    Private Function DTPicker_SetColor(ByVal DTPicker_hWnd As IntPtr, ByVal iColor As Integer, ByVal clr As Integer) As Integer
        Dim ret_value As Integer
        ret_value = SendMessageLNG(DTPicker_hWnd, DTM_SETMCCOLOR, iColor, clr)
        Return (ret_value)
    End Function

    ''' <summary>
    ''' Sends the format string, converted to a char array, with the wide DTM_SETFORMATW message.
    ''' The SendMessageSTR result is not examined, so True means only that no exception was raised
    ''' and False that the call threw.
    ''' </summary>
    Public Function SetDTP_Format(ByVal DTPr_hWnd As IntPtr, ByVal strFormat As String) As Boolean
        Try
            SendMessageSTR(DTPr_hWnd, DTM_SETFORMATW, 0, CType(strFormat, Char()))
            Return True
        Catch ex As Exception
            Return False
        Finally

        End Try
    End Function


    ''' <summary>
    ''' Asks the picker for its current value with DTM_GETSYSTEMTIME into a new SystemTime and
    ''' returns it through ToDBString. A Nothing result shows the last Win32 error and yields an
    ''' empty string; after an exception the message is shown and the function returns its default
    ''' value, Nothing.
    ''' </summary>
    Public Function getDTP_DBTime(ByVal DTP_hWnd As IntPtr) As String
        Dim stOut As SystemTime
        Try
            stOut = New SystemTime
            SendMessageSystemTime(DTP_hWnd, DTM_GETSYSTEMTIME, 0, stOut)
            If stOut Is Nothing Then
                MsgBox(getAPI_Error(), MsgBoxStyle.Critical Or MsgBoxStyle.OKOnly, "WinAPI Error")
                Return ""
            Else

                Return stOut.ToDBString
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.OKOnly, "Fout")
        Finally
            ' Finally runs after the Return expression has been evaluated, so clearing stOut does
            ' not affect the string already returned.
            stOut = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Formats Marshal.GetLastWin32Error into a message; the number is whatever the last interop
    ''' call recorded, so this must be called before any other platform call can replace it.
    ''' </summary>
    Private Function getAPI_Error() As String
        Try
            Return "Last WinAPI error No. was: " & CStr(Marshal.GetLastWin32Error())
        Catch ex As Exception
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Same query as getDTP_DBTime but rendered with ToDateString; the empty-string and Nothing
    ''' outcomes are the same.
    ''' </summary>
    Public Function getDTP_Time(ByVal DTP_hWnd As IntPtr) As String

        Dim stOut As SystemTime
        Try
            stOut = New SystemTime

            SendMessageSystemTime(DTP_hWnd, DTM_GETSYSTEMTIME, 0, stOut)
            If stOut Is Nothing Then
                MsgBox(getAPI_Error(), MsgBoxStyle.Critical Or MsgBoxStyle.OKOnly, "WinAPI Error")
                Return ""
            Else

                Return stOut.ToDateString


            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.OKOnly, "Fout")
        Finally
            stOut = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies each component of NewDate into a SystemTime through DatePart and sends it with
    ''' DTM_SETSYSTEMTIME. Each part is turned into text and parsed back as UShort; years run 1 to
    ''' 9999 and the other parts are smaller, so every value fits. For 14:05:09 the fields get Hour
    ''' 14, Minute 5 and Second 9.
    ''' </summary>
    Public Sub DTPicker_SetDate(ByVal DTPr_hWnd As IntPtr, ByVal NewDate As Date)

        '---------------------------------------------------------------------------
        '
        'DTPicker_SetDate : Ajusta a nova Data e hora, utiliza as
        '                   apis de baixo nível (Windows CE)
        '
        '---------------------------------------------------------------------------
        Dim s As SystemTime
        s = New SystemTime
        s.Day = UShort.Parse(DatePart(DateInterval.Day, NewDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString)
        s.Month = UShort.Parse(DatePart(DateInterval.Month, NewDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString)
        s.Year = UShort.Parse(DatePart(DateInterval.Year, NewDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString)
        s.Second = UShort.Parse(DatePart(DateInterval.Second, NewDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString)
        s.Minute = UShort.Parse(DatePart(DateInterval.Minute, NewDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString)
        s.Hour = UShort.Parse(DatePart(DateInterval.Hour, NewDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString)
        s.DayOfWeek = UShort.Parse(DatePart(DateInterval.Weekday, NewDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString)
        SendMessageSystemTime(DTPr_hWnd, DTM_SETSYSTEMTIME, 0, s)

    End Sub

    ''' <summary>
    ''' Creates a picker inside a window found by its caption. FindWindow locates the top-level
    ''' window titled parentForm, and creeper searches its descendants depth-first for the window
    ''' whose text equals pnlDTP_Text; that window becomes the parent. Returns the new handle, or
    ''' IntPtr.Zero (Return Nothing) after a message box when the form is missing, creation fails or
    ''' an exception occurs.
    ''' </summary>
    Public Function Load_DTPicker(ByVal parentForm As String, ByVal pnlDTP_Text As String, ByVal cWidth As Integer, ByVal cHeight As Integer) As IntPtr

        ' InitCommonControlsEx must run before CreateWindowEx so the SysDateTimePick32 class
        ' exists; dwSize is taken from the marshalled size of the structure.
        Dim iccex As New InitCommonControlsExType
        iccex.dwSize = Marshal.SizeOf(iccex)
        iccex.dwICC = ICC_DATE_CLASSES
        Dim ret_ok As Boolean = InitCommonControlsEx(iccex)
        Dim parentwindow_hwnd As IntPtr
        Dim parentMainWindow_hwnd As IntPtr
        ' Stored before the search because isDTPicker, which creeper calls, compares against this
        ' module field.
        pnlDateTimePickerText = pnlDTP_Text
        Try
            'Criação do DateTimePicker para uso dentro
            'de um Panel..., Utiliza como ParentForm
            'a janela .NET MainForm(Compact) que me parece
            'substituir a janela hWnd ..
            '
            'Diferente do solicitado somente para
            'criar o DateTimePicker em uma janela Dentro
            'do MainForm
            'Verificação da Existência do Dialogo

            Dim nullhWnd As IntPtr = IntPtr.Zero
            ' A picker left by either overload is destroyed first so that the module holds only
            ' one at a time.
            If Not nullhWnd.Equals(m_ret_hWnd) Then
                Windows.DestroyWindow(m_ret_hWnd)
            End If
            parentMainWindow_hwnd = Windows.FindWindow(Nothing, parentForm.ToCharArray())
            ' Read immediately after FindWindow because the GetWindow and creeper calls that
            ' follow make further platform calls that may replace the last error value.
            Dim findWindowError As Integer = Marshal.GetLastWin32Error()
            ' The search starts at the form's first child, so the form window itself is never
            ' matched.
            parentwindow_hwnd = creeper(Windows.GetWindow(parentMainWindow_hwnd, GW_CHILD), parentForm)
            nullhWnd = IntPtr.Zero
            ' Only the form lookup is checked here; a failed panel search is not reported at this
            ' point and leaves parentwindow_hwnd at IntPtr.Zero when it is passed to
            ' CreateWindowEx.
            If nullhWnd.Equals(parentMainWindow_hwnd) Then
                MsgBox("Can't find parent Form Handle." & "The error no. returned is: " & CStr(findWindowError), MsgBoxStyle.Critical, "WinAPI Error")
                Return Nothing
            End If

            ' Uses empty window text, no menu or ID, no instance handle and no creation data; the
            ' picker sits at 0,0 in its parent's client area with the caller's width and height.
            m_ret_hWnd = Windows.CreateWindowEx(0, DATETIMEPICK_CLASS.ToCharArray,
                                      "".ToCharArray,
                                      WS_VISIBLE Or WS_CHILD Or WS_BORDER, 0, 0,
                                      cWidth,
                                      cHeight,
                                      parentwindow_hwnd, 0, 0, Nothing)

            nullhWnd = IntPtr.Zero
            If nullhWnd.Equals(m_ret_hWnd) Then
                MsgBox("Can't create DTPicker. " & "returned is: " & CStr(Marshal.GetLastWin32Error()), MsgBoxStyle.Critical, "WinAPI Error")
                Return Nothing
            End If

            ' The handle is kept in m_ret_hWnd for the next call and also returned, so the caller
            ' can pass it to SetDTP_Format, getDTP_Time and the other routines that take a handle.
            Return m_ret_hWnd

        Catch ex As Exception
            MsgBox(ex.Message)
            Return Nothing
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Same creation as the other overload, but the parent handle is supplied directly, so no
    ''' caption search takes place and pnlDateTimePickerText is left unchanged.
    ''' </summary>
    Public Function Load_DTPicker(ByVal host_hWnd As IntPtr, ByVal cWidth As Integer, ByVal cHeight As Integer) As IntPtr
        Dim iccex As New InitCommonControlsExType
        iccex.dwSize = Marshal.SizeOf(iccex)
        iccex.dwICC = ICC_DATE_CLASSES
        Dim ret_ok As Boolean = InitCommonControlsEx(iccex)
        Dim nullhWnd As IntPtr = IntPtr.Zero
        If Not nullhWnd.Equals(m_ret_hWnd) Then
            Windows.DestroyWindow(m_ret_hWnd)
        End If
        m_ret_hWnd = Windows.CreateWindowEx(0, DATETIMEPICK_CLASS.ToCharArray,
                               "".ToCharArray,
                               WS_VISIBLE Or WS_CHILD Or WS_BORDER, 0, 0,
                               cWidth,
                               cHeight,
                               host_hWnd, 0, 0, Nothing)

        nullhWnd = IntPtr.Zero
        If nullhWnd.Equals(m_ret_hWnd) Then
            ' Reports with MessageBox.Show instead of MsgBox; in both cases IntPtr.Zero is
            ' returned afterwards.
            MessageBox.Show("Can't create DTPicker. " & "returned error is: " & Marshal.GetLastWin32Error().ToString, "WinAPI Error")
            Return Nothing
        End If

        Return m_ret_hWnd
    End Function

    ''' <summary>
    ''' Searches the window tree depth-first. For h and each following sibling it checks the window
    ''' itself, then its first child, then recurses into that child's subtree, and it returns the
    ''' first window whose text matches. Once the sibling chain ends without a match it returns
    ''' IntPtr.Zero. For example, if a form has children A and B and B has child P, A and its
    ''' subtree are searched, then B, and P is found as B's first child.
    ''' </summary>
    Private Function creeper(ByVal h As IntPtr, ByVal windowText As String) As IntPtr

        Dim oChild As IntPtr
        Do
            If (isDTPicker(h) = True) Then
                Return h
            End If
            oChild = Windows.GetWindow(h, GW_CHILD)
            Dim nullhWnd As IntPtr = IntPtr.Zero
            If Not nullhWnd.Equals(oChild) Then
                If (isDTPicker(oChild) = True) Then
                    Return oChild
                End If
                ' Only a non-zero result stops the loop; a miss in the subtree falls through to
                ' the next sibling.
                Dim found As IntPtr = creeper(oChild, windowText)
                If Not nullhWnd.Equals(found) Then
                    Return found
                End If
            End If

            h = Windows.GetWindow(h, GW_HWNDNEXT)
            nullhWnd = IntPtr.Zero
            If nullhWnd.Equals(h) Then
                Exit Do
            End If
        Loop

        Return IntPtr.Zero
    End Function

    ''' <summary>
    ''' Reads up to 250 characters of the window's text into a 251-slot buffer and compares the
    ''' buffer's contents with pnlDateTimePickerText; a CompareTo result of 0 means this window is
    ''' taken as the host.
    ''' </summary>
    Private Function isDTPicker(ByVal h As IntPtr) As Boolean
        'pnlDateTimePicker
        Dim sb As New System.Text.StringBuilder
        Dim textBuffer(250) As Char

        Windows.GetWindowText(h, textBuffer, 250)
        sb.Append(textBuffer)
        If (sb.ToString.CompareTo(pnlDateTimePickerText) = 0) Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

End Module
#Region " Class "
''' <summary>
''' Wraps one date-time picker per instance. The constructor creates it over a Panel and stores its
''' handle in m_ptrHwnd, which hWnd exposes and every method sends messages to. The members mirror
''' the module's but take the handle from the instance.
''' </summary>
Public Class CDTPicker
    ''' <summary>
    ''' Protected so derived classes can reach the handle; it stays IntPtr.Zero when creation
    ''' failed.
    ''' </summary>
    Protected m_ptrHwnd As IntPtr
    Public ReadOnly Property hWnd() As IntPtr
        Get
            Return m_ptrHwnd
        End Get
    End Property


    'DatePicker_API_Constantes:
    'API_Constants for Using Calendar Control
    Private DTPicker_hWnd As Integer
    ''' <summary>
    ''' Same values as the module's constants; those are private to the module, so the class keeps
    ''' its own copies.
    ''' </summary>
    Private Const DATETIMEPICK_CLASS As String = "SysDateTimePick32"
    Private Const ICC_DATE_CLASSES As Integer = &H100
    Private Const MCSC_BACKGROUND As Integer = (0)    'the background color (between months)
    Private Const MCSC_TEXT As Integer = (1)    'the dates
    Private Const MCSC_TITLEBK As Integer = (2)    'background of the title
    Private Const MCSC_TITLETEXT As Integer = (3)
    Private Const MCSC_MONTHBK As Integer = (4)    'background within the month cal
    Private Const MCSC_TRAILINGTEXT As Integer = (5)    'the text color of header & trailing days.

    Private Const DTS_UPDOWN As Integer = (&H1)      'use UPDOWN instead of MONTHCAL
    Private Const DTS_SHOWNONE As Integer = (&H2)      'allow a NONE selection
    Private Const DTS_SHORTDATEFORMAT As Integer = (&H0)      'Shortdate format
    Private Const DTS_LONGDATEFORMAT As Integer = (&H4)      'longdate format
    Private Const DTS_TIMEFORMAT As Integer = (&H9)      'Time Format
    Private Const DTS_APPCANPARSE As Integer = (&H10)     'allow user entered strings (app MUST respond to DTN_USERSTRING)
    Private Const DTS_RIGHTALIGN As Integer = (&H20)     'right-align popup instead of left-align it.

    Private Const DTM_GETSYSTEMTIME As Integer = (4097)
    Private Const DTM_SETSYSTEMTIME As Integer = (4098)
    Private Const DTM_GETRANGE As Integer = (4099)
    Private Const DTM_SETRANGE As Integer = (4100)
    Private Const DTM_SETFORMATA As Integer = (4101)
    Private Const DTM_SETFORMATW As Integer = (4146)
    Private Const DTM_SETMCCOLOR As Integer = (4102)
    Private Const DTM_GETMCCOLOR As Integer = (4103)
    Private Const DTM_GETMONTHCAL As Integer = (4104)
    Private Const DTM_SETMCFONT As Integer = (4105)
    Private Const DTM_GETMCFONT As Integer = (4106)

    Private Const MCM_GETCURSEL As Integer = (4097)
    Private Const MCM_SETCURSEL As Integer = (4098)
    Private Const MCM_GETMAXSELCOUNT As Integer = (4099)
    Private Const MCM_SETMAXSELCOUNT As Integer = (4100)
    Private Const MCM_GETSELRANGE As Integer = (4101)
    Private Const MCM_SETSELRANGE As Integer = (4102)
    Private Const MCM_GETMONTHRANGE As Integer = (4103)
    Private Const MCM_SETDAYSTATE As Integer = (4104)
    Private Const MCM_GETMINREQRECT As Integer = (4105)
    Private Const MCM_SETCOLOR As Integer = (4106)
    Private Const MCM_GETCOLOR As Integer = (4107)
    Private Const MCM_SETTODAY As Integer = (4108)
    Private Const MCM_GETTODAY As Integer = (4109)
    Private Const MCM_HITTEST As Integer = (4110)

    Private Const WS_POPUP As Integer = &H80000000
    Private Const WS_BORDER As Integer = &H800000
    Private Const WS_CHILD As Integer = &H40000000
    Private Const WS_VISIBLE As Integer = &H10000000

    Private Const SWP_NOSIZE As Integer = &H1
    Private Const SWP_NOMOVE As Integer = &H2
    Private Const SWP_NOZORDER As Integer = &H4
    Private Const SWP_NOREDRAW As Integer = &H8
    Private Const SWP_NOACTIVATE As Integer = &H10
    Private Const SWP_FRAMECHANGED As Integer = &H20
    Private Const SWP_SHOWWINDOW As Integer = &H40
    Private Const SWP_HIDEWINDOW As Integer = &H80
    Private Const SWP_NOCOPYBITS As Integer = &H100
    Private Const SWP_NOOWNERZORDER As Integer = &H200

    Private Const GW_HWNDFIRST As Integer = 0
    Private Const GW_HWNDLAST As Integer = 1
    Private Const GW_HWNDNEXT As Integer = 2
    Private Const GW_HWNDPREV As Integer = 3
    Private Const GW_OWNER As Integer = 4
    Private Const GW_CHILD As Integer = 5

    '-----------------------------------------------------------------------
    Private pnlDateTimePickerText As String

    ''' <summary>
    ''' Instance form of the module's DTPicker_SetColor that always targets m_ptrHwnd and returns
    ''' the message result.
    ''' </summary>
    Private Function DTPicker_SetColor(ByVal iColor As Integer, ByVal clr As Integer) As Integer
        Dim ret_value As Integer

        ret_value = SendMessageLNG(m_ptrHwnd, DTM_SETMCCOLOR, iColor, clr)
        Return (ret_value)

    End Function


    ''' <summary>
    ''' Instance form of SetDTP_Format; True means only that no exception was raised. The
    ''' constructor calls it with the default pattern.
    ''' </summary>
    Public Function setFormat(ByVal strFormat As String) As Boolean
        Try
            SendMessageSTR(m_ptrHwnd, DTM_SETFORMATW, 0, CType(strFormat, Char()))
            Return True
        Catch ex As Exception
            Return False
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Reads the picker's value into a new SystemTime and returns ToDBString. A Nothing result
    ''' gives an error box and an empty string; after an exception the function returns Nothing.
    ''' </summary>
    Public Function getDBTime() As String
        Dim stOut As SystemTime
        Try
            stOut = New SystemTime
            SendMessageSystemTime(m_ptrHwnd, DTM_GETSYSTEMTIME, 0, stOut)
            If stOut Is Nothing Then
                MsgBox(getAPI_Error(), MsgBoxStyle.Critical Or MsgBoxStyle.OKOnly, "WinAPI Error")
                Return ""
            Else
                Return stOut.ToDBString
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.OKOnly, "Fout")
        Finally
            stOut = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Works like getDBTime, but the result is formatted by ToDateString.
    ''' </summary>
    Public Function getTime() As String

        Dim stOut As SystemTime
        Try
            stOut = New SystemTime

            SendMessageSystemTime(m_ptrHwnd, DTM_GETSYSTEMTIME, 0, stOut)
            If stOut Is Nothing Then
                MsgBox(getAPI_Error(), MsgBoxStyle.Critical Or MsgBoxStyle.OKOnly, "WinAPI Error")
                Return ""
            Else

                Return stOut.ToDateString


            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.OKOnly, "Fout")
        Finally
            stOut = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Instance form of DTPicker_SetDate: it takes the components of NewDate with DatePart, parses
    ''' them into the UShort fields and sends them to m_ptrHwnd with DTM_SETSYSTEMTIME.
    ''' </summary>
    Public Sub setDate(ByVal NewDate As Date)

        '---------------------------------------------------------------------------
        '
        'setDate : Ajusta a nova Data e hora, utiliza as
        '          apis de baixo nível (Windows CE)
        '
        '---------------------------------------------------------------------------
        Dim s As SystemTime
        s = New SystemTime
        s.Day = UShort.Parse(DatePart(DateInterval.Day, NewDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString)
        s.Month = UShort.Parse(DatePart(DateInterval.Month, NewDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString)
        s.Year = UShort.Parse(DatePart(DateInterval.Year, NewDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString)
        s.Second = UShort.Parse(DatePart(DateInterval.Second, NewDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString)
        s.Minute = UShort.Parse(DatePart(DateInterval.Minute, NewDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString)
        s.Hour = UShort.Parse(DatePart(DateInterval.Hour, NewDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString)
        s.DayOfWeek = UShort.Parse(DatePart(DateInterval.Weekday, NewDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString)

        SendMessageSystemTime(m_ptrHwnd, DTM_SETSYSTEMTIME, 0, s)

    End Sub

    ''' <summary>
    ''' Gets the panel's native handle by making the panel the mouse-capture window, reading
    ''' GetCapture and releasing capture at once. It then creates a picker at 0,0 with the panel's
    ''' width and height. Locking on the panel keeps constructors on other threads from interleaving
    ''' this capture step for the same panel.
    ''' </summary>
    Public Sub New(ByVal objPanel As Panel)

        SyncLock objPanel
            objPanel.Capture = True
            Dim l_hWnd As IntPtr = MouseInputs.GetCapture()
            objPanel.Capture = False

            m_ptrHwnd = Load_DTPicker(l_hWnd, objPanel.Size.Width, objPanel.Size.Height)

            Dim nullHWnd As IntPtr = IntPtr.Zero

            ' The format and the initial value are applied only when creation succeeded, so a
            ' failed construction leaves hWnd at IntPtr.Zero and sends no further messages.
            If Not nullHWnd.Equals(m_ptrHwnd) Then
                ' In this format "HH" is the 24-hour clock, so no AM/PM field is needed. For
                ' example, 14:05 displays as 14:05.
                setFormat("dd/MM/yyyy HH:mm")
                'Other settings such as colors can be applied here

                'Default Today's Date
                setDate(Date.Now)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Same as the module's error formatter; it must be called before another platform call changes
    ''' the last error.
    ''' </summary>
    Private Function getAPI_Error() As String
        Try
            Return "Last WinAPI error No. was: " & CStr(Marshal.GetLastWin32Error())
        Catch ex As Exception
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Same steps as the module overload that takes a host handle, but the handle is kept in
    ''' m_ptrHwnd; on a new instance that field is still IntPtr.Zero, so nothing is destroyed the
    ''' first time.
    ''' </summary>
    Private Function Load_DTPicker(ByVal host_hWnd As IntPtr, ByVal cWidth As Integer, ByVal cHeight As Integer) As IntPtr
        Dim iccex As New InitCommonControlsExType
        iccex.dwSize = Marshal.SizeOf(iccex)
        iccex.dwICC = ICC_DATE_CLASSES
        Dim ret_ok As Boolean = InitCommonControlsEx(iccex)

        Dim nullhWnd As IntPtr = IntPtr.Zero
        If Not nullhWnd.Equals(m_ptrHwnd) Then
            Windows.DestroyWindow(m_ptrHwnd)
        End If
        m_ptrHwnd = Windows.CreateWindowEx(0, DATETIMEPICK_CLASS.ToCharArray,
                               "".ToCharArray,
                               WS_VISIBLE Or WS_CHILD Or WS_BORDER, 0, 0,
                               cWidth,
                               cHeight,
                               host_hWnd, 0, 0, Nothing)

        nullhWnd = IntPtr.Zero
        If nullhWnd.Equals(m_ptrHwnd) Then
            MessageBox.Show("Can't create DTPicker. " & "returned error is: " & Marshal.GetLastWin32Error().ToString, "WinAPI Error")
            Return Nothing
        End If
        Return m_ptrHwnd
    End Function

    ''' <summary>
    ''' Walks h and its following siblings, checking each one and its first child against this
    ''' instance's pnlDateTimePickerText, and returns the first match or IntPtr.Zero.
    ''' </summary>
    Private Function creeper(ByVal h As IntPtr, ByVal windowText As String) As IntPtr

        Dim oChild As IntPtr
        Do
            If (isDTPicker(h) = True) Then
                Return h
            End If
            oChild = Windows.GetWindow(h, GW_CHILD)
            Dim nullhWnd As IntPtr = IntPtr.Zero
            If Not nullhWnd.Equals(oChild) Then
                If (isDTPicker(oChild) = True) Then
                    Return oChild
                End If
                creeper(oChild, windowText)
            End If

            h = Windows.GetWindow(h, GW_HWNDNEXT)
            nullhWnd = IntPtr.Zero
            If nullhWnd.Equals(h) Then
                Exit Do
            End If
        Loop

        Return IntPtr.Zero
    End Function


    ''' <summary>
    ''' Same text comparison as the module's isDTPicker, made against the instance field: up to 250
    ''' characters are read, and a CompareTo result of 0 counts as a match.
    ''' </summary>
    Private Function isDTPicker(ByVal h As IntPtr) As Boolean
        'pnlDateTimePicker
        Dim sb As New System.Text.StringBuilder
        Dim textBuffer(250) As Char

        Windows.GetWindowText(h, textBuffer, 250)
        sb.Append(textBuffer)
        If (sb.ToString.CompareTo(pnlDateTimePickerText) = 0) Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
#End Region

End Namespace
