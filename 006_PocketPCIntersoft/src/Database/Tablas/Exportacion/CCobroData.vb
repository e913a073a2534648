Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Exportacion

''' <summary>
''' Columns of CCobroData. Each value is the slot in m_Columnas and the index passed to Value().
''' FrmVerRecibos uses these names; the receipt report (001) and the settlement screen and report
''' (005 frmLiqPantalla, 004) read the same columns by number.
''' </summary>
Public Enum eCobroDataColumn
    c_CodCliente = 0            'Cliente que paga
    c_Serie = 1                 'Numero de la nota cobrada (la "serie" de frmVerNotas)
    c_TipoNota = 2              'Tipo de la nota cobrada
    c_Remesa = 3                'Remesa del pendiente cobrado
    c_FechaNota = 4             'Fecha de la nota cobrada
    c_idRecibo = 5              'Numero de recibo
    c_Importe = 6               'Importe cobrado de esa nota
    c_Fecha = 7                 'Fecha y hora del cobro
    c_FormaPago = 8             'Forma de pago
End Enum

''' <summary>
''' Collections, COB&lt;emp&gt;.DES in the sales folder, sent to the office with the other sales
''' files. One record per note paid; the records of one receipt share c_idRecibo and must be
''' next to each other, because the receipt list groups consecutive records and the receipt
''' report prints from the first record on until the receipt number changes.
''' </summary>
Public Class CCobroData
    Inherits CFileTable

    Protected Shared m_ExtensionFichero As String = CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_VENTA)
    Protected Shared m_NombreFichero As String = "COB"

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

        ReDim m_Columnas(9)
        ' The client code goes untrimmed to CClienteData.BuscarPorCodigo in both reports, so it has
        ' the client table's width and alignment. Note number and type have the widths of the
        ' note header's c_NUM_NOTA and c_COD_TIPO_NOTA.
        m_Columnas(eCobroDataColumn.c_CodCliente) = New CFileColumn(eCobroDataColumn.c_CodCliente, 0, 10, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(eCobroDataColumn.c_Serie) = New CFileColumn(eCobroDataColumn.c_Serie, 10, 10, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(eCobroDataColumn.c_TipoNota) = New CFileColumn(eCobroDataColumn.c_TipoNota, 20, 1, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(eCobroDataColumn.c_Remesa) = New CFileColumn(eCobroDataColumn.c_Remesa, 21, 10, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(eCobroDataColumn.c_FechaNota) = New CFileColumn(eCobroDataColumn.c_FechaNota, 31, 10, DbType.Date, True, CFileColumn.FechaToString(Nothing, 10), CFileColumn.eAlineacion.Izquierda)
        m_Columnas(eCobroDataColumn.c_idRecibo) = New CFileColumn(eCobroDataColumn.c_idRecibo, 41, 10, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(eCobroDataColumn.c_Importe) = New CFileColumn(eCobroDataColumn.c_Importe, 51, 10, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
        ' Date and time: the receipt list shows "dd-MM HH:mm".
        m_Columnas(eCobroDataColumn.c_Fecha) = New CFileColumn(eCobroDataColumn.c_Fecha, 61, 16, DbType.DateTime, True, CFileColumn.FechaToString(Nothing, 16), CFileColumn.eAlineacion.Izquierda)
        ' Payment method code, one character as in the note header. frmLiqPantalla converts it
        ' with CInt, so it must be a digit there. The record ends at 77 + 1 = 78.
        m_Columnas(eCobroDataColumn.c_FormaPago) = New CFileColumn(eCobroDataColumn.c_FormaPago, 77, 1, DbType.String, True, "1", CFileColumn.eAlineacion.Derecha)
        TamanoRegistro(m_TamanoReg)

        ReDim m_DBIndex(1)
        m_DBIndex(0) = New CClusteredIndex(Me)
    End Sub
End Class

End Namespace
