' Runs an FTP session over the inherited control socket. Each public operation sends commands with
' SendCommand, reads replies with WaitForResponse and checks them with IsResponseOK, then returns
' a SocketError instead of throwing. Transfers and listings create a DataConnection in
' m_objDataConn and dispose it when done. In active mode it listens and announces itself with
' PORT; in passive mode it connects to the address parsed from the PASV reply. The *WithEvent
' methods copy their arguments into fields and run the matching synchronous method on a new
' thread, which reports back through FTPError or ComandoFinalizado. Connect must run first,
' because it reads the greeting and logs in.
Option Strict Off
Option Explicit On

Imports System.Threading
Imports System.Net
Imports PocketPC.Intersoft.NET.General

Namespace Intersoft.NET.FTP

    Public Class FTPConnection
        Inherits SocketConnection
        Implements IFTPConnection


#Region "Propiedades"


        ''' <summary>
        ''' Holds the worker thread started by the most recent *WithEvent call; each new call
        ''' replaces the reference without waiting for the previous thread.
        ''' </summary>
        Protected m_thrFTP As Thread

        ''' <summary>
        ''' Argument fields filled by the *WithEvent methods and read by the worker thread. A second
        ''' call made before the worker reads them replaces the values it will use.
        ''' </summary>
        Protected m_strUserName As String
        Protected m_strPassword As String
        Protected m_strLocalFile As String
        Protected m_strRemoteFile As String
        Protected m_strCurDir As String

        ''' <summary>
        ''' Priority given to every worker thread started by the *WithEvent methods.
        ''' </summary>
        Protected m_ThreadPriority As System.Threading.ThreadPriority = ThreadPriority.Highest

        ''' <summary>
        ''' Receive timeout in the units WaitTime uses; it is applied only before reading the server
        ''' greeting.
        ''' </summary>
        Protected m_iRXTimeOut As Integer

        Public Enum eTransferType
            e_ASCII
            e_Binary
        End Enum

        ''' <summary>
        ''' Chooses the data connection setup in UploadFile, DownloadFile and GetDirFiles: True
        ''' sends PASV and connects out, False listens locally and sends PORT.
        ''' </summary>
        Protected m_bPassive As Boolean
#End Region


#Region "Eventos"

        ''' <summary>
        ''' Debug is raised with iType 0 for each command sent and 1 for each block of reply text
        ''' received, so a log can tell the two directions apart.
        ''' </summary>
        Public Event Debug(ByVal iType As Integer, ByVal cadPaquete As String) Implements IFTPConnection.Debug
        ''' <summary>
        ''' ComandoFinalizado carries a string only after GetCurrentDirWithEvent, where it is the
        ''' directory read from the server; other operations pass Nothing.
        ''' </summary>
        Public Event ComandoFinalizado(ByVal cadLocalActualizado As String) Implements IFTPConnection.ComandoFinalizado
        Public Event FTPError(ByVal objError As SocketError) Implements IFTPConnection.FTPError
        Public Event BytesTransferidos(ByVal NumBytes As Integer, ByVal TotalBytes As Integer) Implements IFTPConnection.BytesTransferidos
        Public Event ListadoFichero(ByVal objFile As FTPFile) Implements IFTPConnection.ListadoFichero
#End Region


#Region "Eventos ante mensajes del Sock"

#End Region

        ''' <summary>
        ''' The port defaults to 21. bPassive and iRXTimeOut are stored for later commands;
        ''' connecting happens only in Connect.
        ''' </summary>
        Public Sub New(ByVal strHost As String, ByVal bPassive As Boolean, ByVal iRXTimeOut As Integer, ByVal bUseThreads As Boolean, Optional ByVal iPort As Integer = 21)
            MyBase.New(strHost, iPort)
            m_bPassive = bPassive
            m_iRXTimeOut = iRXTimeOut
        End Sub

#Region "Eventos de módulos"

        ''' <summary>
        ''' Created at the start of each transfer or listing and set back to Nothing when it ends,
        ''' so it is non-Nothing only while one is in progress. Disconnect also releases it.
        ''' </summary>
        Protected WithEvents m_objDataConn As DataConnection

        ''' <summary>
        ''' Relays transfer progress from the data connection to this object's listeners unchanged.
        ''' </summary>
        Private Sub m_objDataConn_BytesTransferidos(ByVal NumBytes As Integer, ByVal TotalBytes As Integer) Handles m_objDataConn.BytesTransferidos
            RaiseEvent BytesTransferidos(NumBytes, TotalBytes)
        End Sub


        ''' <summary>
        ''' Relays each listed file from the data connection, so listing results reach listeners as
        ''' they arrive.
        ''' </summary>
        Private Sub m_objDataConn_ListadoFichero(ByVal objFile As FTPFile) Handles m_objDataConn.ListadoFichero
            RaiseEvent ListadoFichero(objFile)
        End Sub

#End Region

#Region "Funciones publicas"


        ''' <summary>
        ''' Returns at once. The credentials are kept in fields, and the login result comes later
        ''' through FTPError or ComandoFinalizado raised on the worker thread.
        ''' </summary>
        Public Sub ConnectWithEvent(ByVal UserName As String, ByVal Password As String) Implements IFTPConnection.ConnectWithEvent
            m_strUserName = UserName
            m_strPassword = Password
            m_thrFTP = New Thread(AddressOf ConnectWithEvent_Thread)
            m_thrFTP.Priority = Me.m_ThreadPriority
            m_thrFTP.Start()
        End Sub

        ''' <summary>
        ''' Runs on the worker thread, so listeners of FTPError and ComandoFinalizado are called on
        ''' that thread, not on the caller's.
        ''' </summary>
        Protected Sub ConnectWithEvent_Thread()
            Dim objError As SocketError = New SocketError
            objError = Connect(m_strUserName, m_strPassword)
            If objError.IsError Then
                RaiseEvent FTPError(objError)
            Else
                RaiseEvent ComandoFinalizado(Nothing)
            End If
        End Sub


        ''' <summary>
        ''' Login sequence in the order the protocol needs: open the socket, read the greeting, then
        ''' USER, PASS and SYST, each followed by a reply check. The first failing step returns its
        ''' SocketError and the rest are skipped.
        ''' </summary>
        Public Function Connect(ByVal UserName As String, ByVal Password As String) As SocketError
            Dim objError As SocketError = New SocketError
            Try
                ' MyBase.Connect opens the control socket to the host and port given to the
                ' constructor.
                objError = MyBase.Connect()
                If objError.IsError Then Return objError

                'Esperamos mensaje de bienvenida
                objError = WaitForWelcomeMessage()
                If objError.IsError Then Return objError

                objError = SendCommand("USER " & UserName)
                If objError.IsError Then Return objError

                objError = WaitForOKResponse("Al enviar usuario")
                If objError.IsError Then Return objError

                objError = SendCommand("PASS " & Password)
                If objError.IsError Then Return objError

                objError = WaitForOKResponse("Al enviar contraseña")
                If objError.IsError Then Return objError

                objError = SendCommand("SYST")
                If objError.IsError Then Return objError

                objError = WaitForOKResponse("Al consultar el sistema")
                If objError.IsError Then Return objError

            Catch ex As Exception
                ' Any exception becomes part of the returned SocketError, so callers test IsError
                ' instead of catching.
                objError.Publish(ex, Nothing)
            End Try
            Return objError
        End Function

        Public Sub DisconnectWithEvent() Implements IFTPConnection.DisconnectWithEvent
            m_thrFTP = New Thread(AddressOf DisconnectWithEvent_Thread)
            m_thrFTP.Priority = Me.m_ThreadPriority
            m_thrFTP.Start()
        End Sub

        ''' <summary>
        ''' Same worker pattern as ConnectWithEvent_Thread; the result of Disconnect decides which
        ''' event is raised.
        ''' </summary>
        Protected Sub DisconnectWithEvent_Thread()
            Dim objError As SocketError = New SocketError
            objError = Disconnect()
            If objError.IsError Then
                RaiseEvent FTPError(objError)
            Else
                RaiseEvent ComandoFinalizado(Nothing)
            End If
        End Sub


        ''' <summary>
        ''' Releases any open data connection first, then sends QUIT and waits for its reply.
        ''' </summary>
        Public Function Disconnect() As SocketError
            Dim objError As SocketError = New SocketError

            'Liberamos recursos
            If Not m_objDataConn Is Nothing Then
                m_objDataConn.Dispose()
                m_objDataConn = Nothing
            End If

            ' The results of QUIT and of its reply are not checked. Only the result of closing the
            ' base socket is returned, so a server that answers badly still gets disconnected.
            SendCommand("QUIT")
            WaitForOKResponse("Al terminar sesion")
            Disconnect = MyBase.Disconnect()
        End Function

        ''' <summary>
        ''' Stores both paths for UploadFileWithEvent_Thread and starts it; the caller's localFile
        ''' is not written back, even though it is passed ByRef.
        ''' </summary>
        Public Sub UploadFileWithEvent(ByRef localFile As String, ByVal remoteFile As String) Implements IFTPConnection.UploadFileWithEvent
            m_strLocalFile = localFile
            m_strRemoteFile = remoteFile
            m_thrFTP = New Thread(AddressOf UploadFileWithEvent_Thread)
            m_thrFTP.Priority = Me.m_ThreadPriority
            m_thrFTP.Start()
        End Sub

        Protected Sub UploadFileWithEvent_Thread()
            Dim objError As SocketError = New SocketError
            objError = UploadFile(m_strLocalFile, m_strRemoteFile)
            If objError.IsError Then
                RaiseEvent FTPError(objError)
            Else
                RaiseEvent ComandoFinalizado(Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Upload sequence: binary mode, data channel setup, STOR, wait for the preliminary reply,
        ''' send the file, close the data channel, then wait for the final reply. The data channel
        ''' must exist before STOR, because the server uses it as soon as the command is accepted.
        ''' </summary>
        Public Function UploadFile(ByRef localFile As String, ByVal remoteFile As String) As SocketError
            Dim objError As SocketError = New SocketError
            Dim iPort As Integer
            Dim iX As Integer
            Dim iY As Integer
            Dim objIPEnd As IPEndPoint
            Dim strHostPort As String
            Dim objResp As FTPResponse
            Dim objResponses() As FTPResponse
            Dim cad As String

            Try
                objError = SendCommand("TYPE I")
                If objError.IsError Then Return objError

                objError = WaitForOKResponse("Al especificar el tipo de transferencia")
                If objError.IsError Then Return objError

                'Creamos conexion de datos
                m_objDataConn = New DataConnection

                If Not m_bPassive Then
                    'Pasamos en modo activo

                    objError = m_objDataConn.Connect()
                    If objError.IsError Then Return objError

                    objIPEnd = m_objDataConn.ListeningSocket.LocalEndPoint
                    iPort = objIPEnd.Port

                    ' Splits the port into the high and low bytes PORT expects. For example, 50000
                    ' gives iX = 195 (195 * 256 = 49920) and iY = 80.
                    iX = CInt(Math.Floor(iPort / 256))
                    iY = iPort - iX * 256 ' Asignamos a iY el resto de la división anterior

                    ' Builds the PORT argument in the form a,b,c,d,hi,lo by replacing the dots of
                    ' the local IPv4 address with commas and appending the two port bytes.
                    strHostPort = objIPEnd.Address.ToString.Replace(".", ",") & "," & iX.ToString & "," & iY.ToString

                    objError = SendCommand("PORT " & strHostPort)
                    If objError.IsError Then Return objError

                    objError = WaitForOKResponse("Al especificar el puerto de escucha")
                    If objError.IsError Then Return objError
                Else

                    'Pasamos en modo pasivo
                    objError = SendCommand("PASV")
                    If objError.IsError Then Return objError

                    ' Fills strHostPort and iPort from the 227 reply; see WaitPassiveSettings for
                    ' the parsing.
                    objError = WaitPassiveSettings(strHostPort, iPort)
                    If objError.IsError Then Return objError

                    objError = m_objDataConn.Connect(strHostPort, iPort)
                    If objError.IsError Then Return objError
                End If

                objError = SendCommand("STOR " & remoteFile)
                If objError.IsError Then Return objError

                ' The server's preliminary reply to STOR must be OK before any file data is
                ' written to the data channel.
                objError = WaitForOKResponse("Al enviar fichero")
                If objError.IsError Then Return objError

                objError = m_objDataConn.SendFileToSocket(localFile)
                If objError.IsError Then Return objError

                ' The data connection is closed before waiting for the final reply, since in
                ' stream mode the server takes the closed data channel as the end of the file.
                If Not m_objDataConn Is Nothing Then
                    m_objDataConn.Dispose()
                    m_objDataConn = Nothing
                End If

                objError = WaitForResponse(objResponses)
                If objError.IsError Then Return objError

                ' A failing final reply is turned into an exception unless its code is 426, so
                ' that code alone still counts as success.
                If Not IsResponseOK(objResponses, objResp) Then
                    If CDbl(objResp.Codigo) <> 426 Then
                        cad = ""
                        If Not objResp Is Nothing Then
                            cad = vbNewLine & objResp.Mensaje
                        End If

                        cad = "Al esperar fin de transferencia" & cad
                        Throw New Exception(cad)
                    End If
                End If


            Catch ex As Exception
                objError.Publish(ex, Nothing)
            Finally
                ' Runs on every exit, including the early Returns inside the Try, so the data
                ' connection never outlives the call.
                If Not m_objDataConn Is Nothing Then
                    m_objDataConn.Dispose()
                    m_objDataConn = Nothing
                End If
            End Try

            UploadFile = objError

        End Function

        ''' <summary>
        ''' Note the argument order: remote path first, then local path.
        ''' </summary>
        Public Sub DownloadFileWithEvent(ByVal remoteFile As String, ByVal localFile As String) Implements IFTPConnection.DownloadFileWithEvent
            m_strLocalFile = localFile
            m_strRemoteFile = remoteFile
            m_thrFTP = New Thread(AddressOf DownloadFileWithEvent_Thread)
            m_thrFTP.Priority = Me.m_ThreadPriority
            m_thrFTP.Start()

        End Sub

        Protected Sub DownloadFileWithEvent_Thread()
            Dim objError As SocketError = New SocketError
            objError = DownloadFile(m_strRemoteFile, m_strLocalFile)
            If objError.IsError Then
                RaiseEvent FTPError(objError)
            Else
                RaiseEvent ComandoFinalizado(Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Download sequence: binary mode, data channel setup, RETR, read the size from the 150
        ''' reply, then receive into localFile. The data connection is disposed in Finally on every
        ''' exit.
        ''' </summary>
        Public Function DownloadFile(ByVal remoteFile As String, ByVal localFile As String) As SocketError
            Dim objError As SocketError = New SocketError
            Dim iPort, iSize As Integer
            Dim iX As Integer
            Dim iY As Integer
            Dim objIPEnd As IPEndPoint
            Dim strHostPort As String

            Try
                objError = SendCommand("TYPE I")
                If objError.IsError Then Return objError

                objError = WaitForOKResponse("Al establecer el tipo de transferencia")
                If objError.IsError Then Return objError

                'Creamos conexion de datos
                m_objDataConn = New DataConnection

                If Not m_bPassive Then
                    'Pasamos en modo activo

                    objError = m_objDataConn.Connect()
                    If objError.IsError Then Return objError

                    objIPEnd = m_objDataConn.ListeningSocket.LocalEndPoint
                    iPort = objIPEnd.Port

                    ' Same port-to-bytes split as in UploadFile: port = iX * 256 + iY.
                    iX = CInt(Math.Floor(iPort / 256))
                    iY = iPort - iX * 256 ' Asignamos a iY el resto de la división anterior

                    strHostPort = objIPEnd.Address.ToString.Replace(".", ",") & "," & iX.ToString & "," & iY.ToString

                    objError = SendCommand("PORT " & strHostPort)
                    If objError.IsError Then Return objError

                    objError = WaitForOKResponse("Al especificar el puerto de escucha")
                    If objError.IsError Then Return objError
                Else
                    'Pasamos en modo pasivo
                    objError = SendCommand("PASV")
                    If objError.IsError Then Return objError

                    objError = WaitPassiveSettings(strHostPort, iPort)
                    If objError.IsError Then Return objError

                    objError = m_objDataConn.Connect(strHostPort, iPort)
                    If objError.IsError Then Return objError
                End If

                objError = SendCommand("RETR " & remoteFile)
                If objError.IsError Then Return objError

                ' iSize stays 0 when the reply has no 150 line or no digits inside the
                ' parentheses; ReceiveFileFromSocket gets that value as it is.
                objError = WaitFileSize(iSize)
                If objError.IsError Then Return objError

                ' The expected size goes to the data connection together with the target path, so
                ' it can receive the file and report progress.
                objError = m_objDataConn.ReceiveFileFromSocket(localFile, iSize)
                If objError.IsError Then Return objError


            Catch ex As Exception
                objError.Publish(ex, Nothing)
            Finally
                If Not m_objDataConn Is Nothing Then
                    m_objDataConn.Dispose()
                    m_objDataConn = Nothing
                End If
            End Try

            DownloadFile = objError
        End Function


        ''' <summary>
        ''' CurDir is stored for the worker; the directory found on the server is not returned to
        ''' this caller.
        ''' </summary>
        Public Sub GetDirFilesWithEvent(ByRef CurDir As String) Implements IFTPConnection.GetDirFilesWithEvent
            m_strCurDir = CurDir
            m_thrFTP = New Thread(AddressOf GetDirFilesWithEvent_Thread)
            m_thrFTP.Priority = Me.m_ThreadPriority
            m_thrFTP.Start()
        End Sub

        ''' <summary>
        ''' The objItems array filled by GetDirFiles is not passed on; ComandoFinalizado is raised
        ''' with Nothing. Entries reach listeners only through ListadoFichero events relayed from
        ''' the data connection.
        ''' </summary>
        Protected Sub GetDirFilesWithEvent_Thread()
            Dim objError As SocketError = New SocketError
            Dim objItems() As FTPFile
            objError = GetDirFiles(m_strCurDir, objItems)
            If objError.IsError Then
                RaiseEvent FTPError(objError)
            Else
                RaiseEvent ComandoFinalizado(Nothing)
            End If
        End Sub


        ''' <summary>
        ''' Lists the server's current working directory. CurDir is overwritten by GetCurrentDir
        ''' with the server's answer before the listing, so the caller gets back the directory
        ''' actually listed.
        ''' </summary>
        Public Function GetDirFiles(ByRef CurDir As String, ByRef objItems() As FTPFile) As SocketError
            Dim objError As SocketError = New SocketError
            Dim iPort As Integer
            Dim iX As Integer
            Dim iY As Integer
            Dim objIPEnd As IPEndPoint
            Dim strHostPort As String

            Try
                objError = GetCurrentDir(CurDir)
                If objError.IsError Then Return objError

                ' TYPE A (ASCII) is used for the listing text, unlike the binary mode used for
                ' file transfers.
                objError = SendCommand("TYPE A")
                If objError.IsError Then Return objError

                objError = WaitForOKResponse("Al establecer el tipo de transferencia")
                If objError.IsError Then Return objError

                'Creamos conexion de datos
                m_objDataConn = New DataConnection

                If Not m_bPassive Then
                    'Pasamos a modo activo

                    objError = m_objDataConn.Connect()
                    If objError.IsError Then Return objError

                    objIPEnd = m_objDataConn.ListeningSocket.LocalEndPoint
                    iPort = objIPEnd.Port
                    iX = CInt(Math.Floor(iPort / 256))
                    iY = iPort - iX * 256 ' Asignamos a iY el resto de la división anterior
                    strHostPort = objIPEnd.Address.ToString.Replace(".", ",") & "," & iX.ToString & "," & iY.ToString

                    objError = SendCommand("PORT " & strHostPort)
                    If objError.IsError Then Return objError

                    objError = WaitForOKResponse("Al especificar el puerto de escucha")
                    If objError.IsError Then Return objError
                Else
                    'Pasamos a modo pasivo

                    objError = SendCommand("PASV")
                    If objError.IsError Then Return objError

                    objError = WaitPassiveSettings(strHostPort, iPort)
                    If objError.IsError Then Return objError

                    objError = m_objDataConn.Connect(strHostPort, iPort)
                    If objError.IsError Then Return objError
                End If

                ' LIST is sent without a path, so it always lists the current working directory
                ' that was just queried.
                objError = SendCommand("LIST")
                If objError.IsError Then Return objError

                objError = WaitForOKResponse("Al listar el directorio")
                If objError.IsError Then Return objError

                'Recibimos la lista de ficheros
                objError = m_objDataConn.ReceiveDirList(CurDir, objItems)
                If objError.IsError Then Return objError

            Catch ex As Exception
                objError.Publish(ex, Nothing)
            Finally
                If Not m_objDataConn Is Nothing Then
                    m_objDataConn.Dispose()
                    m_objDataConn = Nothing
                End If
            End Try

            GetDirFiles = objError
        End Function

        ''' <summary>
        ''' The directory found is delivered as the argument of ComandoFinalizado.
        ''' </summary>
        Public Sub GetCurrentDirWithEvent() Implements IFTPConnection.GetCurrentDirWithEvent
            m_thrFTP = New Thread(AddressOf GetCurrentDirWithEvent_Thread)
            m_thrFTP.Priority = Me.m_ThreadPriority
            m_thrFTP.Start()
        End Sub

        Protected Sub GetCurrentDirWithEvent_Thread()
            Dim objError As SocketError = New SocketError
            Dim CurDir As String
            objError = GetCurrentDir(CurDir)
            If objError.IsError Then
                RaiseEvent FTPError(objError)
            Else
                RaiseEvent ComandoFinalizado(CurDir)
            End If
        End Sub

        ''' <summary>
        ''' Sends PWD and takes the path from any 257 reply line. The text between the first two
        ''' double quotes is used; if a quote is missing, the text from index 4 onward is used. For
        ''' example, a message containing "/pub" is current directory yields /pub. CurDir stays
        ''' empty when no 257 line arrives.
        ''' </summary>
        Public Function GetCurrentDir(ByRef CurDir As String) As SocketError
            Dim objError As SocketError = New SocketError
            Dim objResp As FTPResponse
            Dim objResponses() As FTPResponse
            Dim cad As String
            Dim iX As Integer
            Dim iPrimerEspacio As Integer

            Try
                objError = SendCommand("PWD")
                If objError.IsError Then Return objError

                objError = WaitForResponse(objResponses)
                If objError.IsError Then Return objError

                If Not IsResponseOK(objResponses, objResp) Then
                    If Not objResp Is Nothing Then
                        cad = vbNewLine & objResp.Mensaje
                    End If

                    cad = "ERROR: Al obtener el directorio actual" & cad
                    Throw New Exception(cad)
                End If

                CurDir = ""
                ' objResp is reused as the loop variable; if several 257 lines arrive, the last
                ' one decides CurDir.
                For Each objResp In objResponses
                    If objResp.Codigo = "257" Then
                        cad = objResp.Mensaje
                        iX = cad.IndexOf("""")
                        If iX >= 0 Then
                            iPrimerEspacio = cad.IndexOf("""", iX + 1)
                            If iPrimerEspacio >= 0 Then
                                CurDir = cad.Substring(iX + 1, iPrimerEspacio - iX - 1)
                            Else
                                CurDir = cad.Substring(4)
                            End If
                        Else
                            CurDir = cad.Substring(4)
                        End If
                    End If
                Next
            Catch ex As Exception
                objError.Publish(ex, Nothing)
            End Try

            GetCurrentDir = objError
        End Function

        Public Sub SetCurrentDirWithEvent(ByVal CurDir As String) Implements IFTPConnection.SetCurrentDirWithEvent
            m_strCurDir = CurDir
            m_thrFTP = New Thread(AddressOf SetCurrentDirWithEvent_Thread)
            m_thrFTP.Priority = Me.m_ThreadPriority
            m_thrFTP.Start()
        End Sub

        Protected Sub SetCurrentDirWithEvent_Thread()
            Dim objError As SocketError = New SocketError
            objError = SetCurrentDir(m_strCurDir)
            If objError.IsError Then
                RaiseEvent FTPError(objError)
            Else
                RaiseEvent ComandoFinalizado(Nothing)
            End If
        End Sub

        ''' <summary>
        ''' CWD changes the server's working directory; later LIST and relative paths in STOR and
        ''' RETR follow it.
        ''' </summary>
        Public Function SetCurrentDir(ByVal CurDir As String) As SocketError
            Dim objError As SocketError = New SocketError

            Try
                objError = SendCommand("CWD " & CurDir)
                If objError.IsError Then Return objError

                objError = WaitForOKResponse("Al establecer el directorio de trabajo")
                If objError.IsError Then Return objError

            Catch ex As Exception
                objError.Publish(ex, Nothing)
            End Try

            SetCurrentDir = objError
        End Function

        ''' <summary>
        ''' Uses DELE for files and RMD when bDirectory is True. Both share one reply check, so the
        ''' error text does not say which kind of delete failed.
        ''' </summary>
        Public Function Delete(ByVal FileTitle As String, Optional ByVal bDirectory As Boolean = False) As SocketError
            Dim objError As SocketError = New SocketError

            Try
                If bDirectory = False Then
                    objError = SendCommand("DELE " & FileTitle)
                Else
                    objError = SendCommand("RMD " & FileTitle)
                End If

                If objError.IsError Then Return objError

                objError = WaitForOKResponse("Al borrar")
                If objError.IsError Then Return objError

            Catch ex As Exception
                objError.Publish(ex, Nothing)
            End Try

            Delete = objError
        End Function

        ''' <summary>
        ''' MKD creates the directory on the server without changing into it.
        ''' </summary>
        Public Function CreateDir(ByVal NewDir As String) As SocketError
            Dim objError As SocketError = New SocketError

            Try
                objError = SendCommand("MKD " & NewDir)
                If objError.IsError Then Return objError

                objError = WaitForOKResponse("Al crear el directorio")
                If objError.IsError Then Return objError

            Catch ex As Exception
                objError.Publish(ex, Nothing)
            End Try

            CreateDir = objError
        End Function

        ''' <summary>
        ''' CDUP moves to the parent directory; use GetCurrentDir afterwards to learn the new path.
        ''' </summary>
        Public Function GotoParentDir() As SocketError
            Dim objError As SocketError = New SocketError

            Try
                objError = SendCommand("CDUP")
                If objError.IsError Then Return objError

                objError = WaitForOKResponse("Al moverse al directorio padre")
                If objError.IsError Then Return objError

            Catch ex As Exception
                objError.Publish(ex, Nothing)
            End Try

            GotoParentDir = objError
        End Function


#End Region

#Region "Funciones privadas"

        ''' <summary>
        ''' Writes one command line to the control socket. The text is ASCII-encoded and terminated
        ''' with CR LF (13, 10), as FTP command lines require, and Debug type 0 is raised before
        ''' sending.
        ''' </summary>
        Protected Overridable Function SendCommand(ByVal Command As String) As SocketError
            Dim objError As SocketError = New SocketError
            Dim PacketSend() As Byte
            Dim strPaq As String = ""
            Dim iBytes As Integer
            Dim iSended As Integer

            Try
                'Dimensionamos buffers
                ReDim PacketSend(1024)

                'Mandamos el evento de comando enviado
                RaiseEvent Debug(0, Command)

                'Mandamos comando
                PacketSend = System.Text.Encoding.ASCII.GetBytes(Command & Convert.ToChar(13) & Convert.ToChar(10))

                ' Calls SendToSocket repeatedly, adding the bytes it reports, until the total
                ' reaches the length of the command text.
                iSended = 0
                Do
                    objError = Me.SendToSocket(PacketSend, iBytes)
                    If objError.IsError Then Return objError
                    iSended += iBytes
                Loop Until iSended >= Command.Length
            Catch ex As Exception
                objError.Publish(ex, Nothing)
            End Try

            SendCommand = objError
        End Function

        ''' <summary>
        ''' Reads one reply block and fails if any line carries an error code. The raised message is
        ''' cadError followed, on a new line, by the server's text for the failing line.
        ''' </summary>
        Protected Overridable Function WaitForOKResponse(ByVal cadError As String) As SocketError
            Dim objError As SocketError = New SocketError
            Dim objResp As FTPResponse
            Dim objResponses() As FTPResponse
            Dim cad As String

            Try
                objError = WaitForResponse(objResponses)
                If objError.IsError Then Return objError

                If Not IsResponseOK(objResponses, objResp) Then
                    cad = ""
                    If Not objResp Is Nothing Then
                        cad = vbNewLine & objResp.Mensaje
                    End If

                    cad = cadError & cad
                    Throw New Exception(cad)
                End If

            Catch ex As Exception
                objError.Publish(ex, Nothing)
            End Try

            WaitForOKResponse = objError
        End Function

        ''' <summary>
        ''' Reads the greeting once after connecting. Any reply starting with 4 or 5 fails with a
        ''' fixed message, and an empty reply also fails because the first character cannot be
        ''' taken.
        ''' </summary>
        Protected Overridable Function WaitForWelcomeMessage() As SocketError
            Dim objError As SocketError = New SocketError
            Dim cad As String
            Dim iReceivedPacket As Integer
            Dim PacketReceived As Byte()

            Try
                ReDim PacketReceived(1024)
                ' WaitTime is set to the configured timeout only here; later receives use whatever
                ' WaitTime holds afterwards.
                WaitTime = m_iRXTimeOut
                objError = ReceiveFromSocket(PacketReceived, iReceivedPacket)
                If objError.IsError Then Return objError

                cad = System.Text.Encoding.ASCII.GetString(PacketReceived, 0, iReceivedPacket)
                cad = cad.Trim

                'Mandamos evento de mensaje recibido
                RaiseEvent Debug(1, cad)

                If cad.Substring(0, 1) = "4" Or cad.Substring(0, 1) = "5" Then
                    Throw New Exception("Imposible acceder al servidor FTP")
                End If
            Catch ex As Exception
                objError.Publish(ex, Nothing)
            End Try

            WaitForWelcomeMessage = objError
        End Function


        ''' <summary>
        ''' Makes one ReceiveFromSocket call into a 1025-byte buffer (ReDim 1024 gives indexes 0 to
        ''' 1024), then splits the text on LF. Each non-blank trimmed line becomes one FTPResponse.
        ''' </summary>
        Protected Overridable Function WaitForResponse(ByRef objResp() As FTPResponse) As SocketError
            Dim objError As SocketError = New SocketError
            Dim iReceivedPacket As Integer
            Dim PacketReceived() As Byte
            Dim objLineas() As String
            Dim cad As String
            Dim iX As Integer
            Dim iNumResp As Integer

            Try
                ReDim PacketReceived(1024)
                objError = ReceiveFromSocket(PacketReceived, iReceivedPacket)
                If objError.IsError Then Return objError

                cad = System.Text.Encoding.ASCII.GetString(PacketReceived, 0, iReceivedPacket)

                'Mandamos evento de mensaje recibido
                RaiseEvent Debug(1, cad)

                objLineas = cad.Split(Convert.ToChar(10))
                iNumResp = 0

                ' The first pass counts the non-blank lines so the array can be sized exactly;
                ' with none, the array is empty (0 To -1) instead of Nothing.
                For Each cad In objLineas
                    cad = cad.Trim
                    If cad <> "" AndAlso cad.Length > 0 Then
                        iNumResp += 1
                    End If
                Next

                ReDim objResp(0 To iNumResp - 1)

                iX = 0
                For Each cad In objLineas
                    cad = cad.Trim
                    If cad <> "" AndAlso cad.Length > 0 Then
                        objResp(iX) = New FTPResponse(cad)
                        iX += 1
                    End If
                Next
            Catch ex As Exception
                objError.Publish(ex, Nothing)
            End Try

            WaitForResponse = objError
        End Function

        ''' <summary>
        ''' Returns False at the first response with a non-empty code whose IsError is set, and
        ''' passes that response out through objError. An empty array counts as OK; Nothing returns
        ''' False with objError set to Nothing. An exception inside is swallowed, and the function
        ''' then returns False.
        ''' </summary>
        Protected Function IsResponseOK(ByVal objResp() As FTPResponse, ByRef objError As FTPResponse) As Boolean
            Dim tmpError As FTPResponse

            Try
                If Not objResp Is Nothing Then
                    For Each tmpError In objResp
                        If Len(tmpError.Codigo) > 0 Then
                            If tmpError.IsError Then
                                objError = tmpError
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
        ''' Parses the 227 PASV reply: the six numbers between the parentheses are h1..h6; the first
        ''' four form the host and the last two the port. For example, (h1,h2,h3,h4,195,80) gives
        ''' port 195 * 256 + 80 = 50000.
        ''' </summary>
        Protected Overridable Function WaitPassiveSettings(ByRef strHost As String, ByRef iPort As Integer) As SocketError
            Dim objError As SocketError = New SocketError
            Dim cad As String
            Dim objResp As FTPResponse
            Dim objResponses() As FTPResponse
            Dim iParStart As Integer
            Dim iParEnd As Integer
            Dim strParam As String
            Dim arParam() As String

            Try
                objError = WaitForResponse(objResponses)
                If objError.IsError Then Return objError

                If Not IsResponseOK(objResponses, objResp) Then
                    If Not objResp Is Nothing Then
                        cad = vbNewLine & objResp.Mensaje
                    End If

                    cad = "ERROR: Al establecer el modo pasivo" & cad
                    Throw New Exception(cad)
                End If

                ' Only 227 lines are parsed; if none arrives, strHost and iPort keep the values
                ' they had when passed in.
                For Each objResp In objResponses
                    cad = objResp.Mensaje
                    If objResp.Codigo = "227" Then
                        iParStart = cad.IndexOf("(")
                        iParEnd = cad.IndexOf(")", iParStart + 1)

                        strParam = cad.Substring(iParStart + 1, iParEnd - iParStart - 1)
                        arParam = strParam.Split(","c)

                        strHost = arParam(0) & "." & arParam(1) & "." & arParam(2) & "." & arParam(3)
                        iPort = Integer.Parse(arParam(4)) * 256 + Integer.Parse(arParam(5))
                    End If
                Next
            Catch ex As Exception
                objError.Publish(ex, Nothing)
            End Try

            WaitPassiveSettings = objError
        End Function

        ''' <summary>
        ''' Reads the reply to RETR and, on a 150 line, takes the leading digits inside the first
        ''' parentheses as the size. For example, (1234 bytes) gives 1234. A 150 line without
        ''' parentheses makes Substring throw, and that is returned as an error.
        ''' </summary>
        Protected Overridable Function WaitFileSize(ByRef FileSize As Long) As SocketError
            Dim objError As SocketError = New SocketError
            Dim cad As String
            Dim objResp As FTPResponse
            Dim objResponses() As FTPResponse
            Dim iParStart As Integer
            Dim iParEnd As Integer
            Dim X As Integer

            Try
                objError = WaitForResponse(objResponses)
                If objError.IsError Then Return objError

                If Not IsResponseOK(objResponses, objResp) Then
                    If Not objResp Is Nothing Then
                        cad = vbNewLine & objResp.Mensaje
                    End If

                    cad = "ERROR: Al recibir un fichero " & cad
                    Throw New Exception(cad)
                End If

                For Each objResp In objResponses
                    If objResp.Codigo = "150" Then
                        cad = objResp.Mensaje
                        iParStart = cad.IndexOf("(")
                        iParEnd = cad.IndexOf(")", iParStart + 1)

                        cad = cad.Substring(iParStart + 1, iParEnd - iParStart - 1)

                        ' X stops at the first non-digit, or ends at cad.Length when every
                        ' character is a digit, so Substring(0, X) keeps exactly the leading digit
                        ' run.
                        For X = 0 To cad.Length - 1
                            If Not Char.IsDigit(CType(cad.Substring(X, 1), Char)) Then Exit For
                        Next

                        cad = cad.Substring(0, X).Trim
                        If cad.Length > 0 Then FileSize = Convert.ToInt32(cad)
                    End If
                Next
            Catch ex As Exception
                objError.Publish(ex, Nothing)
            End Try

            WaitFileSize = objError
        End Function

        ''' <summary>
        ''' Disposing sends QUIT and closes the connection through Disconnect, unless
        ''' DisconnectWithEvent has already closed it.
        ''' </summary>
        Public Overrides Sub Dispose()
            ' Disconnect runs only while the base control socket field is set.
            If Not m_clientSocket Is Nothing Then Disconnect()
        End Sub

#End Region

    End Class

End Namespace
