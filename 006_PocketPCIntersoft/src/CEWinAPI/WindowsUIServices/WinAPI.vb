Imports System.Text
Imports System.Runtime.InteropServices

Namespace CEWinAPI.WindowsUIServices
#Region "Mensajes"
    Public Class MessageQueues
        ''' <summary>
        ''' The eight UShorts follow the SYSTEMTIME order. Because this is a class,
        ''' SendMessageSystemTime passes a pointer to these fields, so their order and types must
        ''' not change. The sequential layout is what lets the desktop marshaller (and Mono's) pass
        ''' a class to native code; the Compact Framework did so without it.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)> _
        Public Class SystemTime
            Public Year As UShort
            Public Month As UShort
            Public DayOfWeek As UShort
            Public Day As UShort
            Public Hour As UShort
            Public Minute As UShort
            Public Second As UShort
            Public MilliSecond As UShort

            ''' <summary>
            ''' Fields are written year first with "-", " ", ":" and "." separators, which is the
            ''' layout DBParse reads back.
            ''' </summary>
            Public Function ToDBString() As String
                Dim sResult As String
                sResult = [String].Format("{0:D4}-{1:D2}-{2:D2} {3:D2}:{4:D2}:{5:D2}.{6:D3}", _
                    Me.Year, Me.Month, Me.Day, _
                    Me.Hour, Me.Minute, Me.Second, Me.MilliSecond)
                Return sResult
            End Function
            ''' <summary>
            ''' This uses the same format as ToDBString with day and year swapped, so the text
            ''' starts with the day. DBParse cannot read it back correctly.
            ''' </summary>
            Public Function ToDateString() As String
                Dim sResult As String
                sResult = [String].Format("{0:D4}-{1:D2}-{2:D2} {3:D2}:{4:D2}:{5:D2}.{6:D3}", _
                    Me.Day.ToString(), Me.Month.ToString(), Me.Year.ToString(), _
                    Me.Hour.ToString(), Me.Minute.ToString(), Me.Second.ToString(), Me.MilliSecond.ToString())
                Return sResult
            End Function
            ''' <summary>
            ''' Parses the layout ToDBString writes, for example "2010-03-07 14:05:09.250" gives
            ''' Year 2010, Month 3, Day 7, Hour 14, Minute 5, Second 9 and MilliSecond 250. Returns
            ''' False instead of throwing when the text is Nothing, has fewer than seven fields, or
            ''' has a field that is not a number from 0 to 65535. Fields assigned before the failing
            ''' one keep their new values. DayOfWeek is never touched.
            ''' </summary>
            Public Function DBParse(ByVal s1 As String) As Boolean

                Try
                    ' Two separators in a row, such as a double space, give an empty field, so
                    ' Parse fails and the method returns False. Fields after the seventh are
                    ' ignored.
                    Dim vStr() As String = s1.Split("-", " ", ":", ".")

                    Me.Year = UShort.Parse(vStr(0))
                    Me.Month = UShort.Parse(vStr(1))
                    Me.Day = UShort.Parse(vStr(2))
                    Me.Hour = UShort.Parse(vStr(3))
                    Me.Minute = UShort.Parse(vStr(4))
                    Me.Second = UShort.Parse(vStr(5))
                    Me.MilliSecond = UShort.Parse(vStr(6))
                    Return True
                Catch ex As Exception
                    Return False
                Finally
                End Try

            End Function
        End Class

        'SendMessage
        Public Declare Ansi Function SendMessage Lib "coredll.dll" Alias "SendMessageW" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        Public Declare Unicode Function SendMessageSTR Lib "Coredll" Alias "SendMessageW" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Char()) As Integer
        Public Declare Ansi Function SendMessageLNG Lib "Coredll" Alias "SendMessageW" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        Public Declare Ansi Function SendMessageSystemTime Lib "Coredll" Alias "SendMessageW" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As SystemTime) As Integer
    End Class
#End Region
End Namespace

Namespace CEWinAPI
#Region "User Interface"
    Public Class UI
        ' For full screen functions
        Public Const SHFS_SHOWTASKBAR As Integer = &H1
        Public Const SHFS_HIDETASKBAR As Integer = &H2
        Public Const SHFS_SHOWSIPBUTTON As Integer = &H4
        Public Const SHFS_HIDESIPBUTTON As Integer = &H8
        Public Const SHFS_SHOWSTARTICON As Integer = &H10
        Public Const SHFS_HIDESTARTICON As Integer = &H20
        <DllImport("aygshell.dll")> _
        Public Shared Function SHFullScreen(ByVal hwndRequester As IntPtr, ByVal dwState As Integer) As Boolean
        End Function
    End Class
#End Region

#Region "Tiempo"
    Public Class Time
        'SetDafeTime
        <DllImport("Coredll.dll")> _
        Public Shared Function SetLocalTime(ByRef st As SystemTime) As Boolean
        End Function

        'FILETIME
        <DllImport("coredll.dll")> _
        Public Shared Function SetFileTime(ByVal hFile As Integer, ByRef lpCreationTime As Int64, ByRef lpLastAccessTime As Int64, ByRef lpLastWriteTime As Int64) As Boolean
        End Function
        <DllImport("coredll.dll")> _
        Public Shared Function GetFileTime(ByVal hFile As Integer, ByRef lpCreationTime As Int64, ByRef lpLastAccessTime As Int64, ByRef lpLastWriteTime As Int64) As Boolean
        End Function
        'Buscar las API´s para convertir de FILETIME en SystemTime se llaman igual pero a través de una buscada en internet te las tendras que bajar e incluir en tu proyecto
        ' pueden ser extraídas los miembros y crear otra estructura no es necesario tenerlas Convert..()
        '************************************************************************************

        'Time structures
        Public Structure SystemTime
            ''' <summary>
            ''' These eight fields follow the SYSTEMTIME order that SetLocalTime reads through
            ''' ByRef, so do not reorder or retype them.
            ''' </summary>
            Public m_uYear As UInt16
            Public m_uMonth As UInt16
            Public m_uDayOfWeek As UInt16
            Public m_uDay As UInt16
            Public m_uHour As UInt16
            Public m_uMinute As UInt16
            Public m_uSecond As UInt16
            Public m_uMilliseconds As UInt16
            ''' <summary>
            ''' DayOfWeek and milliseconds are set to 0. Callers needing milliseconds must set
            ''' m_uMilliseconds after construction.
            ''' </summary>
            Public Sub New(ByVal uYear As UInt16, ByVal uMonth As UInt16, ByVal uDay As UInt16, ByVal uHour As UInt16, ByVal uMinute As UInt16, ByVal uSecond As UInt16)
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
                Dim sResult As String
                sResult = [String].Format("{0:D4}-{1:D2}-{2:D2} {3:D2}:{4:D2}:{5:D2}.{6:D3}", _
                    Me.m_uYear, Me.m_uMonth, Me.m_uDay, _
                    Me.m_uHour, Me.m_uMinute, Me.m_uSecond, Me.m_uMilliseconds)
                Return sResult
            End Function
            Public Function ToDateString() As String
                Dim sResult As String
                sResult = [String].Format("{0:D4}-{1:D2}-{2:D2} {3:D2}:{4:D2}:{5:D2}.{6:D3}", _
                    Me.m_uDay.ToString(), Me.m_uMonth.ToString(), Me.m_uYear.ToString(), _
                    Me.m_uHour.ToString(), Me.m_uMinute.ToString(), Me.m_uSecond.ToString(), Me.m_uMilliseconds.ToString())
                Return sResult
            End Function
            ''' <summary>
            ''' Same rules as the class version: seven numeric fields split on "-", " ", ":" and
            ''' ".". Fields parsed before a failure stay changed, and m_uDayOfWeek is left as it
            ''' was.
            ''' </summary>
            Public Function DBParse(ByVal s1 As String) As Boolean

                Try
                    Dim vStr() As String = s1.Split("-", " ", ":", ".")

                    Me.m_uYear = UInt16.Parse(vStr(0))
                    Me.m_uMonth = UInt16.Parse(vStr(1))
                    Me.m_uDay = UInt16.Parse(vStr(2))
                    Me.m_uHour = UInt16.Parse(vStr(3))
                    Me.m_uMinute = UInt16.Parse(vStr(4))
                    Me.m_uSecond = UInt16.Parse(vStr(5))
                    Me.m_uMilliseconds = UInt16.Parse(vStr(6))
                    Return True
                Catch ex As Exception
                    Return False
                Finally
                End Try

            End Function
        End Structure
    End Class
#End Region

#Region "Proceso"
    Public Class Process
        <DllImport("Coredll")> _
        Public Shared Function CreateProcess(ByVal imageName As String, ByVal cmdLine As String, ByVal lpProcessAttributes As IntPtr, ByVal lpThreadAttributes As IntPtr, ByVal boolInheritHandles As Integer, ByVal dwCreationFlags As Integer, ByVal lpEnvironment As IntPtr, ByVal lpszCurrentDir As IntPtr, ByVal si As IntPtr, ByVal pi As ProcessInfo) As Integer
        End Function
        ' CreateProcess brings in the ProcessInfo structure
        ''' <summary>
        ''' Sequential, as SystemTime above, so that CreateProcess can be handed it and fill it.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)> _
        Public Class ProcessInfo
            Public hProcess As IntPtr
            Public hThread As IntPtr
            Public dwProcessId As IntPtr
            Public dwThreadId As IntPtr
        End Class
    End Class
#End Region

#Region "Sincronización"
    Public Class Synchronization
        ''' <summary>
        ''' WaitForSingleObject returns WAIT_OBJECT_0 when the handle is signalled, and WAIT_TIMEOUT
        ''' when dwMilliseconds runs out first.
        ''' </summary>
        Public Const WAIT_OBJECT_0 As Integer = 0      '  STATUS_WAIT_0 
        Public Const WAIT_TIMEOUT As Integer = 258     '  STATUS_TIMEOUT 
        ''' <summary>
        ''' -1 is 0xFFFFFFFF as a DWORD, which makes the wait never time out.
        ''' </summary>
        Public Const INFINITE As Integer = -1           '  Infinite timeout
        <DllImport("Coredll")> _
        Public Shared Function WaitForSingleObject(ByVal hHandle As IntPtr, ByVal dwMilliseconds As Integer) As Integer
        End Function
        <DllImport("coredll.dll")> _
        Public Shared Function CreateEvent(ByVal lpEventAttributes As Integer, ByVal bManualReset As Integer, ByVal bInitialState As Integer, ByVal lpName As String) As Integer
        End Function
    End Class
#End Region

#Region "Errores"
    Public Class Errors
        ''' <summary>
        ''' dwFlags for FormatMessage: take the text of a system error number.
        ''' </summary>
        Public Const FORMAT_MESSAGE_FROM_SYSTEM As Integer = &H1000

        <DllImport("Coredll")> _
        Public Shared Function GetLastError() As Integer
        End Function
        'COREDLL.dll.FormatMessage
        <DllImport("coredll.dll", EntryPoint:="FormatMessageW", CharSet:=CharSet.Unicode)> _
        Public Shared Function FormatMessage(ByVal dwFlags As Integer, ByVal lpSource As Integer, ByVal dwMessageId As Integer, ByVal dwLanguageId As Integer, ByVal lpBuffer As StringBuilder, ByVal nSize As Integer, ByVal Arguments As Integer) As Integer
        End Function
    End Class
#End Region

    ' WriteFile, ReadFile, CreateFile, CloseHandle required
#Region "Entrada/Salida"
    Public Class FileIO

        'Subset of API constants
        Public Const GENERIC_READ As Integer = &H80000000
        Public Const GENERIC_WRITE As Integer = &H40000000
        Public Const CREATE_ALWAYS As Integer = 2
        Public Const OPEN_EXISTING As Integer = 3
        ''' <summary>
        ''' CreateFile and FindFirstFile return this value on failure, so compare their results
        ''' against it before using the handle.
        ''' </summary>
        Public Const INVALID_HANDLE_VALUE As Integer = -1
        ''' <summary>
        ''' Each read or write moves at most 1024 bytes per call, so this is also the size of the
        ''' buffer to allocate.
        ''' </summary>
        Public Const IO_BUFFER_SIZE As Integer = 1024
        ''' <summary>
        ''' This has the same value as GENERIC_WRITE. It only means "overlapped" when passed in
        ''' dwFlagsAndAttributes, not in dwDesiredAccess.
        ''' </summary>
        Public Const FILE_FLAG_OVERLAPPED As Integer = &H40000000
        Public Const ERROR_IO_PENDING As Integer = 997
        Public Const ERROR_IO_INCOMPLETE As Integer = 996
        Public Const MAX_PATH As Integer = 260

        'File attributes constants
        Public Const FILE_ATTRIBUTE_READONLY As Integer = 1
        Public Const FILE_ATTRIBUTE_HIDDEN As Integer = 2
        Public Const FILE_ATTRIBUTE_SYSTEM As Integer = 4
        Public Const FILE_ATTRIBUTE_DIRECTORY As Integer = 16
        Public Const FILE_ATTRIBUTE_ARCHIVE As Integer = 32
        Public Const FILE_ATTRIBUTE_INROM As Integer = 64
        ''' <summary>
        ''' FILE_ATTRIBUTE_INROM and FILE_ATTRIBUTE_ENCRYPTED share bit 64. OFFLINE and ROMSTATICREF
        ''' share 4096, and NOT_CONTENT_INDEXED and ROMMODULE share 8192. Testing a bit therefore
        ''' cannot tell the two names of a pair apart.
        ''' </summary>
        Public Const FILE_ATTRIBUTE_ENCRYPTED As Integer = 64
        Public Const FILE_ATTRIBUTE_NORMAL As Integer = 128
        Public Const FILE_ATTRIBUTE_TEMPORARY As Integer = 256
        Public Const FILE_ATTRIBUTE_SPARSE_FILE As Integer = 512
        Public Const FILE_ATTRIBUTE_REPARSE_POINT As Integer = 1024
        Public Const FILE_ATTRIBUTE_COMPRESSED As Integer = 2048
        Public Const FILE_ATTRIBUTE_OFFLINE As Integer = 4096
        Public Const FILE_ATTRIBUTE_ROMSTATICREF As Integer = 4096
        Public Const FILE_ATTRIBUTE_NOT_CONTENT_INDEXED As Integer = 8192
        Public Const FILE_ATTRIBUTE_ROMMODULE As Integer = 8192
        Public Const FILE_SHARE_READ As Long = 1

        ''' <summary>
        ''' CreateFile arguments as enums: dwDesiredAccess, dwShareMode, dwCreationDisposition
        ''' and dwFlagsAndAttributes. The values are the Win32 ones of the constants above.
        ''' </summary>
        Public Enum FileAccess As Integer
            GENERIC_READ = &H80000000
            GENERIC_WRITE = &H40000000
        End Enum

        Public Enum FileShare As Integer
            FILE_SHARE_READ = 1
        End Enum

        Public Enum FILE_SHARE As Integer
            FILE_SHARE_NONE = 0
        End Enum

        Public Enum CreationDisposition As Integer
            CREATE_ALWAYS = 2
            OPEN_EXISTING = 3
        End Enum

        Public Enum OPEN_STATE As Integer
            OPEN_EXISTING = 3
        End Enum

        ''' <summary>
        ''' Holds the access right as well as the disposition, as cDateTime.SetFechaFichero uses
        ''' it for both arguments of CreateFile.
        ''' </summary>
        Public Enum ECreationFileDisposition As Integer
            GENERIC_WRITE = &H40000000
            OPEN_EXISTING = 3
        End Enum

        Public Enum FileAttributes As Integer
            FILE_ATTRIBUTE_NORMAL = 128
        End Enum

        Public Enum EFileAttributes As Integer
            FILE_ATTRIBUTE_NORMAL = 128
        End Enum

        'DllImport
        <DllImport("coredll.dll")> _
        Public Shared Function FlushFileBuffers(ByVal hFile As Integer) As Boolean
        End Function
        <DllImport("coredll.dll")> _
        Public Shared Function WriteFile(ByVal hFile As Integer, ByVal Buffer() As Byte, ByVal nNumberOfBytesToWrite As Integer, ByRef lpNumberOfBytesWritten As Integer, ByRef lpOverlapped As OVERLAPPED) As Integer
        End Function
        <DllImport("coredll.dll")> _
        Public Shared Function ReadFile(ByVal hFile As Integer, ByVal Buffer() As Byte, ByVal nNumberOfBytesToRead As Integer, ByRef lpNumberOfBytesRead As Integer, ByRef lpOverlapped As OVERLAPPED) As Integer
        End Function
        <DllImport("coredll.dll")> _
        Public Shared Function CreateFile(ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, ByVal dwShareMode As Integer, ByVal lpSecurityAttributes As Integer, ByVal dwCreationDisposition As Integer, ByVal dwFlagsAndAttributes As Integer, ByVal hTemplateFile As Integer) As Integer
        End Function
        <DllImport("coredll.dll")> _
        Public Shared Function CloseHandle(ByVal hObject As Integer) As Integer
        End Function
        <DllImport("coredll")> _
        Public Shared Function FindFirstFile(ByVal lpszMask As String, ByVal ff As Byte()) As Integer
        End Function
        <DllImport("coredll.dll")> _
        Public Shared Function FindNextFile(ByVal hFindFile As Integer, ByVal ff As Byte()) As Boolean
        End Function
        <DllImport("coredll.dll")> _
        Public Shared Function FindClose(ByVal hFindFile As Integer) As Integer
        End Function
        <DllImport("coredll.dll")> _
        Public Shared Function GetFileInformationByHandle(ByVal hFile As Integer, ByVal ff As Byte()) As Integer
        End Function
        'Win32 API structures
        Public Class WIN32_FIND_DATA
            ''' <summary>
            ''' The upper bound is 559, so the buffer holds 560 bytes. The offsets read below start
            ''' at 0 (attributes), 4, 12 and 20 (the three FILETIMEs), 28 and 32 (size) and 40
            ''' (name).
            ''' </summary>
            Private data(559) As Byte

            ''' <summary>
            ''' Returns the internal array itself rather than a copy, so a native call given this
            ''' buffer fills the same bytes the properties read afterwards.
            ''' </summary>
            Public ReadOnly Property DataBuffer() As Byte()
                Get
                    Return data
                End Get
            End Property

            ' DWORD dwFileAttributes variable contains the attributes of a file..
            Public ReadOnly Property dwFileAttributes() As Integer
                Get
                    Return System.BitConverter.ToInt32(data, 0)
                End Get

            End Property
            ' FILETIME ftCreationTime variable describes the time when the file was created.
            Public ReadOnly Property ftCreationTime() As DateTime
                Get
                    Dim ft As Int64 = BitConverter.ToInt64(data, 4)
                    ' DateTime.FromFileTime converts to local time and throws for a negative
                    ' FILETIME value.
                    Dim dateTime__1 As DateTime = DateTime.FromFileTime(ft)
                    Return dateTime__1
                End Get
            End Property
            ' FILETIME ftLastAccessTime variable describes the time when the file was last accessed.
            Public ReadOnly Property ftLastAccessTime() As DateTime
                Get
                    Dim ft As Int64 = BitConverter.ToInt64(data, 12)
                    Dim dateTime__1 As DateTime = DateTime.FromFileTime(ft)
                    Return dateTime__1
                End Get
            End Property
            ' FILETIME ftLastWriteTime variable describes the time when the file was last written to, truncated, or overwritten.
            Public ReadOnly Property ftLastWriteTime() As DateTime
                Get
                    Dim ft As Int64 = BitConverter.ToInt64(data, 20)
                    Dim dateTime__1 As DateTime = DateTime.FromFileTime(ft)
                    Return dateTime__1
                End Get
            End Property
            ' Possible DWORD dwFileSize variable contains the size of a file.
            Public ReadOnly Property nFileSize() As Long
                Get
                    ' The two DWORDs at offsets 28 and 32 together cover the eight bytes between
                    ' the last FILETIME and the name.
                    Return (CLng(System.BitConverter.ToUInt32(data, 28)) << 32) + CLng(System.BitConverter.ToUInt32(data, 32))
                End Get

            End Property
            ' WCHAR cFileName[MAX_PATH] variable contains the name of a file
            Public ReadOnly Property cFileName() As String
                Get
                    ' this buffer will hold the entire Win32 FileName
                    Dim myPath As String = ""
                    ' this buffer will hold a single byte read from the win32 stream
                    Dim myChar As String
                    ' returns the conversion from byte Array to string .. this might have some extra blank spaces between char elements
                    Dim value As String = System.Text.Encoding.Unicode.GetString(data, 40, MAX_PATH * 2)
                    ' this is to get rid of any extraa blank spaces that's already padded on the string by default
                    Dim newVal As String = value.TrimEnd(New [Char]() {Chr(0)})
                    ' traverse the file name array
                    For p As Integer = 0 To newVal.Length - 1
                        ' get every char out
                        myChar = newVal.Substring(p, 1)
                        ' if char is null break.. this is the EOS
                        If Asc(myChar) = 0 Then
                            ' The loop stops at the first NUL, so any characters after an embedded
                            ' terminator are dropped even though TrimEnd kept them.
                            Exit For
                        End If
                        ' append every non-null char to the buffer
                        myPath += myChar
                    Next p

                    ' return the final path
                    Return myPath
                End Get
            End Property
        End Class
        Public Class BY_HANDLE_FILE_INFORMATION
            ''' <summary>
            ''' The upper bound is 52, so the buffer holds 53 bytes. The last field is at offset 48
            ''' and ends at byte 52.
            ''' </summary>
            Private data(52) As Byte
            Public ReadOnly Property DataBuffer() As Byte()
                Get
                    Return data
                End Get
            End Property
            Public ReadOnly Property dwFileAttributes() As Integer
                Get
                    Return System.BitConverter.ToInt32(data, 0)
                End Get
            End Property

            Public ReadOnly Property ftCreationTime() As DateTime
                Get
                    ' FILETIME structure is a 64bit number... let us create a 64bit value in .NET
                    Dim ft As Int64 = BitConverter.ToInt64(data, 4)
                    ' convert the 64 bit number to .NET Windows corresponding datetime system
                    Dim dateTime__1 As DateTime = DateTime.FromFileTime(ft)
                    Return dateTime__1
                End Get

            End Property

            Public ReadOnly Property ftLastAccessTime() As DateTime
                Get
                    ' FILETIME structure is a 64bit number... let us create a 64bit value in .NET
                    Dim ft As Int64 = BitConverter.ToInt64(data, 12)
                    ' convert the 64 bit number to .NET Windows corresponding datetime system
                    Dim dateTime__1 As DateTime = DateTime.FromFileTime(ft)
                    Return dateTime__1
                End Get

            End Property

            Public ReadOnly Property ftLastWriteTime() As DateTime
                Get
                    ' FILETIME structure is a 64bit number... let us create a 64bit value in .NET
                    Dim ft As Int64 = BitConverter.ToInt64(data, 20)
                    ' convert the 64 bit number to .NET Windows corresponding datetime system
                    Dim dateTime__1 As DateTime = DateTime.FromFileTime(ft)
                    Return dateTime__1
                End Get

            End Property
            Public ReadOnly Property dwVolumeSerialNumber() As Integer
                Get
                    Return System.BitConverter.ToInt32(data, 28)
                End Get
            End Property
            ''' <summary>
            ''' In this layout the high size DWORD comes before the low one. A full size is High *
            ''' 2^32 + Low, read as unsigned.
            ''' </summary>
            Public ReadOnly Property nFileSizeHigh() As Integer
                Get
                    Return System.BitConverter.ToInt32(data, 32)
                End Get
            End Property
            Public ReadOnly Property nFileSizeLow() As Integer
                Get
                    Return System.BitConverter.ToInt32(data, 36)
                End Get
            End Property

            Public ReadOnly Property nNumberOfLinks() As Integer
                Get
                    Return System.BitConverter.ToInt32(data, 40)
                End Get
            End Property

            ''' <summary>
            ''' Together with nFileIndexLow and dwVolumeSerialNumber, this identifies the file on
            ''' its volume.
            ''' </summary>
            Public ReadOnly Property nFileIndexHigh() As Integer
                Get
                    Return System.BitConverter.ToInt32(data, 44)
                End Get
            End Property

            Public ReadOnly Property nFileIndexLow() As Integer
                Get
                    Return System.BitConverter.ToInt32(data, 48)
                End Get
            End Property
        End Class
        ''' <summary>
        ''' Offset and OffsetHigh together form the 64-bit file position. hEvent is the event
        ''' handle, from CreateEvent, that is signalled when an overlapped operation ends.
        ''' </summary>
        Public Structure OVERLAPPED
            Public Internal As Integer
            Public InternalHigh As Integer
            Public Offset As Integer
            Public OffsetHigh As Integer
            Public hEvent As Integer
        End Structure

    End Class
#End Region

#Region "Series"
    ' Comm Port Manipulation
    ' SetupComm, GetCommState,  SetCommState, 
    ' SetCommTimeouts, GetCommTimeouts, ClearCommError,
    ' WaitCommEvent, EscapeCommunication,  GetCommModemStatus, 
    ' Purge, Existence, API
    ' GetCommMask
    ' SetCommMask
    ' --------------------------------------------------
    Public Class Comm

        ''' <summary>
        ''' PurgeComm accepts an OR of these bits. They have the same values as the PurgeBuffers
        ''' enum, so either set can be used.
        ''' </summary>
        Public Const PURGE_RXABORT As Integer = 2
        Public Const PURGE_RXCLEAR As Integer = 8
        Public Const PURGE_TXABORT As Integer = 1
        Public Const PURGE_TXCLEAR As Integer = 4

        ''' <summary>
        ''' The same PurgeComm bits as an enum; add them to clear both queues.
        ''' </summary>
        Public Enum PurgeCommFlags As Integer
            PURGE_TXCLEAR = &H4
            PURGE_RXCLEAR = &H8
        End Enum

        ''' <summary>
        ''' nFunc values for EscapeCommFunction that raise or drop the RTS and DTR lines.
        ''' </summary>
        Public Enum EscapeCommFlags As Integer
            SETRTS = 3
            CLRRTS = 4
            SETDTR = 5
            CLRDTR = 6
        End Enum

        ' DCB Structure: this structure contains the Com Port current configuration.
        ' Almost all fields of this structure should be set for reliable communication
        Public Enum eStopBits
            ONESTOPBIT = 0
            ONE5STOPBITS = 1
            TWOSTOPBITS = 2
        End Enum

        Public Enum eParity
            NOPARITY = 0
            ODDPARITY = 1
            EVENPARITY = 2
            MARKPARITY = 3
            SPACEPARITY = 4
        End Enum

        Public Enum eBaudRate
            CBR_110 = 110
            CBR_300 = 300
            CBR_600 = 600
            CBR_1200 = 1200
            CBR_2400 = 2400
            CBR_4800 = 4800
            CBR_9600 = 9600
            CBR_14400 = 14400
            CBR_19200 = 19200
            CBR_38400 = 38400
            CBR_56000 = 56000
            CBR_57600 = 57600
            CBR_115200 = 115200
            CBR_128000 = 128000
            CBR_256000 = 256000
        End Enum
        ''' <summary>
        ''' Field order and sizes are the layout SetCommState and GetCommState marshal, so adding,
        ''' removing or reordering a field changes what the driver sees.
        ''' </summary>
        Public Structure DCB
            Public DCBlength As Integer
            Public BaudRate As Integer
            ' fBinary, fParity, fOutxCtsFlow, fOutxDsrFlow, fDtrControl, fDsrSensitivity,
            ' fTXContinueOnXoff, fOutX, fInX, fErrorChar, fNull, fRtsControl, fAbortOnError and
            ' fDummy are bit fields that share this one DWORD, so the structure is 28 bytes.
            Public fBitFields As Integer
            Public wReserved As Short
            Public XonLim As Short
            Public XoffLim As Short
            Public ByteSize As Byte
            Public Parity As Byte
            Public StopBits As Byte
            Public XonChar As Char
            Public XoffChar As Char
            Public ErrorChar As Char
            Public EofChar As Char
            Public EvtChar As Char
            Public wReserved1 As Short
        End Structure

        <DllImport("coredll.dll")> _
        Public Shared Function SetCommState(ByVal hCommDev As Integer, ByRef lpDCB As Comm.DCB) As Integer
        End Function
        <DllImport("coredll.dll")> _
        Public Shared Function GetCommState(ByVal hCommDev As Integer, ByRef lpDCB As Comm.DCB) As Integer
        End Function
        ''' <summary>
        ''' These bits are read from the value GetCommModemStatus writes. Test each one with And,
        ''' because several can be set at once.
        ''' </summary>
        <Flags()> _
        Public Enum ModemStatusBits
            ' < 1 Yes  0 Not
            ClearToSendOn = &H10
            DataSetReadyOn = &H20
            RingIndicatorOn = &H40
            CarrierDetect = &H80
        End Enum
        ''' <summary>
        ''' Pass these values as nFunc to EscapeCommFunction. Each call performs exactly one action.
        ''' </summary>
        Public Enum Lines
            SetRts = 3
            ClearRts = 4
            SetDtr = 5
            ClearDtr = 6
            ResetDev = 7
            SetBreak = 8
            ClearBreak = 9
        End Enum

        '<<<<<<<<<<<<<<<<<<<<<<< SET/GET COM PORT PARAMETERS >>>>>>>>>>>>>>>>>>>>>
        ' The following two functions are designed to Set and Retrieve the Com's 
        ' configuration info. The SetupComm function first sets I/O buffer size
        ' for the Com PORt and reserves memory for this PORT driver structures.
        ' Good communication demands rather large [4096] input and output buffers.

        <DllImport("coredll.dll")> _
        Public Shared Function SetupComm(ByVal hFile As Integer, ByVal dwInQueue As Integer, ByVal dwOutQueue As Integer) As Integer
        End Function
        ' <<<<<<<<<<<<<<  WATCH OUT >>>>>>>>>>>>>>>>>>>>>
        ' if SetupComm returns SUCCESS then GetLastError() returns Error_IO_PENDING.. this can normally
        '   be called on a blocking file handle. This happens because Comm Events (Serial WaitCommEvent()
        '   operation) works in Non-Blocking mode. If the Comm handle is opened on NON-BLOCKING mode
        '   then GetLastError() can return 997.. in other cases it might return your PLATFORM specific
        '   value ... 
        <DllImport("coredll.dll")> _
        Public Shared Function SetCommTimeouts(ByVal hFile As Integer, ByRef lpCommTimeouts As Comm.COMMTIMEOUTS) As Integer
        End Function
        <DllImport("coredll.dll")> _
        Public Shared Function GetCommTimeouts(ByVal hFile As Integer, ByRef lpCommTimeouts As Comm.COMMTIMEOUTS) As Integer
        End Function
        ' Clear OverFlow states and other status.
        <DllImport("coredll.dll")> _
        Public Shared Function ClearCommError(ByVal hFile As Integer, ByRef lpErrors As Integer, ByVal l As Integer) As Integer
        End Function
        ' clears the buffer.. normally purges the device driver's buffer structure
        <DllImport("coredll.dll")> _
        Public Shared Function PurgeComm(ByVal hFile As Integer, ByVal dwFlags As Integer) As Integer
        End Function
        ' Purge Buffer commands and flags
        Public Enum PurgeBuffers
            TxClear = &H4
            TxAbort = &H1
            RXClear = &H8
            RXAbort = &H2
        End Enum
        ' pinform a previously opened COM port to setup itself again .. or cancel any activity
        <DllImport("coredll.dll")> _
        Public Shared Function EscapeCommFunction(ByVal nCid As Integer, ByVal nFunc As Integer) As Integer
        End Function
        ' asynchronous wait.. this must be a non-blocking port and the FILE_FLAG_OVERLAPPED flag
        '    must be passed on the CreateFile call
        <DllImport("coredll.dll")> _
        Public Shared Function WaitCommEvent(ByVal hFile As Integer, ByRef Mask As EventMasks, ByRef lpOverlap As FileIO.OVERLAPPED) As Integer
        End Function
        ' retrieves the modem status control register
        <DllImport("coredll.dll")> _
        Public Shared Function GetCommModemStatus(ByVal hFile As Integer, ByRef lpModemStatus As Integer) As Boolean
        End Function
        '***************************************************************************************
        ' set/get mask implementation
        <Flags()> _
        Public Enum EventMasks
            RxChar = &H1
            RXFlag = &H2
            TxBufferEmpty = &H4
            ClearToSend = &H8
            DataSetReady = &H10
            ReceiveLine = &H20
            [Break] = &H40
            StatusError = &H80
            Ring = &H100
        End Enum
        ' instead of directly calling WaitCommEvent, would it be nice to specify which events to wait for??
        <DllImport("coredll.dll")> _
        Public Shared Function SetCommMask(ByVal hFile As Integer, ByVal lpEvtMask As Integer) As Integer
        End Function
        ' Timout Strucutres
        ' This structure contains the COMM port read, write timeouts.
        Public Structure COMMTIMEOUTS
            Public ReadIntervalTimeout As Integer
            Public ReadTotalTimeoutMultiplier As Integer
            Public ReadTotalTimeoutConstant As Integer
            Public WriteTotalTimeoutMultiplier As Integer
            Public WriteTotalTimeoutConstant As Integer
        End Structure
        ''' <summary>
        ''' dcbx is embedded by value, so this structure's layout depends on DCB's layout.
        ''' </summary>
        Public Structure COMMCONFIG
            Dim dwSize As Integer
            Dim wVersion As Short
            Dim wReserved As Short
            Dim dcbx As DCB
            Dim dwProviderSubType As Integer
            Dim dwProviderOffset As Integer
            Dim dwProviderSize As Integer
            Dim wcProviderData As Byte
        End Structure

    End Class
#End Region

End Namespace
