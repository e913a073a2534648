' Formats dates for the database using fixed English month abbreviations, and sets a file's
' timestamps through native calls. FormatDB takes its month text from NombreMes. SetFechaFichero
' opens a handle, writes the times and closes the handle, reporting any failure through the
' returned error object instead of throwing.
Imports PocketPC.Intersoft.CEWinAPI

Namespace Tools
Public Class CDateTime

    ''' <remarks>En este método siempre se implementa la conversión al Idioma Standard de la aplicación
    ''' </remarks>
    Public Shared Function FormatDB(ByVal Fecha As DateTime, Optional ByVal ConHora As Boolean = True, Optional ByVal ConSegundos As Boolean = False) As String
        Dim strFechaBase As String
        ' Parts are not zero-padded: day 5 of month 3 gives "5-Mar-" followed by the year.
        strFechaBase = Fecha.Day & "-" & NombreMes(Fecha.Month) & "-" & Fecha.Year

        If ConHora Then
            ' Hour and minute are not padded either, so five past nine becomes "9:5".
            strFechaBase &= " " & Fecha.Hour & ":" & Fecha.Minute
            If ConSegundos Then strFechaBase &= ":" & Fecha.Second
        End If

        Return strFechaBase
    End Function

    ''' <summary>
    ''' A month outside 1 to 12 returns Nothing, which FormatDB concatenates as an empty string.
    ''' </summary>
    Public Shared Function NombreMes(ByVal Mes As Integer) As String
        Dim strMonth As String = Nothing
        Select Case Mes
            Case 1
                strMonth = "Jan"
            Case 2
                strMonth = "Feb"
            Case 3
                strMonth = "Mar"
            Case 4
                strMonth = "Apr"
            Case 5
                strMonth = "May"
            Case 6
                strMonth = "Jun"
            Case 7
                strMonth = "Jul"
            Case 8
                strMonth = "Aug"
            Case 9
                strMonth = "Sep"
            Case 10
                strMonth = "Oct"
            Case 11
                strMonth = "Nov"
            Case 12
                strMonth = "Dec"
        End Select
        Return strMonth
    End Function

    ' ********************************************************************************
    ' SetFechaFichero. En CE no funcion el SetLastWrite por tanto me invento una
    ' ********************************************************************************
    Public Shared Function SetFechaFichero(ByVal strFileDest As String, ByVal FechaHora As DateTime) As Errors.IErrorDesc

        ' Failures are recorded here, and the object is returned whether or not anything failed.
        Dim objErr As New Errors.CErrorDesc
        Dim strSource As String = "cTool::SetFechaFichero"

        Dim hFile As Integer
        Dim FilePointer As IntPtr
        Dim SystemTime, CreationTime, LastWriteTime As Long

        Try

            hFile = CEWinAPI.FileIO.CreateFile(strFileDest, &H40000000, 0, 0, _
            3, 128, 0)
            If hFile = CEWinAPI.FileIO.INVALID_HANDLE_VALUE Then Throw New System.IO.IOException("Cannot open file " & strFileDest)

            FilePointer = New System.IntPtr(hFile)

            ' ToFileTime converts to a UTC file time. All three stamps get the same value, so the
            ' order of SetFileTime's arguments does not affect the result.
            LastWriteTime = FechaHora.ToFileTime
            CreationTime = FechaHora.ToFileTime
            SystemTime = FechaHora.ToFileTime

            If Not CBool(Time.SetFileTime(hFile, LastWriteTime, CreationTime, SystemTime)) Then
                Throw New System.IO.IOException("Cannot set file time on " & strFileDest)
            End If

        Catch ex As Exception
            objErr.Publish(ex, strSource)
        Finally
            ' Runs on every path, so a failure in SetFileTime does not leave the handle open.
            CEWinAPI.FileIO.CloseHandle(hFile)
        End Try

        Return objErr

    End Function


End Class
End Namespace
