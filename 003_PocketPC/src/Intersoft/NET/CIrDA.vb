Imports PocketPC.Intersoft.CEWinAPI.IntersoftAPI

Namespace Intersoft.NET

    ''' <summary>
    ''' An infrared printer connection through the device's InterIrDA.dll: connect, send the bytes,
    ''' Disconnect. Failures are thrown; CImpresoraIrDA publishes them.
    ''' </summary>
    Public Class CIrDA

        ''' <summary>
        ''' Handle returned by IrLPTConnect, passed to the other calls.
        ''' </summary>
        Protected m_iSocket As Integer

        Public Sub connect()
            m_iSocket = InterIRDA.IrLPTConnect()
            If m_iSocket < 0 Then Throw New Exception("No se ha podido conectar con la impresora IrDA")
        End Sub

        ''' <summary>
        ''' Sends the first iTamano bytes of Bytes.
        ''' </summary>
        Public Sub send(ByVal Bytes() As Byte, ByVal iTamano As Integer)
            If InterIRDA.IrLPTSendB(m_iSocket, Bytes, iTamano) < 0 Then
                Throw New Exception("Error al enviar a la impresora IrDA")
            End If
        End Sub

        Public Sub Disconnect()
            InterIRDA.IrLPTDisconnect(m_iSocket)
        End Sub

    End Class

End Namespace
