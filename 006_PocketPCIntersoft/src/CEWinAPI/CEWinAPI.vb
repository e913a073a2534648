' Declares P/Invoke bindings for Windows CE system libraries, grouped into classes by area:
' CryptoAPI, common controls, system information and power, GDI device contexts, the soft input
' panel, RAS dialing, and local memory. Most members are external entry points or the constants
' and structures passed to them, so callers fill the structures, make the native call and check
' its return value themselves. The native CryptoAPI requires a fixed order of calls: acquire a
' context, create and feed a hash, derive a key from it, destroy the hash, encrypt or decrypt,
' then destroy the key and release the context. Several structures have a size field that the
' caller must set before the call.
Imports System.Runtime.InteropServices

Namespace CEWinAPI

    ''' <summary>
    ''' Raw CryptoAPI bindings from coredll.dll. Handles are 32-bit Integers, and functions that
    ''' create a handle return it through a ByRef argument. Return values follow the Win32 BOOL
    ''' convention: nonzero on success and zero on failure, with the reason available from
    ''' GetLastError.
    ''' </summary>
    Public Class CryptoAPI

        Public Const CRYPT_NEWKEYSET As Integer = &H8
        Public Const CRYPT_MACHINE_KEYSET As Integer = &H20
        ''' <summary>
        ''' &amp;HF0000000 does not fit in a positive Integer, so VB gives this literal the negative
        ''' value -268435456, but the bit pattern passed to the API is still F0000000.
        ''' </summary>
        Public Const CRYPT_VERIFYCONTEXT As Integer = &HF0000000
        ''' <summary>
        ''' The provider name ends in an explicit null character, in addition to the terminator that
        ''' marshalling adds.
        ''' </summary>
        Public Const MS_DEF_PROV As String = _
                "Microsoft Base Cryptographic Provider v1.0" & vbNullChar
        Public Const PROV_RSA_FULL As Integer = 1
        ''' <summary>
        ''' 3 * 2^13 = 24576 = &amp;H6000. The class, type and SID constants occupy separate bit
        ''' ranges, so they can be combined with Or.
        ''' </summary>
        Public Const ALG_CLASS_DATA_ENCRYPT As Integer = (3 * 2 ^ 13)
        Public Const ALG_CLASS_HASH As Integer = (4 * 2 ^ 13)
        Public Const ALG_TYPE_ANY As Integer = (0)
        Public Const ALG_TYPE_BLOCK As Integer = (3 * 2 ^ 9)
        Public Const ALG_TYPE_STREAM As Integer = (4 * 2 ^ 9)
        Public Const ALG_SID_RC2 As Integer = 2
        Public Const ALG_SID_RC4 As Integer = 1
        Public Const ALG_SID_MD5 As Integer = 3
        ''' <summary>
        ''' &amp;H8000 Or 0 Or 3 gives &amp;H8003.
        ''' </summary>
        Public Const CALG_MD5 As Integer = (ALG_CLASS_HASH Or ALG_TYPE_ANY Or ALG_SID_MD5)
        ''' <summary>
        ''' &amp;H6000 Or &amp;H600 Or 2 gives &amp;H6602.
        ''' </summary>
        Public Const CALG_RC2 As Integer = (ALG_CLASS_DATA_ENCRYPT Or ALG_TYPE_BLOCK Or ALG_SID_RC2)
        ''' <summary>
        ''' &amp;H6000 Or &amp;H800 Or 1 gives &amp;H6801.
        ''' </summary>
        Public Const CALG_RC4 As Integer = (ALG_CLASS_DATA_ENCRYPT Or ALG_TYPE_STREAM Or ALG_SID_RC4)
        ''' <summary>
        ''' This is the algorithm handed to key derivation or generation, so changing it here
        ''' changes it for every caller that uses the constant.
        ''' </summary>
        Public Const ENCRYPT_ALGORITHM As Integer = CALG_RC4
        ''' <summary>
        ''' RC4 is a stream cipher, so ciphertext is the same length as plaintext and needs no
        ''' padding.
        ''' </summary>
        Public Const ENCRYPT_BLOCK_SIZE As Integer = 1
        Public Const CRYPT_EXPORTABLE As Integer = &H1

        ''' <summary>
        ''' These numbers are defined by this class and are not values returned by any CryptoAPI
        ''' call.
        ''' </summary>
        Public Const ERR_CRYPTOINVALIDINPUTBUFFER As Integer = 100
        Public Const ERR_CRYPTOINITILIZEFAILED As Integer = 101

        ''' <summary>
        ''' A Declare without a charset modifier marshals String arguments as ANSI. Flags such as
        ''' CRYPT_NEWKEYSET or CRYPT_VERIFYCONTEXT go in dwFlags. On success, phProv holds the
        ''' provider handle that later calls need and that CryptReleaseContext must free.
        ''' </summary>
        Public Declare Function CryptAcquireContext Lib "coredll.dll" ( _
            ByRef phProv As Integer, _
            ByVal pszContainer As String, _
            ByVal pszProvider As String, _
            ByVal dwProvType As Integer, _
            ByVal dwFlags As Integer) As Integer

        ''' <summary>
        ''' hSessionKey is 0 for a plain (unkeyed) hash such as CALG_MD5. phHash receives the hash
        ''' object, which must later be freed with CryptDestroyHash.
        ''' </summary>
        Public Declare Function CryptCreateHash Lib "coredll.dll" ( _
            ByVal hProv As Integer, _
            ByVal Algid As Integer, _
            ByVal hSessionKey As Integer, _
            ByVal dwFlags As Integer, _
            ByRef phHash As Integer) As Integer

        ''' <summary>
        ''' The string is marshalled to a native buffer, and dwDataLen sets how many bytes of that
        ''' buffer are hashed.
        ''' </summary>
        Public Declare Function CryptHashData Lib "coredll.dll" ( _
            ByVal hHash As Integer, _
            ByVal pbData As String, _
            ByVal dwDataLen As Integer, _
            ByVal dwFlags As Integer) As Integer

        ''' <summary>
        ''' Derives a session key of type Algid, for example ENCRYPT_ALGORITHM, from the current
        ''' hash value. The hash can be destroyed afterwards without affecting the key, which must
        ''' be released with CryptDestroyKey.
        ''' </summary>
        Public Declare Function CryptDeriveKey Lib "coredll.dll" ( _
            ByVal hProv As Integer, _
            ByVal Algid As Integer, _
            ByVal hBaseData As Integer, _
            ByVal dwFlags As Integer, _
            ByRef hSessionKey As Integer) As Integer


        Public Declare Function CryptDestroyHash Lib "coredll.dll" ( _
            ByVal hHash As Integer) As Integer


        ''' <summary>
        ''' pbData is encrypted in place. pdwDataLen holds the plaintext length on input and the
        ''' ciphertext length on output, and dwBufLen is the array's capacity; with RC4 the two
        ''' lengths are equal. Final is nonzero for the last or only chunk.
        ''' </summary>
        Public Declare Function CryptEncrypt Lib "coredll.dll" ( _
            ByVal hSessionKey As Integer, _
            ByVal hHash As Integer, _
            ByVal Final As Integer, _
            ByVal dwFlags As Integer, _
            ByVal pbData() As Byte, _
            ByRef pdwDataLen As Integer, _
            ByVal dwBufLen As Integer) As Integer

        Public Declare Function CryptDestroyKey Lib "coredll.dll" ( _
            ByVal hSessionKey As Integer) As Integer

        Public Declare Function CryptReleaseContext Lib "coredll.dll" ( _
            ByVal hProv As Integer, _
            ByVal dwFlags As Integer) As Integer

        ''' <summary>
        ''' Decrypts pbData in place. pdwDataLen goes in as the ciphertext length and comes back as
        ''' the plaintext length; no capacity argument is needed because decryption does not make
        ''' the data longer.
        ''' </summary>
        Public Declare Function CryptDecrypt Lib "coredll.dll" ( _
            ByVal hSessionKey As Integer, _
            ByVal hHash As Integer, _
            ByVal Final As Integer, _
            ByVal dwFlags As Integer, _
            ByVal pbData() As Byte, _
            ByRef pdwDataLen As Integer) As Integer

        ''' <summary>
        ''' pdwDataLen is in/out: the buffer size goes in and the number of bytes written comes
        ''' back.
        ''' </summary>
        Public Declare Function CryptGetKeyParam Lib "coredll.dll" (ByVal hSessionKey As Integer, _
        ByVal dwParam As Integer, ByVal pbData As String, ByRef pdwDataLen As Integer, _
        ByVal dwFlags As Integer) As Integer

        '    +*************************************************************
        '    *** CryptSetKeyParam
        '    +*************************************************************
        Public Declare Function CryptSetKeyParam Lib "coredll.dll" (ByVal hSessionKey As Integer, _
        ByVal dwParam As Integer, ByVal pbData As String, _
        ByVal dwFlags As Integer) As Integer

        Public Declare Function CryptGenRandom Lib "coredll.dll" (ByVal hProv As Integer, _
        ByVal dwLen As Integer, ByVal pbBuffer As String) As Integer

        '    +*************************************************************
        '    *** CryptGenKey
        '    +*************************************************************
        Public Declare Function CryptGenKey Lib "coredll.dll" (ByVal hProv As Integer, _
        ByVal Algid As Integer, ByVal dwFlags As Integer, ByRef hSessionKey As Integer) As Integer

        ''' <summary>
        ''' Usually called twice: first to learn the required size through pdwDataLen, then with an
        ''' array of that size. An MD5 hash value is 16 bytes.
        ''' </summary>
        Public Declare Function CryptGetHashParam Lib "coredll.dll" (ByVal hHash As Integer, _
        ByVal dwParam As Integer, ByVal pbData() As Byte, ByRef pdwDataLen As Integer, _
        ByVal dwFlags As Integer) As Integer

        Public Declare Function CryptSetHashParam Lib "coredll.dll" (ByVal hHash As Integer, _
        ByVal dwParam As Integer, ByVal pbData As String, ByVal dwFlags As Integer) As Integer

        ''' <summary>
        ''' Follows the same two-step pattern: a call with Nothing for pbData returns the needed
        ''' size in pdwDataLen.
        ''' </summary>
        Public Declare Function CryptExportKey Lib "coredll.dll" (ByVal hSessionKey As Integer, _
        ByVal hExpKey As Integer, ByVal dwBlobType As Integer, ByVal dwFlags As Integer, _
        ByVal pbData() As Byte, ByRef pdwDataLen As Integer) As Integer

        '        +*************************************************************
        '    *** CryptImportKey
        '    +*************************************************************
        Public Declare Function CryptImportKey Lib "coredll.dll" (ByVal hProv As Integer, _
        ByVal pbData() As Byte, ByVal dwDataLen As Integer, ByVal hPubKey As Integer, _
        ByVal dwFlags As Integer, ByRef phKey As Integer) As Integer

        '    +*************************************************************
        '    *** CryptGetUserKey
        '    +*************************************************************
        Public Declare Function CryptGetUserKey Lib "coredll.dll" (ByVal hProv As Integer, _
        ByVal dwKeySpec As Integer, ByRef phUserKey As Integer) As Integer

        '    +*************************************************************
        '    *** CryptSignHash
        '    +*************************************************************
        Public Declare Function CryptSignHash Lib "coredll.dll" Alias "CryptSignHashA" ( _
        ByVal hHash As Integer, ByVal dwKeySpec As Integer, ByVal sDescription As String, _
        ByVal dwFlags As Integer, ByVal pbSignature() As Byte, ByRef pdwSigLen As Integer) As Integer


        '    ' DWORD WINAPI CryptVerifySignature(HCRYPTHASH hHash, // Handle of the signature hash object
        '    '      BYTE *pbSignature, // The address of the signature data
        '    '      DWORD dwSigLen, // The length of the signature data
        '    '      HCRYPTKEY hPubKey, // The handle of the public key
        '    '      LPCTSTR sDescription // The string representation of the data to which the signature applies
        '    '      DWORD dwFlags // Control flags.
        '    ');
        Public Declare Function CryptVerifySignature Lib "coredll.dll" Alias "CryptVerifySignatureA" ( _
        ByVal hHash As Integer, ByVal pbSignature As String, ByVal dwSigLen As Integer, _
        ByVal hPubKey As Integer, ByVal sDescription As String, ByVal dwFlags As Integer) As Integer

        '    ' DWORD GetLastError(void);
        Public Declare Function GetLastError Lib "coredll.dll" () As Integer

    End Class

    Public Class ShellCommonControls

        ''' <summary>
        ''' Before the call, set dwSize to 8 (the structure's size in bytes) and dwICC to the flags
        ''' for the control classes to register.
        ''' </summary>
        Public Structure InitCommonControlsExType
            Dim dwSize As Integer
            Dim dwICC As Integer
        End Structure

        ''' <summary>
        ''' The library name has no extension and relies on the loader appending .dll. Returns True
        ''' when the requested classes were registered.
        ''' </summary>
        Public Declare Function InitCommonControlsEx Lib "Commctrl" ( _
        ByRef init As InitCommonControlsExType) As Boolean

    End Class

    Public Class SystemInformation

        ''' <summary>
        ''' With Unicode layout the 128-character szCSDVersion takes 256 bytes, so the structure is
        ''' 5 × 4 + 256 = 276 bytes. dwOSVersionInfoSize must be set to that size, for example via
        ''' Marshal.SizeOf, before calling GetVersionExCE.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
        Public Structure OSVERSIONINFO
            Dim dwOSVersionInfoSize As Integer
            Dim dwMajorVersion As Integer
            Dim dwMinorVersion As Integer
            Dim dwBuildNumber As Integer
            Dim dwPlatformId As UInteger
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=128)> _
            Dim szCSDVersion As String
        End Structure

        ''' <summary>
        ''' The members take the implicit values 0 to 3 in this order, matching dwPlatformId, so
        ''' VER_PLATFORM_WIN32_CE is 3. Reordering them would break comparisons.
        ''' </summary>
        Public Enum PlatformType
            VER_PLATFORM_WIN32s
            VER_PLATFORM_WIN32_WINDOWS
            VER_PLATFORM_WIN32_NT
            VER_PLATFORM_WIN32_CE
        End Enum

        ''' <summary>
        ''' These codes are compared against SYSTEM_INFO.dwProcessorType. The &amp; suffix makes
        ''' each literal a Long, and every value still fits the enum's default Integer type.
        ''' </summary>
        Public Enum ProcessorType
            PROCESSOR_INTEL_386 = 386&
            PROCESSOR_INTEL_486 = 486&
            PROCESSOR_INTEL_PENTIUM = 586&
            PROCESSOR_INTEL_PENTIUMII = 686&
            PROCESSOR_INTEL_IA64 = 2200&
            PROCESSOR_MIPS_R4000 = 4000&
            PROCESSOR_ALPHA_21064 = 21064&
            PROCESSOR_PPC_403 = 403&
            PROCESSOR_PPC_601 = 601&
            PROCESSOR_PPC_603 = 603&
            PROCESSOR_PPC_604 = 604&
            PROCESSOR_PPC_620 = 620&
            PROCESSOR_HITACHI_SH3 = 10003&
            PROCESSOR_HITACHI_SH3E = 10004&
            PROCESSOR_HITACHI_SH4 = 10005&
            PROCESSOR_MOTOROLA_821 = 821&
            PROCESSOR_SHx_SH3 = 103&
            PROCESSOR_SHx_SH4 = 104&
            PROCESSOR_STRONGARM = 2577&
            PROCESSOR_ARM720 = 1824&
            PROCESSOR_ARM820 = 2080&
            PROCESSOR_ARM920 = 2336&
            PROCESSOR_ARM_7TDMI = 70001&
        End Enum

        ''' <summary>
        ''' Compared against SYSTEM_INFO.wProcessorArchitecture. Unknown is &amp;HFFFF, the largest
        ''' UInt16 value.
        ''' </summary>
        Public Enum ProcessorArchitecture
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
        ''' Passed as uiAction to SystemParametersInfo. Both actions fill pvParam with text, and
        ''' iParam carries the size of that buffer in bytes.
        ''' </summary>
        Public Enum SystemParametersInfoOptions
            SPI_GETPLATFORMTYPE = 257
            SPI_GETOEMINFO = 258
        End Enum


        ''' <summary>
        ''' Fields follow the native order and sizes; the address fields are 32-bit Integers, so
        ''' this layout assumes 32-bit pointers.
        ''' </summary>
        Public Structure SYSTEM_INFO
            Dim wProcessorArchitecture As UInt16
            Dim wReserved As UInt16
            Dim dwPageSize As UInt32
            Dim lpMinimumApplicationAddress As Integer
            Dim lpMaximumApplicationAddress As Integer
            Dim dwActiveProcessorMask As UInt32
            Dim dwNumberOfProcessors As UInt32
            Dim dwProcessorType As UInt32
            Dim dwAllocationGranularity As UInt32
            Dim wProcessorLevel As UInt16
            Dim wProcessorRevision As UInt16
        End Structure

#Region "System Power Status"
        ''' <summary>
        ''' Each group of four bytes keeps the following Integer fields 4-byte aligned, giving 24
        ''' bytes with no padding, which matches the native layout.
        ''' </summary>
        Public Structure SYSTEM_POWER_STATUS
            Dim ACLineStatus As Byte
            Dim BatteryFlag As Byte
            Dim BatteryPercent As Byte
            Dim Reserved1 As Byte
            Dim BatteryLifeTime As Integer
            Dim BatteryFullTime As Integer
            Dim Reserved2 As Byte
            Dim BackupBatteryFlag As Byte
            Dim BackupBatteryPercent As Byte
            Dim Reserved3 As Byte
            Dim BackupBatteryLifeTime As Integer
            Dim BackupBatteryFullTime As Integer

        End Structure
        <DllImport("coredll.dll", EntryPoint:="GetSystemPowerStatusEx")> _
        Private Shared Function GetSystemPowerStatusExNative( _
                        ByRef lpSystemPowerStatus As SYSTEM_POWER_STATUS, _
                        ByVal fUpdate As Integer) As Integer
        End Function

        ''' <summary>
        ''' Always passes fUpdate = 1 so the native call fetches current data from the battery
        ''' driver rather than cached values. Returns nonzero on success and zero on failure.
        ''' </summary>
        Public Shared Function GetSystemPowerStatusEx( _
                        ByRef lpSystemPowerStatus As _
                        SYSTEM_POWER_STATUS _
                                                ) As Integer
            Return GetSystemPowerStatusExNative(lpSystemPowerStatus, 1)
        End Function
#End Region

        ''' <summary>
        ''' The caller allocates pvParam. Returns True on success.
        ''' </summary>
        <DllImport("coredll.dll")> _
        Public Shared Function SystemParametersInfo( _
                   ByVal uiAction As SystemParametersInfoOptions, _
                   ByVal iParam As Integer, _
                   ByVal pvParam As Byte(), _
                   ByVal fWinIni As Integer) As Boolean
        End Function

        ' kernel_io_control.vb
        Public Shared METHOD_BUFFERED As Integer = 0
        ''' <summary>
        ''' These are Shared fields, not constants, and Shared initializers run in declaration
        ''' order. IOCTL_HAL_GET_DEVICEID is computed from them once at type initialization, so it
        ''' must stay below them, and changing them later does not change it.
        ''' </summary>
        Public Shared FILE_ANY_ACCESS As Integer = 0
        Public Shared FILE_DEVICE_HAL As Integer = &H101  '(&H101 << 16)
        ''' <summary>
        ''' (&amp;H101 &lt;&lt; 16) Or (0 &lt;&lt; 14) Or 84 Or 0 = &amp;H1010054, which is
        ''' 16842836.
        ''' </summary>
        Public Shared IOCTL_HAL_GET_DEVICEID As Integer = _
            (FILE_DEVICE_HAL << 16) Or (FILE_ANY_ACCESS << 14) Or 84 Or METHOD_BUFFERED

        ''' <summary>
        ''' Pass IntPtr.Zero and 0 when no input buffer is needed. BlpBytesReturned receives the
        ''' number of bytes written to lpOutBuf, and SetLastError lets Marshal.GetLastWin32Error
        ''' explain a False result.
        ''' </summary>
        <DllImport("coredll.dll", SetLastError:=True)> _
        Public Shared Function KernelIoControl( _
                ByVal dwIoControlCode As Int32, _
                ByVal lpInBuf As IntPtr, _
                ByVal nInBufSize As Int32, _
                ByVal lpOutBuf() As Byte, _
                ByVal nOutBufSize As Int32, _
                ByRef BlpBytesReturned As Int32 _
            ) As Boolean
        End Function


        ''' <summary>
        ''' Fills pSI in place; there is no return value to check.
        ''' </summary>
        <DllImport("coredll", SetLastError:=True)> _
        Public Shared Sub GetSystemInfo( _
                            ByRef pSI As SYSTEM_INFO _
                        )
        End Sub

        ''' <summary>
        ''' EntryPoint maps the managed name GetVersionExCE to the native GetVersionEx. Set
        ''' dwOSVersionInfoSize first, or the call fails.
        ''' </summary>
        <DllImport("coredll", EntryPoint:="GetVersionEx", SetLastError:=True)> _
        Public Shared Function GetVersionExCE( _
                    ByRef lpVersionInformation As OSVERSIONINFO _
        ) As Boolean
        End Function

        ''' <summary>
        ''' Resets the system idle timer so the device does not suspend. One call only restarts the
        ''' countdown, so it must be repeated more often than the suspend timeout.
        ''' </summary>
        Public Declare Sub SystemIdleTimerReset Lib "coredll" ()

    End Class

    Public Class GDI
        ''' <summary>
        ''' GetDeviceCaps index that returns the colour depth in bits per pixel.
        ''' </summary>
        Public Const BITSPIXEL As Integer = 12

        <DllImport("coredll.dll")> _
        Public Shared Function GetDeviceCaps(ByVal hdc As IntPtr, ByVal nIndex As Int32) As Int32
        End Function
        ''' <summary>
        ''' GetDC(IntPtr.Zero) returns the screen's device context. Each context obtained must be
        ''' returned with ReleaseDC.
        ''' </summary>
        <DllImport("coredll.dll")> _
        Public Shared Function GetDC(ByVal windowHandle As IntPtr) As IntPtr
        End Function
        <DllImport("coredll.dll")> _
        Public Shared Function ReleaseDC(ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As Int32
        End Function
    End Class

    Public Class InputPanel

        Public Structure RECT
            Public left As Integer
            Public top As Integer
            Public right As Integer
            Public bottom As Integer
        End Structure

        ''' <summary>
        ''' Set cbSize to 48 (4 + 4 + 16 + 16 + 4 + 4 bytes) before calling SipGetInfo or
        ''' SipSetInfo. rcVisibleDesktop is the screen area the input panel does not cover.
        ''' </summary>
        Public Structure SIPINFO
            Public cbSize As Integer
            Public fdwFlags As Integer
            Public rcVisibleDesktop As RECT
            Public rcSipRect As RECT
            Public dwImDataSize As Integer
            Public pvImData As Integer
        End Structure

        Public Enum SIPStatus
            SIPF_OFF = 0
            SIPF_ON = 1
        End Enum

        ''' <summary>
        ''' Shows or hides the soft input panel; returns nonzero on success.
        ''' </summary>
        <DllImport("coredll.dll")> _
        Public Shared Function SipShowIM(ByVal i As SIPStatus) As Int32
        End Function
        <DllImport("coredll.dll")> _
        Public Shared Function SipSetInfo(ByRef pSipInfo As SIPINFO) As Boolean
        End Function
        <DllImport("coredll.dll")> _
        Public Shared Function SipGetInfo(ByRef pSipInfo As SIPINFO) As Boolean
        End Function
    End Class

    Public Class Networking


        Public Structure rasDialParams
            Public dwSize As Integer
        End Structure

        ''' <summary>
        ''' rasDialParam is a raw pointer, so the caller marshals the parameter block itself.
        ''' hRasConn must be 0 on entry and receives the connection handle that RasHangUp later
        ''' closes. Returns 0 on success or a RAS error code.
        ''' </summary>
        <DllImport("coredll.dll", SetLastError:=True)> _
        Public Shared Function RasDial(ByVal dialExtensions As Integer, _
                                                                    ByVal phoneBookPath As Integer, _
                                                                    ByVal rasDialParam As IntPtr, _
                                                                    ByVal NotifierType As Integer, _
                                                                    ByVal notifier As Integer, _
                                                                    ByRef hRasConn As Integer) As Integer
        End Function

        <DllImport("coredll.dll", SetLastError:=True)> _
        Public Shared Function RasHangUp(ByVal hRasConn As Integer) As Integer
        End Function

    End Class

    Public Class MemoryManagement

        ''' <summary>
        ''' LocalAlloc flags: LPTR is fixed memory filled with zeros.
        ''' </summary>
        Public Const LMEM_FIXED As Integer = &H0
        Public Const LMEM_ZEROINIT As Integer = &H40
        ''' <summary>
        ''' &amp;H0 Or &amp;H40 = &amp;H40.
        ''' </summary>
        Public Const LPTR As Integer = LMEM_FIXED Or LMEM_ZEROINIT

        ''' <summary>
        ''' SetLastError lets Marshal.GetLastWin32Error explain an IntPtr.Zero result.
        ''' </summary>
        <DllImport("coredll.dll", SetLastError:=True)> _
        Public Shared Function LocalAlloc(ByVal uFlags As Integer, ByVal uBytes As Integer) As IntPtr
        End Function

        ''' <summary>
        ''' cb bytes of zeroed local memory, or IntPtr.Zero when the allocation fails.
        ''' </summary>
        Public Shared Function AllocHLocal(ByVal cb As Integer) As IntPtr
            ' The block is native memory that the garbage collector does not track, so the caller
            ' owns it and must free it.
            Return LocalAlloc(LPTR, cb)
        End Function

    End Class

End Namespace
