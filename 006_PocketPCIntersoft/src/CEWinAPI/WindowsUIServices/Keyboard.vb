' Declares coredll.dll entry points and constants for hot keys, keyboard focus and enabling
' windows. A caller registers a key against a window with RegisterHotKey, then watches that window
' for WM_HOTKEY messages. eKeyModifiers and eKeysHardware supply the modifier flags and key codes
' that go into the registration.
Option Explicit On 
Imports System
Imports System.Runtime.InteropServices

Namespace CEWinAPI.WindowsUIServices
''' <remarks>
'''     Clase con APIs relativas a las teclas del teclado
''' </remarks>
    Public Class Keyboard
#Region "Constantes"
        Public Const WM_HOTKEY As Integer = &H312
#End Region 'Constantes

#Region "Enumerados"
        ''' <summary>
        ''' The values are bit flags and can be combined with Or; for example, e_Control Or e_Shift
        ''' gives 6.
        ''' </summary>
        Public Enum eKeyModifiers As Integer
            e_None = 0
            e_Alt = 1
            e_Control = 2
            e_Shift = 4
            e_Windows = 8
            e_Modkeyup = &H1000
        End Enum

        Public Enum eKeysHardware As Integer
            e_Hardware1 = &HC1
            e_Hardware2 = &HC2
            e_Hardware3 = &HC3
            e_Hardware4 = &HC4
            e_Hardware5 = &HC5
        End Enum
#End Region 'Enumerados

#Region "Declaraciones"
        <DllImport("coredll.dll", SetLastError:=True)> Public Shared Function RegisterHotKey(ByVal hWnd As IntPtr, ByVal id As Integer, ByVal Modifiers As Keyboard.eKeyModifiers, ByVal key As Integer) As Boolean
        End Function

        ''' <summary>
        ''' Takes the same modifier and key pair that RegisterHotKey receives, without a window
        ''' handle.
        ''' </summary>
        <DllImport("coredll.dll")> Public Overloads Shared Function UnregisterFunc1(ByVal modifiers As Keyboard.eKeyModifiers, ByVal keyID As Integer) As Boolean
        End Function

        <DllImport("coredll.dll")> Public Overloads Shared Function GetFocus() As Integer
        End Function

        <DllImport("coredll.dll")> Public Overloads Shared Function EnableWindow(ByVal hWnd As IntPtr, ByVal bEnable As Boolean) As Integer
        End Function
#End Region 'Declaraciones
    End Class
End Namespace
