Namespace Intersoft.NET

    ''' <summary>
    ''' Result of the socket classes (SocketConnection, DataConnection, FTPConnection,
    ''' SMTPConnection). It is a CErrorDesc: Publish stores and logs the exception, IsError tells
    ''' whether one was stored, and handlers that take an IErrorDesc receive it as is.
    ''' </summary>
    Public Class SocketError
        Inherits PocketPC.Intersoft.Errors.CErrorDesc
    End Class

End Namespace
