Namespace Intersoft.Tools
Public Class CMedidaTiempo
    Private m_startTime As Integer
    Public Sub New()
        Reset()
    End Sub

    ''' <summary>
    ''' Returns the new start tick.
    ''' </summary>
    Public Overloads Function Reset() As Integer
        m_startTime = System.Environment.TickCount
        Reset = m_startTime
    End Function
    ''' <summary>
    ''' Obtiene el tiempo empleado desde el inicio del contador o From Reset.
    ''' </summary>
    ''' <returns>tiempo transcurrido.</returns>
    Public Function TiempoEmpleado() As Integer
        ' The result is in milliseconds, since TickCount counts milliseconds.
        TiempoEmpleado = CInt(Math.Min((CLng(System.Environment.TickCount) - CLng(m_startTime)) And &HFFFFFFFFL, CLng(Integer.MaxValue)))
    End Function

End Class
End Namespace
