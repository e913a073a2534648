' Stand-in for Microsoft.WindowsCE.Forms.Message of the .NET Compact Framework: the window message
' that MessageWindow.WndProc receives (HardBtnMessageWindow reads Msg and WParam).

''' <summary>
''' A window message: its number (Msg, for example WM_HOTKEY = &amp;H312) and its first parameter.
''' </summary>
Public Structure Message

    Private m_iMsg As Integer
    Private m_WParam As IntPtr

    Public Property Msg() As Integer
        Get
            Return m_iMsg
        End Get
        Set(ByVal value As Integer)
            m_iMsg = value
        End Set
    End Property

    Public Property WParam() As IntPtr
        Get
            Return m_WParam
        End Get
        Set(ByVal value As IntPtr)
            m_WParam = value
        End Set
    End Property

End Structure
