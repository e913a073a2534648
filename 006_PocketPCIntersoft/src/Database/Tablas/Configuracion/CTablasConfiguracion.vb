Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Configuracion

''' <summary>
''' Shared location of the company configuration tables.
''' </summary>
Public Class CTablasConfiguracion
    Public Shared ReadOnly Property Dir() As String
        Get
            Return CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_CONFIG)
        End Get
    End Property
End Class

End Namespace
