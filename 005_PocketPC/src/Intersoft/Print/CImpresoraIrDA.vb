' Adapts the base printer to an infrared link through the CIrDA object created in the constructor.
' InicializarDispositivo connects, both SendLine overloads pass bytes to its send method, and
' FinalizarDispositivo disconnects. Each hook catches exceptions and returns them in a CErrorDesc,
' so the base class decides whether to show or rethrow them.
Namespace Intersoft.Print
    Public Class CImpresoraIrDA
        Inherits CImpresoraBase
        Implements IDisposable

#Region "Variables"

        Protected m_objIrDA As Intersoft.NET.CIrDA

#End Region

#Region "Constructor"

        Public Sub New(ByVal drImpresora As Database.CFileRow, ByVal strFilePath As String, ByVal NumCopias As Integer, ByVal bBorrarAlFinalizar As Boolean, ByVal bBackgroundPrinting As Boolean)
            MyBase.New(drImpresora, strFilePath, NumCopias, bBorrarAlFinalizar, bBackgroundPrinting)
            m_objIrDA = New Intersoft.NET.CIrDA
        End Sub

#End Region

#Region "Interfaces"

        ''' <summary>
        ''' ASCII encoding replaces any character above 127 with '?' before sending.
        ''' </summary>
        Protected Overrides Function SendLine(ByVal strLine As String) As Intersoft.Errors.IErrorDesc
            Dim objErrDesc As New Intersoft.Errors.CErrorDesc
            Const strSubRutine As String = "CImpresoraIrDA::SendLine"

            Try
                Dim Bytes() As Byte = System.Text.Encoding.ASCII.GetBytes(strLine)
                m_objIrDA.send(Bytes, Bytes.Length)

            Catch ex As Exception
                objErrDesc.Publish(ex, strSubRutine)
            End Try
            Return objErrDesc

        End Function

        ''' <summary>
        ''' Sends the first iTamano bytes of the array, so the base class's block buffer can be
        ''' passed as it is.
        ''' </summary>
        Protected Overrides Function SendLine(ByVal bytes() As Byte, ByVal iTamano As Integer) As Intersoft.Errors.IErrorDesc
            Dim objErrDesc As New Intersoft.Errors.CErrorDesc
            Const strSubRutine As String = "CImpresoraIrDA::SendLine"

            Try
                m_objIrDA.send(bytes, iTamano)

            Catch ex As Exception
                objErrDesc.Publish(ex, strSubRutine)
            End Try
            Return objErrDesc

        End Function

        ''' <summary>
        ''' Always reports ready, so the base class's byte-by-byte loop never waits on this
        ''' transport.
        ''' </summary>
        Protected Overrides Function IsDeviceReady() As Boolean
            Dim objErrDesc As New Intersoft.Errors.CErrorDesc
            Const strSubRutine As String = "CImpresoraIrDA::IsDeviceReady"

            Dim bReturn As Boolean = True
            Return bReturn

        End Function

        Protected Overrides Function InicializarDispositivo() As Intersoft.Errors.IErrorDesc
            Dim objErrDesc As New Intersoft.Errors.CErrorDesc
            Const strSubRutine As String = "CImpresoraIrDA::InicializarDispositivo"

            Try
                m_objIrDA.connect()

            Catch ex As Exception
                objErrDesc.Publish(ex, strSubRutine)
            End Try
            Return objErrDesc

        End Function

        Protected Overrides Function FinalizarDispositivo() As Intersoft.Errors.IErrorDesc
            Dim objErrDesc As New Intersoft.Errors.CErrorDesc
            Const strSubRutine As String = "CImpresoraIrDA::FinalizarDispositivo"

            Try
                m_objIrDA.Disconnect()

            Catch ex As Exception
                objErrDesc.Publish(ex, strSubRutine)
            End Try
            Return objErrDesc

        End Function

#End Region

#Region "IDisposable"

        ''' <summary>
        ''' Dispose only disconnects. ThreadPrint already disconnects from its Finally block, so
        ''' disposing after a print repeats that call.
        ''' </summary>
        Public Sub Dispose() Implements System.IDisposable.Dispose
            FinalizarDispositivo()
        End Sub

#End Region

    End Class
End Namespace
