Imports System.Net.Sockets

Namespace Intersoft.NET

    ''' <summary>
    ''' One TCP connection to m_strHost:m_iPort, the base of the FTP control and data connections
    ''' and of the SMTP connection. Every member returns a SocketError instead of throwing.
    ''' </summary>
    Public Class SocketConnection
        Implements IDisposable

        Protected m_clientSocket As Socket
        Protected m_strHost As String
        Protected m_iPort As Integer

        ''' <summary>
        ''' A command has been sent since the last receive: its reply is owed.
        ''' </summary>
        Private m_bEnviado As Boolean

        ''' <summary>
        ''' The last reply handed out was a preliminary one (1xx, such as the 150 before a transfer):
        ''' its command still owes a final reply, which the FTP client never asks for, so the next
        ''' receive takes it together with the reply to the next command.
        ''' </summary>
        Private m_bPreliminar As Boolean

        Private m_iWaitTime As Integer

        Public Sub New(ByVal strHost As String, ByVal iPort As Integer)
            m_strHost = strHost
            m_iPort = iPort
        End Sub

        ''' <summary>
        ''' Milliseconds each receive of ReceiveFromSocket waits for data; 0 waits without limit.
        ''' </summary>
        Protected Property WaitTime() As Integer
            Get
                Return m_iWaitTime
            End Get
            Set(ByVal Value As Integer)
                m_iWaitTime = Value
            End Set
        End Property

        ''' <summary>
        ''' Opens the connection to m_strHost (a name or an IPv4 address) and m_iPort. The server's
        ''' greeting is the first reply owed.
        ''' </summary>
        Public Function Connect() As SocketError
            Dim objError As New SocketError
            Try
                m_bEnviado = False
                m_bPreliminar = False
                m_clientSocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
                m_clientSocket.Connect(m_strHost, m_iPort)
            Catch ex As Exception
                objError.Publish(ex, "SocketConnection::Connect()")
            End Try
            Return objError
        End Function

        ''' <summary>
        ''' Closes the connection. Without one it does nothing.
        ''' </summary>
        Public Function Disconnect() As SocketError
            Dim objError As New SocketError
            Try
                If Not m_clientSocket Is Nothing Then
                    m_clientSocket.Close()
                    m_clientSocket = Nothing
                End If
            Catch ex As Exception
                objError.Publish(ex, "SocketConnection::Disconnect()")
            End Try
            Return objError
        End Function

        ''' <summary>
        ''' Sends the whole buffer; iBytes receives the number of bytes sent.
        ''' </summary>
        Public Function SendToSocket(ByVal Datos() As Byte, ByRef iBytes As Integer) As SocketError
            Dim objError As New SocketError
            Try
                iBytes = m_clientSocket.Send(Datos)
                m_bEnviado = True
            Catch ex As Exception
                objError.Publish(ex, "SocketConnection::SendToSocket()")
            End Try
            Return objError
        End Function

        ''' <summary>
        ''' Fills Datos from its start with the server's replies (iBytes receives the count). It waits,
        ''' WaitTime per receive, for the reply owed to the last command sent (or the greeting), and
        ''' also for the final reply still owed after a preliminary one, so that each call returns the
        ''' reply to the command just sent and the client stays in step with the server. A reply ends
        ''' with a line of three digits and a space ("226 Transfer complete"); a 1xx one is
        ''' preliminary. It stops at the end of a line once nothing more is waiting. A connection
        ''' closed before anything arrived is an error.
        ''' </summary>
        Public Function ReceiveFromSocket(ByRef Datos() As Byte, ByRef iBytes As Integer) As SocketError
            Dim objError As New SocketError
            Dim iLeidos As Integer
            Dim iInicioLinea As Integer
            Dim iRespuestas As Integer
            Dim iNecesarias As Integer
            Dim strLinea As String
            Dim i As Integer
            Try
                iBytes = 0
                iNecesarias = 0
                If m_bPreliminar Then iNecesarias += 1
                If m_bEnviado OrElse iNecesarias = 0 Then iNecesarias += 1
                m_bEnviado = False
                m_bPreliminar = False

                m_clientSocket.ReceiveTimeout = WaitTime
                Do While iBytes < Datos.Length
                    iLeidos = m_clientSocket.Receive(Datos, iBytes, Datos.Length - iBytes, SocketFlags.None)
                    If iLeidos = 0 Then
                        If iBytes = 0 Then Throw New Exception("El servidor ha cerrado la conexion")
                        Exit Do
                    End If
                    For i = iBytes To iBytes + iLeidos - 1
                        If Datos(i) = 10 Then
                            strLinea = System.Text.Encoding.ASCII.GetString(Datos, iInicioLinea, i - iInicioLinea).TrimEnd(ControlChars.Cr)
                            If strLinea.Length >= 3 AndAlso Char.IsDigit(strLinea, 0) AndAlso Char.IsDigit(strLinea, 1) AndAlso Char.IsDigit(strLinea, 2) _
                               AndAlso (strLinea.Length = 3 OrElse strLinea.Chars(3) = " "c) Then
                                iRespuestas += 1
                                m_bPreliminar = (strLinea.Chars(0) = "1"c)
                            End If
                            iInicioLinea = i + 1
                        End If
                    Next
                    iBytes += iLeidos
                    If iRespuestas >= iNecesarias AndAlso Datos(iBytes - 1) = 10 AndAlso m_clientSocket.Available = 0 Then Exit Do
                Loop
            Catch ex As Exception
                objError.Publish(ex, "SocketConnection::ReceiveFromSocket()")
            End Try
            Return objError
        End Function

        ''' <summary>
        ''' Closes the connection; derived classes end their session first.
        ''' </summary>
        Public Overridable Sub Dispose() Implements IDisposable.Dispose
            Disconnect()
        End Sub

    End Class

End Namespace
