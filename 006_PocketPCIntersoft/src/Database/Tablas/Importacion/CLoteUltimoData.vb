Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Importacion

''' <summary>
''' Last lot of each article, LOT&lt;emp&gt;.DAT in the data folder: the article code and the lot.
''' Its only caller, frmCierre.CopiarVentas, deletes the file when the sales are cleared; nothing
''' in this tree reads or writes its records.
''' </summary>
Public Class CLoteUltimoData
    Inherits CFileTable

    Public Enum CampoIndex
        c_COD_ARTICULO = 0          'Codigo del articulo
        c_LOTE = 1                  'Ultimo lote
    End Enum

    Protected Shared m_ExtensionFichero As String = "DAT"
    Protected Shared m_NombreFichero As String = "LOT"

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
        m_Columnas(CampoIndex.c_COD_ARTICULO) = New CFileColumn(CampoIndex.c_COD_ARTICULO, 0, 18, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_LOTE) = New CFileColumn(CampoIndex.c_LOTE, 18, 20, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        TamanoRegistro(m_TamanoReg)

        ReDim m_DBIndex(1)
        m_DBIndex(0) = New CClusteredIndex(Me)
    End Sub
End Class

End Namespace
