Option Explicit On 
Imports System
Imports System.Runtime.InteropServices

Namespace CEWinAPI.WindowsUIServices
''' <remarks>
'''     Clase con APIs relativas al cursor de ratón
''' </remarks>
    Public Class Cursors
#Region "Métodos"
        ''' <param name="zeroValue">Es un valor que ha de ser 0.</param>
        ''' <param name="cursorID">Es el identificador de un cursor standard del sistema.</param>
        ''' <returns>Si no hay error, el export cursor devuelto tiene el formato de export windows.
        ''' En programas windows: El valor devuelto debe ser pasado a la función SetCursor. 
        ''' En CE: el cursor es automáticamente borrado desde memoria.
        ''' Si la función falla se devuelve NULL</returns>
        <DllImport("coredll.dll", ExactSpelling:=False, EntryPoint:="LoadCursor")> _
        Public Shared Function LoadCursor(ByVal zeroValue As Integer, ByVal cursorID As Integer) As Integer
        End Function

        ''' <param name="cursorHandle">Especifica el handle de un cursor.</param>
        ''' <returns>Si no hay error, el handle de export cursor previo es devuelto.
        ''' Si no hay cursor previo, el valor de retorno es 0.
        ''' Si la función falla, el valor de retorno es 0.</returns>
        ''' <remarks>Se sobreescribe cualquier cursor previo cargado con la función LoadCursor.
        ''' Si el cursor que se pasa es 0, el cursor es borrado.</remarks>
        <DllImport("coredll.dll")> Public Overloads Shared Function SetCursor(ByVal cursorHandle As Integer) As Integer
        End Function
#End Region 'Métodos
    End Class
End Namespace
