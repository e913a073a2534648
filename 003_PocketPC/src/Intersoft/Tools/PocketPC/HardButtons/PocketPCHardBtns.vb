' A hidden message window that takes hardware buttons from the system for this application.
' Constructing HardBtnMessageWindow has RegisterHKeys register, as hotkeys bound to the window's
' own handle, each of five buttons whose configuration entry reads False. The system then posts
' WM_HOTKEY for those buttons to WndProc, which reads the button code from WParam.
Imports System.Environment
Imports Microsoft.WindowsCE.Forms
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas
Imports PocketPC.Intersoft.CEWinAPI
Imports PocketPC.Intersoft.CEWinAPI.WindowsUIServices


Namespace Intersoft.Tools.PocketPC.HardButtons
    Public Class HardBtnMessageWindow
        Inherits Microsoft.WindowsCE.Forms.MessageWindow

        Public Shared g_objHardBtnMessageWindow As HardBtnMessageWindow
        Protected m_frmParent As System.Windows.Forms.Form

        ''' <summary>
        ''' Registration runs here against this window's handle, not frmParent's, so the hotkey
        ''' messages arrive at this window.
        ''' </summary>
        Public Sub New(ByVal frmParent As System.Windows.Forms.Form)

            m_frmParent = frmParent
            ' Regstar las teclas
            RegisterHKeys.RegisterRecordKey(Me.Hwnd)

        End Sub

        Protected Overrides Sub WndProc(ByRef m As Microsoft.WindowsCE.Forms.Message)

            Dim key As Int32

            Select Case m.Msg
                ' RegisterRecordKey uses each button code as its own hotkey id, so WParam equals
                ' that code.
                Case &H312 ' WM_HOTKEY
                    key = m.WParam.ToInt32
            End Select

        End Sub

    End Class

    Public Class RegisterHKeys

        ''' <summary>
        ''' Same steps for buttons 1 to 5. When a button's setting reads False, UnregisterFunc1
        ''' frees the code from the system and RegisterHotKey binds it to hWnd with the Windows
        ''' modifier. A True setting leaves that button untouched.
        ''' </summary>
        Public Shared Sub RegisterRecordKey(ByVal hWnd As IntPtr)
            Dim bTeclaActiva As Boolean

            '// register the SK1 silently for the app
            Configuracion.CDatosConfigData.GetTeclaActiva(1, bTeclaActiva)
            If Not bTeclaActiva Then
                Keyboard.UnregisterFunc1(Keyboard.eKeyModifiers.e_Windows, &HC1)
                Keyboard.RegisterHotKey(hWnd, &HC1, Keyboard.eKeyModifiers.e_Windows, &HC1)
            End If

            '// register the SK2 silently for the app
            Configuracion.CDatosConfigData.GetTeclaActiva(2, bTeclaActiva)
            If Not bTeclaActiva Then
                Keyboard.UnregisterFunc1(Keyboard.eKeyModifiers.e_Windows, &HC2)
                Keyboard.RegisterHotKey(hWnd, &HC2, Keyboard.eKeyModifiers.e_Windows, &HC2)
            End If

            '// register the SK3 silently for the app
            Configuracion.CDatosConfigData.GetTeclaActiva(3, bTeclaActiva)
            If Not bTeclaActiva Then
                Keyboard.UnregisterFunc1(Keyboard.eKeyModifiers.e_Windows, &HC3)
                Keyboard.RegisterHotKey(hWnd, &HC3, Keyboard.eKeyModifiers.e_Windows, &HC3)
            End If

            '// register the SK4 silently for the app
            Configuracion.CDatosConfigData.GetTeclaActiva(4, bTeclaActiva)
            If Not bTeclaActiva Then
                Keyboard.UnregisterFunc1(Keyboard.eKeyModifiers.e_Windows, &HC4)
                Keyboard.RegisterHotKey(hWnd, &HC4, Keyboard.eKeyModifiers.e_Windows, &HC4)
            End If

            '// register the SK5 silently for the app
            Configuracion.CDatosConfigData.GetTeclaActiva(5, bTeclaActiva)
            If Not bTeclaActiva Then
                Keyboard.UnregisterFunc1(Keyboard.eKeyModifiers.e_Windows, &HC5)
                Keyboard.RegisterHotKey(hWnd, &HC5, Keyboard.eKeyModifiers.e_Windows, &HC5)
            End If
        End Sub
    End Class
End Namespace
