Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Importacion

''' <summary>
''' Column numbers of CPendienteCobroData under the names the pending-collections report of
''' plug-in 001 reads them by (CurRow.Value(idxPendiente.Pendiente) and so on). The report names
''' this enum without its class, so it stands in the namespace and not inside the table class.
''' </summary>
Public Enum idxPendiente
    CodCliente = CPendienteCobroData.CampoIndex.c_COD_CLIENTE
    NumNota = CPendienteCobroData.CampoIndex.c_NUM_NOTA
    CodTipoNota = CPendienteCobroData.CampoIndex.c_COD_TIPO_NOTA
    Remesa = CPendienteCobroData.CampoIndex.c_REMESA
    Fecha = CPendienteCobroData.CampoIndex.c_FECHA
    Importe = CPendienteCobroData.CampoIndex.c_IMPORTE
    Pendiente = CPendienteCobroData.CampoIndex.c_PENDIENTE
End Enum

''' <summary>
''' Documents not yet paid in full, PEN&lt;emp&gt;.DAT sent by the office, sorted on the client
''' code: client, note number, note type, remittance, document date, amount and the part still
''' pending. The first five are the first five columns of a collection (CCobroData). The report
''' "Cobros pendientes" (plug-in 001, code 02) reads every record in file order and keeps those of
''' the client asked for, or all of them.
''' </summary>
Public Class CPendienteCobroData
    Inherits CFileTable

    Public Enum CampoIndex
        c_COD_CLIENTE = 0
        c_NUM_NOTA = 1
        c_COD_TIPO_NOTA = 2
        c_REMESA = 3
        c_FECHA = 4
        c_IMPORTE = 5
        c_PENDIENTE = 6
    End Enum

    Protected Shared m_ExtensionFichero As String = "DAT"
    Protected Shared m_NombreFichero As String = "PEN"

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

        ReDim m_Columnas(7)
        m_Columnas(CampoIndex.c_COD_CLIENTE) = New CFileColumn(CampoIndex.c_COD_CLIENTE, 0, 10, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        ' Note number, as wide and aligned as CNotaCabeceraData.c_NUM_NOTA.
        m_Columnas(CampoIndex.c_NUM_NOTA) = New CFileColumn(CampoIndex.c_NUM_NOTA, 10, 10, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)
        ' Note type code, passed to CTipoNotaData.NombreTipoNota.
        m_Columnas(CampoIndex.c_COD_TIPO_NOTA) = New CFileColumn(CampoIndex.c_COD_TIPO_NOTA, 20, 1, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_REMESA) = New CFileColumn(CampoIndex.c_REMESA, 21, 10, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_FECHA) = New CFileColumn(CampoIndex.c_FECHA, 31, 10, DbType.Date, True, CFileColumn.FechaToString(Nothing, 10), CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_IMPORTE) = New CFileColumn(CampoIndex.c_IMPORTE, 41, 10, DbType.Double, True, "0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_PENDIENTE) = New CFileColumn(CampoIndex.c_PENDIENTE, 51, 10, DbType.Double, True, "0", CFileColumn.eAlineacion.Derecha)
        TamanoRegistro(m_TamanoReg)

        ReDim m_DBIndex(1)
        m_DBIndex(0) = New CClusteredIndex(Me)
    End Sub
End Class

End Namespace
