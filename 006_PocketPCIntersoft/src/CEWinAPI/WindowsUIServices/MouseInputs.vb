Option Explicit On 
Imports System
Imports System.Runtime.InteropServices

Namespace CEWinAPI.WindowsUIServices
''' <remarks>
'''     Clase con APIs relativas a la captura eventos relativos al ratón
''' </remarks>
    Public Class MouseInputs
#Region "Métodos"
        ''' <returns>Si la función obtiene con éxito el control del ratón, el valor de retorno
        ''' es el handle al hwnd al que se le dirigen los mensajes cuando ocurre un evento,
        ''' es decir que tienen el control del ratón.
        ''' Si la función falla, el valor de retorno es NULO.</returns>
        <DllImport("coredll.dll")> Public Overloads Shared Function GetCapture() As IntPtr
        End Function
#End Region 'Métodos
    End Class
End Namespace
