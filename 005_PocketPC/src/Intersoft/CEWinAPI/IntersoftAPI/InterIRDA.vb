' Declares static entry points into the native InterIrDA.dll. IrLPTConnect returns an integer
' handle that the send and disconnect functions take as their Socket argument, so calls must go
' connect, then sends, then disconnect.
Imports System.Runtime.InteropServices

Namespace Intersoft.CEWinAPI.IntersoftAPI
  Public Class InterIRDA
    <DllImport("InterIrDA.dll")> _
    Public Shared Function IrLPTConnect() As Integer
    End Function

    <DllImport("InterIrDA.dll")> _
    Public Shared Function IrLPTSendB(ByVal Socket As Integer, ByVal Texto() As Byte, ByVal size As Integer) As Integer
    End Function

    <DllImport("InterIrDA.dll")> _
    Public Shared Function IrLPTSend(ByVal Socket As Integer, ByVal Texto As String, ByVal size As Integer) As Integer
    End Function

    <DllImport("InterIrDA.dll")> _
    Public Shared Function IrLPTDisconnect(ByVal Socket As Integer) As Integer
    End Function

  End Class
End Namespace
