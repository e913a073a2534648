' Raises PasoTiempo once, on a thread-pool thread, after the delay given to the constructor. Start
' arms the timer, and handlers that touch UI must switch to their own thread.
Imports System.Threading

Namespace Tools
Public Class CTemporizador

    Public Event PasoTiempo()

    Dim m_thr As System.Threading.Timer
    Dim m_iMilliseconds As Integer

    Sub New(ByVal milliseconds As Integer)
        m_iMilliseconds = milliseconds
    End Sub

    Sub Start()
        ' A period of -1 disables repeats, so each Start fires once.
        m_thr = New System.Threading.Timer( _
                    AddressOf TimerMethod, Nothing, m_iMilliseconds, -1)
    End Sub

    Private Sub TimerMethod(ByVal state As Object)
        RaiseEvent PasoTiempo()
    End Sub

End Class
End Namespace
