Imports System.Runtime.InteropServices

Namespace Intersoft.CEWinAPI.IntersoftAPI
''' <summary>
''' Declares shared P/Invoke entry points into the native InterIrDA.dll, passing integers, byte
''' arrays and strings through default marshaling.
''' </summary>
Public Class InterIRDA
    <DllImport("InterIrDA.dll")> _
    Public Shared Function IrLPTConnect() As Integer
    End Function
    ''' <summary>
    ''' The byte array goes to native code as a buffer, and size is passed separately, so it should
    ''' not exceed the array length.
    ''' </summary>
    <DllImport("InterIrDA.dll")> _
    Public Shared Function IrLPTSendB(ByVal Socket As Integer, ByVal Texto() As Byte, ByVal size As Integer) As Integer
    End Function
    ''' <summary>
    ''' String overload of the send call, with its own explicit size argument.
    ''' </summary>
    <DllImport("InterIrDA.dll")> _
    Public Shared Function IrLPTSend(ByVal Socket As Integer, ByVal Texto As String, ByVal size As Integer) As Integer
    End Function
    <DllImport("InterIrDA.dll")> _
    Public Shared Function IrLPTDisconnect(ByVal Socket As Integer) As Integer
    End Function
End Class
End Namespace
