Namespace Tools
Public Class CMedidaTiempo

    ' \ Implementacion basica de la medida de tiempo entre dos ciclos
    Dim m_startTime As Integer

    Sub New()
        Reset()
    End Sub

    Function Reset() As Integer
        m_startTime = Environment.TickCount
        Return m_startTime
    End Function

    ''' <summary>
    ''' Milliseconds since construction or the last Reset, measured with Environment.TickCount.
    ''' </summary>
    Function TiempoEmpleado() As Integer
        Return CInt(System.Math.Min((CLng(Environment.TickCount) - m_startTime) And &HFFFFFFFFL, CLng(Integer.MaxValue)))
    End Function

End Class
End Namespace
