' Exposes the temporary-tables directory, read from CConfigDir's c_DIR_TEMP entry on each access,
' and an Inicializar that returns a new CErrorDesc.
Namespace Intersoft.Database.Tablas.Temporales

Public Class CTablasTemporales

    Public Shared ReadOnly Property Dir() As String
        Get
            Return Preventa.Config.CConfigDir.GetDirectorio(Preventa.Config.CConfigDir.eCodDir.c_DIR_TEMP)
        End Get
    End Property

    Public Shared Function Inicializar() As Errors.IErrorDesc

        Dim objError As New Errors.CErrorDesc

        Try

        Catch ex As Exception
            objError.Publish(ex, Nothing)
        End Try

        Inicializar = objError

    End Function

End Class

End Namespace
