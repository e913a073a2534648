' Gathers identifiers for the device and turns them into encrypted codes. GetVolumenInfo reads a
' volume serial number for each directory under the root, then appends a device ID entry and an
' IMEI entry. GetVolumeInfo tries existing files through GetVolumeByOpeningFile before creating a
' temporary file. GetVolumeEncryptedCode keeps the entries with nonzero serials and encrypts one
' formatted string per entry with CCryptoReplace1. Failures come back as IErrorDesc objects
' instead of exceptions, and a lookup that fails marks itself with -1 or 0 so later steps can skip
' it.
Option Strict Off
Option Explicit On 
Imports System.Runtime.InteropServices
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.CEWinAPI.FileIO
Imports PocketPC.Intersoft.IO
Imports PocketPC.Intersoft.CEWinAPI.SystemInformation
Imports PocketPC.Intersoft.Crypto
Imports PocketPC.Intersoft.Devices

Namespace Intersoft.IO
    Public Class CVolumeInfo

        ''' <summary>
        ''' Read-only pair of a serial number and a name; for volumes the name is the directory
        ''' path, for the other entries it is a fixed label such as DEVICEID, WAPRO or EMAI.
        ''' </summary>
        Public Class CVolumenData
            Protected m_dwSerial As Integer
            Protected m_strVolumeName As String

            Public ReadOnly Property Serial() As Integer
                Get
                    Return m_dwSerial
                End Get
            End Property

            Public ReadOnly Property Nombre() As String
                Get
                    Return m_strVolumeName
                End Get
            End Property

            Public Sub New(ByVal dwSerial As Integer, ByVal strVolumeName As String)
                m_dwSerial = dwSerial
                m_strVolumeName = strVolumeName
            End Sub
        End Class

        ''' <summary>
        ''' Typed collection whose add and remove report errors through an error descriptor instead
        ''' of throwing, while Item casts directly and lets an out-of-range index throw.
        ''' </summary>
        Public Class CVolumenDataList
            Inherits System.Collections.CollectionBase

            Public Function Agregar(ByVal vd As CVolumenData) As IErrorDesc
                Dim objErr As New CErrorDesc
                Dim strSource As String = "CVolumenDataList::Agregar()"
                Try
                    InnerList.Add(vd)
                Catch ex As Exception
                    objErr.Publish(ex, strSource)
                End Try
                Agregar = objErr
            End Function

            Public Function Quitar(ByVal vd As CVolumenData) As IErrorDesc
                Dim objErr As New CErrorDesc
                Dim strSource As String = "CVolumenDataList::Quitar()"
                Try
                    ' ArrayList.Remove does nothing when vd is not in the list, so removing an
                    ' absent entry reports no error.
                    InnerList.Remove(vd)
                Catch ex As Exception
                    objErr.Publish(ex, strSource)
                End Try
                Quitar = objErr
            End Function

            Public Function Item(ByVal Index As Integer) As CVolumenData
                Item = CType(InnerList.Item(Index), CVolumenData)
            End Function
        End Class

        ''' <summary>
        ''' Fills EncryptedCode with one encrypted string per entry whose Serial is nonzero, in list
        ''' order, up to nine. Each plain string is a one-based position digit, the serial as eight
        ''' uppercase hex digits, then the entry name; for example, the first entry with serial
        ''' &amp;H1A2B and name \Storage Card becomes 100001A2B\Storage Card before encryption. An
        ''' error from GetVolumenInfo is returned as is and leaves EncryptedCode untouched.
        ''' </summary>
        Public Shared Function GetVolumeEncryptedCode(ByRef EncryptedCode As String()) As PocketPC.Intersoft.Errors.IErrorDesc
            Dim objErr As New CErrorDesc
            Dim strSource As String = "frmVenta::OnBuscarArticulo"

            Try
                Dim m_cVolumenDataList As CVolumenDataList
                objErr = GetVolumenInfo(m_cVolumenDataList)
                If objErr.IsError Then
                    Return objErr
                End If
                Dim vd As CVolumeInfo.CVolumenData
                Dim I As Integer = 0
                Dim numVolumenes As Integer = 0
                For Each vd In m_cVolumenDataList
                    If vd.Serial <> 0 Then
                        numVolumenes = numVolumenes + 1
                    End If
                Next
                ' With no nonzero serial, one code is built from CLicenciaEngine.VolumenLibre with
                ' position 1 and the name Volumen1; ReDim gives upper bound 1, so only element 0
                ' is filled.
                If numVolumenes = 0 Then
                    ReDim EncryptedCode(1)
                    Dim S As String = Licencia.CLicenciaEngine.VolumenLibre.ToString("X")

                    S = 1 & S.PadLeft(8, "0") & "Volumen1"
                    Dim objCrypto As ICrypto = New CCryptoReplace1
                    Dim strOut As String
                    objCrypto.Encrypt(S, strOut)
                    EncryptedCode(0) = strOut
                    Return objErr
                Else
                    ' ReDim takes an upper bound, so the array has numVolumenes + 1 slots and any
                    ' slot past the filled ones stays Nothing.
                    ReDim EncryptedCode(numVolumenes)
                End If
                For Each vd In m_cVolumenDataList
                    If vd.Serial <> 0 Then
                        Dim S As String = vd.Serial.ToString("X")

                        ' + binds tighter than &, so I + 1 is added as a number before
                        ' concatenation; a negative serial already prints as eight hex digits, so
                        ' PadLeft only widens smaller values.
                        S = I + 1 & S.PadLeft(8, "0") & vd.Nombre
                        Dim objCrypto As ICrypto = New CCryptoReplace1
                        Dim strOut As String
                        objCrypto.Encrypt(S, strOut)
                        EncryptedCode(I) = strOut
                        I = I + 1
                        ' Stopping at nine keeps the position prefix to a single digit.
                        If I = 9 Then
                            Exit For
                        End If
                    End If
                Next
            Catch ex As Exception
                objErr.Publish(ex, strSource)
            End Try
            Return objErr
        End Function

        ''' <summary>
        ''' Replaces objCol with a new list. The list holds one entry per root directory whose
        ''' lookup did not return -1, named by paths such as \Storage Card, then the DEVICEID or
        ''' WAPRO entry, then EMAI. GetDeviceID and GetIMEI publish their own failures, which do not
        ''' change the error returned here.
        ''' </summary>
        Public Shared Function GetVolumenInfo(ByRef objCol As CVolumenDataList) As PocketPC.Intersoft.Errors.IErrorDesc
            Dim objErr As New CErrorDesc
            Dim intVolSer As Integer
            Dim strSource As String = "CVolumeInfo:GetVolumeInfo"
            Dim strVolumeName As String

            Dim fd As New CEWinAPI.FileIO.WIN32_FIND_DATA
            Dim bhfi As New CEWinAPI.FileIO.BY_HANDLE_FILE_INFORMATION

            If Not (objCol Is Nothing) Then
                objCol = Nothing
            End If

            Try
                Dim directories As String() = System.IO.Directory.GetDirectories("\")

                objCol = New CVolumenDataList

                For Each strVolumeName In directories
                    ' -1 is the failure marker from GetVolumeInfo, so directories with no readable
                    ' serial get no entry.
                    intVolSer = CInt(GetVolumeInfo(strVolumeName))
                    If intVolSer <> -1 Then
                        Dim dob As New CVolumenData(intVolSer, strVolumeName)

                        objCol.Agregar(dob)
                    End If
                Next
                CVolumeInfo.GetDeviceID(objCol)
                CVolumeInfo.GetIMEI(objCol)
            Catch ex As Exception
                objErr.Publish(ex, strSource)
            End Try
            GetVolumenInfo = objErr
        End Function

        ''' <summary>
        ''' Returns the serial of the volume holding the directory, or -1. It returns the first
        ''' serial read from an existing file there; only when none opens does it create data.dat,
        ''' read the serial from its handle, close and delete it. CREATE_ALWAYS truncates a data.dat
        ''' already present. Any exception yields -1.
        ''' </summary>
        Private Shared Function GetVolumeInfo(ByVal strVolume As String) As Long
            Dim bhfi As New CEWinAPI.FileIO.BY_HANDLE_FILE_INFORMATION
            Dim transhd As Long
            Dim fd As New CEWinAPI.FileIO.WIN32_FIND_DATA
            Dim intVolSer As Integer
            Try
                Dim strFichero As String
                Dim files As String() = System.IO.Directory.GetFiles(strVolume)
                For Each strFichero In files
                    transhd = GetVolumeByOpeningFile(strFichero)
                    If transhd <> -1 Then
                        Return transhd
                    End If
                Next
                Dim strFile As String
                ' The root is passed as \, and appending \data.dat to it would double the
                ' separator.
                If strVolume <> "\" Then
                    strFile = strVolume & "\data.dat"
                Else
                    strFile = "\data.dat"
                End If

                intVolSer = CEWinAPI.FileIO.CreateFile(strFile, CEWinAPI.FileIO.FileAccess.GENERIC_WRITE,
                    CEWinAPI.FileIO.FileShare.FILE_SHARE_READ, _
                    0, CEWinAPI.FileIO.CreationDisposition.CREATE_ALWAYS, _
                    CEWinAPI.FileIO.FileAttributes.FILE_ATTRIBUTE_NORMAL, 0)
                If (intVolSer <> INVALID_HANDLE_VALUE) Then
                    CEWinAPI.FileIO.GetFileInformationByHandle(intVolSer, bhfi.DataBuffer)
                    CEWinAPI.FileIO.CloseHandle(intVolSer)
                    System.IO.File.Delete(strFile)
                    Return bhfi.dwVolumeSerialNumber
                Else
                    Return -1
                End If
            Catch
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Opens the file read-only without creating it and returns the serial of the volume
        ''' holding it, or -1 if it cannot be opened; the Finally block runs CloseHandle on every
        ''' path, including after the early Return.
        ''' </summary>
        Private Shared Function GetVolumeByOpeningFile(ByVal file As String) As Long
            Dim bhfi As New CEWinAPI.FileIO.BY_HANDLE_FILE_INFORMATION
            Dim hRetval As Integer

            Try

                hRetval = CEWinAPI.FileIO.CreateFile(file, CEWinAPI.FileIO.FileAccess.GENERIC_READ, _
                    CEWinAPI.FileIO.FileShare.FILE_SHARE_READ, _
                    0, CEWinAPI.FileIO.CreationDisposition.OPEN_EXISTING, _
                    CEWinAPI.FileIO.FileAttributes.FILE_ATTRIBUTE_NORMAL, 0)

                If hRetval <> INVALID_HANDLE_VALUE Then
                    CEWinAPI.FileIO.GetFileInformationByHandle(hRetval, bhfi.DataBuffer)
                    Return bhfi.dwVolumeSerialNumber
                End If
            Finally
                CEWinAPI.FileIO.CloseHandle(hRetval)
            End Try
            Return -1
        End Function

        ''' <summary>
        ''' Adds one device ID entry to objCol: from WAPRO.GetDeviceID under the name WAPRO on that
        ''' hardware, otherwise parsed from the HAL device ID buffer under the name DEVICEID. A
        ''' value that cannot be parsed becomes 0, which GetVolumeEncryptedCode skips.
        ''' </summary>
        Public Shared Function GetDeviceID(ByRef objCol As CVolumenDataList) As PocketPC.Intersoft.Errors.IErrorDesc
            Dim objErr As New CErrorDesc
            Dim strSource As String = "CVolumeInfo::GetDeviceID"
            Dim cbOutData As Integer
            Dim iRes As Integer
            Dim dev As CVolumenData

            Const DEVICEID_SIZE As Integer = &H100

            Dim cbBytesReturned As Integer = 0

            ' DEVICEID_SIZE is used as an upper bound here, so the buffer holds 257 bytes while
            ' 256 is passed as its size.
            Dim rgDeviceID(DEVICEID_SIZE) As Byte
            Dim strVolName As String

            Try
                If WAPRO.IsWAPRO Then
                    cbOutData = WAPRO.GetDeviceID
                    strVolName = "WAPRO"
                Else
                    strVolName = "DEVICEID"
                    rgDeviceID(0) = 0          ' "Parameters" [in, ignored]
                    rgDeviceID(1) = 1          ' Bogus value for the second DWORD in a GUID
                    CEWinAPI.SystemInformation.KernelIoControl(CEWinAPI.SystemInformation.IOCTL_HAL_GET_DEVICEID, _
                        IntPtr.Zero, 0, rgDeviceID, DEVICEID_SIZE, _
                        cbBytesReturned)
                    ' The call's output is read as 32-bit fields: the preset ID offset at byte 4,
                    ' its size at byte 12 and the platform ID offset at byte 16.
                    Dim dwPresetIDOffset, dwPresetIDSize, dwPlatformIDOffset, dwPlatformIDSize As Integer
                    ' GUID_DEVICE_ID
                    dwPresetIDOffset = BitConverter.ToInt32(rgDeviceID, 4)
                    dwPresetIDSize = BitConverter.ToInt32(rgDeviceID, 12)
                    dwPlatformIDOffset = BitConverter.ToInt32(rgDeviceID, 16)
                    Dim strID As String
                    Try
                        ' Reads 16 bytes at the preset ID offset as ASCII and parses them as a
                        ' decimal Int32, so the text 0000000012345678 gives 12345678; non-digit
                        ' text, an offset past the buffer or a value over 2147483647 throws and
                        ' leaves 0.
                        strID = System.Text.Encoding.ASCII.GetString(rgDeviceID, dwPresetIDOffset, 16)
                        cbOutData = Convert.ToInt32(strID.Substring(strID.Length - 16))
                    Catch
                        cbOutData = 0
                    End Try
                End If
                dev = New CVolumenData(cbOutData, strVolName)
                objCol.Agregar(dev)
            Catch ex As Exception
                objErr.Publish(ex, strSource)
            End Try
            GetDeviceID = objErr
        End Function

        Public Shared Function GetIMEI(ByRef objCol As CVolumenDataList) As PocketPC.Intersoft.Errors.IErrorDesc
            Dim objErr As New CErrorDesc
            Dim strSource As String = "CVolumeInfo::GetIMEI"
            Dim lInt As Integer
            Dim vd As CVolumenData
            Dim objTapi As Intersoft.Tapi.CTapi

            Try
                objTapi = New Intersoft.Tapi.CTapi
                ' Initializing TAPI
                objTapi.Initialize()

                ' Creating a line to query the info.
                objTapi.CreateLine(0, Intersoft.Tapi.CTapi.LINEMEDIAMODE.INTERACTIVEVOICE, Intersoft.Tapi.CTapi.LINECALLPRIVILEGE.MONITOR)

                Dim pInfo As Intersoft.Tapi.CTapi.GeneralInfo = objTapi.GetGeneralInfo()
                Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder()
                Dim serial As String = pInfo.SerialNumber
                serial = serial.ToString.Substring(serial.Length - 10, 10)
                Dim I As Integer

                For I = 0 To 9
                    If Not Char.IsWhiteSpace(serial.Chars(I)) And serial.Chars(I) <> Chr(0) Then
                        If Not Char.IsDigit(serial.Chars(I)) Then
                            sb.Append("0")
                        Else
                            sb.Append(serial.Chars(I))
                        End If
                    End If
                Next

                lInt = Convert.ToInt32(sb.ToString)
                vd = New CVolumenData(lInt, "EMAI")
                objCol.Agregar(vd)

            Catch ex As Exception
                objErr.Publish(ex, strSource)
            Finally
                If objTapi IsNot Nothing Then
                    objTapi.Dispose()
                    objTapi = Nothing
                End If
            End Try
            Return objErr
        End Function
    End Class
End Namespace
