Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Exportacion

''' <summary>
''' Headers of the finished sales notes, NOC&lt;emp&gt;.DES in the sales folder, sent to the office
''' ("Cabecera Notas"). One record per note. This is not the working header of the sale screen
''' (Temporales.CNotaCabeceraData, NCT&lt;emp&gt;.TMP): that one is keyed on the note ID and also
''' keeps names; this one has the client first and is what frmVerNotas, frmEnvioNotas, the
''' settlement screen (frmLiqPantalla) and the settlement report (004) read. The lines are in
''' Exportacion.CNotaLineaData, found by c_NUM_NOTA followed by c_COD_TIPO_NOTA.
''' </summary>
Public Class CNotaCabeceraData
    Inherits CFileTable

    ''' <summary>
    ''' Each value is both the slot in m_Columnas and the first argument of its CFileColumn. The
    ''' callers read these columns by number. The c_SIN_USAR_nn fields are read by no caller in
    ''' this tree; they keep the numbering of the fields after them.
    ''' </summary>
    Public Enum CampoIndex
        c_COD_CLIENTE = 0           'Cliente
        c_NUM_NOTA = 1              'Numero de nota
        c_COD_TIPO_NOTA = 2         'Tipo de nota
        c_SIN_USAR_03 = 3
        c_NUM_PEDIDO = 4            'Numero de pedido
        c_SU_PEDIDO = 5             'Su pedido
        c_SU_PROVEEDOR = 6          'Su proveedor
        c_DESC1 = 7                 'Descuentos de la nota
        c_DESC2 = 8
        c_DESC3 = 9
        c_BRUTO1 = 10               'Importe bruto por tipo de IVA
        c_BRUTO2 = 11
        c_BRUTO3 = 12
        c_BRUTO4 = 13
        c_BRUTO5 = 14
        c_B_IMPONIBLE1 = 15         'Base imponible por tipo de IVA
        c_B_IMPONIBLE2 = 16
        c_B_IMPONIBLE3 = 17
        c_B_IMPONIBLE4 = 18
        c_B_IMPONIBLE5 = 19
        c_IVA1 = 20                 'Cuota de IVA
        c_IVA2 = 21
        c_IVA3 = 22
        c_IVA4 = 23
        c_IVA5 = 24
        c_RECARGO1 = 25             'Recargo de equivalencia
        c_RECARGO2 = 26
        c_RECARGO3 = 27
        c_RECARGO4 = 28
        c_RECARGO5 = 29
        c_SIN_USAR_30 = 30
        c_SIN_USAR_31 = 31
        c_IMPORTE = 32              'Importe total de la nota
        c_COBRADO = 33              'Parte de la nota pagada con la forma de pago 1
        c_COD_FPAGO1 = 34           'Forma de pago de c_COBRADO
        c_COD_FPAGO2 = 35           'Forma de pago del resto (c_IMPORTE - c_COBRADO)
        c_FECHA = 36                'Fecha y hora de la nota
        c_FECHA_ENTREGA = 37        'Fecha de entrega
        c_REPARTIDOR = 38           'Repartidor
        c_SIN_USAR_39 = 39
        c_SIN_USAR_40 = 40
        c_OBSERVACIONES = 41        'Observaciones
    End Enum

    Protected Shared m_ExtensionFichero As String = CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_VENTA)
    Protected Shared m_NombreFichero As String = "NOC"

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

        ReDim m_Columnas(42)
        ' Fields are packed end to end; widths are those of the same fields in
        ' Temporales.CNotaCabeceraData, so a value of the working header always fits here. The
        ' client code goes untrimmed to CClienteData.BuscarPorCodigo (004), so it has the client
        ' table's width and alignment. c_NUM_NOTA and c_COD_TIPO_NOTA are, in that order, the first
        ' 11 characters of every line of the note (frmVerNotas and frmEnvioNotas search the lines
        ' with their padded values).
        m_Columnas(CampoIndex.c_COD_CLIENTE) = New CFileColumn(CampoIndex.c_COD_CLIENTE, 0, 10, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_NUM_NOTA) = New CFileColumn(CampoIndex.c_NUM_NOTA, 10, 10, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_COD_TIPO_NOTA) = New CFileColumn(CampoIndex.c_COD_TIPO_NOTA, 20, 1, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        ' Not read by any caller (between the note type and the order number the working header
        ' has the supplier).
        m_Columnas(CampoIndex.c_SIN_USAR_03) = New CFileColumn(CampoIndex.c_SIN_USAR_03, 21, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_NUM_PEDIDO) = New CFileColumn(CampoIndex.c_NUM_PEDIDO, 29, 10, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_SU_PEDIDO) = New CFileColumn(CampoIndex.c_SU_PEDIDO, 39, 10, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_SU_PROVEEDOR) = New CFileColumn(CampoIndex.c_SU_PROVEEDOR, 49, 10, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_DESC1) = New CFileColumn(CampoIndex.c_DESC1, 59, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_DESC2) = New CFileColumn(CampoIndex.c_DESC2, 67, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_DESC3) = New CFileColumn(CampoIndex.c_DESC3, 75, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_BRUTO1) = New CFileColumn(CampoIndex.c_BRUTO1, 83, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_BRUTO2) = New CFileColumn(CampoIndex.c_BRUTO2, 91, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_BRUTO3) = New CFileColumn(CampoIndex.c_BRUTO3, 99, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_BRUTO4) = New CFileColumn(CampoIndex.c_BRUTO4, 107, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_BRUTO5) = New CFileColumn(CampoIndex.c_BRUTO5, 115, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_B_IMPONIBLE1) = New CFileColumn(CampoIndex.c_B_IMPONIBLE1, 123, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_B_IMPONIBLE2) = New CFileColumn(CampoIndex.c_B_IMPONIBLE2, 131, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_B_IMPONIBLE3) = New CFileColumn(CampoIndex.c_B_IMPONIBLE3, 139, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_B_IMPONIBLE4) = New CFileColumn(CampoIndex.c_B_IMPONIBLE4, 147, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_B_IMPONIBLE5) = New CFileColumn(CampoIndex.c_B_IMPONIBLE5, 155, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_IVA1) = New CFileColumn(CampoIndex.c_IVA1, 163, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_IVA2) = New CFileColumn(CampoIndex.c_IVA2, 171, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_IVA3) = New CFileColumn(CampoIndex.c_IVA3, 179, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_IVA4) = New CFileColumn(CampoIndex.c_IVA4, 187, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_IVA5) = New CFileColumn(CampoIndex.c_IVA5, 195, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_RECARGO1) = New CFileColumn(CampoIndex.c_RECARGO1, 203, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_RECARGO2) = New CFileColumn(CampoIndex.c_RECARGO2, 211, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_RECARGO3) = New CFileColumn(CampoIndex.c_RECARGO3, 219, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_RECARGO4) = New CFileColumn(CampoIndex.c_RECARGO4, 227, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_RECARGO5) = New CFileColumn(CampoIndex.c_RECARGO5, 235, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
        ' Not read by any caller (the working header has c_IMP_INCLUIDO before the total).
        m_Columnas(CampoIndex.c_SIN_USAR_30) = New CFileColumn(CampoIndex.c_SIN_USAR_30, 243, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_SIN_USAR_31) = New CFileColumn(CampoIndex.c_SIN_USAR_31, 251, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        ' c_COBRADO is the part of c_IMPORTE paid with c_COD_FPAGO1; the rest, c_IMPORTE minus
        ' c_COBRADO, is paid with c_COD_FPAGO2. A blank second method counts the rest nowhere.
        m_Columnas(CampoIndex.c_IMPORTE) = New CFileColumn(CampoIndex.c_IMPORTE, 259, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_COBRADO) = New CFileColumn(CampoIndex.c_COBRADO, 267, 8, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_COD_FPAGO1) = New CFileColumn(CampoIndex.c_COD_FPAGO1, 275, 1, DbType.String, True, "1", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_COD_FPAGO2) = New CFileColumn(CampoIndex.c_COD_FPAGO2, 276, 1, DbType.String, False, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_FECHA) = New CFileColumn(CampoIndex.c_FECHA, 277, 16, DbType.DateTime, True, CFileColumn.FechaToString(Nothing, 16), CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_FECHA_ENTREGA) = New CFileColumn(CampoIndex.c_FECHA_ENTREGA, 293, 10, DbType.Date, False, CFileColumn.FechaToString(Nothing, 10), CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_REPARTIDOR) = New CFileColumn(CampoIndex.c_REPARTIDOR, 303, 3, DbType.String, False, "", CFileColumn.eAlineacion.Derecha)
        ' Not read by any caller (the working header has c_IMPRESA and c_STATUS here).
        m_Columnas(CampoIndex.c_SIN_USAR_39) = New CFileColumn(CampoIndex.c_SIN_USAR_39, 306, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_SIN_USAR_40) = New CFileColumn(CampoIndex.c_SIN_USAR_40, 314, 8, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        ' The record ends at 322 + 60 = 382.
        m_Columnas(CampoIndex.c_OBSERVACIONES) = New CFileColumn(CampoIndex.c_OBSERVACIONES, 322, 60, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        TamanoRegistro(m_TamanoReg)

        ReDim m_DBIndex(1)
        m_DBIndex(0) = New CClusteredIndex(Me)
    End Sub
End Class

End Namespace
