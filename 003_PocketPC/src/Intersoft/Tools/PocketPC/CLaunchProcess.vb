Namespace Intersoft.Tools.PocketPC
    Public Class CLaunchProcess
        ''' <summary>
        ''' Releases the thread and process handles that CreateProcess hands back; its return value
        ''' is ignored.
        ''' </summary>
        Private Declare Function CloseHandle Lib "coredll.dll" (ByVal hObject As IntPtr) As Integer

        'Permite lanzar aplicaciones ejecutables desde esta
        Public Shared Function RunApp(ByVal strProgram As String, ByVal strCmd As String) As Intersoft.Errors.IErrorDesc
            Dim err As New Intersoft.Errors.CErrorDesc
            Dim ProcessInfo As CEWinAPI.Process.ProcessInfo
            Dim iResult As Integer

            Try
                ProcessInfo = New CEWinAPI.Process.ProcessInfo
                ' Only the program path and command line are passed. A result of zero means the
                ' launch failed.
                iResult = CEWinAPI.Process.CreateProcess( _
                    strProgram, strCmd, IntPtr.Zero, IntPtr.Zero, _
                    0, 0, IntPtr.Zero, IntPtr.Zero, IntPtr.Zero, ProcessInfo)
                If iResult = 0 Then
                    Throw New Exception( _
                    String.Format("Failed to launch process. Code {0}", CEWinAPI.Errors.GetLastError))
                End If
                ' A timeout of -1 waits with no limit, so RunApp returns only after the launched
                ' program exits.
                CEWinAPI.Synchronization.WaitForSingleObject(ProcessInfo.hProcess, -1)
                CloseHandle(ProcessInfo.hThread)
                CloseHandle(ProcessInfo.hProcess)
            Catch ex As Exception
                ' Failures are recorded in err, not rethrown, so callers must check the returned
                ' error description.
                err.Publish(ex, Nothing)
            End Try

            Return err
        End Function
    End Class
End Namespace
