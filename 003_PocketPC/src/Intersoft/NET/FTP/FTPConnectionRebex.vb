' Drives an FTP session through the Rebex Ftp component and reports each command's outcome through
' events rather than return values. Connect is synchronous, while login, disconnect, upload and
' download are started with Begin* calls whose End* callbacks raise ComandoFinalizado on success
' or FTPError on failure. Those events may therefore fire on the thread that completes the Rebex
' operation. ConnectWithEvent must come first, because it creates the Ftp object that every other
' command uses, and disconnecting disposes that object. The file size saved when a transfer starts
' feeds the BytesTransferidos progress events.
Imports PocketPC.Intersoft.Errors.CErrorDesc
Imports Rebex.Net
Imports System
Imports System.Threading

Namespace Intersoft.NET.FTP
Public Class FTPConnectionRebex : Implements IFTPConnection
    Public Enum eTransferType
        e_ASCII = 0
        e_Binary = 1
   End Enum

    Public Event ComandoFinalizado(ByVal CurDir As String) Implements IFTPConnection.ComandoFinalizado
    Public Event ListadoFichero(ByVal FTPObj As FTPFile) Implements IFTPConnection.ListadoFichero
    Public Event Debug(ByVal level As Integer, ByVal Text As String) Implements IFTPConnection.Debug
    Public Event BytesTransferidos(ByVal BytesTrans As Integer, ByVal Total As Integer) Implements IFTPConnection.BytesTransferidos
    Public Event FTPError(ByVal Err As SocketError) Implements IFTPConnection.FTPError

    ''' <summary>
    ''' Replaced on every ConnectWithEvent and disposed when a disconnect completes or fails, so it
    ''' must be connected again before further commands.
    ''' </summary>
    Protected WithEvents m_objFTPIPRebex As Rebex.Net.Ftp

    'Parametros de conexión FTP
    Protected m_strUserName As String
    Protected m_strPassword As String
    Protected m_strHost As String
    Protected m_iPort As Integer
    Protected m_bPassive As Boolean
    ''' <summary>
    ''' Used for both the Ftp Timeout and AbortTimeout.
    ''' </summary>
    Protected m_iRXTimeOut As Integer

    'Estado de la conexión:
    Protected m_strLocalFile As String
    Protected m_strRemoteFile As String
    Protected m_strCurDir As String
    ''' <summary>
    ''' Size in bytes of the file being transferred, set when an upload or download starts and read
    ''' by the progress handler.
    ''' </summary>
    Protected m_iTotalSizeTransfer As Integer

    ''' <summary>
    ''' Stores the connection settings and creates an initial Ftp object, but opens no connection.
    ''' </summary>
    Public Sub New(ByVal strHost As String, ByVal bPassive As Boolean, _
                    ByVal iRXTimeOut As Integer, ByVal bUseThreads As Boolean, Optional ByVal iPort As Integer = 21)
        MyBase.New()
        Me.m_strHost = strHost
        Me.m_iPort = iPort
        Me.m_bPassive = bPassive
        Me.m_iRXTimeOut = iRXTimeOut

        m_objFTPIPRebex = New Rebex.Net.Ftp
    End Sub

    Public Sub ConnectWithEvent(ByVal UserName As String, ByVal Password As String) Implements IFTPConnection.ConnectWithEvent
        Dim ar As IAsyncResult
        Dim l_Error As PocketPC.Intersoft.Errors.CErrorDesc

        m_strUserName = UserName
        m_strPassword = Password
        Try
            'Abrir el canal de comunicación:
            m_objFTPIPRebex = New Rebex.Net.Ftp
            m_objFTPIPRebex.Passive = m_bPassive
            m_objFTPIPRebex.AbortTimeout = m_iRXTimeOut
            m_objFTPIPRebex.Timeout = m_iRXTimeOut
            m_objFTPIPRebex.Options = CType(16, Rebex.Net.FtpOptions)

            ' Connect blocks, so host or port failures are caught here and reported through
            ' FTPError before any login is attempted.
            Me.m_objFTPIPRebex.Connect(m_strHost, m_iPort)
            Dim cb As System.AsyncCallback = New System.AsyncCallback(AddressOf EndLogin)
            ar = Me.m_objFTPIPRebex.BeginLogin(Me.m_strUserName, Me.m_strPassword, cb, Nothing)
        Catch FTPExcp As Exception
            l_Error = New SocketError
            l_Error.Publish(FTPExcp, "ConnectWithEvent")
            RaiseEvent FTPError(l_Error)
        End Try
    End Sub

    ''' <summary>
    ''' Completion callback for BeginLogin; a login failure surfaces here as FTPError, not in
    ''' ConnectWithEvent.
    ''' </summary>
    Public Sub EndLogin(ByVal ar As IAsyncResult)
        Dim l_Error As PocketPC.Intersoft.Errors.CErrorDesc
        Try
            Me.m_objFTPIPRebex.EndLogin(ar)
            RaiseEvent ComandoFinalizado(Nothing)
        Catch FTPExcp As Exception
            l_Error = New SocketError
            l_Error.Publish(FTPExcp, "EndLogin")
            RaiseEvent FTPError(l_Error)
        End Try
    End Sub

    ''' <summary>
    ''' If the disconnect cannot even be started, the Ftp object is disposed at once and FTPError is
    ''' raised.
    ''' </summary>
    Public Sub DisconnectWithEvent() Implements IFTPConnection.DisconnectWithEvent
        Dim l_Error As PocketPC.Intersoft.Errors.CErrorDesc
        Try
            Dim cb As System.AsyncCallback = New System.AsyncCallback(AddressOf EndDisconnect)
            Me.m_objFTPIPRebex.BeginDisconnect(cb, Nothing)
        Catch FTPExcp As Exception
            l_Error = New SocketError
            l_Error.Publish(FTPExcp, "DisconnectWithEvent")
            Me.m_objFTPIPRebex.Dispose()
            RaiseEvent FTPError(l_Error)
        End Try
    End Sub

    Public Sub EndDisconnect(ByVal ar As IAsyncResult)
        Dim l_Error As PocketPC.Intersoft.Errors.CErrorDesc
        Try
            Me.m_objFTPIPRebex.EndDisconnect(ar)
            ' ConnectWithEvent makes a new Ftp object to connect again.
            Me.m_objFTPIPRebex.Dispose()
            RaiseEvent ComandoFinalizado(Nothing)
        Catch FTPExcp As Exception
            l_Error = New SocketError
            l_Error.Publish(FTPExcp, "EndDisconnect")
            Me.m_objFTPIPRebex.Dispose()
            RaiseEvent FTPError(l_Error)
        End Try
    End Sub

    ''' <summary>
    ''' The local file size is read before the transfer starts, so a missing local file raises
    ''' FTPError without contacting the server.
    ''' </summary>
    Public Sub UploadFileWithEvent(ByRef localFile As String, ByVal remoteFile As String) Implements IFTPConnection.UploadFileWithEvent
        m_strLocalFile = localFile
        m_strRemoteFile = remoteFile
        Dim l_Error As PocketPC.Intersoft.Errors.CErrorDesc
        Try
            'Obtener el tamaño del fichero a enviar/recibir:
            m_iTotalSizeTransfer = GetSize(localFile)

            'Añadir un hilo para realizar el proceso:
            Dim cb As System.AsyncCallback = New System.AsyncCallback(AddressOf EndUploadFile)
            m_objFTPIPRebex.BeginPutFile(m_strLocalFile, m_strRemoteFile, cb, Nothing)
        Catch FTPExcp As Exception
            l_Error = New SocketError
            l_Error.Publish(FTPExcp, "UploadFileWithEvent")
            RaiseEvent FTPError(l_Error)
        End Try
    End Sub

    Public Sub EndUploadFile(ByVal ar As IAsyncResult)
        Dim l_Error As PocketPC.Intersoft.Errors.CErrorDesc
        Try
            Me.m_objFTPIPRebex.EndPutFile(ar)
            RaiseEvent ComandoFinalizado(Nothing)
        Catch FTPExcp As Exception
            l_Error = New SocketError
            l_Error.Publish(FTPExcp, "EndUploadFile")
            RaiseEvent FTPError(l_Error)
        End Try
    End Sub

    Public Sub DownloadFileWithEvent(ByVal remoteFile As String, ByVal localFile As String) Implements IFTPConnection.DownloadFileWithEvent
        m_strLocalFile = localFile
        m_strRemoteFile = remoteFile
        Dim l_Error As PocketPC.Intersoft.Errors.CErrorDesc
        Try
            'Obtener el tamaño del fichero a enviar/recibir:
            m_iTotalSizeTransfer = CType(m_objFTPIPRebex.GetFileLength(m_strRemoteFile), Integer)

            'Añadir un hilo para realizar el proceso:
            Dim cb As System.AsyncCallback = New System.AsyncCallback(AddressOf EndDownloadFile)
            m_objFTPIPRebex.BeginGetFile(m_strRemoteFile, m_strLocalFile, cb, Nothing)
        Catch FTPExcp As Exception
            l_Error = New SocketError
            l_Error.Publish(FTPExcp, "DownloadFileWithEvent")
            RaiseEvent FTPError(l_Error)
        End Try
    End Sub

    Public Sub EndDownloadFile(ByVal ar As IAsyncResult)
        Dim l_Error As PocketPC.Intersoft.Errors.CErrorDesc
        Try
            Me.m_objFTPIPRebex.EndGetFile(ar)
            RaiseEvent ComandoFinalizado(Nothing)
        Catch FTPExcp As Exception
            l_Error = New SocketError
            l_Error.Publish(FTPExcp, "EndDownloadFile")
            RaiseEvent FTPError(l_Error)
        End Try
    End Sub

    ''' <summary>
    ''' The Long length is narrowed with CInt, so a file larger than Integer.MaxValue bytes throws
    ''' OverflowException, which the caller's Try reports as FTPError.
    ''' </summary>
    Protected Function GetSize(ByVal strLocalFile As String) As Integer
        Dim FileInfo As System.IO.FileInfo

        FileInfo = New System.IO.FileInfo(strLocalFile)
        Return CInt(FileInfo.Length())
    End Function


    ''' <summary>
    ''' Lists the server's current directory synchronously, raising ListadoFichero once per entry
    ''' and then ComandoFinalizado with the directory path.
    ''' </summary>
    Public Sub GetDirFilesWithEvent(ByRef CurDir As String) Implements IFTPConnection.GetDirFilesWithEvent
        Dim l_Error As PocketPC.Intersoft.Errors.CErrorDesc
        Try
            Dim l_FicherosFTPIP As FtpList
            Dim l_FicheroFTPIP As FtpItem
            Dim l_FicheroFTP As FTPFile
            l_FicherosFTPIP = m_objFTPIPRebex.GetList
            For Each l_FicheroFTPIP In l_FicherosFTPIP
                ' The Rebex item only supplies name, size and directory flag here; the other
                ' fields are left empty and the date is the time of listing.
                l_FicheroFTP = New FTPFile(l_FicheroFTPIP.Name, _
                                            l_FicheroFTPIP.Size, _
                                            "", _
                                            "", _
                                            "", _
                                            System.DateTime.Now, _
                                            l_FicheroFTPIP.IsDirectory, _
                                            "")
                RaiseEvent ListadoFichero(l_FicheroFTP)
            Next
            RaiseEvent ComandoFinalizado(m_objFTPIPRebex.GetCurrentDirectory)
        Catch FTPExcp As Exception
            l_Error = New SocketError
            l_Error.Publish(FTPExcp, "GetDirFilesWithEvent")
            RaiseEvent FTPError(l_Error)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other commands, these two have no Try, so Rebex exceptions reach the caller
    ''' instead of FTPError.
    ''' </summary>
    Public Sub GetCurrentDirWithEvent() Implements IFTPConnection.GetCurrentDirWithEvent
        RaiseEvent ComandoFinalizado(m_objFTPIPRebex.GetCurrentDirectory)
    End Sub

    Public Sub SetCurrentDirWithEvent(ByVal CurDir As String) Implements IFTPConnection.SetCurrentDirWithEvent
        m_objFTPIPRebex.ChangeDirectory(CurDir)
        RaiseEvent ComandoFinalizado(Nothing)
    End Sub

    ''' <summary>
    ''' Reports progress against the stored total, but once the transferred count reaches or passes
    ''' that total it reports the count as the total too. For example, total 1000 and 1200
    ''' transferred gives (1200, 1200), so progress never exceeds 100%.
    ''' </summary>
    Private Sub m_objFTPIPRebex_TransferProgress(ByVal sender As Object, ByVal e As Rebex.Net.FtpTransferProgressEventArgs) Handles m_objFTPIPRebex.TransferProgress
        If Me.m_iTotalSizeTransfer > e.BytesTransfered Then
            RaiseEvent BytesTransferidos( _
                    CType(e.BytesTransfered, Integer), Me.m_iTotalSizeTransfer _
                    )
        Else
            RaiseEvent BytesTransferidos( _
                    CType(e.BytesTransfered, Integer), CType(e.BytesTransfered, Integer) _
                    )
        End If
    End Sub

    Public Sub Dispose() Implements IFTPConnection.Dispose
        ' Only starts the disconnect. The connection is closed and the Ftp object disposed later,
        ' in EndDisconnect, or at once if the disconnect cannot be started.
        Me.DisconnectWithEvent()
    End Sub
End Class
End Namespace
