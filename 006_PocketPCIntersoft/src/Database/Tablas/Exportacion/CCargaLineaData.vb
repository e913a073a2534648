Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Exportacion

''' <summary>
''' Lines of the truck load notes, CAL&lt;emp&gt;.DES in the sales folder, sent to the office
''' ("Linea Carga"). One file for all notes, unlike Temporales.CCargaLineaData (the working load,
''' one CAR file per load type, header fields repeated on every line). Each line starts with the
''' note's c_NUM_CARGA and c_COD_TIPO_CARGA, exactly as in Exportacion.CCargaCabeceraData, and
''' the lines of a note are stored next to each other: frmVerNotasCarga finds the first one with
''' New CBusquedaTexto(eKey.Unica, eKeyPos.TipoCarga_CodRepGas_NumNota) and reads on until those
''' two fields change.
''' </summary>
Public Class CCargaLineaData
    Inherits CFileTable

    Public Enum CampoIndex
        c_NUM_CARGA = 0             'Numero de la nota de carga (como en la cabecera)
        c_COD_TIPO_CARGA = 1        'Tipo de carga (como en la cabecera)
        c_COD_ARTICULO = 2          'Codigo del articulo
        c_UNIDADES_1 = 3            'Unidades formato 1, 2 y 3
        c_UNIDADES_2 = 4
        c_UNIDADES_3 = 5
    End Enum

    ''' <summary>
    ''' Start of the key of a note in the record (first argument of CBusquedaTexto).
    ''' </summary>
    Public Enum eKey
        Unica = 0
    End Enum

    ''' <summary>
    ''' Width of that key (second argument of CBusquedaTexto): c_NUM_CARGA (10) and
    ''' c_COD_TIPO_CARGA (1).
    ''' </summary>
    Public Enum eKeyPos
        TipoCarga_CodRepGas_NumNota = 11
    End Enum

    Protected Shared m_ExtensionFichero As String = CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_VENTA)
    Protected Shared m_NombreFichero As String = "CAL"

    Public Shared ReadOnly Property Directorio() As String
        Get
            Return CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_VENTA)
        End Get
    End Property

    Public Shared ReadOnly Property NombreFichero() As String
        Get
            Return CConfigDir.NombreFichero(m_NombreFichero, False)
        End Get
    End Property

    Public Sub New()
        MyBase.New(Directorio, NombreFichero, m_ExtensionFichero, False)

        ReDim m_Columnas(6)
        ' Number and type as in the header, because the lines are searched with the header's padded
        ' values. The article code goes untrimmed to CArticuloData.BuscarPorCodigo, and the units
        ' are copied as Decimal into the 7-character unit fields of Temporales.CCargaLineaData
        ' (frmVerNotasCarga.PedidoACarga), so they have those widths.
        m_Columnas(CampoIndex.c_NUM_CARGA) = New CFileColumn(CampoIndex.c_NUM_CARGA, 0, 10, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_COD_TIPO_CARGA) = New CFileColumn(CampoIndex.c_COD_TIPO_CARGA, 10, 1, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_COD_ARTICULO) = New CFileColumn(CampoIndex.c_COD_ARTICULO, 11, 18, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_UNIDADES_1) = New CFileColumn(CampoIndex.c_UNIDADES_1, 29, 7, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_UNIDADES_2) = New CFileColumn(CampoIndex.c_UNIDADES_2, 36, 7, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
        ' The record ends at 43 + 7 = 50.
        m_Columnas(CampoIndex.c_UNIDADES_3) = New CFileColumn(CampoIndex.c_UNIDADES_3, 43, 7, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
        TamanoRegistro(m_TamanoReg)

        ReDim m_DBIndex(1)
        m_DBIndex(0) = New CClusteredIndex(Me)
    End Sub
End Class

End Namespace
