' Sends one e-mail through an SMTP server over a plain socket and parses the server's numbered
' reply lines. SMTPConnection builds on SocketConnection in three steps. Connect opens the socket,
' reads the greeting and sends HELO. SendMail issues MAIL FROM, RCPT TO and DATA, then writes the
' Date, To, From and Subject headers, a blank line, the dot-stuffed body and the closing dot.
' Disconnect sends QUIT and closes the socket. Each reply is split into SMTPResponse objects, and
' a 4xx or 5xx code becomes a published error. The shared SendMail runs connect and send in order
' and then disposes, while each WithEvent method runs one step on a new thread and reports the
' outcome through events.
Imports PocketPC.Intersoft.Errors
Imports System.Text
Imports System.Threading

Namespace Intersoft.NET.SMTP


  '**
  '* Class for handling an individual SMTP response from an SMTP server
  '*
  Public Class SMTPResponse
    ''' <summary>
    ''' Holds the first three characters of the trimmed reply line, for example "250" from "250 OK".
    ''' </summary>
    Protected m_strCode As String
    Protected m_strMessage As String

    Public ReadOnly Property Codigo() As String
      Get
        Return m_strCode
      End Get
    End Property

    Public ReadOnly Property Mensaje() As String
      Get
        Return m_strMessage
      End Get
    End Property

    ''' <summary>
    ''' True only when the first character is 4 (transient failure) or 5 (permanent failure). 2xx
    ''' and 3xx replies, such as 354 after DATA, count as success, and a code that does not start
    ''' with a digit returns False.
    ''' </summary>
    Public ReadOnly Property IsError() As Boolean
      Get
        If Not (Char.IsDigit(CType(m_strCode.Substring(0, 1), Char)) And Char.IsDigit(CType(m_strCode.Substring(0, 1), Char)) And Char.IsDigit(CType(m_strCode.Substring(0, 1), Char))) Then
          Return False
        End If
        Return m_strCode.Substring(0, 1) = 4 Or m_strCode.Substring(0, 1) = 5
      End Get
    End Property

    Public Sub New(ByVal strString As String)
      ' Throws when the trimmed line is shorter than three characters; WaitForResponse catches
      ' that exception and publishes it.
      m_strCode = strString.Trim.Substring(0, 3)
      m_strMessage = strString.Trim
    End Sub
  End Class

  '**
  '* Class for dealing with the actual connection to the SMTP server
  '*/

  Public Class SMTPConnection
    Inherits SocketConnection


    ''' <summary>
    ''' Raised only by the WithEvent thread methods, so handlers run on the worker thread, not on
    ''' the caller's thread.
    ''' </summary>
    Public Event SMTPError(ByVal objError As Errors.IErrorDesc)
    Public Event Debug(ByVal ID As Integer, ByVal Texto As String)
    Public Event ComandoFinalizado(ByVal objData As Object)

    Public Delegate Sub evProgreso(ByVal iStep As Integer, ByVal iTotal As Integer, ByVal strInfo As String)

    ''' <summary>
    ''' Optional progress callback; NotificarProgreso skips it when it is Nothing.
    ''' </summary>
    Protected m_evProgreso As evProgreso
    Protected m_thrSMTP As Thread
    Protected m_bUseThreads As Boolean
    Protected m_strFrom As String
    Protected m_strTo As String
    Protected m_strSubject As String
    Protected m_strBody As String
    Protected m_ThreadPriority As ThreadPriority = ThreadPriority.Highest
    Protected m_iRXTimeOut As Integer

    ''' <summary>
    ''' strMailFrom is declared ByRef but is only read. The port defaults to 25, and iRXTimeOut is
    ''' applied when waiting for the greeting.
    ''' </summary>
    Public Sub New(ByVal strHost As String, ByVal iRXTimeOut As Integer, ByVal bUseThreads As Boolean, ByRef strMailFrom As String, ByVal strMailTo As String, ByVal strSubject As String, ByVal strBody As String, Optional ByVal iPort As Integer = 25, Optional ByVal evProg As evProgreso = Nothing)
      MyBase.New(strHost, iPort)
      m_iRXTimeOut = iRXTimeOut
      m_strFrom = strMailFrom
      m_strTo = strMailTo
      m_strSubject = strSubject
      m_strBody = strBody
      m_evProgreso = evProg

    End Sub

    Protected Sub NotificarProgreso(ByVal iStep As Integer, ByVal iTotal As Integer, ByVal strInfo As String)
      If Not (m_evProgreso Is Nothing) Then m_evProgreso.Invoke(iStep, iTotal, strInfo)
    End Sub

    ''' <summary>
    ''' Starts Connect on a new Highest-priority thread and returns at once; the result arrives
    ''' later as SMTPError or ComandoFinalizado. Each WithEvent call overwrites m_thrSMTP, so
    ''' connect, send and disconnect should each start only after the previous event has fired.
    ''' </summary>
    Public Sub ConnectWithEvent()
      m_thrSMTP = New Thread(New ThreadStart(AddressOf ConnectWithEvent_Thread))
      m_thrSMTP.Priority = m_ThreadPriority
      m_thrSMTP.Start()

    End Sub

    Protected Sub ConnectWithEvent_Thread()
      Dim ObjError As New SocketError
      ObjError = Connect()
      If ObjError.IsError Then
        RaiseEvent SMTPError(ObjError)
      Else
        RaiseEvent ComandoFinalizado(Nothing)
      End If
    End Sub

    ''' <summary>
    ''' The greeting must be read before HELO is sent. Each step returns at its first error, and
    ''' progress reports steps 0 and 1 of 2.
    ''' </summary>
    Public Overloads Function Connect() As SocketError

      Dim objError As New SocketError
      Try

        NotificarProgreso(0, 2, "Conectando...")
        objError = MyBase.Connect()
        If objError.IsError Then Return objError

        '*"Wait for the initial response"
        objError = WaitForWelcomeMessage()
        If objError.IsError Then Return objError

        '*"Now identify to the server"
        NotificarProgreso(1, 2, "Identificandose...")
        objError = SendCommand("HELO mail.example")
        If objError.IsError Then Return objError

        objError = WaitForOKResponse("Al enviar HELO")
        If objError.IsError Then Return objError

      Catch ex As Exception
        objError.Publish(ex)
      End Try

      Return objError


    End Function

    Public Sub DisconnectWithEvent()
      m_thrSMTP = New Thread(New ThreadStart(AddressOf DisconnectWithEvent_Thread))
      m_thrSMTP.Priority = m_ThreadPriority
      m_thrSMTP.Start()

    End Sub

    Protected Sub DisconnectWithEvent_Thread()
      Dim ObjError As New SocketError
      ObjError = Disconnect()
      If ObjError.IsError Then
        RaiseEvent SMTPError(ObjError)
      Else
        RaiseEvent ComandoFinalizado(Nothing)
      End If
    End Sub

    ''' <summary>
    ''' The results of QUIT and of its reply are discarded, so the base socket is closed even when
    ''' the server does not answer. Only the result of MyBase.Disconnect is returned.
    ''' </summary>
    Public Overloads Function Disconnect() As SocketError
      Dim objError As New SocketError

      NotificarProgreso(0, 2, "Desconectando...")
      ' Envia el comando de disconexion y espera por la respuesta
      SendCommand("QUIT")
      WaitForOKResponse("Al terminar sesion")

      NotificarProgreso(0, 2, "Desconectado...")
      objError = MyBase.Disconnect()

      Disconnect = objError

    End Function

    Public Sub SendMailWithEvent()
      m_thrSMTP = New Thread(New ThreadStart(AddressOf SendMailWithEvent_Thread))
      m_thrSMTP.Priority = m_ThreadPriority
      m_thrSMTP.Start()

    End Sub

    Protected Sub SendMailWithEvent_Thread()
      Dim ObjError As New SocketError
      ObjError = SendMail()
      If ObjError.IsError Then
        RaiseEvent SMTPError(ObjError)
      Else
        RaiseEvent ComandoFinalizado(Nothing)
      End If
    End Sub

    ''' <summary>
    ''' Needs a successful Connect first, and reports progress steps 0 to 4 of 5. MAIL, RCPT and
    ''' DATA must each get a reply with no 4xx or 5xx line. The header and body lines are sent
    ''' without waiting, and only the final dot is acknowledged.
    ''' </summary>
    Public Function SendMail() As SocketError
      Dim objError As New SocketError
      Try
        NotificarProgreso(0, 5, "Indicando origen...")
        objError = SendCommand(String.Format("MAIL FROM:<{0}>", m_strFrom))
        If objError.IsError Then Return objError
        objError = WaitForOKResponse("Al especificar el remitente")
        If objError.IsError Then Return objError

        NotificarProgreso(1, 5, "Indicando destino...")
        objError = SendCommand(String.Format("RCPT TO:<{0}>", m_strTo))
        If objError.IsError Then Return objError
        '* Espera que lo agregrue
        objError = WaitForOKResponse("Al especificar el destinatario")
        If objError.IsError Then Return objError

        NotificarProgreso(2, 5, "Enviando datos...")
        objError = SendCommand("DATA")
        If objError.IsError Then Return objError
        objError = WaitForOKResponse("Al empezar a componer el mensaje")
        If objError.IsError Then Return objError

        ' The "r" format gives the RFC 1123 form in UTC, and the invariant culture keeps day and
        ' month names in English.
        objError = SendCommand(String.Format("Date: {0}", System.DateTime.UtcNow.ToString("r", System.Globalization.CultureInfo.InvariantCulture)))
        If objError.IsError Then Return objError

        objError = SendCommand(String.Format("To: {0}", m_strTo))
        If objError.IsError Then Return objError
        objError = SendCommand(String.Format("From: {0}", m_strFrom))
        If objError.IsError Then Return objError

        objError = SendCommand(String.Format("Subject: {0}", m_strSubject))
        If objError.IsError Then Return objError
        ' The empty line separates the headers from the body.
        objError = SendCommand("")
        If objError.IsError Then Return objError

        objError = SendCommand(DotStuff(m_strBody))
        If objError.IsError Then Return objError

        NotificarProgreso(3, 5, "Finalizando envio de datos...")
        ' SendCommand appends CRLF, so this sends CRLF, dot, CRLF. That is the end-of-data marker,
        ' and it also closes a body that lacks its own final line break.
        objError = SendCommand(vbCrLf & ".")
        If objError.IsError Then Return objError
        objError = WaitForOKResponse("Al terminar el envio")
        If objError.IsError Then Return objError

        NotificarProgreso(4, 5, "Mensaje enviado...")

      Catch ex As Exception
        objError.Publish(ex)
      End Try
      Return objError
    End Function


    ''' <summary>
    ''' Doubles a dot at the start of any line so the server does not read that line as end of data.
    ''' For example, "a" &amp; vbLf &amp; ".b" becomes "a" &amp; vbLf &amp; "..b". A dot at the very
    ''' start of the text gets the same treatment, and Nothing passes through unchanged.
    ''' </summary>
    Private Shared Function DotStuff(ByVal strText As String) As String
      If strText Is Nothing Then Return strText
      strText = strText.Replace(vbLf & ".", vbLf & "..")
      If strText.StartsWith(".") Then strText = "." & strText
      Return strText
    End Function

    '**
    '* Sends a specific command to the SMTP server
    '*
    '* @param string The command to send to the server
    '*
    Protected Overridable Function SendCommand(ByVal Command As String) As SocketError
      Dim objError As New SocketError
      Dim data As String = ""
      Dim buffer As Byte() = Nothing
      Dim dataRead As Integer

      Try
        ReDim buffer(1024)
        ' Debug ID 0 marks outgoing text; the wait methods use 1 for incoming text.
        RaiseEvent Debug(0, Command)


        ' Appends CR LF and encodes the command as ASCII, so any non-ASCII character is sent as
        ' "?".
        buffer = Encoding.ASCII.GetBytes(Command + Convert.ToChar(13) + Convert.ToChar(10))
        Dim TamBytes As Integer = 0
        Do
          objError = SendToSocket(buffer, dataRead)
          If objError.IsError Then Return objError
          TamBytes += dataRead
        Loop While TamBytes < Command.Length

      Catch ex As Exception
        objError.Publish(ex)
      End Try
      Return objError

    End Function

    '**
    '* Waits for a 250 response from the mail server.  
    '* This indicates that the last command was successful
    '* @param string String containing the text from the mail server
    '*/
    Protected Overridable Function WaitForOKResponse(ByVal cadError As String) As SocketError
      ' Accepts any reply with no 4xx or 5xx line. A failing reply becomes an exception whose text
      ' is cadError followed by the server message on a new line, and that exception is published
      ' into the returned error.
      Dim objError As New SocketError
      Try
        Dim objResp As SMTPResponse()
        Dim objSFR As SMTPResponse = Nothing
        objError = WaitForResponse(objResp)
        If objError.IsError Then Return objError
        If Not IsResponseOK(objResp, objSFR) Then
          Dim cadLongError As String = ""
          If Not (objSFR Is Nothing) Then cadLongError = vbCrLf & objSFR.Mensaje
          cadLongError = cadError & cadLongError
          Throw New Exception(cadLongError)
        End If
      Catch ex As Exception
        objError.Publish(ex)
      End Try

      Return objError
    End Function

    '**
    '* Waits for the welcome message from the mail server
    '* 
    Protected Overridable Function WaitForWelcomeMessage() As SocketError
      Dim bytes() As Byte = Nothing
      Dim data As String = Nothing
      Dim objError As New SocketError
      Dim dataRead As Integer
      Try
        ReDim bytes(1024)

        ' The receive timeout is set only here, before the greeting; later receives leave WaitTime
        ' as it is.
        WaitTime = m_iRXTimeOut
        objError = ReceiveFromSocket(bytes, dataRead)
        If objError.IsError Then Return objError

        data = Encoding.ASCII.GetString(bytes, 0, dataRead)
        data = data.Trim
        RaiseEvent Debug(1, data)

        ' A greeting starting with 4 or 5 means the server refused the session. An empty greeting
        ' makes Substring throw, and that exception is published the same way.
        If data.Substring(0, 1) = "4" Or data.Substring(0, 1) = "5" Then
          Throw New Exception("Imposible acceder al servidor FTP")
        End If
        Return objError
      Catch ex As Exception
        objError.Publish(ex)
      End Try
      Return objError

    End Function


    '**
    '* Waits for a response from the server, and passes it back to the 
    '* SMTP_Message class for handling
    '*
    Protected Overridable Function WaitForResponse(ByRef objResp() As SMTPResponse) As SocketError
      Dim bytes() As Byte = Nothing
      Dim data As String = Nothing
      Dim objError As New SocketError
      Dim cont As Integer
      Dim lineas() As String
      Dim linea As String
      Dim lineasReales As Integer
      Dim dataRead As Integer
      Try
        ReDim bytes(1024)

        ' Reads one chunk into a 1025-byte buffer and splits it on LF; trimming then removes the
        ' CR. A first pass counts the non-empty lines so the array is sized exactly, and a second
        ' pass builds one SMTPResponse per line. For example, "250-A" CRLF "250 B" CRLF gives two
        ' entries. If no line has content, ReDim to -1 produces an empty array, which IsResponseOK
        ' treats as success.
        objError = ReceiveFromSocket(bytes, dataRead)
        If objError.IsError Then Return objError
        data = Encoding.ASCII.GetString(bytes, 0, dataRead)

        RaiseEvent Debug(1, data)

        lineas = data.Split(Convert.ToChar(10))
        lineasReales = 0
        ' Evaluamos las líneas reales en las cuales hay contenido
        For Each linea In lineas
          linea = linea.Trim
          If linea <> "" AndAlso linea.Length > 0 Then lineasReales = lineasReales + 1
        Next
        ReDim objResp(lineasReales - 1)

        cont = 0
        For Each linea In lineas
          linea = linea.Trim
          If linea <> "" AndAlso linea.Length > 0 Then
            objResp(cont) = New SMTPResponse(linea)
            cont = cont + 1
          End If
        Next
      Catch ex As Exception
        objError.Publish(ex)
      End Try
      Return objError

    End Function

    ''' <summary>
    ''' Scans the lines in order and stops at the first 4xx or 5xx line, returning it through
    ''' objError. A Nothing array gives False with objError set to Nothing, and an empty array gives
    ''' True. If an exception is caught, the function returns the Boolean default, False.
    ''' </summary>
    Protected Function IsResponseOK(ByVal objResp() As SMTPResponse, ByRef objError As SMTPResponse) As Boolean
      Try
        If Not (objResp Is Nothing) Then
          For Each objSMTPResp As SMTPResponse In objResp
            If Len(objSMTPResp.Codigo) > 0 Then
              If objSMTPResp.IsError Then
                objError = objSMTPResp
                Return False
              End If
            End If
          Next
          Return True
        Else
          objError = Nothing
          Return False
        End If

      Catch ex As Exception
      End Try
    End Function

    ''' <summary>
    ''' Disposing sends QUIT and closes the socket, so the Finally in the shared SendMail ends the
    ''' session whether or not sending succeeded.
    ''' </summary>
    Public Overrides Sub Dispose()
      Disconnect()
    End Sub

    ''' <summary>
    ''' Blocking path that connects, sends and then disposes, always on the default port 25.
    ''' Failures are reported by publishing the SocketError's InnerException into a new CErrorDesc,
    ''' and bUseThreads is passed through to the instance.
    ''' </summary>
    Public Shared Function SendMail(ByVal strSmtpAddress As String, ByVal iTimeOut As Integer, ByVal strFromMailAddress As String, ByVal strToMailAddress As String, ByVal strSubject As String, ByVal strBody As String, Optional ByVal evInfo As evProgreso = Nothing, Optional ByVal bUseThreads As Boolean = False) As CErrorDesc
      Dim pError As New CErrorDesc
      Dim ObjMail As SMTPConnection = Nothing
      Dim ObjError As New SocketError
      Try
        ObjMail = New SMTPConnection(strSmtpAddress, iTimeOut, bUseThreads, strFromMailAddress, strToMailAddress, strSubject, strBody, , evInfo)
        ObjError = ObjMail.Connect
        If ObjError.IsError Then
          pError.Publish(ObjError.InnerException)
          Return pError
        End If
        ObjError = ObjMail.SendMail
        If ObjError.IsError Then
          pError.Publish(ObjError.InnerException)
          Return pError
        End If
      Catch ex As Exception
        pError.Publish(ex)
      Finally
        If Not (ObjMail Is Nothing) Then ObjMail.Dispose()
        ObjMail = Nothing
      End Try
      Return pError

    End Function
  End Class

End Namespace
