' Platform invoke declarations for Windows CE system calls, grouped into classes by area: common
' controls, system and power information, device contexts, the soft input panel and dial-up
' networking. Most structures are passed ByRef so the native call fills them in place. By the
' usual Win32 rule, the size field of a structure (dwSize, cbSize, dwOSVersionInfoSize) is set by
' the caller, typically from Marshal.SizeOf, before the call. Handles and pointers are held in
' 32-bit Integer or IntPtr values.
Imports System.Runtime.InteropServices

Namespace Intersoft.CEWinAPI
''' <summary>
''' InitCommonControlsEx reads dwSize and dwICC; with two Integer fields, Marshal.SizeOf gives the 8
''' bytes that dwSize should carry.
''' </summary>
Public Class ShellCommonControls
    Public Structure InitCommonControlsExType
        Public dwSize As Integer ' size of this structure
        Public dwICC As Integer ' flags indicating which classes to be initialized
    End Structure

    Declare Function InitCommonControlsEx Lib "Commctrl" (ByRef init As InitCommonControlsExType) As Boolean
End Class

Public Class SystemInformation
    ''' <summary>
    ''' The Unicode charset and the ByValTStr of 128 characters place szCSDVersion inline, so the
    ''' structure is 5 * 4 + 128 * 2 = 276 bytes. The GetVersionExCE declaration below depends on
    ''' this layout.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
    Public Structure OSVERSIONINFO
        Public dwOSVersionInfoSize As Int32
        Public dwMajorVersion As Int32
        Public dwMinorVersion As Int32
        Public dwBuildNumber As Int32
        Public dwPlatformId As UInt32
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=128)> _
        Public szCSDVersion As String
    End Structure
    ''' <summary>
    ''' The address fields are 32-bit Integers, so this layout matches only a 32-bit process.
    ''' GetSystemInfo fills every field.
    ''' </summary>
    Public Structure SYSTEM_INFO
        Public wProcessorArchitecture As UInt16
        Public wReserved As UInt16
        Public dwPageSize As UInt32
        Public lpMinimumApplicationAddress As Integer
        Public lpMaximumApplicationAddress As Integer
        Public dwActiveProcessorMask As UInt32
        Public dwNumberOfProcessors As UInt32
        Public dwProcessorType As UInt32
        Public dwAllocationGranularity As UInt32
        Public wProcessorLevel As UInt16
        Public wProcessorRevision As UInt16
    End Structure
    ''' <summary>
    ''' The byte fields come in runs of four, so every Integer falls on a 4-byte boundary: 4 + 8 + 4
    ''' + 8 = 24 bytes, with no hidden padding.
    ''' </summary>
    Public Structure SYSTEM_POWER_STATUS
        Public ACLineStatus As Byte
        Public BatteryFlag As Byte
        Public BatteryPercent As Byte
        Public Reserved1 As Byte
        Public BatteryLifeTime As Integer
        Public BatteryFullTime As Integer
        Public Reserved2 As Byte
        Public BackupBatteryFlag As Byte
        Public BackupBatteryPercent As Byte
        Public Reserved3 As Byte
        Public BackupBatteryLifeTime As Integer
        Public BackupBatteryFullTime As Integer
    End Structure
    ''' <summary>
    ''' These values are compared with SYSTEM_INFO.wProcessorArchitecture, which is a UInt16, so
    ''' Unknown (&amp;HFFFF) equals 65535 there.
    ''' </summary>
    Public Enum ProcessorArchitecture As Integer
        Intel = 0
        MIPS = 1
        Alpha = 2
        PPC = 3
        SHX = 4
        ARM = 5
        IA64 = 6
        Alpha64 = 7
        Unknown = &HFFFF
    End Enum
    ''' <summary>
    ''' These values are matched against SYSTEM_INFO.dwProcessorType.
    ''' </summary>
    Enum ProcessorType As Integer
        PROCESSOR_INTEL_386 = 386
        PROCESSOR_INTEL_486 = 486
        PROCESSOR_INTEL_PENTIUM = 586
        PROCESSOR_INTEL_PENTIUMII = 686
        PROCESSOR_INTEL_IA64 = 2200
        PROCESSOR_MIPS_R4000 = 4000
        PROCESSOR_ALPHA_21064 = 21064
        PROCESSOR_PPC_403 = 403
        PROCESSOR_PPC_601 = 601
        PROCESSOR_PPC_603 = 603
        PROCESSOR_PPC_604 = 604
        PROCESSOR_PPC_620 = 620
        PROCESSOR_HITACHI_SH3 = 10003
        PROCESSOR_HITACHI_SH3E = 10004
        PROCESSOR_HITACHI_SH4 = 10005
        PROCESSOR_MOTOROLA_821 = 821
        PROCESSOR_SHx_SH3 = 103
        PROCESSOR_SHx_SH4 = 104
        PROCESSOR_STRONGARM = 2577
        PROCESSOR_ARM720 = 1824
        PROCESSOR_ARM820 = 2080
        PROCESSOR_ARM920 = 2336
        PROCESSOR_ARM_7TDMI = 70001
    End Enum ' ProcessorType
    ''' <summary>
    ''' These are uiAction codes for SystemParametersInfo; the result is written into the caller's
    ''' pvParam byte array.
    ''' </summary>
    Enum SystemParametersInfoOptions As Integer
        SPI_GETPLATFORMTYPE = &H101
        SPI_GETOEMINFO = &H102
    End Enum
    <DllImport("coredll.dll", EntryPoint:="GetSystemPowerStatusEx")> _
    Private Shared Function GetSystemPowerStatusExNative( _
          ByRef lpSystemPowerStatus As SYSTEM_POWER_STATUS, _
          ByVal fUpdate As Integer) As Integer
    End Function
    ''' <summary>
    ''' The wrapper always passes 1 for fUpdate, so each call asks for current values rather than
    ''' cached ones. A nonzero result means success.
    ''' </summary>
    Public Shared Function GetSystemPowerStatusEx( _
          ByRef lpSystemPowerStatus As SYSTEM_POWER_STATUS) As Integer
        Return GetSystemPowerStatusExNative(lpSystemPowerStatus, 1)
    End Function
    <DllImport("coredll.dll")> _
    Public Shared Function SystemParametersInfo( _
             ByVal uiAction As SystemParametersInfoOptions, _
             ByVal iParam As Integer, _
             ByVal pvParam() As Byte, _
             ByVal fWinIni As Integer) As Boolean
    End Function

    ''' <summary>
    ''' SetLastError lets a failed call be examined with Marshal.GetLastWin32Error. lpOutBuf must
    ''' hold at least nOutBufSize bytes.
    ''' </summary>
    <DllImport("coredll.dll", SetLastError:=True)> _
    Public Shared Function KernelIoControl(ByVal dwIoControlCode As Integer, ByVal lpInBuf As IntPtr, ByVal nInBufSize As Integer, ByVal lpOutBuf As Byte(), ByVal nOutBufSize As Integer, ByRef BlpBytesReturned As Integer) As Boolean
    End Function
    ''' <summary>
    ''' These are Shared fields, not constants. IOCTL_HAL_GET_DEVICEID is computed once, from the
    ''' values these fields have at type initialization.
    ''' </summary>
    Public Shared METHOD_BUFFERED As Integer = 0
    Public Shared FILE_ANY_ACCESS As Integer = 0
    Public Shared FILE_DEVICE_HAL As Integer = 257
    ''' <summary>
    ''' With the values above: 257 &lt;&lt; 16 = 16842752 and 21 &lt;&lt; 2 = 84, which gives
    ''' 16842836 (&amp;H01010054).
    ''' </summary>
    Public Shared IOCTL_HAL_GET_DEVICEID As Integer = (FILE_DEVICE_HAL << 16) Or (FILE_ANY_ACCESS << 14) Or (21 << 2) Or (METHOD_BUFFERED)

    <DllImport("coredll", SetLastError:=True)> _
    Public Shared Sub GetSystemInfo(ByRef pSI As SYSTEM_INFO)
    End Sub
    ''' <summary>
    ''' The Unicode layout of OSVERSIONINFO must match this entry point, so szCSDVersion comes back
    ''' as wide characters.
    ''' </summary>
    <DllImport("coredll", EntryPoint:="GetVersionEx", SetLastError:=True)> _
    Public Shared Function GetVersionExCE( _
            ByRef lpVersionInformation As OSVERSIONINFO) As Boolean
    End Function
    ''' <summary>
    ''' These values are compared with OSVERSIONINFO.dwPlatformId once GetVersionExCE has filled it.
    ''' </summary>
    Enum PlatformType As Integer
        VER_PLATFORM_WIN32s = 0
        VER_PLATFORM_WIN32_WINDOWS = 1
        VER_PLATFORM_WIN32_NT = 2
        VER_PLATFORM_WIN32_CE = 3
    End Enum
    ''' <summary>
    ''' This resets the system idle timer, so it has to be called repeatedly to keep the device from
    ''' idling.
    ''' </summary>
    Public Declare Sub SystemIdleTimerReset Lib "coredll" ()
End Class

''' <summary>
''' Each device context obtained with GetDC is returned with ReleaseDC. BITSPIXEL is the nIndex that
''' GetDeviceCaps uses to report bits per pixel.
''' </summary>
Public Class GDI
    <DllImport("coredll.dll")> _
    Public Shared Function GetDeviceCaps( _
            ByVal hdc As System.IntPtr, _
            ByVal nIndex As Integer) As Integer
    End Function
    Public Const BITSPIXEL = 12
    <DllImport("coredll.dll")> _
    Public Shared Function GetDC( _
            ByVal windowHandle As System.IntPtr) As System.IntPtr
    End Function
    <DllImport("coredll.dll")> _
    Public Shared Function ReleaseDC( _
            ByVal hWnd As System.IntPtr, _
            ByVal hDC As System.IntPtr) As Integer
    End Function
End Class

Public Class InputPanel
    Enum SIPStatus As Integer
        SIPF_OFF = 0
        SIPF_ON = &H1
    End Enum
    Structure RECT
        Public left As Integer
        Public top As Integer
        Public right As Integer
        Public bottom As Integer
    End Structure 'RECT

    ''' <summary>
    ''' cbSize must be 4 + 4 + 16 + 16 + 4 + 4 = 48 before SipGetInfo or SipSetInfo is called. The
    ''' usual sequence is to get the info, change it, then set it.
    ''' </summary>
    Structure SIPINFO
        Public cbSize As Integer
        Public fdwFlags As Integer
        Public rcVisibleDesktop As RECT
        Public rcSipRect As RECT
        Public dwImDataSize As Integer
        Public pvImData As Integer
    End Structure
    ' Show the input panel
    <DllImport("coredll.dll")> _
    Public Shared Function SipShowIM( _
            ByVal i As SIPStatus) As Integer
    End Function

    ' Set the information for the input panel
    <DllImport("coredll.dll")> _
    Public Shared Function SipSetInfo( _
                    ByRef pSipInfo As SIPINFO) As Boolean
    End Function
    ' Get the information for the input panel
    <DllImport("coredll.dll")> _
    Public Shared Function SipGetInfo( _
                    ByRef pSipInfo As SIPINFO) As Boolean
    End Function

End Class

Public Class Networking
    ''' <summary>
    ''' Only the 4-byte size header is declared here. InterRAS.DialRAS uses Marshal.SizeOf of this
    ''' structure as the header size and writes the remaining fields by hand.
    ''' </summary>
    Structure rasDialParams
        Public dwSize As Integer
    End Structure
    ''' <summary>
    ''' The Integer parameters take pointers and handles as 32-bit values. A return of 0 means
    ''' success, and hRasConn receives the connection handle.
    ''' </summary>
    <DllImport("coredll.dll", SetLastError:=True)> _
    Public Shared Function RasDial( _
            ByVal dialExtensions As Integer, _
            ByVal phoneBookPath As Integer, _
            ByVal rasDialParam As System.IntPtr, _
            ByVal NotifierType As Integer, _
            ByVal notifier As Integer, _
            ByRef hRasConn As Integer) As Integer
    End Function

    <DllImport("coredll.dll", SetLastError:=True)> _
    Public Shared Function RasHangUp( _
            ByVal hRasConn As Integer) As Integer
    End Function
End Class
End Namespace
