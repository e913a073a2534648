Imports PocketPC.Intersoft.Preventa.Config
Imports PocketPC.Intersoft.Database.Tablas.Configuracion

''' <summary>
''' A fresh program folder in the temporary folder for each test, set as the program's AppPath;
''' no company is selected.
''' </summary>
Public MustInherit Class CarpetaPrograma
    Implements IDisposable

    Protected ReadOnly Carpeta As String

    Protected Sub New()
        Carpeta = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "ppc" & Guid.NewGuid.ToString("N")) & "/"
        System.IO.Directory.CreateDirectory(Carpeta)
        CConfigDir.AppPath = Carpeta
        CEmpresaData.Empresa = Nothing
        ' The language table is kept open in a Shared field: start it again in this folder.
        GetType(CIdiomaData).GetField("g_objIdioma", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CEmpresaData.Empresa = Nothing
        Try
            System.IO.Directory.Delete(Carpeta, True)
        Catch
        End Try
    End Sub
End Class
