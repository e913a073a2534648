Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Exportacion

''' <summary>
''' Headers of the truck load notes (carga, descarga, inventario, pedido de almacen),
''' CAC&lt;emp&gt;.DES in the sales folder, sent to the office ("Cabecera Carga"). One record per
''' note. The fields are the header part (fields 0 to 4) of the working load lines,
''' Temporales.CCargaLineaData; Temporales.CCabeceraCargaData (CCA&lt;emp&gt;.TMP, date and DB
''' number) is another table. frmVerNotasCarga lists these headers and finds the lines of one in
''' Exportacion.CCargaLineaData by c_NUM_CARGA followed by c_COD_TIPO_CARGA.
''' </summary>
Public Class CCargaCabeceraData
    Inherits CFileTable

    Public Enum CampoIndex
        c_NUM_CARGA = 0             'Numero de la nota de carga
        c_COD_TIPO_CARGA = 1        'Tipo (Temporales.CCargaLineaData.TipoNotaCarga: "1" carga ... "4" pedido)
        c_COD_AGENTE = 2            'Agente
        c_FECHA = 3                 'Fecha y hora
        c_OBSERVACIONES = 4         'Observaciones
    End Enum

    Protected Shared m_ExtensionFichero As String = CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_VENTA)
    Protected Shared m_NombreFichero As String = "CAC"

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

        ReDim m_Columnas(5)
        ' Same widths and alignments as fields 0 to 4 of Temporales.CCargaLineaData. The number and
        ' type are also the first 11 characters of every export line of the note.
        m_Columnas(CampoIndex.c_NUM_CARGA) = New CFileColumn(CampoIndex.c_NUM_CARGA, 0, 10, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_COD_TIPO_CARGA) = New CFileColumn(CampoIndex.c_COD_TIPO_CARGA, 10, 1, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_COD_AGENTE) = New CFileColumn(CampoIndex.c_COD_AGENTE, 11, 3, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_FECHA) = New CFileColumn(CampoIndex.c_FECHA, 14, 16, DbType.DateTime, True, CFileColumn.FechaToString(Nothing, 16), CFileColumn.eAlineacion.Izquierda)
        ' The record ends at 30 + 60 = 90.
        m_Columnas(CampoIndex.c_OBSERVACIONES) = New CFileColumn(CampoIndex.c_OBSERVACIONES, 30, 60, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        TamanoRegistro(m_TamanoReg)

        ReDim m_DBIndex(1)
        m_DBIndex(0) = New CClusteredIndex(Me)
    End Sub
End Class

End Namespace
