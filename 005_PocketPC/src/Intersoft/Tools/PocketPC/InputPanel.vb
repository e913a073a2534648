' Shows or hides the software input panel, but only when the TecladoAutomatico setting is on. Any
' exception is swallowed. IsVisibleElSIP reads the panel flags and tests their lowest bit.
Imports PocketPC.Intersoft.CEWinAPI
Imports PocketPC.Intersoft.Database.Tablas.Configuracion

Namespace Intersoft.Tools.PocketPC
Public Class InputPanel
    Public Shared Sub ShowInputPanel(Optional ByVal bShow As Boolean = True)
        Try
            If Not CDatosConfigData.TecladoAutomatico Then
                Exit Sub
            End If
            If bShow Then
                CEWinAPI.InputPanel.SipShowIM(CEWinAPI.InputPanel.SIPStatus.SIPF_ON)
            Else
                CEWinAPI.InputPanel.SipShowIM(CEWinAPI.InputPanel.SIPStatus.SIPF_OFF)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Function IsVisibleElSIP() As Boolean
        Dim sipi As New CEWinAPI.InputPanel.SIPINFO

        CEWinAPI.InputPanel.SipGetInfo(sipi)
        ' Only the lowest bit of fdwFlags is tested; the other bits do not affect the result.
        Return CBool((sipi.fdwFlags And 1) = 1)
    End Function

End Class
End Namespace
