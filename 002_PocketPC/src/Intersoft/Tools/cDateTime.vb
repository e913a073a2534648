' Date helpers. FormatDB builds a day-month-year text with English month abbreviations taken from
' NombreMes. SetFechaFichero stamps a file's times through Windows CE file calls and reports
' failure through a returned error object instead of throwing.
Imports PocketPC.Intersoft.Errors

Namespace Intersoft.Tools
Friend Class CDateTime

    ''' <summary>
    ''' The numbers are not zero-padded, so hour 9 and minute 5 give "9:5". Seconds are appended
    ''' only when both ConHora and ConSegundos are True.
    ''' </summary>
    Public Shared Function FormatDB(ByVal Fecha As Date, Optional ByVal ConHora As Boolean = True, Optional ByVal ConSegundos As Boolean = False) As String
        'En el inglés counta curiosa
        Dim strDate As String

        strDate = Fecha.Day & "-" & NombreMes(Fecha.Month) & "-" & Fecha.Year

        If ConHora Then
            strDate = strDate & " " & Fecha.Hour & ":" & Fecha.Minute

            If ConSegundos Then
                strDate = strDate & ":" & Fecha.Second
            End If
        End If

        FormatDB = strDate
    End Function

    ''' <summary>
    ''' A month outside 1 to 12 matches no case, so the function returns Nothing.
    ''' </summary>
    Public Shared Function NombreMes(ByVal Mes As Integer) As String
        Select Case Mes
            Case 1
                NombreMes = "Jan"
            Case 2
                NombreMes = "Feb"
            Case 3
                NombreMes = "Mar"
            Case 4
                NombreMes = "Apr"
            Case 5
                NombreMes = "May"
            Case 6
                NombreMes = "Jun"
            Case 7
                NombreMes = "Jul"
            Case 8
                NombreMes = "Aug"
            Case 9
                NombreMes = "Sep"
            Case 10
                NombreMes = "Oct"
            Case 11
                NombreMes = "Nov"
            Case 12
                NombreMes = "Dec"
        End Select
    End Function

    ''' <summary>
    ''' The file must already exist. The creation, access and write times all receive the same
    ''' value, converted by ToFileTime to a UTC FILETIME. Exceptions are caught and published into
    ''' the returned CErrorDesc, so callers check that object rather than catching exceptions.
    ''' </summary>
    Public Shared Function SetFechaFichero(ByVal strFileDest As String, ByVal FechaHora As DateTime) As IErrorDesc
        Dim ErrSource As New CErrorDesc
        Dim hfichero As Integer
        Dim hwnd As IntPtr
        Dim strProcName As String

        strProcName = "cTool::SetFechaFichero"
        ' ejecucion del codigo
        Try
            hfichero = CEWinAPI.FileIO.CreateFile(strFileDest, CEWinAPI.FileIO.ECreationFileDisposition.GENERIC_WRITE, 0, 0, CEWinAPI.FileIO.ECreationFileDisposition.OPEN_EXISTING, CEWinAPI.FileIO.EFileAttributes.FILE_ATTRIBUTE_NORMAL, 0)
            If hfichero = CEWinAPI.FileIO.INVALID_HANDLE_VALUE Then
                Throw New System.IO.IOException("Cannot open file " & strFileDest)
            End If
            hwnd = New System.IntPtr(hfichero)
            ' The native result is converted with CBool, and zero is treated as failure.
            If Not CBool(CEWinAPI.Time.SetFileTime(hfichero, FechaHora.ToFileTime, FechaHora.ToFileTime, FechaHora.ToFileTime)) Then
                Throw New System.IO.IOException("Cannot set file time of " & strFileDest)
            End If
        Catch excp As Exception
            ErrSource.Publish(excp, strProcName)
        Finally
            ' The handle is closed in every path, including after a failed open.
            CEWinAPI.FileIO.CloseHandle(hfichero)
        End Try

        Return ErrSource
    End Function
End Class
End Namespace
