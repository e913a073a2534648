' Measures elapsed milliseconds since construction or the last Reset.
Namespace Intersoft.Tools
	Public Class CMedidaTiempo

		Private m_startTime As Int32

		Public Sub New()
			Reset()
		End Sub

		Public Function Reset() As Int32

			m_startTime = Environment.TickCount
			Return (m_startTime)
		End Function

		Public Function TiempoEmpleado() As Int32

			' The 32-bit mask keeps differences correct across TickCount wraparound.
			Return (CInt(Math.Min((CLng(Environment.TickCount()) - m_startTime) And &HFFFFFFFFL, CLng(Int32.MaxValue))))

		End Function

	End Class
End Namespace
