' Static helpers for a Windows CE form application: window chrome, the system clock, the soft
' input panel, the wait cursor, and device and runtime information. The window helpers never use a
' handle from the form. They look up the top-level window whose title equals Form.Text, so they
' depend on the caption being set and unique. Several helpers do nothing unless a
' Configuracion.CDatosConfigData setting allows it. Every date setter funnels into one SetDateTime
' overload that calls SetLocalTime.
Imports System.Environment
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas
Imports PocketPC.Intersoft.CEWinAPI

Namespace Intersoft.Tools.PocketPC
    Public Class PocketPCElements
        ''' <summary>
        ''' Acts only when GetCompilacion yields 0 and AppExclusiva is True. bShow picks which of
        ''' two flag values goes to SHFullScreen, the first when showing and the second when hiding.
        ''' </summary>
        Public Shared Sub ShowStart(ByVal Form As Windows.Forms.Form, Optional ByVal bShow As Boolean = True)
            Dim iCompilacion As Integer
            Dim hWndStart As IntPtr
            Dim Retorno As Long
            Dim FormCaption As String = Form.Text

            Configuracion.CDatosConfigData.GetCompilacion(iCompilacion, "1")
            If iCompilacion = 0 Then
                If Configuracion.CDatosConfigData.AppExclusiva = True Then
                    hWndStart = CEWinAPI.WindowsUIServices.Windows.FindWindow(Nothing, FormCaption)
                    If (bShow) Then
                        Retorno = UI.SHFullScreen(hWndStart, 16)
                    Else
                        Retorno = UI.SHFullScreen(hWndStart, 32)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same lookup as ShowStart, but it checks only that GetCompilacion yields 0, not
        ''' AppExclusiva, and it uses a different pair of flag values.
        ''' </summary>
        Public Shared Sub ShowTaskBar(ByVal Form As Windows.Forms.Form, Optional ByVal bShow As Boolean = True)
            Dim iCompilacion As Integer
            Dim hWndStart As IntPtr
            Dim Retorno As Boolean
            Dim FormCaption As String = Form.Text

            Configuracion.CDatosConfigData.GetCompilacion(iCompilacion, "1")
            If iCompilacion = 0 Then
                hWndStart = CEWinAPI.WindowsUIServices.Windows.FindWindow(Nothing, FormCaption)
                If (bShow) Then
                    Retorno = UI.SHFullScreen(hWndStart, 1)
                Else
                    Retorno = UI.SHFullScreen(hWndStart, 2)
                End If
            End If
        End Sub

        ''' <summary>
        ''' The result of SetForegroundWindow is discarded, so a missing or unmatched window fails
        ''' silently.
        ''' </summary>
        Public Shared Sub MoverAlFrente(ByVal Form As Windows.Forms.Form)
            Dim hWndStart As IntPtr
            Dim Retorno As Boolean

            Dim FormCaption As String = Form.Text

            hWndStart = CEWinAPI.WindowsUIServices.Windows.FindWindow(Nothing, FormCaption)
            Retorno = CEWinAPI.WindowsUIServices.Windows.SetForegroundWindow(hWndStart)
        End Sub

        ''' <summary>
        ''' Makes Item's presence among the direct MenuItems match bMostrar, found by Equals; nested
        ''' submenus are not searched, and True is returned in every case. Because Add appends, with
        ''' items A, B, C, hiding A and showing it again gives B, C, A.
        ''' </summary>
        Public Shared Function MostrarMenu(ByVal MainMenu As Windows.Forms.Menu, ByVal Item As Windows.Forms.MenuItem, ByVal bMostrar As Boolean) As Boolean
            Dim bExisteMenu As Boolean

            For Each MenuTemp As Windows.Forms.MenuItem In MainMenu.MenuItems
                If MenuTemp.Equals(Item) Then
                    bExisteMenu = True
                    Exit For
                End If
            Next

            If Not bMostrar And bExisteMenu Then
                MainMenu.MenuItems.Remove(Item)
            End If

            If bMostrar And Not bExisteMenu Then
                MainMenu.MenuItems.Add(Item)
            End If

            Return True
        End Function

        Public Shared Function RunPrevInstance(ByVal WindowCaption As String) As Boolean

            ' no app instance is running
            Return False
        End Function
    End Class

    Public Class DateTimeUtility

        ''' <summary>
        ''' Each argument goes through Convert.ToUInt16, so a negative value or one above 65535
        ''' throws OverflowException before SetLocalTime runs. Other range checks are left to the
        ''' system call, whose success flag is returned.
        ''' </summary>
        Public Shared Function SetDateTime(ByVal iYear As Integer, ByVal iMonth As Integer, ByVal iDay As Integer, ByVal iHour As Integer, ByVal iMinute As Integer, ByVal iSecond As Integer) As Boolean
            Dim SysTime As New Time.SystemTime(Convert.ToUInt16(iYear), Convert.ToUInt16(iMonth), Convert.ToUInt16(iDay), Convert.ToUInt16(iHour), Convert.ToUInt16(iMinute), Convert.ToUInt16(iSecond))
            Dim bRet As Boolean
            bRet = Time.SetLocalTime(SysTime)
            Return bRet
        End Function

        Public Shared Function SetDateTime(ByVal dt As DateTime) As Boolean
            Return SetDateTime(dt.Year, dt.Month, dt.Day, dt.Hour, dt.Minute, dt.Second)
        End Function

        ''' <summary>
        ''' Keeps the current time of day and replaces only the date. If it is called at 09:15:40,
        ''' the clock becomes the new day at 09:15:40.
        ''' </summary>
        Public Shared Function SetDate(ByVal iYear As Integer, ByVal iMonth As Integer, ByVal iDay As Integer) As Boolean
            Dim dt As DateTime
            ' Now is a shared member, so reading it through the unset local still gives the
            ' current clock.
            dt = dt.Now
            SetDate = SetDateTime(iYear, iMonth, iDay, dt.Hour, dt.Minute, dt.Second)
        End Function

        Public Shared Function SetDate(ByVal fecha As DateTime) As Boolean
            Dim ActualFecha As DateTime

            ActualFecha = DateTime.Now
            SetDate = SetDateTime(fecha.Year, fecha.Month, fecha.Day, ActualFecha.Hour, ActualFecha.Minute, ActualFecha.Second)
        End Function

        ''' <summary>
        ''' Keeps today's date, so SetTime(14, 30, 0) gives 14:30:00 on the current day.
        ''' </summary>
        Public Shared Function SetTime(ByVal iHour As Integer, ByVal iMinute As Integer, ByVal iSecond As Integer) As Boolean
            Dim dt As DateTime

            dt = dt.Now
            SetTime = SetDateTime(dt.Year, dt.Month, dt.Day, iHour, iMinute, iSecond)
        End Function

        Public Shared Function SetTime(ByVal time As DateTime) As Boolean
            Dim dt As DateTime

            dt = dt.Now
            SetTime = SetDateTime(dt.Year, dt.Month, dt.Day, time.Hour, time.Minute, time.Second)
        End Function
    End Class


    Public Class InputPanel
        ''' <summary>
        ''' Any exception from the setting read or from SipShowIM is caught and dropped, so the
        ''' caller cannot tell whether the panel changed.
        ''' </summary>
        Public Shared Sub ShowInputPanel(Optional ByVal bShow As Boolean = True)
            Try
                ' Si esta desactivado salir
                If Not Configuracion.CDatosConfigData.TecladoAutomatico Then
                    Exit Sub
                End If

                If (bShow) Then
                    CEWinAPI.InputPanel.SipShowIM(CEWinAPI.InputPanel.SIPStatus.SIPF_ON)
                Else
                    CEWinAPI.InputPanel.SipShowIM(CEWinAPI.InputPanel.SIPStatus.SIPF_OFF)
                End If
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Does not consult TecladoAutomatico. It returns True whenever the SIPF_ON bit is set in
        ''' the filled fdwFlags, whatever the other bits are.
        ''' </summary>
        Public Shared Function IsVisibleElSIP() As Boolean
            Dim sipinfo As CEWinAPI.InputPanel.SIPINFO

            sipinfo = New CEWinAPI.InputPanel.SIPINFO
            CEWinAPI.InputPanel.SipGetInfo(sipinfo)

            Return (sipinfo.fdwFlags And CEWinAPI.InputPanel.SIPStatus.SIPF_ON) <> 0
        End Function
    End Class

    Public Class CWaitCursor
        ''' <summary>
        ''' Last state requested, shared by all callers. It starts False, so a first call to hide
        ''' does nothing.
        ''' </summary>
        Protected Shared m_bShow As Boolean = False

        ''' <summary>
        ''' Showing loads and sets the system wait cursor, while hiding sets a null handle. The flag
        ''' is stored afterwards, so only a change of state reaches the API.
        ''' </summary>
        Public Shared Sub ShowWaitCursor(ByVal bShowCursor As Boolean)
            Dim hCursor As Integer
            Dim CursorID As Integer

            If m_bShow = bShowCursor Then
                Exit Sub
            End If

            ' IDC_WAIT
            CursorID = 32514

            hCursor = 0
            If bShowCursor Then
                hCursor = CEWinAPI.WindowsUIServices.Cursors.LoadCursor(0, CursorID)
            End If
            CEWinAPI.WindowsUIServices.Cursors.SetCursor(hCursor)

            m_bShow = bShowCursor
        End Sub
    End Class

    Public Class CSystemInfo
        Protected Shared g_Version As String = "3.0"
        Protected Shared g_strCompilationNumber As String = "2006????0130-0000"

        Public Enum eNETCFVersion
            eNETCF_RTM = 1
            eNETCF_SP1 = 2
            eNETCF_SP2 = 3
            eNETCF_SP3 = 4
            eNETCF_Unknown = 99
        End Enum

        Public Shared ReadOnly Property Version() As String
            Get
                Return g_Version
            End Get
        End Property

        Public Shared ReadOnly Property CompilationNumber() As String
            Get
                Return g_strCompilationNumber
            End Get
        End Property

        ''' <summary>
        ''' b(128) declares 129 bytes, and that whole length is passed and decoded as UTF-16, so any
        ''' zero characters after the text stay in the result. On failure the result is empty.
        ''' </summary>
        Public Shared Function GetPlatformName(ByVal info As SystemInformation.SystemParametersInfoOptions) As String
            Dim strRetorno As String = ""
            Dim b(128) As Byte

            If SystemInformation.SystemParametersInfo( _
                info, b.Length, b, 0) Then

                strRetorno = System.Text.Encoding.Unicode.GetString(b, 0, b.Length)
            End If
            Return strRetorno
        End Function

        Public Shared Sub GetSystemInformation(ByRef psi As SystemInformation.SYSTEM_INFO)
            SystemInformation.GetSystemInfo(psi)
        End Sub

        Public Shared Sub GetVersionEx(ByRef osvi As SystemInformation.OSVERSIONINFO)
            ' The size field is set from the marshalled structure size before the call; the call's
            ' success flag is then discarded.
            osvi.dwOSVersionInfoSize = System.Runtime.InteropServices.Marshal.SizeOf(osvi)
            Dim bRetorno As Boolean
            bRetorno = SystemInformation.GetVersionExCE(osvi)
        End Sub

        ''' <summary>
        ''' The buffer has 257 elements because VB bounds are inclusive, and 256 is passed as its
        ''' size. For example, a first Int32 of 0x12AB and Int16s of 1, 2 and 3 give
        ''' "000012AB-0001-0002-0003-", followed by hex byte pairs.
        ''' </summary>
        Public Shared Function GetDeviceID() As String
            Const NUM_BYTES As Integer = 256

            Dim dwOutputSize As Integer = 0
            Dim deviceID(NUM_BYTES) As Byte
            Dim sb As New System.Text.StringBuilder
            Dim preset_id_offset As Integer
            Dim platform_id_offset As Integer
            Dim unique_id_offset As Integer
            Dim i As Integer

            ' Setup the first two bytes of the Input Buffer
            ' to represent the size of the buffer and the starting
            ' position of the actual data in the returned structure
            deviceID(0) = &H0
            deviceID(1) = &H1

            ' Make the DeviceIoControl call to get the device ID
            SystemInformation.KernelIoControl( _
                SystemInformation.IOCTL_HAL_GET_DEVICEID, _
                IntPtr.Zero, _
                0, _
                deviceID, _
                NUM_BYTES, _
                dwOutputSize)

            ' get offsets
            preset_id_offset = BitConverter.ToInt32(deviceID, 4)
            unique_id_offset = BitConverter.ToInt32(deviceID, 12)
            platform_id_offset = BitConverter.ToInt32(deviceID, 16)

            ' build and display the strings using information from the structures
            sb.Append(String.Format("{0:X8}-{1:X4}-{2:X4}-{3:X4}-", _
                BitConverter.ToInt32(deviceID, preset_id_offset), _
                    BitConverter.ToInt16(deviceID, preset_id_offset + 4), _
                    BitConverter.ToInt16(deviceID, preset_id_offset + 6), _
                    BitConverter.ToInt16(deviceID, preset_id_offset + 8)))

            ' append the remaining bytes
            For i = unique_id_offset To unique_id_offset + platform_id_offset - 1
                sb.Append(String.Format("{0:X2}", deviceID(i)))
            Next

            GetDeviceID = sb.ToString
        End Function

        'Impresora Monocroma
        Public Shared Function IsMonocromo() As Boolean
            ' Only the exact uppercase "S" counts. A lowercase "s" or an empty string gives False.
            Dim EsMonocromoString As String

            Configuracion.CDatosConfigData.GetEsMonocromo(EsMonocromoString)
            If EsMonocromoString = "S" Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Matches runtime 1.0 and then its build number: 1.0 build 3316 gives eNETCF_SP2, while
        ''' any other build or a 2.0 runtime falls through to eNETCF_Unknown.
        ''' </summary>
        Public Shared Function VersionNETCF() As eNETCFVersion
            With Environment.Version
                If .Major = 1 AndAlso .Minor = 0 Then
                    Select Case .Build
                        Case 2268 : Return eNETCFVersion.eNETCF_RTM
                        Case 3111 : Return eNETCFVersion.eNETCF_SP1
                        Case 3316 : Return eNETCFVersion.eNETCF_SP2
                        Case 4292 : Return eNETCFVersion.eNETCF_SP3
                    End Select
                End If
                Return eNETCFVersion.eNETCF_Unknown
            End With
        End Function
    End Class
End Namespace
