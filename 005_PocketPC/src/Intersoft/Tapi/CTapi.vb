' Wraps the Windows CE telephony API in coredll and its cellular extensions in cellcore through
' P/Invoke. Calls must run in order: Initialize obtains m_hLineApp, CreateLine negotiates a
' version against it and opens m_hLine, and the status and info queries then read m_hLine. Dispose
' closes the line, shuts down the application handle and zeroes both. A nonzero native result
' raises CTapiException, except in GetGeneralInfo, which raises Win32Exception.
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.ComponentModel
Imports System.Text

Namespace Intersoft.Tapi
	''' <summary>
	''' Keeps the native return code alongside optional text, and Message joins them with a space.
	''' For example New("open failed", 5) reports "open failed 5", and New(5) reports " 5" because
	''' the text stays Nothing.
	''' </summary>
	Public Class CTapiException
		Inherits Exception
		Protected m_NativeError As Integer
		Protected m_strMessage As String

		Public ReadOnly Property NativeError() As Integer
			Get
				Return (m_NativeError)
			End Get
		End Property

		Public Sub New(ByVal err As Integer)
			m_NativeError = err
		End Sub

		Public Sub New(ByVal message As String, ByVal err As Integer)
			m_NativeError = err
			m_strMessage = message
		End Sub

		Public Overrides ReadOnly Property Message() As String
			Get
				Return (String.Format("{0} {1}", m_strMessage, NativeError))
			End Get
		End Property
	End Class

	Public Class CTapi
		Implements IDisposable

		''' <summary>
		''' Stays zero until Initialize succeeds, and NegotiateVersion and CreateLine pass it to
		''' native code.
		''' </summary>
		Protected m_hLineApp As IntPtr = IntPtr.Zero
		''' <summary>
		''' Filled by lineOpen in CreateLine, and every status and info query reads it.
		''' </summary>
		Protected m_hLine As IntPtr = IntPtr.Zero

		Public Enum LineEquipementStates As Integer
			LINEEQUIPSTATE_MINIMUM = 1
			LINEEQUIPSTATE_RXONLY = 2
			LINEEQUIPSTATE_TXONLY = 3
			LINEEQUIPSTATE_NOTXRX = 4
			LINEEQUIPSTATE_FULL = 5
		End Enum

		Public Enum LineRadioSupportStates As Integer
			LINERADIOSUPPORT_OFF = 1
			LINERADIOSUPPORT_ON = 2
			LINERADIOSUPPORT_UNKNOWN = 3
		End Enum

		''' <summary>
		''' These values are bit flags passed unchanged as dwPrivileges to lineOpen.
		''' </summary>
		Public Enum LINECALLPRIVILEGE As Integer
			NONE = &H1
			MONITOR = &H2
			OWNER = &H4
		End Enum

		Public Enum LINEMEDIAMODE As Integer
			UNKNOWN = &H2
			INTERACTIVEVOICE = &H4
			AUTOMATEDVOICE = &H8
			DATAMODEM = &H10
			G3FAX = &H20
			TDD = &H40
			G4FAX = &H80
			DIGITALDATA = &H100
			TELETEX = &H200
			VIDEOTEX = &H400
			TELEX = &H800
			MIXED = &H1000
			ADSI = &H2000
			VOICEVIEW = &H4000
			''' <summary>
			''' Shares its value with VOICEVIEW, so both names convert to the same flag.
			''' </summary>
			LAST_LINEMEDIAMODE = &H4000
		End Enum

		''' <summary>
		''' Declared as a class so that passing it ByVal hands native code a pointer to the
		''' sequential fields, whose order must match the native layout.
		''' </summary>
		<StructLayout(LayoutKind.Sequential), ComVisible(True)> _
				Public Class LINEINITIALIZEEXPARAMS

			Public m_dwTotalSize As Int32
			Public m_dwNeededSize As Int32
			Public m_dwUsedSize As Int32
			Public m_dwOptions As Integer
			Public m_hEvent As IntPtr
			Public m_dwCompletionKey As Int32

			Private Const LINEINITIALIZEEXOPTION_USEEVENT As Integer = &H2

			Public Sub New(ByVal hEvent As IntPtr)
				m_hEvent = hEvent
				' Marshal.SizeOf needs an instance, which the Protected parameterless constructor
				' below supplies without re-entering this constructor.
				m_dwTotalSize = Marshal.SizeOf(New LINEINITIALIZEEXPARAMS)
				m_dwOptions = LINEINITIALIZEEXOPTION_USEEVENT
			End Sub

			Protected Sub New()

			End Sub
		End Class

		<StructLayout(LayoutKind.Sequential)> _
		Public Structure GeneralInfo
			''' <summary>
			''' Filled only on the managed side by GetGeneralInfo; it is never passed to native code
			''' here.
			''' </summary>
			Dim Manufacturer As String
			Dim Model As String
			Dim Revision As String
			Dim SerialNumber As String
			Dim SubscriberNumber As String
		End Structure

		<StructLayout(LayoutKind.Sequential)> _
		Public Structure LINEEXTENSIONID

			''' <summary>
			''' Receives the extension identifier from lineNegotiateAPIVersion; nothing reads it
			''' afterwards.
			''' </summary>
			Public m_dwExtensionID0 As IntPtr
			Public m_dwExtensionID1 As IntPtr
			Public m_dwExtensionID2 As IntPtr
			Public m_dwExtensionID3 As IntPtr

		End Structure


		<DllImport("coredll")> _
		Public Shared Function lineInitializeEx(ByRef lpm_hLineApp As IntPtr, ByVal hInstance As IntPtr, ByVal lpfnCallback As IntPtr, _
		  ByVal lpszFriendlyAppName As String, ByRef lpdwNumDevs As Integer, _
		  ByRef lpdwAPIVersion As Integer, ByVal lpLineInitializeExParams As LINEINITIALIZEEXPARAMS) As Integer

		End Function

		<DllImport("coredll")> _
			Public Shared Function lineOpen( _
		  ByVal hLineApp As IntPtr, _
		  ByVal dwDeviceID As Integer, _
		  ByRef lphLine As IntPtr, _
		  ByVal dwAPIVersion As Integer, _
		  ByVal dwExtVersion As Integer, _
		  ByVal dwCallbackInstance As IntPtr, _
		  ByVal dwPrivileges As LINECALLPRIVILEGE, _
		  ByVal dwMediaModes As LINEMEDIAMODE, _
		  ByVal lpCallParams As IntPtr) As Integer
		End Function

		<DllImport("coredll")> _
	  Public Shared Function lineNegotiateAPIVersion(ByVal hLineApp As IntPtr, ByVal dwDeviceID As Integer, _
		  ByVal dwAPILowVersion As Integer, ByVal dwAPIHighVersion As Integer, _
		  ByRef lpdwAPIVersion As Integer, ByRef lpExtensionID As LINEEXTENSIONID) As Integer

		End Function

		<DllImport("cellcore.dll")> _
	   Public Shared Function lineGetGeneralInfo(ByVal hLine As IntPtr, _
		 ByVal lpLineGeneralInfo() As Byte) As Integer

		End Function

		<DllImport("cellcore.dll")> _
	  Public Shared Function lineGetEquipmentState(ByVal hLin As IntPtr, _
		ByRef lpdwState As Integer, _
		ByRef lpdwRadioSupport As Integer) As Integer

		End Function

		<DllImport("cellcore.dll")> _
		 Public Shared Function lineGetRadioPresence(ByVal hLine As IntPtr, ByRef lpdwRadioPresence As Integer) As Integer

		End Function

		<DllImport("coredll.dll", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
		Public Shared Function lineClose(ByVal hLine As IntPtr) As Int32
		End Function

		<DllImport("coredll.dll", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
		Public Shared Function lineShutdown(ByVal hLineApp As IntPtr) As Int32
		End Function


		Public Sub New()
		End Sub

		Public Sub Initialize()
			Dim dwAPIVersion As Integer
			Dim lineParams As LINEINITIALIZEEXPARAMS
			Dim dwNumDevs As Integer
			Dim hevent As IntPtr = IntPtr.Zero

			' Same value as the highVersion bound used in NegotiateVersion.
			dwAPIVersion = 131072
			hevent = IntPtr.Zero
			lineParams = New LINEINITIALIZEEXPARAMS(hevent)

			' On success this fills m_hLineApp and dwNumDevs; the device count is not kept.
			Dim hr As Int32 = lineInitializeEx(m_hLineApp,
			  IntPtr.Zero, IntPtr.Zero, _
			  "Brivilia", dwNumDevs, dwAPIVersion, lineParams)

			' The Integer converts to Boolean, so any nonzero result, negative codes included,
			' throws.
			If (hr) Then
				Throw New CTapiException(hr)
			End If
		End Sub


		Public Sub CreateLine(ByVal deviceID As Integer, ByVal mode As LINEMEDIAMODE, ByVal priv As LINECALLPRIVILEGE)

			' Negotiation uses m_hLineApp, so Initialize must already have succeeded.
			Dim dwApiVersion As Integer = NegotiateVersion(deviceID)

			' Passes extension version 0 and no call parameters; the opened handle lands in
			' m_hLine.
			Dim hResult As Int32 = lineOpen( _
			  m_hLineApp, _
			  deviceID, _
			  m_hLine, _
			  dwApiVersion, _
			  0, _
			  IntPtr.Zero, _
			  priv, _
			  mode, _
			  IntPtr.Zero)

			If (hResult) Then
				Throw New CTapiException(hResult)
			End If
		End Sub


		Protected Function NegotiateVersion(ByVal deviceID As Integer) As Integer

			Dim lowVersion, highVersion, hResult As Integer
			Dim apiVersion As Integer
			Dim extID As LINEEXTENSIONID

			extID = New LINEEXTENSIONID()
			' The native call picks a version between these bounds and writes it to apiVersion.
			lowVersion = &H10004
			highVersion = &H20000

			hResult = lineNegotiateAPIVersion(m_hLineApp, deviceID, _
					lowVersion, highVersion, apiVersion, extID)

			If (hResult) Then
				Throw New CTapiException(hResult)
			End If

			Return apiVersion
		End Function


		Public Sub GetLineStatus(ByRef dwLineState As LineEquipementStates, ByRef dwRadioState As LineRadioSupportStates)

			Dim hResult As Integer

			hResult = lineGetEquipmentState(m_hLine, dwLineState, dwRadioState)

			If (hResult) Then
				Throw New CTapiException(hResult)
			End If
		End Sub

		''' <summary>
		''' Returns the raw presence value without mapping it to an enum.
		''' </summary>
		Public Sub GetRadioPresence(ByRef dwRadioPresence As Integer)

			Dim hResult As Int32

			hResult = lineGetRadioPresence(m_hLine, dwRadioPresence)

			If (hResult) Then
				Throw New CTapiException(hResult)
			End If
		End Sub


		Public Function GetGeneralInfo() As GeneralInfo
			Dim info As New GeneralInfo()

			' A VB upper bound of 512 gives 513 bytes; the first four bytes hold 512 as the size
			' the native call may fill.
			Dim bytes(512) As Byte
			BitConverter.GetBytes(512).CopyTo(bytes, 0)

			Dim lStatus As Integer = lineGetGeneralInfo(m_hLine, bytes)

			If lStatus <> 0 Then
				' A failing status appears in hex, for example 255 gives "TAPI Error: FF".
				Throw New Win32Exception(lStatus, "TAPI Error: " + lStatus.ToString("X"))
			End If

			Dim offset As Integer
			Dim size As Integer

			' Get manufacturer
			size = BitConverter.ToInt32(bytes, 12)
			' Each string has a length and offset pair at fixed positions. If bytes 12 to 15 hold
			' 20 and bytes 16 to 19 hold 52, bytes 52 to 71 decode as ten UTF-16 characters.
			offset = BitConverter.ToInt32(bytes, 16)
			info.Manufacturer = Encoding.Unicode.GetString(bytes, offset, size)
			' Cuts the text at the first null character. If none is present, IndexOf returns -1
			' and Substring throws ArgumentOutOfRangeException.
			info.Manufacturer = info.Manufacturer.Substring(0, info.Manufacturer.IndexOf(Chr(0)))

			' Get model
			size = BitConverter.ToInt32(bytes, 20)
			offset = BitConverter.ToInt32(bytes, 24)
			info.Model = Encoding.Unicode.GetString(bytes, offset, size)
			info.Model = info.Model.Substring(0, info.Model.IndexOf(Chr(0)))

			' Get revision
			size = BitConverter.ToInt32(bytes, 28)
			offset = BitConverter.ToInt32(bytes, 32)
			info.Revision = Encoding.Unicode.GetString(bytes, offset, size)
			info.Revision = info.Revision.Substring(0, info.Revision.IndexOf(Chr(0)))

			' Get serial number
			size = BitConverter.ToInt32(bytes, 36)
			offset = BitConverter.ToInt32(bytes, 40)
			info.SerialNumber = Encoding.Unicode.GetString(bytes, offset, size)
			info.SerialNumber = info.SerialNumber.Substring(0, info.SerialNumber.IndexOf(Chr(0)))

			' Get subscriber number
			size = BitConverter.ToInt32(bytes, 44)
			offset = BitConverter.ToInt32(bytes, 48)
			info.SubscriberNumber = Encoding.Unicode.GetString(bytes, offset, size)
			info.SubscriberNumber = info.SubscriberNumber.Substring(0, info.SubscriberNumber.IndexOf(Chr(0)))

			Return info
		End Function

		Public Sub Dispose() Implements IDisposable.Dispose
			' Closes the line before shutting down the application handle. Zeroing the fields
			' afterwards leaves no stale handles behind.
			lineClose(m_hLine)
			lineShutdown(m_hLineApp)
			m_hLineApp = IntPtr.Zero
			m_hLine = IntPtr.Zero
		End Sub

	End Class

End Namespace
