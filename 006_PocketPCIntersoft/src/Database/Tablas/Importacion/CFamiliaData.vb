Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Importacion

''' <summary>
''' Article families, FAM&lt;emp&gt;.DAT sent by the office, kept in code order: a code as wide
''' as the article's c_FAMILIA (7 characters, right-aligned) and a description. Only the family
''' list of plug-in 002 reads it, record by record (code 0, description 1).
''' </summary>
Public Class CFamiliaData
    Inherits CFileTable

    Public Enum CampoIndex
        c_CODIGO = 0                'Codigo de la familia
        c_DESCRIPCION = 1           'Descripcion
    End Enum

    Protected Shared m_ExtensionFichero As String = "DAT"
    Protected Shared m_NombreFichero As String = "FAM"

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
        m_Columnas(CampoIndex.c_CODIGO) = New CFileColumn(CampoIndex.c_CODIGO, 0, 7, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_DESCRIPCION) = New CFileColumn(CampoIndex.c_DESCRIPCION, 7, 30, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        TamanoRegistro(m_TamanoReg)

        ReDim m_DBIndex(1)
        m_DBIndex(0) = New CClusteredIndex(Me)
    End Sub
End Class

End Namespace
