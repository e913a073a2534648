Imports System.Runtime.InteropServices

Namespace Intersoft.CEWinAPI

	Public Class Networking
		''' <summary>
		''' Declares RasDial from coredll.dll; the handle it creates comes back through hRasConn,
		''' and SetLastError lets callers read the error with Marshal.GetLastWin32Error.
		''' </summary>
		<DllImport("coredll.dll", SetLastError:=True)> _
	  Public Shared Function RasDial(ByVal dialExtensions As Integer, ByVal phoneBookPath As Integer, ByVal rasDialParam As IntPtr, ByVal NotifierType As Integer, ByVal notifier As Integer, ByRef hRasConn As Integer) As Integer
		End Function

		''' <summary>
		''' Ends the connection whose handle RasDial returned in hRasConn.
		''' </summary>
		<DllImport("coredll.dll", SetLastError:=True)> _
		Public Shared Function RasHangUp(ByVal hRasConn As Integer) As Integer
		End Function

		Public Structure rasDialParams
			''' <summary>
			''' Holds the structure's size in bytes.
			''' </summary>
			Dim dwSize As Int32
		End Structure
	End Class

End Namespace
