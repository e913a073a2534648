Option Strict Off
Option Explicit On

'*** CTablasImportacion
'*******************************************************************************************
'   Clase estatica que implementa metodos relacionados con el directorio
'   donde se encuentran los ficheros de Importacion del Sistema.
'-------------------------------------------------------------------------------------------
Namespace Intersoft.Database.Tablas.Importacion
    Public Class CTablasImportacion

        ''' <summary>
        ''' The import tables live in the configured data directory, which is separate from the
        ''' temporary directory.
        ''' </summary>
        Public Shared ReadOnly Property Dir() As String
            Get
                Return Preventa.Config.CConfigDir.GetDirectorio(Preventa.Config.CConfigDir.eCodDir.c_DIR_DATOS)
            End Get
        End Property

        ''' <summary>
        ''' Nothing in the Try can throw, so the returned CErrorDesc is the one created just above,
        ''' with nothing published.
        ''' </summary>
        Public Shared Function Inicializar() As Errors.IErrorDesc
            Dim Err As New Errors.CErrorDesc

            Try

            Catch ex As Exception
                Err.Publish(ex, Nothing)
            End Try

            Return Err
        End Function

        '-------------------------------------------------
    End Class
End Namespace
