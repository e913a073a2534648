Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Importacion

''' <summary>
''' Consumption groups, GRP&lt;emp&gt;.DAT sent by the office: a group code and its name.
''' frmConsumo reads every record into its group combo (showing Grupo) and filters the client's
''' consumption rows on CodGrupo, comparing it untrimmed with CConsumoData's Grupo column, so both
''' columns have the same width and alignment.
''' </summary>
Public Class CGrupoConsumoData
    Inherits CFileTable

    Public Enum CampoIndex
        c_COD_GRUPO = 0
        c_GRUPO = 1
    End Enum

    ''' <summary>Column numbers under the names frmConsumo reads them by.</summary>
    Public Enum e_Campos
        CodGrupo = CampoIndex.c_COD_GRUPO
        Grupo = CampoIndex.c_GRUPO
    End Enum

    Protected Shared m_ExtensionFichero As String = "DAT"
    Protected Shared m_NombreFichero As String = "GRP"

    Public Shared ReadOnly Property Directorio() As String
        Get
            Return CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_DATOS)
        End Get
    End Property

    Public Shared ReadOnly Property NombreFichero() As String
        Get
            Return CConfigDir.NombreFichero(m_NombreFichero, False)
        End Get
    End Property

    Public Sub New()
        MyBase.New(Directorio, NombreFichero, m_ExtensionFichero, False)

        ReDim m_Columnas(2)
        m_Columnas(CampoIndex.c_COD_GRUPO) = New CFileColumn(CampoIndex.c_COD_GRUPO, 0, 5, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_GRUPO) = New CFileColumn(CampoIndex.c_GRUPO, 5, 30, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        TamanoRegistro(m_TamanoReg)

        ReDim m_DBIndex(1)
        m_DBIndex(0) = New CClusteredIndex(Me)
    End Sub
End Class

End Namespace
