' Entry point that builds a detailed settlement report from a positional argument array.
' GenerarInforme attaches a debug file listener and calls Inicializar, which sets the application
' path, loads the agent and company, and reads the licence file if present. It then picks the
' report variant from the document code and runs it. Errors travel as IErrorDesc values, and each
' step stops at the first error.
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Crypto.Licencia
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Preventa.Config

Public Class CMain
    ''' <summary>
    ''' Steps run in a fixed order and return on the first error. An exception is published into
    ''' err, which is then returned.
    ''' </summary>
    Private Shared Function Inicializar(ByVal RutaAplicacion As String, ByVal CodEmpresa As String) As IErrorDesc
        Dim err As New CErrorDesc
        Dim errTag As String = "CMain::Inicializar"
        Try
            CConfigDir.AppPath = RutaAplicacion
            err = CAgenteData.CargarAgente

            If err.IsError Then Return err

            err = CargarEmpresa(CodEmpresa)
            If err.IsError Then Return err

            ' Cargar Licencia
            If IO.File.Exists(CLicencia.LicFilePath) Then
                Dim Serie As Integer
                Dim PropSerie As String
                Dim PropEmpresa As String
                Dim FechaInstalacion As DateTime
                Dim Email As String

                err = CLicencia.CargarLicencia(CLicencia.LicFilePath, Serie, PropSerie, PropEmpresa, FechaInstalacion, Email)

                If err.IsError Then Return err
            End If
        Catch ex As Exception
            err.Publish(ex, errTag)
        End Try

        Return err
    End Function

    ''' <summary>
    ''' On success, the found row is stored in the shared CEmpresaData.Empresa for later code.
    ''' </summary>
    Private Shared Function CargarEmpresa(ByVal CodEmpresa As String) As IErrorDesc
        Dim err As New CErrorDesc
        Dim errTag As String = "CMain::CargarEmpresa"
        Dim EmpresaTable As CEmpresaData = Nothing

        Try
            EmpresaTable = New CEmpresaData
            Dim Empresa As CFileRow = Nothing
            err = EmpresaTable.BuscarPorCodigo(CodEmpresa, Empresa, True)
            If err.IsError Then Return err

            ' A lookup that succeeds but finds no row becomes an exception, so it is published the
            ' same way as other failures.
            If Empresa Is Nothing Then
                Throw New System.Exception("Empresa con codigo: '" & CodEmpresa & "' no encontrada")
            End If

            CEmpresaData.Empresa = Empresa
        Catch ex As Exception
            err.Publish(ex, errTag)
        Finally
            ' Runs on every path, including the early return after a lookup error.
            If EmpresaTable IsNot Nothing Then EmpresaTable.Dispose() : EmpresaTable = Nothing
        End Try

        Return err
    End Function

    ''' <summary>
    ''' Returns fixed text by index: 0 is the title, 1 describes the argument layout, and 2 lists
    ''' the document codes that GenerarInforme handles. Any index outside 0 to 4 returns Nothing,
    ''' the default for a String function.
    ''' </summary>
    Public Shared Function Descripcion(ByVal i As Integer) As String
        Select Case i
            Case 0
                Descripcion = ""
                Descripcion &= "Liquidacion"
            Case 1
                Descripcion = "0 - Ruta del ejecutable" & vbCrLf
                Descripcion &= "1 - Fichero de salida" & vbCrLf
                Descripcion &= "2 - Codigo de la empresa" & vbCrLf
                Descripcion &= "3 - Codigo del documento" & vbCrLf
                Descripcion &= "4 - Fecha Inicial de la liquidacion" & vbCrLf
                Descripcion &= "5 - Fecha Final de la liquidacion" & vbCrLf
            Case 2
                Descripcion = "10,11"
                Exit Function
            Case 3
                Descripcion = "Star"
                Exit Function
            Case 4
                Descripcion = "42"
                Exit Function
        End Select
    End Function

    ''' <summary>
    ''' Returns 0 on success and -1 on any reported error or exception.
    ''' </summary>
    Public Shared Function GenerarInforme(ByVal objCol() As Object) As Integer
        Dim Err As New CErrorDesc
        Dim Listener As PocketPC.Intersoft.Errors.FileListener = Nothing

        Try
            Listener = New PocketPC.Intersoft.Errors.FileListener("\My Documents\dbg_inf.txt")
            ' The listener stays registered only for this call. The Finally block removes and
            ' closes it, so repeated calls do not stack listeners.
            System.Diagnostics.Debug.Listeners.Add(Listener)

            Dim NombreEmpresa As String = CType(objCol(1), String)
            Dim CodEmpresa As String = CType(objCol(2), String)
            Dim CodDocumento As String = CType(objCol(3), String)

            ' inicializar variables
            Err = Inicializar(CType(objCol(0), String), CType(objCol(2), String))
            If Err.MsgBoxError Then Return -1

            Dim fechaIni As DateTime = CDate(objCol(4))
            Dim fechaFin As DateTime = CDate(objCol(5))

            Dim generadorInf As CInformeLiquidaciondetallada

            ' Codes "10" and "11" build the same report type, differing only in the final Boolean
            ' argument (False for 10, True for 11).
            Select Case CodDocumento
                Case "10"
                    generadorInf = New CInformeLiquidaciondetallada(NombreEmpresa, CodEmpresa, fechaIni, fechaFin, False)
                Case "11"
                    generadorInf = New CInformeLiquidaciondetallada(NombreEmpresa, CodEmpresa, fechaIni, fechaFin, True)
            End Select

            Err = generadorInf.Generar()
            If Err.MsgBoxError Then Return -1


            Return 0
        Catch ex As Exception
            ' Any exception, including a failed date conversion, is published here before the
            ' method returns -1.
            Err.Publish(ex, CType(Nothing, System.Collections.Specialized.NameValueCollection))
            Return -1
        Finally
            If Listener IsNot Nothing Then
                System.Diagnostics.Debug.Listeners.Remove(Listener)
                Listener.Close()
            End If
        End Try
    End Function
End Class
