' Stand-in for the commercial Rebex FTP library (Rebex.Net.Ftp and the types around it), with only
' the members that 003_PocketPC/src/Intersoft/NET/FTP/FTPConnectionRebex.vb calls. The FTP work is
' done by the FluentFTP package. Each Begin... call runs on a task, which is the IAsyncResult that
' the callback receives; the matching End... call rethrows the failure of that task.
Imports System.Collections
Imports System.Threading.Tasks
Imports FluentFTP

''' <summary>
''' Options of a session. The program sets a value in Options but none of them changes what this
''' stand-in does.
''' </summary>
<Flags()> _
Public Enum FtpOptions
    None = 0
End Enum

''' <summary>
''' One entry of a listing.
''' </summary>
Public Class FtpItem
    Private m_strName As String
    Private m_lSize As Long
    Private m_bIsDirectory As Boolean

    Friend Sub New(ByVal strName As String, ByVal lSize As Long, ByVal bIsDirectory As Boolean)
        m_strName = strName
        m_lSize = lSize
        m_bIsDirectory = bIsDirectory
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return m_strName
        End Get
    End Property

    Public ReadOnly Property Size() As Long
        Get
            Return m_lSize
        End Get
    End Property

    Public ReadOnly Property IsDirectory() As Boolean
        Get
            Return m_bIsDirectory
        End Get
    End Property
End Class

''' <summary>
''' The entries of the current folder, in the order the server listed them.
''' </summary>
Public Class FtpList
    Implements IEnumerable

    Private m_colItems As New ArrayList

    Friend Sub New(ByVal objItems() As FtpListItem)
        For Each objItem As FtpListItem In objItems
            m_colItems.Add(New FtpItem(objItem.Name, objItem.Size, objItem.Type = FtpObjectType.Directory))
        Next
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_colItems.GetEnumerator()
    End Function
End Class

''' <summary>
''' Progress of a file transfer: the bytes moved so far.
''' </summary>
Public Class FtpTransferProgressEventArgs
    Inherits EventArgs

    Private m_lBytesTransfered As Long

    Friend Sub New(ByVal lBytesTransfered As Long)
        m_lBytesTransfered = lBytesTransfered
    End Sub

    Public ReadOnly Property BytesTransfered() As Long
        Get
            Return m_lBytesTransfered
        End Get
    End Property
End Class

''' <summary>
''' One FTP session. Connect takes the server, the login opens the session (FluentFTP connects and
''' logs in at once, so a server that cannot be reached fails at EndLogin), BeginDisconnect closes
''' it. Transfers are binary; TransferProgress is raised while they run, on their task.
''' </summary>
Public Class Ftp
    Implements IDisposable

    Private m_objCliente As New FtpClient
    Private m_iAbortTimeout As Integer
    Private m_eOptions As FtpOptions

    Public Event TransferProgress(ByVal sender As Object, ByVal e As FtpTransferProgressEventArgs)

    ''' <summary>
    ''' True: the client opens the data connections (PASV); False: the server does (PORT).
    ''' </summary>
    Public Property Passive() As Boolean
        Get
            Return m_objCliente.Config.DataConnectionType = FtpDataConnectionType.PASV
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                m_objCliente.Config.DataConnectionType = FtpDataConnectionType.PASV
            Else
                m_objCliente.Config.DataConnectionType = FtpDataConnectionType.PORT
            End If
        End Set
    End Property

    ''' <summary>
    ''' Milliseconds to wait for the connection, for each reply and for the data connections.
    ''' </summary>
    Public Property Timeout() As Integer
        Get
            Return m_objCliente.Config.ReadTimeout
        End Get
        Set(ByVal Value As Integer)
            m_objCliente.Config.ConnectTimeout = Value
            m_objCliente.Config.ReadTimeout = Value
            m_objCliente.Config.DataConnectionConnectTimeout = Value
            m_objCliente.Config.DataConnectionReadTimeout = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept only: nothing here aborts a transfer.
    ''' </summary>
    Public Property AbortTimeout() As Integer
        Get
            Return m_iAbortTimeout
        End Get
        Set(ByVal Value As Integer)
            m_iAbortTimeout = Value
        End Set
    End Property

    Public Property Options() As FtpOptions
        Get
            Return m_eOptions
        End Get
        Set(ByVal Value As FtpOptions)
            m_eOptions = Value
        End Set
    End Property

    Public Sub Connect(ByVal serverName As String, ByVal serverPort As Integer)
        m_objCliente.Host = serverName
        m_objCliente.Port = serverPort
    End Sub

    Public Function BeginLogin(ByVal userName As String, ByVal password As String, ByVal callback As AsyncCallback, ByVal state As Object) As IAsyncResult
        Return Iniciar(Sub()
                           m_objCliente.Credentials = New System.Net.NetworkCredential(userName, password)
                           m_objCliente.Connect()
                       End Sub, callback, state)
    End Function

    Public Sub EndLogin(ByVal asyncResult As IAsyncResult)
        Terminar(asyncResult)
    End Sub

    Public Function BeginDisconnect(ByVal callback As AsyncCallback, ByVal state As Object) As IAsyncResult
        Return Iniciar(Sub() m_objCliente.Disconnect(), callback, state)
    End Function

    Public Sub EndDisconnect(ByVal asyncResult As IAsyncResult)
        Terminar(asyncResult)
    End Sub

    Public Function BeginPutFile(ByVal localPath As String, ByVal remotePath As String, ByVal callback As AsyncCallback, ByVal state As Object) As IAsyncResult
        Return Iniciar(Sub()
                           If m_objCliente.UploadFile(localPath, remotePath, FtpRemoteExists.Overwrite, False, FtpVerify.None, AddressOf Progreso) <> FtpStatus.Success Then
                               Throw New Exception("No se ha podido enviar " & localPath)
                           End If
                       End Sub, callback, state)
    End Function

    Public Sub EndPutFile(ByVal asyncResult As IAsyncResult)
        Terminar(asyncResult)
    End Sub

    Public Function BeginGetFile(ByVal remotePath As String, ByVal localPath As String, ByVal callback As AsyncCallback, ByVal state As Object) As IAsyncResult
        Return Iniciar(Sub()
                           If m_objCliente.DownloadFile(localPath, remotePath, FtpLocalExists.Overwrite, FtpVerify.None, AddressOf Progreso) <> FtpStatus.Success Then
                               Throw New Exception("No se ha podido recibir " & remotePath)
                           End If
                       End Sub, callback, state)
    End Function

    Public Sub EndGetFile(ByVal asyncResult As IAsyncResult)
        Terminar(asyncResult)
    End Sub

    ''' <summary>
    ''' Size in bytes of a file on the server; -1 when the server does not give it.
    ''' </summary>
    Public Function GetFileLength(ByVal remotePath As String) As Long
        Return m_objCliente.GetFileSize(remotePath)
    End Function

    Public Function GetList() As FtpList
        Return New FtpList(m_objCliente.GetListing())
    End Function

    Public Function GetCurrentDirectory() As String
        Return m_objCliente.GetWorkingDirectory()
    End Function

    Public Sub ChangeDirectory(ByVal remotePath As String)
        m_objCliente.SetWorkingDirectory(remotePath)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_objCliente.Dispose()
    End Sub

    Private Sub Progreso(ByVal objProgreso As FtpProgress)
        RaiseEvent TransferProgress(Me, New FtpTransferProgressEventArgs(objProgreso.TransferredBytes))
    End Sub

    ''' <summary>
    ''' Runs the work on a task whose AsyncState is state and calls callback, if any, when it ends.
    ''' </summary>
    Private Shared Function Iniciar(ByVal trabajo As Action, ByVal callback As AsyncCallback, ByVal state As Object) As IAsyncResult
        Dim objTarea As Task = Task.Factory.StartNew(Sub(o As Object) trabajo(), state)
        If Not callback Is Nothing Then objTarea.ContinueWith(Sub(t As Task) callback(t))
        Return objTarea
    End Function

    ''' <summary>
    ''' Waits for the task of a Begin... call and throws its exception, if it failed.
    ''' </summary>
    Private Shared Sub Terminar(ByVal asyncResult As IAsyncResult)
        CType(asyncResult, Task).GetAwaiter().GetResult()
    End Sub
End Class
