' Drives a serial printer through the CRs232 port wrapper. The constructor turns the printer row
' into CRs232Params. InicializarDispositivo opens the port and keeps it in m_CommPort, the
' SendLine overloads write to it, and FinalizarDispositivo closes and clears it. A Nothing
' m_CommPort is the shared sign that the port is not open: IsDeviceReady returns False, and both
' SendLine overloads return without writing.
Imports PocketPC.Intersoft.IO
Imports PocketPC.Intersoft.IO.CRs232

Namespace Intersoft.Print
    Public Class CImpresoraSerial
        Inherits CImpresoraBase
        Implements IDisposable

#Region "Variables"

        Protected m_CommPort As CRs232 = Nothing
        Protected m_objParms As CRs232Params

#End Region

#Region "Constructor"

        Public Sub New(ByVal drImpresora As Database.CFileRow, ByVal strFilePath As String, ByVal NumCopias As Integer, ByVal bBorrarAlFinalizar As Boolean, ByVal bBackgroundPrinting As Boolean)
            MyBase.New(drImpresora, strFilePath, NumCopias, bBorrarAlFinalizar, bBackgroundPrinting)
            ' Column 2 holds the port name. The first three characters become the device and only
            ' the fourth character becomes the number, so "COM1" gives "COM" and 1. A name shorter
            ' than four characters fails the number check with a configuration exception.
            Dim strPort As String = (CStr(drImpresora.Value(2))).Trim
            Dim strSpeed As String
            Dim strNumPort As Integer
            Dim strDevice As String

            Try
                Dim strNum As String = strPort.Substring(3, 1)
                strNumPort = Convert.ToInt32(strNum)
            Catch ex As Exception
                Throw New Exception("Configuracion del numero de puerto de la impresora serie incorrecto. (Puerto: " & strPort & ")")
            End Try

            Try
                strDevice = strPort.Substring(0, 3)
            Catch ex As Exception
                Throw New Exception("Configuracion del dispositivo del puerto de la impresora serie incorrecto. (Puerto: " & strPort & ")")
            End Try

            ' Column 3 is passed on as the speed text, changed only by trimming.
            strSpeed = (CStr(drImpresora.Value(3))).Trim
            m_objParms = New CRs232Params(strDevice, CStr(strNumPort), strSpeed)
        End Sub

#End Region

#Region "Interfaces"

        ''' <summary>
        ''' Ready means only that a port object is held; the line state of the port is not queried.
        ''' </summary>
        Protected Overrides Function IsDeviceReady() As Boolean
            Dim objErrDesc As New Intersoft.Errors.CErrorDesc
            Const strSubRutine As String = "CImpresoraSerial::IsDeviceReady"

            Try
                If m_CommPort Is Nothing Then
                    Return False
                End If

                Return True

            Catch ex As Exception
                objErrDesc.Publish(ex, strSubRutine)
                Return False
            End Try
        End Function

        Protected Overrides Function SendLine(ByVal strLine As String) As Intersoft.Errors.IErrorDesc
            Dim objErrDesc As New Intersoft.Errors.CErrorDesc
            Const strSubRutine As String = "CImpresoraSerial::SendLine"

            Try
                ' With no open port the text is dropped, and an empty descriptor with no error is
                ' returned.
                If m_CommPort Is Nothing Then
                    Return objErrDesc
                End If
                objErrDesc = CType(m_CommPort.Write(strLine), Intersoft.Errors.CErrorDesc)

            Catch ex As Exception
                objErrDesc.Publish(ex, strSubRutine)
            End Try
            Return objErrDesc

        End Function

        Protected Overrides Function SendLine(ByVal bytes() As Byte, ByVal iTamano As Integer) As Intersoft.Errors.IErrorDesc
            Dim objErrDesc As New Intersoft.Errors.CErrorDesc
            Const strSubRutine As String = "CImpresoraSerial::SendLine"

            Try
                If m_CommPort Is Nothing Then
                    Return objErrDesc
                End If

                ' Write is given the whole array, so a buffer longer than iTamano is first copied
                ' down. For example, 4 valid bytes in an 8-byte buffer are sent as a new 4-byte
                ' array.
                If iTamano < bytes.Length Then
                    Dim bloque(iTamano - 1) As Byte
                    Array.Copy(bytes, bloque, iTamano)
                    bytes = bloque
                End If
                objErrDesc = CType(m_CommPort.Write(bytes), Intersoft.Errors.CErrorDesc)

            Catch ex As Exception
                objErrDesc.Publish(ex, strSubRutine)
            End Try
            Return objErrDesc

        End Function

        Protected Overrides Function InicializarDispositivo() As Intersoft.Errors.IErrorDesc
            Dim objErrDesc As New Intersoft.Errors.CErrorDesc
            Const strSubRutine As String = "CImpresoraSerial::InicializarDispositivo"

            Try
                ' Opening is skipped while a port is already held, so repeated calls keep the same
                ' connection.
                If Not m_CommPort Is Nothing Then
                    Return objErrDesc
                End If

                m_CommPort = New CRs232

                ' An Open that returns without IsOpen is turned into an exception, so both failure
                ' paths clear m_CommPort and report through the descriptor.
                m_CommPort.Open(m_objParms, 512)
                If Not m_CommPort.IsOpen Then
                    m_CommPort = Nothing
                    Throw New Exception("Error al abrir el puerto de la impresora")
                End If

            Catch ex As Exception
                m_CommPort = Nothing
                objErrDesc.Publish(ex, strSubRutine)
            End Try
            Return objErrDesc

        End Function

        Protected Overrides Function FinalizarDispositivo() As Intersoft.Errors.IErrorDesc
            Dim objErrDesc As New Intersoft.Errors.CErrorDesc
            Const strSubRutine As String = "CImpresoraSerial::FinalizarDispositivo"

            Try
                If m_CommPort Is Nothing Then
                    Return objErrDesc
                End If

                ' Clearing the reference after Close lets the next InicializarDispositivo open a
                ' new port, and makes later calls such as Dispose do nothing.
                m_CommPort.Close()
                m_CommPort = Nothing
                GC.Collect()

            Catch ex As Exception
                objErrDesc.Publish(ex, strSubRutine)
            End Try
            Return objErrDesc
        End Function

#End Region

#Region "IDisposable"

        Public Sub Dispose() Implements System.IDisposable.Dispose
            FinalizarDispositivo()
        End Sub

#End Region

    End Class
End Namespace
