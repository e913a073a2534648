' Shows or hides the system wait cursor through native LoadCursor and SetCursor. The last state is
' kept in a shared flag, so repeated calls with the same value do nothing.
Imports PocketPC.Intersoft.CEWinAPI
Namespace Intersoft.Tools.PocketPC
Public Class CWaitCursor
    Protected Shared m_bShow As Boolean = False
    Public Shared Sub ShowWaitCursor(ByVal bShowCursor As Boolean)
        If m_bShow = bShowCursor Then Return

        'Muestra o calla el cursor de espera
        Dim hcur As Integer
        Dim espera As Integer = 32514
        hcur = 0
        If bShowCursor Then
            hcur = WindowsUIServices.Cursors.LoadCursor(0, espera)
        End If
        WindowsUIServices.Cursors.SetCursor(hcur)

        m_bShow = bShowCursor

    End Sub
End Class
End Namespace
