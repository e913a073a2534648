' Stand-in for Microsoft.WindowsCE.Forms.MessageWindow of the .NET Compact Framework: a hidden
' window whose WndProc receives the messages sent to its handle (HardBtnMessageWindow registers the
' hardware buttons on it). On Linux no window messages arrive, so WndProc is never called; Hwnd is
' a non-zero number of its own for each window, which is all the code passes on (RegisterHotKey).

Imports System.Threading

''' <summary>
''' A message-only window: Hwnd is its handle, WndProc handles its messages.
''' </summary>
Public Class MessageWindow

    Private Shared s_iUltimoHwnd As Integer = &H1000
    Private ReadOnly m_Hwnd As IntPtr

    Public Sub New()
        m_Hwnd = New IntPtr(Interlocked.Increment(s_iUltimoHwnd))
    End Sub

    Public ReadOnly Property Hwnd() As IntPtr
        Get
            Return m_Hwnd
        End Get
    End Property

    ''' <summary>
    ''' Called for each message sent to Hwnd. Nothing sends any here.
    ''' </summary>
    Protected Overridable Sub WndProc(ByRef m As Message)
    End Sub

End Class
