' For each of five configured keys that GetTeclaActiva reports as not active, the key is released
' from its current assignment and registered as a hot key with the Windows modifier for the given
' window. Key number n uses code 192 + n as both the hot-key id and the key value, so key 3 uses
' 195. Active keys are left untouched.
Imports PocketPC.Intersoft.CEWinAPI
Imports PocketPC.Intersoft.CEWinAPI.WindowsUIServices
Imports PocketPC.Intersoft.Database.Tablas.Configuracion

Namespace Intersoft.Tools.PocketPC.HardButtons
Public Class RegisterHKeys

#Region "Propiedades"
    Public Shared Sub RegisterRecordKey(ByVal hWnd As IntPtr)
        Dim bActivo As Boolean

        CDatosConfigData.GetTeclaActiva(1, bActivo)
        If Not bActivo Then
            ' The release comes before RegisterHotKey so the key is taken from whatever holds it
            ' now and then claimed for hWnd.
            Keyboard.UnregisterFunc1(Keyboard.eKeyModifiers.e_Windows, 193)

            Keyboard.RegisterHotKey(hWnd, 193, Keyboard.eKeyModifiers.e_Windows, 193)
        End If

        CDatosConfigData.GetTeclaActiva(2, bActivo)
        If Not bActivo Then
            Keyboard.UnregisterFunc1(Keyboard.eKeyModifiers.e_Windows, 194)
            Keyboard.RegisterHotKey(hWnd, 194, Keyboard.eKeyModifiers.e_Windows, 194)
        End If

        CDatosConfigData.GetTeclaActiva(3, bActivo)
        If Not bActivo Then
            Keyboard.UnregisterFunc1(Keyboard.eKeyModifiers.e_Windows, 195)
            Keyboard.RegisterHotKey(hWnd, 195, Keyboard.eKeyModifiers.e_Windows, 195)
        End If

        CDatosConfigData.GetTeclaActiva(4, bActivo)
        If Not bActivo Then
            Keyboard.UnregisterFunc1(Keyboard.eKeyModifiers.e_Windows, 196)
            Keyboard.RegisterHotKey(hWnd, 196, Keyboard.eKeyModifiers.e_Windows, 196)
        End If

        CDatosConfigData.GetTeclaActiva(5, bActivo)
        If Not bActivo Then
            Keyboard.UnregisterFunc1(Keyboard.eKeyModifiers.e_Windows, 197)
            Keyboard.RegisterHotKey(hWnd, 197, Keyboard.eKeyModifiers.e_Windows, 197)
        End If

    End Sub

#End Region

End Class
End Namespace
