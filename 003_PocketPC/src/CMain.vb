Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Tablas.Configuracion

Public Class CMain
    Shared Function Main() As Integer
        Dim main2 As New frmMain
        Dim objError As New CErrorDesc
        Dim objfile As System.IO.FileInfo

        ' The application folder comes from the running assembly and is stored with a trailing
        ' backslash.
        objfile = New System.IO.FileInfo(System.Reflection.Assembly.GetExecutingAssembly.GetName.CodeBase)
        Intersoft.Preventa.Config.CConfigDir.AppPath = objfile.DirectoryName & "\"

        ' If the agent cannot be loaded, the app ends with -1 before any screen is shown.
        objError = CAgenteData.CargarAgente
        If objError.MsgBoxError Then
            Return -1
        End If

        main2.MostrarForm(Nothing)

    End Function
End Class
