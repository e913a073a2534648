' Shared helpers that report facts about the device and the runtime. These are fixed version
' strings, the platform name from SystemParametersInfo, and wrappers for the OS system and version
' queries. The device ID is formatted as hex from a HAL ioctl, the monochrome setting is read from
' configuration, and the .NET Compact Framework release is mapped from the runtime build number.
' The helpers are independent and share no state apart from the two version fields.
Imports System.Runtime.InteropServices
Imports PocketPC.Intersoft.CEWinAPI.SystemInformation
Imports PocketPC.Intersoft.Database.Tablas.Configuracion

Namespace Intersoft.Tools.PocketPC
Public Class CSystemInfo

    Public Enum eNETCFVersion
        eNETCF_RTM = 1
        eNETCF_SP1 = 2
        eNETCF_SP2 = 3
        eNETCF_SP3 = 4
        eNETCF_Unknown = 99
    End Enum

#Region "Variables"
    Protected Shared g_Version As String = "3.0"
    Protected Shared g_strCompilationNumber As String = "20060308-0000"
#End Region


#Region "Propiedades"
    Public Shared ReadOnly Property Version() As String
        Get
            Return g_Version
        End Get
    End Property

    Public Shared ReadOnly Property CompilationNumber() As String
        Get
            ' The stored compilation number is returned with " d" appended.
            Return g_strCompilationNumber & " d"
        End Get
    End Property
#End Region

#Region "Constantes"
#End Region

#Region "Funcions Esponja"
    '----------------------------------------------------------------
    Public Shared Function GetPlatformName(ByVal info As SystemParametersInfoOptions) As String
        Dim strPlatform As String = String.Empty
        ' The array has 129 bytes. The whole buffer is decoded as UTF-16, so characters after the
        ' name's terminator stay in the returned string.
        Dim bytePlatform(128) As Byte
        If (SystemParametersInfo(info, bytePlatform.Length, bytePlatform, 0)) Then
            strPlatform = System.Text.Encoding.Unicode.GetString(bytePlatform, 0, bytePlatform.Length)
        End If
        Return strPlatform
    End Function

    Public Shared Sub GetSystemInformation(ByRef psi As SYSTEM_INFO)
        GetSystemInfo(psi)
    End Sub

    Public Shared Sub GetVersionEx(ByRef osvi As OSVERSIONINFO)
        ' The size field must be filled before the call so the API knows which structure layout it
        ' was given.
        osvi.dwOSVersionInfoSize = Marshal.SizeOf(osvi)
        Dim bRes As Boolean = GetVersionExCE(osvi)
    End Sub


    '/*******************************************************************
    '/*                GetDeviceID() 
    '/*/// --------------------------------------------------------------
    '/*
    '/* This function returns the GUID of the  Windows CE device on 
    '/* which it is run.
    '*******************************************************************/
    Public Shared Function GetDeviceID() As String
        Dim dwOutBytes As Integer
        Dim dwStructSize As Integer
        Dim dwOffsetPresetIDBytes As Integer
        Dim dwSizePresetIDBytes As Integer
        Dim dwOffsetPlatformIDBytes As Integer
        Dim dwSizePlatformIDBytes As Integer
        Dim sbResult As New System.Text.StringBuilder

        ' The array gets 257 elements because VB bounds are inclusive, while only 256 is passed as
        ' the output size.
        Dim buffSize As Integer = 256
        Dim buff(buffSize) As Byte

        dwOutBytes = 0

        buff(0) = 0
        buff(1) = 1

        KernelIoControl(IOCTL_HAL_GET_DEVICEID, IntPtr.Zero, 0, _
            buff, buffSize, dwOutBytes)

        ' Three 32-bit integers are read from byte offsets 4, 12 and 16. The first is used as the
        ' start of a 10-byte block formatted like a GUID, and the other two as the offset and
        ' length of the trailing bytes.
        dwStructSize = BitConverter.ToInt32(buff, 4)
        dwOffsetPresetIDBytes = BitConverter.ToInt32(buff, 12)
        dwSizePresetIDBytes = BitConverter.ToInt32(buff, 16)

        ' For example, if the integer at offset 4 is 20, bytes 20-23 give the 8-digit group and
        ' bytes 24-29 give three 4-digit groups, each ending in a dash.
        sbResult.Append(String.Format("{0:X8}-{1:X4}-{2:X4}-{3:X4}-", BitConverter.ToInt32(buff, dwStructSize), BitConverter.ToInt16(buff, dwStructSize + 4), BitConverter.ToInt16(buff, dwStructSize + 6), BitConverter.ToInt16(buff, dwStructSize + 8)))

        Dim i As Integer

        ' Each trailing byte adds two hex digits; a length of 0 adds nothing, so the result then
        ' ends with a dash.
        For i = dwOffsetPresetIDBytes To dwOffsetPresetIDBytes + dwSizePresetIDBytes - 1
            sbResult.Append(String.Format("{0:X2}", buff(i)))
        Next

        Return sbResult.ToString
    End Function

    ''' <summary>
    ''' Only the exact value "S" counts as monochrome; any other value, including lowercase "s" or
    ''' Nothing, gives False.
    ''' </summary>
    Public Shared Function IsMonocromo() As Boolean
        Dim strMonocromo As String

        CDatosConfigData.GetEsMonocromo(strMonocromo)
        If strMonocromo = "S" Then
            Return True
        End If
        Return False
    End Function

    Public Shared Function VersionNETCF() As eNETCFVersion
        Dim intMajor As Integer = System.Environment.Version.Major
        Dim intMinor As Integer = System.Environment.Version.Minor
        Dim intBuild As Integer = System.Environment.Version.Build

        ' Only runtime 1.0 with one of four exact build numbers is recognised; for example
        ' 1.0.3316 gives eNETCF_SP2, while any 2.x runtime gives eNETCF_Unknown.
        If intMajor = 1 Then
            If intMinor = 0 Then
                Select Case intBuild
                    Case 2268
                        Return eNETCFVersion.eNETCF_RTM
                    Case 3111
                        Return eNETCFVersion.eNETCF_SP1
                    Case 3316
                        Return eNETCFVersion.eNETCF_SP2
                    Case 4292
                        Return eNETCFVersion.eNETCF_SP3
                End Select
            End If
        End If
        Return eNETCFVersion.eNETCF_Unknown
    End Function

    '----------------------------------------------------------------
#End Region
End Class 'CSystemInfo
End Namespace 'PocketPC.Intersoft.Tools.PocketPC
