Option Explicit On

Imports System

Imports PocketPC.Intersoft.Errors

Namespace Crypto.Licencia
''' -----------------------------------------------------------------------------
''' <summary>
''' Funciones de ayuda para el manejo de licencias
''' </summary>
''' -----------------------------------------------------------------------------
Public Class CLicencia

#Region " Variables propias "
    ''' <summary>
    ''' Licence file location, built once from the application directory when the class is first
    ''' used and exposed read-only through LicFilePath.
    ''' </summary>
    Private Shared m_LicFilePath As String = PocketPC.Intersoft.Preventa.Config.CConfigDir.AppPath + "\YKE"
#End Region

#Region " Funciones estaticas "

    ''' <summary>
    ''' Builds the licence string through CLicenciaEngine from the given fields and replaces any
    ''' file at strFilePath with it. Exceptions are not rethrown but published into the returned
    ''' error object, so callers must inspect that object to know whether the file was written.
    ''' </summary>
    Public Shared Function GenerarLicencia(ByRef strFilePath As String, _
                                           ByVal NumVol As Integer, _
                                           ByVal codLic As String, _
                                           ByVal codEquipo As String, _
                                           ByVal FechaLimite As Date, _
                                           ByVal strSerie As String) As IErrorDesc

        Dim objErr As New CErrorDesc
        Dim objEngine As CLicenciaEngine

        Dim objFile As System.IO.FileStream
        Try
            Dim strLic As String


            objEngine = New CLicenciaEngine
            objEngine.NumVolumen = NumVol
            objEngine.CodLicencia = codLic
            objEngine.CodMaquina = codEquipo
            objEngine.FechaLimite = FechaLimite
            objEngine.NumSerie = strSerie

            strLic = objEngine.GenerarLicencia

            ' Deleting first and then opening with FileMode.Create leaves only the new licence in
            ' the file; FileShare.None keeps other handles out while it is written.
            If System.IO.File.Exists(strFilePath) Then
                System.IO.File.Delete(strFilePath)
            End If

            Dim bLic() As Byte
            bLic = System.Text.Encoding.ASCII.GetBytes(strLic)

            objFile = New System.IO.FileStream(strFilePath, System.IO.FileMode.Create, System.IO.FileAccess.Write, System.IO.FileShare.None)
            ' ASCII gives one byte per licence character, so the byte count equals strLic.Length.
            objFile.Write(bLic, 0, strLic.Length)
            objFile.Close()
        Catch ex As Exception
            objErr.Publish(ex, Nothing)
        Finally
            If Not objFile Is Nothing Then
                objFile.Close()
                objFile = Nothing
            End If
        End Try

        Return objErr
    End Function

    ''' <summary>
    ''' Reverse of GenerarLicencia: reads the whole file, decodes it as ASCII and lets the
    ''' CLicenciaEngine constructor decrypt and parse it into the ByRef outputs. Failures end up in
    ''' the returned error object, and if reading or parsing throws, the ByRef arguments keep their
    ''' incoming values.
    ''' </summary>
    Public Shared Function CargarLicencia(ByVal strFilePath As String, _
                                          ByRef NumVol As Integer, _
                                          ByRef codLic As String, _
                                          ByRef codEquipo As String, _
                                          ByRef FechaLimite As Date, _
                                          ByRef strSerie As String) As IErrorDesc

        Dim objErr As New CErrorDesc
        Dim objEngine As CLicenciaEngine
        Try
            Dim objFile As System.IO.FileStream
            objFile = New System.IO.FileStream(strFilePath, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.None)
            ' VB array bounds are inclusive, so the buffer is one byte longer than the file; that
            ' extra zero byte becomes a null char and is removed by the Trim below.
            Dim bLic(objFile.Length) As Byte
            objFile.Read(bLic, 0, objFile.Length)
            objFile.Close()

            Dim strLic As String = System.Text.Encoding.ASCII.GetString(bLic, 0, bLic.GetLength(0))
            strLic = strLic.Trim(ControlChars.NullChar)

            objEngine = New CLicenciaEngine(strLic)

            NumVol = objEngine.NumVolumen
            codLic = objEngine.CodLicencia
            codEquipo = objEngine.CodMaquina
            FechaLimite = objEngine.FechaLimite
            strSerie = objEngine.NumSerie

            ' Also writes the serial number and the file-encryption flag into CGlobalData, so
            ' loading a licence changes shared state seen by the rest of the program.
            Crypto.Licencia.CGlobalData.NumeroSerie = strSerie
            Crypto.Licencia.CGlobalData.EncriptarExportacion = objEngine.EncriptarFicheros
        Catch ex As Exception
            objErr.Publish(ex, Nothing)
        End Try

        Return objErr
    End Function
#End Region

#Region " Propiedades "
    Public Shared ReadOnly Property LicFilePath() As String
        Get
            Return m_LicFilePath
        End Get
    End Property
#End Region

End Class
End Namespace
