' Runs as an entry point that builds a notes report from an argument array supplied by its caller,
' returning 0 on success and -1 on failure. GenerarInforme reads the arguments, calls Inicializar
' to set the application path, load the agent, load the company into the shared
' CEmpresaData.Empresa and check the licence if its file exists, then attaches a debug file
' listener and runs CInformeNotas for codes 12 to 20. Descripcion returns fixed text about the
' entry point, selected by index.
Imports PocketPC.Intersoft
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Preventa.Config
Imports PocketPC.Intersoft.Crypto.Licencia
Imports PocketPC.Intersoft.Database

Namespace Global.PocketPC
Public Class CMain

    ''' <summary>
    ''' Order matters: AppPath is set before any data is loaded, and the first failing step returns
    ''' its error at once so later steps are skipped.
    ''' </summary>
    Private Shared Function Inicializar(ByVal RutaAplicacion As String, ByVal CodEmpresa As String) As IErrorDesc
        Dim err As New CErrorDesc
        Const ProcName As String = "CMain::Inicializar"

        Try

            CConfigDir.AppPath = RutaAplicacion

            err = CAgenteData.CargarAgente()
            If err.IsError Then Return err

            err = CargarEmpresa(CodEmpresa)
            If err.IsError Then Return err

            ' The licence is only checked when its file exists. The values read into these locals
            ' are discarded, so only the error result of CargarLicencia affects the outcome.
            If System.IO.File.Exists(CLicencia.LicFilePath) Then

                Dim NumMesasTel As Integer
                Dim Cadena, DB, Password As String
                Dim FechaCaducidad As Date

                err = CLicencia.CargarLicencia(CLicencia.LicFilePath, NumMesasTel, Cadena, DB, FechaCaducidad, Password)
                If err.IsError Then Return err
            End If

        Catch ex As Exception
            ' Any exception is published into err and returned, so callers see it through IsError
            ' rather than as a thrown exception.
            err.Publish(ex, ProcName)
        End Try

        Return err
    End Function

    Private Shared Function CargarEmpresa(ByVal CodEmpresa As String) As IErrorDesc
        Dim err As New CErrorDesc
        Const ProcName As String = "CMain::CargarEmpresa"
        Dim EmpresaTable As CEmpresaData
        Dim Empresa As CFileRow

        Try
            EmpresaTable = New CEmpresaData

            err = EmpresaTable.BuscarPorCodigo(CodEmpresa, Empresa, True)
            If err.IsError Then Return err

            ' A lookup that succeeds but finds no row becomes an exception here, which the Catch
            ' below publishes as an error.
            If Empresa Is Nothing Then Throw New Exception("Empresa con codigo: '" & CodEmpresa & "' no encontrada")

            CEmpresaData.Empresa = Empresa

        Catch ex As Exception
            err.Publish(ex, ProcName)
        Finally
            ' Runs on every path, including the early Return after a failed lookup, so the table
            ' is always disposed.
            If Not EmpresaTable Is Nothing Then
                EmpresaTable.Dispose()
                EmpresaTable = Nothing
            End If
        End Try

        Return err
    End Function

    ''' <summary>
    ''' An index outside 0 to 4 matches no Case and returns Nothing. Index 2 lists the same document
    ''' codes that GenerarInforme handles.
    ''' </summary>
    Public Shared Function Descripcion(ByVal i As Integer) As String
        Select Case i
            Case 0
                Descripcion = "Configurable"
            Case 1
                '------------------------------------------------------------------------------------------
                Descripcion = "0 - Ruta del ejecutable" & vbNewLine
                Descripcion = Descripcion & "1 - Fichero de salida" & vbNewLine
                Descripcion = Descripcion & "3 - Codigo de la empresa" & vbNewLine
                Descripcion = Descripcion & "4 - Codigo del documento" & vbNewLine
                '------------------------------------------------------------------------------------------
            Case 2
                Descripcion = "12,13,14,15,16,17,18,19,20"
            Case 3
                Descripcion = "Star-Extech"
            Case 4
                Descripcion = "60"
        End Select
    End Function

    ''' <summary>
    ''' objCol is what the host sends (frmVerNotas.ImprimirNota): 0 program path, 1 output file,
    ''' 2 company code, 3 document code, and for codes 12 to 20 the note ID at 4, the note type at 5
    ''' and the closed flag (S/N) at 6.
    ''' </summary>
    Public Shared Function GenerarInforme(ByVal objCol() As Object) As Integer
        Dim err As New CErrorDesc
        Dim CodEmpresa, NF, codigo As String
        Dim informe As CInformeNotas
        Dim DebugTraceListener As PocketPC.Intersoft.Errors.FileListener

        Try

            '--------------------------------------------------------------
            NF = CType(objCol(1), String)
            CodEmpresa = CType(objCol(2), String)
            codigo = CType(objCol(3), String)
            '--------------------------------------------------------------

            err = Inicializar(CType(objCol(0), String), CType(objCol(2), String))
            ' The debug listener is added only after initialisation, so failures here happen
            ' before the file trace is attached.
            If err.MsgBoxError Then Return -1

            'Para el fichero de errores
            DebugTraceListener = New PocketPC.Intersoft.Errors.FileListener("\My Documents\debug_dll.txt")
            Debug.Listeners.Add(DebugTraceListener)
            '-----------------------------------------------------------------------

            Select Case codigo
                ' The Case list is the full set of handled codes. Any other code skips report
                ' generation, leaves err as returned by Inicializar and yields 0.
                Case "12", "13", "14", "15", "16", "17", "18", "19", "20"

                    Dim IdNota As String = CType(objCol(4), String)
                    Dim TipoNota As String = CType(objCol(5), String)
                    Dim Cerrada As String = CType(objCol(6), String)

                    ' The same note ID is passed for both of two parameters.
                    informe = New CInformeNotas(NF, CodEmpresa, IdNota, IdNota, TipoNota, Cerrada)

                    err = informe.Generar()

            End Select

            If err.MsgBoxError Then Return -1

            Return 0
        Catch ex As Exception
            ' The exception is not published, so the caller receives only -1.
            Return -1
        Finally
            If Not informe Is Nothing Then
                informe.Dispose()
                informe = Nothing
            End If
            ' The listener is removed and closed even after an exception, so repeated calls do not
            ' pile up listeners on the shared Debug.Listeners collection.
            If Not DebugTraceListener Is Nothing Then
                Debug.Listeners.Remove(DebugTraceListener)
                DebugTraceListener.Close()
                DebugTraceListener = Nothing
            End If
        End Try
    End Function

End Class
End Namespace
