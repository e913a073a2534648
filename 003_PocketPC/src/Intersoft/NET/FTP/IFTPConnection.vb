Namespace Intersoft.NET.FTP

    ''' <summary>
    ''' What frmTXFiles drives an FTP client through (FTPConnection, or FTPConnectionRebex when the
    ''' newer client is chosen). Each ...WithEvent method starts its command and returns; the end
    ''' comes as ComandoFinalizado (GetCurrentDirWithEvent passes the folder) or as FTPError.
    ''' Dispose ends the session.
    ''' </summary>
    Public Interface IFTPConnection
        Inherits IDisposable

        Event Debug(ByVal iType As Integer, ByVal cadPaquete As String)
        Event ComandoFinalizado(ByVal cadLocalActualizado As String)
        Event FTPError(ByVal objError As SocketError)
        Event BytesTransferidos(ByVal NumBytes As Integer, ByVal TotalBytes As Integer)
        Event ListadoFichero(ByVal objFile As FTPFile)

        Sub ConnectWithEvent(ByVal UserName As String, ByVal Password As String)
        Sub DisconnectWithEvent()
        Sub UploadFileWithEvent(ByRef localFile As String, ByVal remoteFile As String)
        Sub DownloadFileWithEvent(ByVal remoteFile As String, ByVal localFile As String)
        Sub GetDirFilesWithEvent(ByRef CurDir As String)
        Sub GetCurrentDirWithEvent()
        Sub SetCurrentDirWithEvent(ByVal CurDir As String)
    End Interface

End Namespace
