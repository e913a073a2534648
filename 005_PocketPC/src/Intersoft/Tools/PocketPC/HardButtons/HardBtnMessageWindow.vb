' A hidden message window that registers the configured hardware button hot keys when it is
' constructed and receives window messages in WndProc. The shared field can hold one instance for
' the application, but nothing here assigns it.
Imports PocketPC.Intersoft.Tools.PocketPC.HardButtons
Imports PocketPC.Intersoft.CEWinAPI

Imports Microsoft.WindowsCE.Forms
Imports System.Windows.Forms


Namespace Intersoft.Tools.PocketPC.HardButtons
Public Class HardBtnMessageWindow
    Inherits MessageWindow

#Region "Constantes"
#End Region

#Region "Variables"
    Public Shared g_objHardBtnMessageWindow As HardBtnMessageWindow
    Protected m_frmParent As Form


#End Region

#Region "Constructores"
    ''' <summary>
    ''' The keys are registered against this window's own handle, so their messages arrive in
    ''' WndProc below.
    ''' </summary>
    Public Sub New(ByVal frmParent As Form)
        Me.m_frmParent = frmParent
        RegisterHKeys.RegisterRecordKey(Me.Hwnd)
    End Sub

#End Region

#Region "Funciones"

    Protected Overrides Sub WndProc(ByRef m As Microsoft.WindowsCE.Forms.Message)
        Dim iHotKey As Integer
        Dim IPtr As IntPtr

        Select Case m.Msg
            Case 786
                IPtr = m.WParam
                iHotKey = IPtr.ToInt32()
        End Select

    End Sub
#End Region
End Class 'HardBtnMessageWindow
End Namespace 'PocketPC.Intersoft.Tools.PocketPC.HardButtons
