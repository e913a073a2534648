' Starts a program through the native CreateProcess call and blocks the calling thread until that
' process exits. The thread and process handles are closed after the wait, and failures are
' returned in an error object rather than thrown.
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.CEWinAPI
Imports PocketPC.Intersoft.CEWinAPI.Process
Namespace Intersoft.Tools.PocketPC
Public Class CLaunchProcess
#Region "Variables"
#End Region

#Region "Funciones"
    Private Declare Function CloseHandle Lib "coredll.dll" (ByVal hObject As System.IntPtr) As Integer
    Public Shared Function RunApp(ByVal strProgram As String, ByVal strCmd As String) As IErrorDesc
        Dim objError As New Errors.CErrorDesc
        Try

            Dim pi As New ProcessInfo

            Dim result As Integer = CreateProcess(strProgram, _
                strCmd, System.IntPtr.Zero, System.IntPtr.Zero, _
                0, 0, System.IntPtr.Zero, System.IntPtr.Zero, _
                System.IntPtr.Zero, pi)


            ' CreateProcess returns zero on failure; the message then includes the GetLastError
            ' code, and no handles exist that would need closing.
            If (result = 0) Then
                Throw New Exception(String.Format _
                    ("Failed to launch process. Code {0}", CEWinAPI.Errors.GetLastError()))
            End If

            ' we don't want to exit unitl the process finishes
            CEWinAPI.Synchronization.WaitForSingleObject(pi.hProcess, -1)
            ' Both handles returned in ProcessInfo are closed only after the infinite wait has
            ' returned.
            CloseHandle(pi.hThread)
            CloseHandle(pi.hProcess)

        Catch ex As Exception
            objError.Publish(ex)
        End Try
        Return objError
    End Function


#End Region

End Class
End Namespace
