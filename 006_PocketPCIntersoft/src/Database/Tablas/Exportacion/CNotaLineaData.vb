Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Exportacion

''' <summary>
''' Lines of the finished sales notes, NOL&lt;emp&gt;.DES in the sales folder, sent to the office
''' ("Lineas Notas"). One file for all notes, unlike Temporales.CNotaLineaData (one NLT file per
''' note ID). Each line starts with the note's c_NUM_NOTA and c_COD_TIPO_NOTA, exactly as in
''' Exportacion.CNotaCabeceraData, and the lines of a note are stored next to each other:
''' frmVerNotas and frmEnvioNotas find the first one with a CBusquedaTexto over characters 0-10
''' and read on until those two fields change.
''' </summary>
Public Class CNotaLineaData
    Inherits CFileTable

    ''' <summary>
    ''' Each value is both the slot in m_Columnas and the first argument of its CFileColumn. The
    ''' callers read these columns by number. The c_SIN_USAR_nn fields are read by no caller in
    ''' this tree; they keep the numbering of the fields after them.
    ''' </summary>
    Public Enum CampoIndex
        c_NUM_NOTA = 0              'Numero de la nota (como en la cabecera)
        c_COD_TIPO_NOTA = 1         'Tipo de la nota (como en la cabecera)
        c_COD_ARTICULO = 2          'Codigo del articulo
        c_PRECIO = 3                'Precio
        c_DESC1 = 4                 'Descuentos de la linea
        c_DESC2 = 5
        c_DESC3 = 6
        c_UNIDADES1 = 7             'Unidades formato 1, 2 y 3
        c_UNIDADES2 = 8
        c_UNIDADES3 = 9
        c_TIPO_LINEA = 10           'Tipo de linea (Temporales.CNotaLineaData.eNotaLineaTipo)
        c_TIPO_IVA = 11             'Tipo de IVA
        c_SIN_USAR_12 = 12
        c_SIN_USAR_13 = 13
        c_SIN_USAR_14 = 14
        c_SIN_USAR_15 = 15
        c_SIN_USAR_16 = 16
        c_SIN_USAR_17 = 17
        c_SIN_USAR_18 = 18
        c_OBSERVACIONES = 19        'Observaciones de la linea
    End Enum

    Protected Shared m_ExtensionFichero As String = CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_VENTA)
    Protected Shared m_NombreFichero As String = "NOL"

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

        ReDim m_Columnas(20)
        ' Fields are packed end to end. The note number and type have the width and alignment of
        ' the header's, because the callers search with the header's padded values; the other
        ' widths are those of the same fields in Temporales.CNotaLineaData. The article code goes
        ' untrimmed to CArticuloData.BuscarPorCodigo (frmVerNotas), so it has the article table's
        ' width and alignment.
        m_Columnas(CampoIndex.c_NUM_NOTA) = New CFileColumn(CampoIndex.c_NUM_NOTA, 0, 10, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_COD_TIPO_NOTA) = New CFileColumn(CampoIndex.c_COD_TIPO_NOTA, 10, 1, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_COD_ARTICULO) = New CFileColumn(CampoIndex.c_COD_ARTICULO, 11, 18, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_PRECIO) = New CFileColumn(CampoIndex.c_PRECIO, 29, 10, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_DESC1) = New CFileColumn(CampoIndex.c_DESC1, 39, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_DESC2) = New CFileColumn(CampoIndex.c_DESC2, 47, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_DESC3) = New CFileColumn(CampoIndex.c_DESC3, 55, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_UNIDADES1) = New CFileColumn(CampoIndex.c_UNIDADES1, 63, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_UNIDADES2) = New CFileColumn(CampoIndex.c_UNIDADES2, 71, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_UNIDADES3) = New CFileColumn(CampoIndex.c_UNIDADES3, 79, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_TIPO_LINEA) = New CFileColumn(CampoIndex.c_TIPO_LINEA, 87, 1, DbType.String, True, "0", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_TIPO_IVA) = New CFileColumn(CampoIndex.c_TIPO_IVA, 88, 1, DbType.String, False, "", CFileColumn.eAlineacion.Derecha)
        ' Not read by any caller in this tree.
        m_Columnas(CampoIndex.c_SIN_USAR_12) = New CFileColumn(CampoIndex.c_SIN_USAR_12, 89, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_SIN_USAR_13) = New CFileColumn(CampoIndex.c_SIN_USAR_13, 97, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_SIN_USAR_14) = New CFileColumn(CampoIndex.c_SIN_USAR_14, 105, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_SIN_USAR_15) = New CFileColumn(CampoIndex.c_SIN_USAR_15, 113, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_SIN_USAR_16) = New CFileColumn(CampoIndex.c_SIN_USAR_16, 121, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_SIN_USAR_17) = New CFileColumn(CampoIndex.c_SIN_USAR_17, 129, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_SIN_USAR_18) = New CFileColumn(CampoIndex.c_SIN_USAR_18, 137, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        ' The record ends at 145 + 60 = 205.
        m_Columnas(CampoIndex.c_OBSERVACIONES) = New CFileColumn(CampoIndex.c_OBSERVACIONES, 145, 60, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        TamanoRegistro(m_TamanoReg)

        ReDim m_DBIndex(1)
        m_DBIndex(0) = New CClusteredIndex(Me)
    End Sub
End Class

End Namespace
