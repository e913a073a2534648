' Appends trace output to a text file by reopening the file for every Write call and seeking to
' its end before writing. WriteLine adds CRLF and delegates to Write.
Namespace Errors
#Region "Class to log messages/errors in a text file using Listener architecture"
Public Class FileListener
    Inherits System.Diagnostics.DefaultTraceListener

    Protected m_FilePath As String

    Public Sub New(ByVal FilePath As String)
        m_FilePath = FilePath
    End Sub

    Public Overrides Sub Write(ByVal message As String)
        Dim fs As System.IO.FileStream = Nothing
        Dim NewTextArray As Byte()

        Try
            ' Failures are shown in a message box rather than raised. ASCII encoding turns
            ' characters above 127 into '?', so the byte count equals message.Length.
            fs = New System.IO.FileStream(m_FilePath, System.IO.FileMode.OpenOrCreate)

            ReDim NewTextArray(message.Length)
            NewTextArray = System.Text.Encoding.ASCII.GetBytes(message)

            fs.Seek(0, System.IO.SeekOrigin.End)
            fs.Write(NewTextArray, 0, message.Length)
        Catch ex As Exception
            MsgBox("FileListener: " & ex.Message)
        Finally
            If fs IsNot Nothing Then
                fs.Close()
                fs = Nothing
            End If
        End Try
    End Sub

    Public Overrides Sub WriteLine(ByVal message As String)
        Me.Write(message & vbCrLf)
    End Sub
End Class
#End Region
End Namespace
