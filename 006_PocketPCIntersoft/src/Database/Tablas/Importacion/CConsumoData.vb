Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Importacion

''' <summary>
''' What each client has bought, CON&lt;emp&gt;.DAT sent by the office, sorted on the client code:
''' the consumption group (a CGrupoConsumoData code), the brochure code, the article, price, units,
''' date and invoice. frmConsumo lists the rows of one client, filtered on Grupo, and hands the
''' chosen row back as its Articulo.
''' </summary>
Public Class CConsumoData
    Inherits CFileTable

    Public Enum CampoIndex
        c_COD_CLIENTE = 0
        c_GRUPO = 1
        c_FOLLETO = 2
        c_COD_ARTICULO = 3
        c_DESC_ARTICULO = 4
        c_PRECIO = 5
        c_UNIDADES = 6
        c_FECHA = 7
        c_FACTURA = 8
    End Enum

    ''' <summary>Column numbers under the names frmConsumo reads them by.</summary>
    Public Enum e_Campos
        CodCliente = CampoIndex.c_COD_CLIENTE
        Grupo = CampoIndex.c_GRUPO
        Folleto = CampoIndex.c_FOLLETO
        CodArticulo = CampoIndex.c_COD_ARTICULO
        DescArticulo = CampoIndex.c_DESC_ARTICULO
        Precio = CampoIndex.c_PRECIO
        Unidades = CampoIndex.c_UNIDADES
        Fecha = CampoIndex.c_FECHA
        Factura = CampoIndex.c_FACTURA
    End Enum

    Protected Shared m_ExtensionFichero As String = "DAT"
    Protected Shared m_NombreFichero As String = "CON"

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

        ReDim m_Columnas(9)
        m_Columnas(CampoIndex.c_COD_CLIENTE) = New CFileColumn(CampoIndex.c_COD_CLIENTE, 0, 10, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        ' Same width and alignment as CGrupoConsumoData.c_COD_GRUPO: frmConsumo compares them untrimmed.
        m_Columnas(CampoIndex.c_GRUPO) = New CFileColumn(CampoIndex.c_GRUPO, 10, 5, DbType.String, False, "", CFileColumn.eAlineacion.Derecha)
        ' Shown under "Cod" in frmConsumo.
        m_Columnas(CampoIndex.c_FOLLETO) = New CFileColumn(CampoIndex.c_FOLLETO, 15, 10, DbType.String, False, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_COD_ARTICULO) = New CFileColumn(CampoIndex.c_COD_ARTICULO, 25, 18, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_DESC_ARTICULO) = New CFileColumn(CampoIndex.c_DESC_ARTICULO, 43, 30, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_PRECIO) = New CFileColumn(CampoIndex.c_PRECIO, 73, 10, DbType.Double, True, "0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_UNIDADES) = New CFileColumn(CampoIndex.c_UNIDADES, 83, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_FECHA) = New CFileColumn(CampoIndex.c_FECHA, 91, 10, DbType.Date, True, CFileColumn.FechaToString(Nothing, 10), CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_FACTURA) = New CFileColumn(CampoIndex.c_FACTURA, 101, 10, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        TamanoRegistro(m_TamanoReg)

        ReDim m_DBIndex(1)
        m_DBIndex(0) = New CClusteredIndex(Me)
    End Sub
End Class

End Namespace
