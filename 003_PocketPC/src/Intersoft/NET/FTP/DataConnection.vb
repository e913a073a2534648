' Provides the data channel of an FTP client: it either listens locally for the server to connect
' (active mode) or connects out to a host and port (passive mode), then moves file contents or a
' directory listing over that socket. One of the two Connect overloads must run first, because it
' sets the mode flag that tells every transfer method whether it must first Accept an incoming
' connection on the listening socket. Files are streamed in fixed-size blocks until the file or
' the socket reports zero bytes. Listings are decoded as ASCII and parsed into a sorted FTPFile
' array, with Unix-style and DOS-style lines both supported. Failures are not thrown; each method
' publishes the exception into the SocketError it returns.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.IO
Imports PocketPC.Intersoft.NET.FTP

Namespace Intersoft.NET.FTP
Public Class DataConnection
    Inherits SocketConnection

    Public Event BytesTransferidos(ByVal NumBytes As Integer, ByVal TotalBytes As Integer)
    Public Event ListadoFichero(ByVal objFile As FTPFile)
    ''' <summary>
    ''' True only after the outbound Connect overload succeeds; false after the listening overload.
    ''' When false, every transfer method blocks in Accept before using the client socket.
    ''' </summary>
    Protected m_bPassive As Boolean
    Protected m_listeningSocket As Socket
    Public ReadOnly Property ListeningSocket() As Socket
        Get
            If Not m_listeningSocket Is Nothing Then
                Return m_listeningSocket
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public Sub New()
        MyBase.New("", 0)
    End Sub

    Overloads Function Connect() As SocketError
        ' Errors are returned, not thrown; callers must check IsError on the result.
        Dim objSocketEx As New SocketError
        Try
            ' Drops any previous data connection and listening socket so a new transfer starts
            ' from a fresh endpoint.
            If Not m_clientSocket Is Nothing Then m_clientSocket.Close()
            m_clientSocket = Nothing
            If Not m_listeningSocket Is Nothing Then m_listeningSocket.Close()
            m_listeningSocket = New Socket(AddressFamily.Unspecified, SocketType.Stream, ProtocolType.Tcp)
            ' Esta pelea estaba generando un error que era la muerte sobre el UserControl Update. Es el servidor de origen el que debe de generar el port sino no hay manera de hacer trabajar este cliente FTP.
            m_strHost = Dns.GetHostName()
            'specify the IP and the port for this connection
            Dim iIP As IPAddress = Dns.Resolve(m_strHost).AddressList(0)
            ' Port 0 lets the system choose a free port on the first address resolved for this
            ' host.
            m_listeningSocket.Bind(New IPEndPoint(iIP, 0))
            ' Records the port the system assigned so it can be read after binding.
            m_iPort = CType(m_listeningSocket.LocalEndPoint, IPEndPoint).Port
            'accept only one incomming connection
            m_listeningSocket.Listen(0)
            m_bPassive = False
        Catch ex As Exception
            objSocketEx.Publish(ex, Nothing)
        End Try
        Return objSocketEx
    End Function

    Overloads Function Connect(ByVal strHost As String, ByVal iPort As Integer) As SocketError
        Dim objSocketEx As New SocketError
        Try
            ' initialize this socket
            m_strHost = strHost
            m_iPort = iPort
            ' Sets the inherited host and port fields before calling the base Connect.
            objSocketEx = MyBase.Connect
            ' check for errors
            If objSocketEx.IsError Then
                ' On failure the mode flag is left unchanged.
                Connect = objSocketEx
                Exit Function
            End If
            m_bPassive = True
        Catch ex As Exception
            objSocketEx.Publish(ex, Nothing)
        End Try
        Return objSocketEx
    End Function


    Function SendFileToSocket(ByVal PathName As String) As SocketError
        Dim objSocketEx As New SocketError
        Dim objFile As FileStream
        Dim data() As Byte
        Dim buffsize As Integer = 4096
        Try
            ' In active mode this blocks until the server opens the data connection.
            If Not m_bPassive Then m_clientSocket = m_listeningSocket.Accept()
            objFile = New FileStream(PathName, FileMode.Open, FileAccess.Read)
            Dim l As Integer = CInt(objFile.Length)
            Dim total, count As Integer
            total = 0
            ' ReDim takes an upper bound, so the buffer holds buffsize + 1 bytes; reads still use
            ' only buffsize of them.
            ReDim data(buffsize)
            ' send a loop of data blocks till whole object is sent
            Do
                ' Read returns 0 at end of file, which ends the loop. The client socket is left
                ' open here; Close ends the connection.
                count = objFile.Read(data, 0, buffsize)
                If count > 0 Then
                    ' send this block
                    count = m_clientSocket.Send(data, count, SocketFlags.None)
                End If
                total += count
            Loop While count <> 0
        Catch ex As Exception
            objSocketEx.Publish(ex, Nothing)
        Finally
            If Not objFile Is Nothing Then
                objFile.Close()
                objFile = Nothing
            End If

        End Try
        Return objSocketEx
    End Function

    Function ReceiveFileFromSocket(ByVal PathName As String, ByVal TotalFileSize As Integer) As SocketError
        Dim objSocketEx As New SocketError
        Dim objFile As FileStream
        Dim data() As Byte
        Dim buffsize As Integer = 1024
        Try
            If Not m_bPassive Then
                m_clientSocket = m_listeningSocket.Accept()
            End If
            ' An existing file is deleted so the CreateNew mode below does not fail.
            If File.Exists(PathName) Then
                File.Delete(PathName)
            End If
            objFile = New FileStream(PathName, FileMode.CreateNew)
            ReDim data(buffsize)
            Dim total As Integer
            Dim count As Integer
            total = 0
            Do
                ' Raised before each read: the first event reports 0, and the one before the final
                ' zero-byte read reports the full count received.
                RaiseEvent BytesTransferidos(total, TotalFileSize)
                ' Receive returns 0 once the server closes the data connection, which is the only
                ' way the loop ends.
                count = m_clientSocket.Receive(data)
                If count > 0 Then
                    objFile.Write(data, 0, count)
                End If
                total += count
            Loop While count <> 0
        Catch ex As Exception
            objSocketEx.Publish(ex, Nothing)
        Finally
            If Not objFile Is Nothing Then
                objFile.Close()
                objFile = Nothing
            End If

        End Try
        Return objSocketEx
    End Function

    Function ReceiveDirList(ByVal CurrentFTPDir As String, ByRef objItems() As FTPFile) As SocketError
        Dim objSocketEx As New SocketError
        Dim data() As Byte
        Dim buffsize As Integer = 1024
        Try
            If Not m_bPassive Then
                m_clientSocket = m_listeningSocket.Accept()
            End If
            ReDim data(buffsize)
            Dim total As Integer
            Dim count As Integer
            Dim strRes As String
            strRes = ""
            Do
                count = m_clientSocket.Receive(data)
                If count > 0 Then
                    ' Chunks are decoded independently and appended; the whole listing is parsed
                    ' only after the server closes the connection.
                    strRes &= Encoding.ASCII.GetString(data, 0, count)
                End If
                total += count
            Loop While count <> 0
            ' Parsing starts only after the full listing has arrived, so no line is cut across
            ' chunk boundaries.
            objSocketEx = ParseDirList(strRes, objItems, CurrentFTPDir)
        Catch ex As Exception
            objSocketEx.Publish(ex, Nothing)
        End Try
        Return objSocketEx
    End Function
    Private Function ParseDirList(ByVal DirList As String, ByRef objItems() As FTPFile, ByVal CurrentFTPDirectory As String) As SocketError
        Dim objSocketEx As New SocketError
        ' The output array is always cleared, so an empty listing returns with objItems set to
        ' Nothing and no error.
        If Not objItems Is Nothing Then
            objItems = Nothing
        End If
        If DirList.Length = 0 Then
            Return objSocketEx
        End If
        Dim i As Integer
        Dim iPosition As Integer
        Dim strFields() As String
        Dim strDate() As String
        Try
            ' Analiza la cadena de tal manera que pueda funcionar con cualquier localización
            Dim strLine() As String = DirList.Split(System.Convert.ToChar(10))
            For i = 0 To strLine.Length - 1
                Dim strItem As String = strLine(i).Trim
                ' Collapses runs of spaces, so an empty line yields a zero-length array and
                ' matches none of the branches.
                Dim aftp() As String = RemoveRedundantItems(strItem.Split(" ")) ' matiz
                ' A Unix line whose name contains spaces splits into more than nine fields. For
                ' example, "drwxr-xr-x 2 u g 4096 Jan 5 12:30 my dir" gives ten fields; fields 8
                ' and 9 are joined back into "my dir" with single spaces.
                If aftp.Length > 9 Then
                    aftp(8) = String.Join(" ", aftp, 8, aftp.Length - 8)
                    ReDim Preserve aftp(8)
                End If
                ' Nine fields: permissions, link count, two further fields, size, month, day,
                ' time-or-year, name.
                If aftp.Length = 9 Then
                    ReDim Preserve objItems(iPosition)
                    Dim strYear As String
                    ' A time in place of a year means the listing gave no year, so the latest year
                    ' that does not put the date in the future is used; a year means the time is set to 00:00.
                    If aftp(7).IndexOf(":") >= 0 Then
                        strDate = aftp(7).Split(":")
                        strYear = YearForListing(MonthToNumber(aftp(5)), Integer.Parse(aftp(6)))
                    Else
                        ReDim strDate(1)
                        strDate(0) = "0"
                        strDate(1) = "0"
                        strYear = aftp(7)
                    End If
                    Dim IndexfileDate As DateTime = New DateTime(Integer.Parse(strYear), MonthToNumber(aftp(5)), Integer.Parse(aftp(6)), Integer.Parse(strDate(0)), Integer.Parse(strDate(1)), 0)
                    ' create the item
                    objItems(iPosition) = New FTPFile(aftp(8), Long.Parse(aftp(4)), aftp(2), aftp(3), aftp(0).Substring(1), IndexfileDate, aftp(0).ToLower().Chars(0) = "d"c, CurrentFTPDirectory)
                    RaiseEvent ListadoFichero(objItems(iPosition))
                    iPosition = iPosition + 1
                End If
                ' Eight fields: the same layout without the link-count column, so every index is
                ' one lower.
                If aftp.Length = 8 Then
                    ReDim Preserve objItems(iPosition)
                    Dim strYear As String
                    If aftp(6).IndexOf(":") >= 0 Then
                        strDate = aftp(6).Split(":")
                        strYear = YearForListing(MonthToNumber(aftp(4)), Integer.Parse(aftp(5)))
                    Else
                        ReDim strDate(1)
                        strDate(0) = "0"
                        strDate(1) = "0"
                        strYear = aftp(6)
                    End If
                    Dim IndexfileDate As DateTime = New DateTime(Integer.Parse(strYear), MonthToNumber(aftp(4)), Integer.Parse(aftp(5)), Integer.Parse(strDate(0)), Integer.Parse(strDate(1)), 0)
                    ' create the item
                    objItems(iPosition) = New FTPFile(aftp(7), Long.Parse(aftp(3)), aftp(1), aftp(2), aftp(0).Substring(1), IndexfileDate, aftp(0).ToLower().Chars(0) = "d"c, CurrentFTPDirectory)
                    RaiseEvent ListadoFichero(objItems(iPosition))
                    iPosition = iPosition + 1
                End If
                ' DOS-style line: "MM-DD-YY HH:MMxx <DIR>|size name". The two-digit year is
                ' expanded to four digits by the calendar.
                If aftp.Length = 4 Then
                    ReDim Preserve objItems(iPosition)
                    Dim strFecha As DateTime
                    'Errata modificada
                    Dim strV() As String
                    Dim strYear As String
                    Dim strNameDay As String
                    strV = aftp(0).Split("-")
                    strYear = CStr(System.Globalization.CultureInfo.InvariantCulture.Calendar.ToFourDigitYear(Integer.Parse(strV(2))))
                    'Errata modificada
                    strDate = aftp(1).Split(":")
                    ' Keeps the first two minute digits; an AM/PM suffix converts the hour to
                    ' 24-hour form.
                    Dim strAmPm As String = strDate(1).Substring(2).ToUpper()
                    strDate(1) = strDate(1).Substring(0, 2)
                    Dim iHour As Integer = Integer.Parse(strDate(0))
                    ' "02:05PM" gives hour (2 Mod 12) + 12 = 14 and minutes "05". "12:30AM" gives
                    ' hour 0. With no suffix, the hour is used as it stands.
                    If strAmPm = "PM" Then iHour = (iHour Mod 12) + 12
                    If strAmPm = "AM" Then iHour = iHour Mod 12
                    strNameDay = strV(1)
                    Dim IndexfileDate As DateTime = New DateTime(Integer.Parse(strYear), Integer.Parse(strV(0)), Integer.Parse(strNameDay), iHour, Integer.Parse(strDate(1)), 0)
                    ' create the item
                    If aftp(2).ToUpper = "<DIR>" Then
                        objItems(iPosition) = New FTPFile(aftp(3), 0, aftp(2), "", "", IndexfileDate, True, CurrentFTPDirectory)
                    Else
                        objItems(iPosition) = New FTPFile(aftp(3), Long.Parse(aftp(2)), CStr(0), "", "", IndexfileDate, False, CurrentFTPDirectory)
                    End If
                    RaiseEvent ListadoFichero(objItems(iPosition))
                    iPosition = iPosition + 1
                End If
            Next
            ' sort the items
            If Not objItems Is Nothing Then
                ' Sorting uses FTPFile's own comparison. An exception on any line skips this step
                ' and stops parsing, and the error is published.
                Array.Sort(objItems)
            End If
        Catch ex As Exception
            objSocketEx.Publish(ex, Nothing)
        End Try
        Return objSocketEx
    End Function
    ''' <summary>
    ''' Used when a Unix listing shows a time instead of a year. A month and day later than today
    ''' belong to last year. For example, if it is now March, a November entry is dated in the
    ''' previous year.
    ''' </summary>
    Private Function YearForListing(ByVal Month As Integer, ByVal Day As Integer) As String
        Dim dtNow As DateTime = DateTime.Now
        If Month > dtNow.Month OrElse (Month = dtNow.Month AndAlso Day > dtNow.Day) Then
            Return CStr(dtNow.Year - 1)
        End If
        Return CStr(dtNow.Year)
    End Function
    ''' <summary>
    ''' Accepts English and Spanish month abbreviations in any case. Anything else must be a month
    ''' number, or Integer.Parse throws and ParseDirList publishes the error.
    ''' </summary>
    Private Function MonthToNumber(ByVal Input As String) As Integer
        Select Case Input.ToLower
            Case "jan", "ene"
                Return 1
            Case "feb"
                Return 2
            Case "mar"
                Return 3
            Case "apr", "abr"
                Return 4
            Case "may"
                Return 5
            Case "jun"
                Return 6
            Case "jul"
                Return 7
            Case "aug", "ago"
                Return 8
            Case "sep"
                Return 9
            Case "oct"
                Return 10
            Case "nov"
                Return 11
            Case "dec", "dic"
                Return 12
            Case Else
                Return Integer.Parse(Input)
        End Select
    End Function
    ''' <summary>
    ''' Keeps non-empty entries in order. If none remain, ReDim to -1 yields a zero-length array.
    ''' </summary>
    Private Function RemoveRedundantItems(ByVal Input() As String) As String()
        Dim i, j As Integer
        Dim Result() As String
        ReDim Result(Input.Length - 1)
        For i = 0 To Input.Length - 1
            If Input(i) <> "" Then
                Result(j) = Input(i)
                j = j + 1
            End If
        Next
        ReDim Preserve Result(j - 1)
        Return Result
    End Function

    ''' <summary>
    ''' Closes only the client socket; the listening socket stays open until Dispose. Nothing is
    ''' returned instead of a SocketError, so callers must not read IsError from this result.
    ''' </summary>
    Function Close() As SocketError
        m_clientSocket.Close()
        Return Nothing
    End Function

    Public Overrides Sub Dispose()
        ' Closes the listening socket created by the active-mode Connect before the base class
        ' releases its own resources.
        If Not m_listeningSocket Is Nothing Then m_listeningSocket.Close()
        MyBase.Dispose()
    End Sub
End Class
End Namespace
