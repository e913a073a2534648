' Sends print data over a raw TCP connection to a printer addressed by an IPv4 address and a port.
' The constructor parses and checks the address from the printer row. InicializarDispositivo opens
' a new TcpClient and takes its stream, both SendLine overloads write to that stream, and
' FinalizarDispositivo closes the stream and the client. Hook failures come back in a CErrorDesc
' rather than as exceptions.
Imports System.Net.Sockets
Imports System.Net
Imports System.Text

Namespace Intersoft.Print
    Public Class CImpresoraRawTCP
        Inherits CImpresoraBase
        Implements IDisposable

#Region "Variables"

        ''' <summary>
        ''' Both the client and the stream stay Nothing until InicializarDispositivo succeeds, and
        ''' are set back to Nothing by FinalizarDispositivo.
        ''' </summary>
        Protected m_clientSocket As TcpClient = Nothing
        Protected m_stream As NetworkStream = Nothing
        Protected m_strHost As String
        Protected m_iPort As Integer

#End Region

#Region "Constructor"

        'El formato de la dirección host debe ser del fomrato: 
        '"127.0.0.1:91"
        Public Sub New(ByVal drImpresora As Database.CFileRow, ByVal strFilePath As String, ByVal NumCopias As Integer, ByVal bBorrarAlFinalizar As Boolean, ByVal bBackgroundPrinting As Boolean)
            MyBase.New(drImpresora, strFilePath, NumCopias, bBorrarAlFinalizar, bBackgroundPrinting)
            Dim strInf() As String
            Dim strHost As String = CStr(drImpresora.Value(3)).Trim

            strInf = strHost.Split(":"c)

            If Not EsIPEnFormatoCorrecto(strInf(0)) Then
                Throw New Exception("La IP de la impresora debe tener el formato: (xxx.xxx.xxx.xxx)")
            End If

            m_strHost = strInf(0) 'Nombre o IP del host al que nos vamos a conectar.                

            Try
                ' With no colon, strInf has one element, so this index throws and the message
                ' shows an empty port. A non-numeric port fails the same way.
                m_iPort = Convert.ToInt32(strInf(1)) 'Puesto de la impresora
            Catch ex As Exception
                Throw New Exception(String.Format("Configuracion del numero de puerto de la impresora incorrecto. (Puerto: '{0}')", String.Join(":", strInf, 1, strInf.Length - 1)))
            End Try

        End Sub

#End Region

#Region "Métodos privados"

        ''' <summary>
        ''' Accepts any string whose first four dot-separated parts convert to integers. Fewer parts
        ''' throw and return False, extra parts are ignored, and values are not range-checked, so an
        ''' address that IPAddress.Parse rejects is reported only when InicializarDispositivo runs.
        ''' </summary>
        Private Function EsIPEnFormatoCorrecto(ByVal strIP As String) As Boolean
            Try
                Dim iNum As Integer
                Dim strIPs() As String = strIP.Split("."c)

                For x As Integer = 0 To 3
                    iNum = Convert.ToInt32(strIPs(x))
                Next

                Return True
            Catch
                Return False
            End Try
        End Function

#End Region

#Region "Interfaces"

        Protected Overrides Function SendLine(ByVal strLine As String) As PocketPC.Intersoft.Errors.IErrorDesc
            Dim objErrDesc As New Intersoft.Errors.CErrorDesc
            Const strSubRutine As String = "CImpresoraIrDA::SendLine"

            Try
                Dim Bytes() As Byte = System.Text.Encoding.ASCII.GetBytes(strLine)
                m_stream.Write(Bytes, 0, Bytes.Length)

            Catch ex As Exception
                objErrDesc.Publish(ex, strSubRutine)
            End Try
            Return objErrDesc
        End Function

        ''' <summary>
        ''' Writes exactly iTamano bytes from offset 0, so a buffer longer than the data can be
        ''' passed without trimming.
        ''' </summary>
        Protected Overrides Function SendLine(ByVal bytes() As Byte, ByVal iTamano As Integer) As PocketPC.Intersoft.Errors.IErrorDesc
            Dim objErrDesc As New Intersoft.Errors.CErrorDesc
            Const strSubRutine As String = "CImpresoraIrDA::SendLine"

            Try
                m_stream.Write(bytes, 0, iTamano)

            Catch ex As Exception
                objErrDesc.Publish(ex, strSubRutine)
            End Try
            Return objErrDesc
        End Function

        ''' <summary>
        ''' Always ready, so byte-by-byte printing never waits on this transport.
        ''' </summary>
        Protected Overrides Function IsDeviceReady() As Boolean
            Dim objErrDesc As New Intersoft.Errors.CErrorDesc
            Const strSubRutine As String = "CImpresoraIrDA::IsDeviceReady"

            Dim bReturn As Boolean = True
            Return bReturn
        End Function

        Protected Overrides Function InicializarDispositivo() As PocketPC.Intersoft.Errors.IErrorDesc
            Dim objErrDesc As New Intersoft.Errors.CErrorDesc
            Const strSubRutine As String = "CImpresoraIrDA::InicializarDispositivo"

            Try
                ' Each initialization replaces any earlier client with a new connection, so every
                ' print job connects afresh.
                If m_clientSocket IsNot Nothing Then
                    m_clientSocket = Nothing
                End If

                Dim objIPAddress As IPAddress = IPAddress.Parse(m_strHost)
                m_clientSocket = New TcpClient
                ' NoDelay turns off Nagle batching, so single bytes and small blocks are sent at
                ' once instead of being held back.
                m_clientSocket.NoDelay = True
                m_clientSocket.Connect(objIPAddress, m_iPort)
                m_stream = m_clientSocket.GetStream

            Catch ex As Exception
                objErrDesc.Publish(ex, strSubRutine)
            End Try
            Return objErrDesc
        End Function

        Protected Overrides Function FinalizarDispositivo() As PocketPC.Intersoft.Errors.IErrorDesc
            Dim objErrDesc As New Intersoft.Errors.CErrorDesc
            Const strSubRutine As String = "CImpresoraIrDA::FinalizarDispositivo"

            Try
                ' The stream is closed before its client, and each is cleared, so a later call
                ' such as Dispose finds nothing left to close.
                If m_stream IsNot Nothing Then
                    m_stream.Close()
                    m_stream = Nothing
                End If
                If m_clientSocket IsNot Nothing Then
                    m_clientSocket.Close()
                    m_clientSocket = Nothing
                End If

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
