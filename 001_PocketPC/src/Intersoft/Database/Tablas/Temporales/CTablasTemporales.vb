' Shared helpers for temporary tables: Dir resolves the temporary directory through CConfigDir,
' and Inicializar returns an error descriptor that records any exception it publishes instead of
' throwing it.
Imports PocketPC.Intersoft.Database.Sql
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas
Imports PocketPC.Intersoft.Preventa.Config
Namespace Intersoft.Database.Tablas.Temporales

Public Class CTablasTemporales
    
    ''' <summary>
    ''' Directorio temporal
    ''' </summary>
    Public Shared ReadOnly Property Dir() As String
        Get
            Return CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_TEMP)
        End Get
    End Property

    ''' <summary>
    ''' Inicializamos la tabla temporal
    ''' </summary>
    Public Shared Function Inicializar() As IErrorDesc
        Dim Err As CErrorDesc = New CErrorDesc

        Try

        Catch e As Exception
            Err.Publish(e, Nothing)
        End Try

        ' Callers learn of a failure by checking this descriptor, not by catching.
        Return Err

    End Function
End Class


End Namespace
