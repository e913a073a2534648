Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Importacion

''' <summary>
''' Routes, RUT&lt;emp&gt;.DAT sent by the office: one record per client visit, a route code, the
''' weekday and the client code, kept in route and day order with the clients in visiting order.
''' The records of a route run from the first to the last position that CRutaTempData keeps.
''' </summary>
Public Class CRutaData
    Inherits CFileTable

    Public Enum CampoIndex
        c_CODIGO = 0
        c_DIA = 1
        c_CLIENTE = 2
    End Enum

    Protected Shared m_ExtensionFichero As String = "DAT"
    Protected Shared m_NombreFichero As String = "RUT"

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

        ReDim m_Columnas(3)
        m_Columnas(CampoIndex.c_CODIGO) = New CFileColumn(CampoIndex.c_CODIGO, 0, 3, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_DIA) = New CFileColumn(CampoIndex.c_DIA, 3, 1, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_CLIENTE) = New CFileColumn(CampoIndex.c_CLIENTE, 4, 10, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        TamanoRegistro(m_TamanoReg)

        ReDim m_DBIndex(1)
        m_DBIndex(0) = New CClusteredIndex(Me)
    End Sub
End Class

End Namespace
