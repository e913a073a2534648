Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Preventa.Config
Imports PocketPC.Intersoft.Database.Tablas.Configuracion

''' <summary>
''' A fresh program folder in the temporary folder for each test, set as the program's AppPath,
''' with the report plug-ins in its informe folder; no company is selected.
''' </summary>
Public MustInherit Class CarpetaPrograma
    Implements IDisposable

    ''' <summary>The test output folder, where the build puts PocketPC.exe and the plug-ins' informe folder.</summary>
    Public Shared ReadOnly Salida As String = AppDomain.CurrentDomain.BaseDirectory

    Protected ReadOnly Carpeta As String

    ''' <summary>
    ''' Mono hands back the first-loaded copy of a plug-in for any path, and each plug-in reads its
    ''' template beside that copy: load them once from the output folder.
    ''' </summary>
    Shared Sub New()
        For Each Informe As String In System.IO.Directory.GetFiles(System.IO.Path.Combine(Salida, "informe"), "*.INF")
            Reflection.Assembly.LoadFrom(Informe)
        Next
    End Sub

    Protected Sub New()
        Carpeta = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "ppc" & Guid.NewGuid.ToString("N")) & "/"
        ' Company 01's root too: the program waits 3.5 s for a company folder that is not there yet.
        System.IO.Directory.CreateDirectory(Carpeta & "01")
        CConfigDir.AppPath = Carpeta
        CEmpresaData.Empresa = Nothing
        ' The language table is kept open in a Shared field: start it again in this folder.
        GetType(CIdiomaData).GetField("g_objIdioma", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
        For Each Informe As String In System.IO.Directory.GetFiles(System.IO.Path.Combine(Salida, "informe"))
            System.IO.File.Copy(Informe, CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_INFORME) & System.IO.Path.GetFileName(Informe))
        Next
    End Sub

    ''' <summary>Selects the seeded company 01 and loads the agent, as the commands do first.</summary>
    Protected Sub Empresa01()
        Dim Empresa As CFileRow = Nothing
        Using Tabla As New CEmpresaData
            Tabla.BuscarPorCodigo("01", Empresa, True)
        End Using
        CEmpresaData.Empresa = Empresa
        CAgenteData.CargarAgente()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CEmpresaData.Empresa = Nothing
        Try
            System.IO.Directory.Delete(Carpeta, True)
        Catch
        End Try
    End Sub
End Class
