' Acts on a form's native window, which is found by its caption with FindWindow. The window is
' then passed to SHFullScreen or SetForegroundWindow. ShowStart and ShowTaskBar act only when
' GetCompilacion reports 0, and ShowStart also needs AppExclusiva. MostrarMenu adds or removes a
' top-level menu item to match the requested state.
Imports PocketPC.Intersoft.CEWinAPI
Imports PocketPC.Intersoft.CEWinAPI.SystemInformation
Imports System.Windows.Forms
Imports PocketPC.Intersoft.Database.Tablas.Configuracion

Namespace Intersoft.Tools.PocketPC
Public Class PocketPCElements
    Public Shared Sub ShowStart(ByVal Form As Form, Optional ByVal bShow As Boolean = True)
        Dim iCe As Integer
        Dim hWndStartBar As IntPtr
        Dim strCaption As String = Form.Text

        'Si es la version Esential saca mensaje y sale
        CDatosConfigData.GetCompilacion(iCe, "1")
        If iCe = 0 Then

            If CDatosConfigData.AppExclusiva Then
                ' The window is found by caption, so another top-level window with the same text
                ' can be matched instead. If none is found, a zero handle is passed on.
                hWndStartBar = WindowsUIServices.Windows.FindWindow(Nothing, strCaption)

                If bShow Then
                    UI.SHFullScreen(hWndStartBar, 16)
                Else
                    UI.SHFullScreen(hWndStartBar, 32)
                End If
            End If
        End If
    End Sub

    Public Shared Sub ShowTaskBar(ByVal Form As Form, Optional ByVal bShow As Boolean = True)
        Dim iCe As Integer
        Dim hWndStartBar As IntPtr
        Dim bResult As Boolean
        Dim strCaption As String = Form.Text

        'Si es la version Esential saca mensaje y sale
        CDatosConfigData.GetCompilacion(iCe, "1")
        If iCe = 0 Then
            hWndStartBar = WindowsUIServices.Windows.FindWindow(Nothing, strCaption)

            If bShow Then
                bResult = UI.SHFullScreen(hWndStartBar, 1)
            Else
                bResult = UI.SHFullScreen(hWndStartBar, 2)
            End If
        End If
    End Sub


    Public Shared Sub MoverAlFrente(ByVal Form As Form)
        Dim hWndStartBar As IntPtr
        Dim bResult As Boolean
        Dim strCaption As String = Form.Text
        hWndStartBar = WindowsUIServices.Windows.FindWindow(Nothing, strCaption)
        bResult = WindowsUIServices.Windows.SetForegroundWindow(hWndStartBar)

    End Sub

    ''' <summary>
    ''' Only the menu's top-level items are searched. The item is removed only when present and
    ''' appended only when absent, so repeated calls with the same flag change nothing, and True is
    ''' always returned.
    ''' </summary>
    Public Shared Function MostrarMenu(ByVal MainMenu As Menu, ByVal Item As MenuItem, ByVal bMostrar As Boolean) As Boolean
        Dim bRdo As Boolean

        Dim bEncontrado As Boolean = False
        For Each objOpcion As MenuItem In MainMenu.MenuItems
            If objOpcion.Equals(Item) Then
                bEncontrado = True
                Exit For
            End If
        Next

        If Not bMostrar And bEncontrado Then
            MainMenu.MenuItems.Remove(Item)
        End If

        If bMostrar And Not bEncontrado Then
            MainMenu.MenuItems.Add(Item)
        End If

        Return True
    End Function

    Public Shared Function RunPrevInstance(ByVal WindowCaption As String) As Boolean
        Dim bRunPrev As Boolean = False

        Return bRunPrev
    End Function

End Class
End Namespace
