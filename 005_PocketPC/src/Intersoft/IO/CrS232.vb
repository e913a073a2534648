' Wraps a Windows CE serial port handle opened through the CEWinAPI P/Invoke calls, giving
' synchronous open, close, write and read plus RTS/DTR and modem-line helpers. CRs232Params checks
' and holds the device prefix, port number and framing, built either from a comma string such as
' "9600,n,8,1" or from enum values. Open turns those parameters into a "COM1:"-style name for
' CreateFile and copies their framing into the port's DCB. Every port member shares the handle
' field m_hRS, where -1 means closed, so Open must succeed before Write, Read or ModemStatus work.
' A typical exchange is Open, Write (which purges both queues), Read with the expected byte count,
' then InputStream; errors caught inside Try blocks go into a CErrorDesc that is returned rather
' than thrown.
Imports System.IO.IsolatedStorage

Imports System.Text.Encoding
Imports PocketPC.Intersoft.CEWinAPI
Imports PocketPC.Intersoft.CEWinAPI.FileIO
Imports PocketPC.Intersoft.CEWinAPI.Thread
Imports PocketPC.Intersoft.CEWinAPI.Errors
Imports PocketPC.Intersoft.CEWinAPI.Memory
Imports PocketPC.Intersoft.CEWinAPI.Comm

Imports PocketPC.Intersoft.Errors

Namespace Intersoft.IO
Public Class CRs232
    Implements IDisposable

#Region " Clases Hijas "

    ''' <summary>
    ''' Immutable description of one port; both constructors reject any device other than COM or
    ''' BSP, compared case-insensitively.
    ''' </summary>
    Public Class CRs232Params
        Protected m_strDevice As String
        Protected m_iPort As Integer

        Protected m_eSpeed As eBaudRate
        Protected m_eParity As eParity
        Protected m_iDataBits As Integer
        Protected m_eStopBits As eStopBits

        Public ReadOnly Property Device() As String
            Get
                Return m_strDevice
            End Get
        End Property

        Public ReadOnly Property Puerto() As Integer
            Get
                Return m_iPort
            End Get
        End Property

        Public ReadOnly Property Speed() As Comm.eBaudRate
            Get
                Return m_eSpeed
            End Get
        End Property

        Public ReadOnly Property Parity() As Comm.eParity
            Get
                Return m_eParity
            End Get
        End Property

        Public ReadOnly Property DataBits() As Integer
            Get
                Return m_iDataBits
            End Get
        End Property

        Public ReadOnly Property StopBits() As eStopBits
            Get
                Return m_eStopBits
            End Get
        End Property

        ''' <summary>
        ''' Each comma field is parsed in its own Try, so a missing field (IndexOutOfRange) or an
        ''' unrecognised value simply leaves the default set just above; for example "19200,e,7,2"
        ''' gives CBR_19200, EVENPARITY, 7 data bits and TWOSTOPBITS, while "4800" alone gives
        ''' CBR_4800 with N, 8, 1.
        ''' </summary>
        Public Sub New(ByVal strDevice As String, ByVal iPort As String, ByVal params As String)
            Dim arrDatos() As String
            arrDatos = params.Split(","c)

            ' The original casing of strDevice is kept, so "com" passes the check and is stored
            ' and later used as "com".
            If strDevice.ToUpper <> "COM" And strDevice.ToUpper <> "BSP" Then
                Throw New ArgumentOutOfRangeException("Los dispositivos de comunicación permitidos son: COM y BSP")
            End If
            m_strDevice = strDevice
            ' Outside any Try, so a non-numeric port string throws to the caller; a Nothing params
            ' string already failed at Split above.
            m_iPort = CType(iPort, Integer)

            ' Defaults are set first because a Select Case with no matching value leaves the field
            ' untouched, e.g. data bits "5" keeps 8.
            m_eSpeed = eBaudRate.CBR_9600
            m_eParity = eParity.NOPARITY
            m_iDataBits = 8
            m_eStopBits = eStopBits.ONESTOPBIT

            Try
                Select Case arrDatos(0).ToUpper
                    Case "110"
                        m_eSpeed = eBaudRate.CBR_110
                    Case "300"
                        m_eSpeed = eBaudRate.CBR_300
                    Case "600"
                        m_eSpeed = eBaudRate.CBR_600
                    Case "1200"
                        m_eSpeed = eBaudRate.CBR_1200
                    Case "2400"
                        m_eSpeed = eBaudRate.CBR_2400
                    Case "4800"
                        m_eSpeed = eBaudRate.CBR_4800
                    Case "9600"
                        m_eSpeed = eBaudRate.CBR_9600
                    Case "14400"
                        m_eSpeed = eBaudRate.CBR_14400
                    Case "19200"
                        m_eSpeed = eBaudRate.CBR_19200
                    Case "38400"
                        m_eSpeed = eBaudRate.CBR_38400
                    Case "56000"
                        m_eSpeed = eBaudRate.CBR_56000
                    Case "57600"
                        m_eSpeed = eBaudRate.CBR_57600
                    Case "115200"
                        m_eSpeed = eBaudRate.CBR_115200
                    Case "128000"
                        m_eSpeed = eBaudRate.CBR_128000
                    Case "256000"
                        m_eSpeed = eBaudRate.CBR_256000
                End Select
            Catch
                ' En caso de que pueda haber error.
                m_eSpeed = eBaudRate.CBR_9600
            End Try


            Try
                Select Case arrDatos(1).ToLower
                    Case "n"
                        m_eParity = eParity.NOPARITY
                    Case "e"
                        m_eParity = eParity.EVENPARITY
                    Case "o"
                        m_eParity = eParity.ODDPARITY
                    Case "s"
                        m_eParity = eParity.SPACEPARITY
                    Case "m"
                        m_eParity = eParity.MARKPARITY
                End Select
            Catch
                m_eParity = eParity.NOPARITY
            End Try

            Try
                Select Case arrDatos(2).ToLower
                    Case "7"
                        m_iDataBits = 7
                    Case "8"
                        m_iDataBits = 8
                End Select
            Catch ex As Exception
                ' Cuando no hay número de bits, suele generar error... (Index Outside of the Array)
                m_iDataBits = 8
            End Try

            Try
                ' "15" is the token for one and a half stop bits, matching what
                ' GetParmametrosString writes back.
                Select Case arrDatos(3).ToLower
                    Case "1" : m_eStopBits = eStopBits.ONESTOPBIT
                    Case "2" : m_eStopBits = eStopBits.TWOSTOPBITS
                    Case "15" : m_eStopBits = eStopBits.ONE5STOPBITS
                End Select
            Catch ex As Exception
                m_eStopBits = eStopBits.ONESTOPBIT
            End Try
        End Sub

        Public Sub New(ByVal strDevice As String, ByVal iPort As Integer, ByVal Speed As eBaudRate, ByVal Parity As eParity, ByVal DataBits As Integer, ByVal StopBits As eStopBits)
            If strDevice.ToUpper <> "COM" And strDevice.ToUpper <> "BSP" Then
                Throw New ArgumentOutOfRangeException("Los dispositivos de comunicación permitidos son: COM y BSP")
            End If
            m_strDevice = strDevice
            m_iPort = iPort

            m_eParity = Parity
            m_eSpeed = Speed
            m_eStopBits = StopBits
            m_iDataBits = DataBits
        End Sub

        ''' <summary>
        ''' Builds the same comma format the string constructor reads, with speed written as the
        ''' enum's integer value; EVENPARITY, 7 data bits and TWOSTOPBITS give ",e,7,2" after the
        ''' speed.
        ''' </summary>
        Public Function GetParmametrosString() As String
            Dim str As String = CType(m_eSpeed, Integer).ToString()
            Select Case m_eParity
                Case eParity.EVENPARITY
                    str = str & ",e"
                Case eParity.MARKPARITY
                    str = str & ",m"
                Case eParity.NOPARITY
                    str = str & ",n"
                Case eParity.ODDPARITY
                    str = str & ",o"
                Case eParity.SPACEPARITY
                    str = str & ",s"
            End Select
            str = str & "," & m_iDataBits.ToString()
            Select Case m_eStopBits
                Case eStopBits.ONE5STOPBITS
                    str = str & ",15"
                Case eStopBits.ONESTOPBIT
                    str = str & ",1"
                Case eStopBits.TWOSTOPBITS
                    str = str & ",2"
            End Select
            Return str
        End Function

        Public Function GetPuertoString() As String
            ' Device "COM" and port 1 give "COM1:", the name form CreateFile receives in Open.
            Return String.Format("{0}{1}:", Me.m_strDevice, m_iPort.ToString)
        End Function
    End Class

#End Region

#Region " Constructores "
    Public Sub New()

    End Sub
#End Region ' Constructores

#Region " Campos "
    ''' <summary>
    ''' -1 is the closed sentinel tested by every port member; Close and a failed CreateFile both
    ''' leave it here.
    ''' </summary>
    Private m_hRS As Integer = -1
    ''' <summary>
    ''' Milliseconds written to ReadTotalTimeoutConstant, so it bounds how long one Read call waits
    ''' in total.
    ''' </summary>
    Private m_iTimeout As Integer = 70
    ''' <summary>
    ''' Used by SetupComm for both queue sizes and as the Read length when 0 is requested.
    ''' </summary>
    Private m_iBufferSize As Integer = 512
    Private m_abtRxBuf() As Byte

    Private m_bWaitOnRead As Boolean
    Private m_bWaitOnWrite As Boolean
    Private m_bWriteErr As Boolean

    Private m_abtTmpTxBuf() As Byte
    Private m_iTmpBytes2Read As Integer

    Private m_eMask As EventMasks

    Private m_bDisposed As Boolean
    Private m_objSerialPortData As CRs232Params
#End Region

#Region " Eventos "

    Public Event CommEvent(ByVal Source As CRs232, ByVal Mask As EventMasks)
    Public Event TxCompleted(ByVal Source As CRs232)
    Public Event DataReceived(ByVal Source As CRs232, ByVal DataBuffer() As Byte)

#End Region

#Region " Propiedades "

    Public ReadOnly Property Params() As CRs232Params
        Get
            Return m_objSerialPortData
        End Get
    End Property

    Public Overridable Property Timeout() As Integer
        Get
            Return Me.m_iTimeout
        End Get
        Set(ByVal Value As Integer)
            ' A value of 0 becomes 500 ms; the new value reaches the driver at once when the port
            ' is open, otherwise it is applied by the next Open.
            Me.m_iTimeout = CType(IIf(Value = 0, 500, Value), Integer)
            pSetTimeout()
        End Set
    End Property

    Public ReadOnly Property BufferSize() As Integer
        Get
            Return m_iBufferSize
        End Get
    End Property

    ''' <summary>
    ''' Holds the buffer from the latest Read, resized to the requested length; it is Nothing until
    ''' the first Read.
    ''' </summary>
    Protected Overridable ReadOnly Property InputStream() As Byte()
        Get
            Return m_abtRxBuf
        End Get
    End Property

    ''' <summary>
    ''' Decodes the whole receive buffer as ASCII, while Write(String) encodes with code page 1252;
    ''' it throws if no Read has allocated the buffer yet.
    ''' </summary>
    Protected Overridable ReadOnly Property InputStreamString() As String
        Get
            Dim StrData As String
            Dim objEnc As New System.Text.ASCIIEncoding
            StrData = objEnc.GetString(InputStream, 0, InputStream.Length)
            Return StrData
        End Get
    End Property
#End Region

#Region " Métodos "

    Public Sub ClearInputBuffer()
        If (Me.m_hRS <> -1) Then
            ' Discards bytes the driver has received but not yet read; does nothing when the port
            ' is closed, like the Rts and Dtr setters.
            PurgeComm(Me.m_hRS, CEWinAPI.Comm.PurgeCommFlags.PURGE_RXCLEAR)
        End If
    End Sub

    Public WriteOnly Property Rts() As Boolean
        Set(ByVal Value As Boolean)
            If (Me.m_hRS <> -1) Then
                If Value Then
                    EscapeCommFunction(Me.m_hRS, CEWinAPI.Comm.EscapeCommFlags.SETRTS)
                Else
                    EscapeCommFunction(Me.m_hRS, CEWinAPI.Comm.EscapeCommFlags.CLRRTS)
                End If
            End If
        End Set
    End Property

    Public WriteOnly Property Dtr() As Boolean
        Set(ByVal Value As Boolean)
            If (Me.m_hRS <> -1) Then
                If Value Then
                    EscapeCommFunction(Me.m_hRS, CEWinAPI.Comm.EscapeCommFlags.SETDTR)
                Else
                    EscapeCommFunction(Me.m_hRS, CEWinAPI.Comm.EscapeCommFlags.CLRDTR)
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property ModemStatus() As ModemStatusBits
        Get
            Dim lpModemStatus As Integer
            ' Unlike the line setters, reading status on a closed port throws instead of returning
            ' silently.
            If (Me.m_hRS = -1) Then
                Throw New Exception("No se puede obtener el estado del puerto. Esta cerrado.")
            End If
            If GetCommModemStatus(Me.m_hRS, lpModemStatus) = False Then
                Throw New Exception("Imposible obtener el estado de la linea")
            End If
            Return CType(lpModemStatus, ModemStatusBits)

        End Get
    End Property

    ''' <summary>
    ''' Returns the CErrorDesc as Object; a CreateFile failure is not raised, so the caller must
    ''' check IsOpen afterwards.
    ''' </summary>
    Public Function Open(ByVal objParams As CRs232Params, Optional ByVal BufferSize As Integer = 512) As Object
        Dim rcErr As New CErrorDesc
        Dim procName As String = "CRs232:Open ()"
        Dim lRetVal, lErrors As Integer
        Try
            ' Closing first releases any handle from an earlier Open, so calling Open again on the
            ' same instance reopens cleanly.
            Me.Close()
            m_hRS = CreateFile(objParams.GetPuertoString(), GENERIC_READ Or GENERIC_WRITE, CEWinAPI.FileIO.FILE_SHARE.FILE_SHARE_NONE, Nothing, CEWinAPI.FileIO.OPEN_STATE.OPEN_EXISTING, 0, Nothing)
            If m_hRS <> -1 Then
                ' Obtenemos y purgamos su estado
                lRetVal = ClearCommError(m_hRS, lErrors, Nothing)
                lRetVal = PurgeComm(m_hRS, PurgeCommFlags.PURGE_RXCLEAR + PurgeCommFlags.PURGE_TXCLEAR)
                Dim udtDcb As CEWinAPI.Comm.DCB
                ' The current DCB is read first so that only baud, parity, stop bits and byte size
                ' change and the driver's other settings stay as they were.
                lRetVal = GetCommState(m_hRS, udtDcb)
                udtDcb.BaudRate = CType(objParams.Speed, Integer)      ' Current baud 
                udtDcb.Parity = CByte(objParams.Parity)
                udtDcb.StopBits = CByte(objParams.StopBits)
                udtDcb.ByteSize = CByte(objParams.DataBits)
                lRetVal = SetCommState(Me.m_hRS, udtDcb)
                If lRetVal = 0 Then
                    'If the SetCommState function fails, the return value is zero. 
                    'To get extended error information, call GetLastError. 
                    Dim strErr As String = pErr2Text(PocketPC.Intersoft.CEWinAPI.Errors.GetLastError())
                    ' The message includes the system text for GetLastError from pErr2Text; the
                    ' exception is passed to rcErr.Publish with "CRs232:Open ()".
                    Throw New Exception("No se pudo establecer el estado sdel puerto: " & strErr)
                End If
                ' Queue sizes come from m_iBufferSize, 512 unless changed, for both input and
                ' output.
                lRetVal = SetupComm(Me.m_hRS, Me.m_iBufferSize, Me.m_iBufferSize)
                ' Timeouts must be applied after the handle exists, since pSetTimeout does nothing
                ' while m_hRS is -1.
                pSetTimeout()
                ' Aquí guardamos los parámetros iniciales.
                Me.m_objSerialPortData = objParams
            End If
        Catch ex As Exception
            rcErr.Publish(ex, procName)
        End Try
        Return rcErr
    End Function

    Public Sub Close()
        ' Flushes write buffer
        If (Me.m_hRS <> -1) Then
            ' Waits for pending output to go out before the handle is released; resetting to -1
            ' makes IsOpen False and repeated Close calls harmless.
            FlushFileBuffers(Me.m_hRS)
            CloseHandle(Me.m_hRS)
            Me.m_hRS = -1
        End If
    End Sub

    Public ReadOnly Property IsOpen() As Boolean
        Get
            Return Not Me.m_hRS = -1
        End Get
    End Property

    Public Function Write(ByVal Buffer() As Byte) As IErrorDesc
        'Creamos los elementos para el envío de datos
        Dim rcErr As New CErrorDesc
        Dim procName As String = "CRs232:Write ()"

        ' This check sits outside the Try, so calling Write(Byte()) on a closed port throws to the
        ' caller rather than going into the returned error.
        If (Me.m_hRS = -1) Then
            Throw New Exception("No se puede escribir por el puerto. Esta cerrado.")
        End If
        Try
            Dim n As Integer
            Dim res2 As Integer

            ' Both queues are emptied before sending, so unread input is lost and a following Read
            ' sees only bytes arriving after this write.
            PurgeComm(Me.m_hRS, PurgeCommFlags.PURGE_RXCLEAR + PurgeCommFlags.PURGE_TXCLEAR)
            ' Write time is bounded by pSetTimeout at 10 ms per byte plus 100 ms, e.g. 50 bytes
            ' allow 600 ms; n reports how many bytes actually went out.
            res2 = WriteFile(Me.m_hRS, Buffer, Buffer.Length, n, Nothing)
            If res2 = 0 Then
                Throw New ApplicationException("Write Error - Bytes Written " & n.ToString() & " of " & Buffer.Length.ToString())
            End If

        Catch ex As Exception
            rcErr.Publish(ex, procName)
        End Try
        Return rcErr
    End Function

    Public Function Write(ByVal Buffer As String) As IErrorDesc
        Dim rcErr As New CErrorDesc
        Dim procName As String = "CRs232:Write ()"

        Try
            Dim rsArray As Byte()
            Dim strEnc As System.Text.Encoding
            ' Characters are turned into bytes with Windows code page 1252, one byte per
            ' character.
            strEnc = System.Text.Encoding.GetEncoding(1252)

            rsArray = strEnc.GetBytes(Buffer)

            ' Because this call is inside the Try, a closed port exception from the byte overload
            ' ends up published in this method's rcErr instead of propagating.
            Return Write(rsArray)
        Catch ex As Exception
            rcErr.Publish(ex, procName)
        End Try
        Return rcErr
    End Function

    Public Function Read(ByRef Bytes2Read As Integer) As IErrorDesc
        Dim rcErr As New CErrorDesc
        Dim procName As String = "CRs232:Read ()"

        If Me.m_hRS = -1 Then
            Throw New Exception("No se puede leer del puerto. Esta cerrado.")
        End If
        Try
            ' Bytes2Read is ByRef: 0 means read m_iBufferSize bytes, and on success it is set to
            ' the count read.
            If Bytes2Read = 0 Then Bytes2Read = Me.m_iBufferSize
            Dim lRes As Integer
            Dim nRead As Integer
            ' A fresh array of exactly the requested length replaces the previous buffer on each
            ' call.
            ReDim Me.m_abtRxBuf(Bytes2Read - 1)
            lRes = ReadFile(Me.m_hRS, Me.m_abtRxBuf, Bytes2Read, nRead, Nothing)
            If lRes = 0 Then
                Throw New Exception("Error al leer del puerto serie.")
            End If
            ' With the timeouts from pSetTimeout, ReadFile returns when the total timeout ends
            ' even if fewer bytes arrived; that short count is reported as an error, although the
            ' partial bytes remain in the buffer.
            If nRead < Bytes2Read Then
                Throw New Exception("Salto Timeout")
            End If
            Me.m_bWaitOnRead = True
            Bytes2Read = nRead

        Catch ex As Exception
            rcErr.Publish(ex, procName)

        End Try
        Return rcErr
    End Function

    Public Function CheckLineStatus(ByVal Line As ModemStatusBits) As Boolean
        ' Masks the status word with the requested bits, so any one of the bits being set returns
        ' True; on a closed port the ModemStatus exception propagates.
        Return System.Convert.ToBoolean(CInt(Me.ModemStatus) And CInt(Line))
    End Function

#End Region

#Region "Privadas"
    Private Sub pSetTimeout()
        If Me.m_hRS = -1 Then
            Exit Sub
        End If

        Dim TimeOuts As CEWinAPI.Comm.COMMTIMEOUTS

        ' Interval and per-byte read timeouts of 0 leave only the constant, so a read waits at
        ' most m_iTimeout ms in total, 70 by default.
        TimeOuts.ReadIntervalTimeout = 0 ' In milliseconds
        TimeOuts.ReadTotalTimeoutMultiplier = 0 ' In milliseconds
        TimeOuts.ReadTotalTimeoutConstant = Me.m_iTimeout ' In milliseconds
        ' Write limit is 10 ms per byte plus a fixed 100 ms.
        TimeOuts.WriteTotalTimeoutMultiplier = 10 ' In milliseconds
        TimeOuts.WriteTotalTimeoutConstant = 100 ' In milliseconds
        SetCommTimeouts(Me.m_hRS, TimeOuts)
    End Sub

    Private Function pErr2Text(ByVal lCode As Integer) As String
        Dim nRes As Integer
        Dim lpBuffer As New System.Text.StringBuilder(256)
        Dim sMensaje As String

        ' Asks the system for the message text of lCode into a 256-character buffer; a zero
        ' return, meaning no text was found, gives the fallback message.
        nRes = FormatMessage(FORMAT_MESSAGE_FROM_SYSTEM, 0, lCode, 0, lpBuffer, 256, 0)
        If nRes > 0 Then
            sMensaje = lpBuffer.ToString
        Else
            sMensaje = "Error not found."
        End If

        Return sMensaje

    End Function

#End Region

    ''' <summary>
    ''' Private, so it is reached only through an IDisposable reference; when the port is already
    ''' closed the call does nothing and m_bDisposed stays False.
    ''' </summary>
    Private Sub Dispose() Implements IDisposable.Dispose
        If (Not (m_bDisposed)) Then
            If (Me.m_hRS <> -1) Then
                Try
                    Me.Close()
                Finally
                    m_bDisposed = True
                    GC.SuppressFinalize(Me)
                End Try
            End If
        End If
    End Sub

End Class
End Namespace
