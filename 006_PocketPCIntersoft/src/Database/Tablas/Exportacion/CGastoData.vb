Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Preventa.Config
Imports PocketPC.Intersoft.Database.Tablas.Configuracion

Namespace Database.Tablas.Exportacion

''' <summary>
''' Expenses of the agent, GAS&lt;emp&gt;.DES in the sales folder, sent to the office with the
''' other sales files. One record per expense, appended in the order they are entered by
''' frmGasto; the settlement screen and report read them all and filter on the date.
''' </summary>
Public Class CGastoData
    Inherits CFileTable

    Public Enum CampoIndex
        c_COD_AGENTE = 0            'Agente que hace el gasto
        c_COD_GASTO = 1             'Tipo de gasto (codigo de CTipoGastoData)
        c_IMPORTE = 2               'Importe
        c_FECHA = 3                 'Fecha y hora del gasto
        c_OBSERVACIONES = 4         'Observaciones
    End Enum

    Protected Shared m_ExtensionFichero As String = CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_VENTA)
    Protected Shared m_NombreFichero As String = "GAS"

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
        m_Columnas(CampoIndex.c_COD_AGENTE) = New CFileColumn(CampoIndex.c_COD_AGENTE, 0, 3, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        ' The settlement report looks the type up in CTipoGastoData with the untrimmed field, so
        ' this width and alignment must be those of that table's code.
        m_Columnas(CampoIndex.c_COD_GASTO) = New CFileColumn(CampoIndex.c_COD_GASTO, 3, 3, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_IMPORTE) = New CFileColumn(CampoIndex.c_IMPORTE, 6, 10, DbType.Double, True, "0.0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_FECHA) = New CFileColumn(CampoIndex.c_FECHA, 16, 16, DbType.DateTime, True, CFileColumn.FechaToString(Nothing, 16), CFileColumn.eAlineacion.Izquierda)
        ' 60, the MaxLength of frmGasto's remarks box. The record ends at 32 + 60 = 92.
        m_Columnas(CampoIndex.c_OBSERVACIONES) = New CFileColumn(CampoIndex.c_OBSERVACIONES, 32, 60, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        TamanoRegistro(m_TamanoReg)

        ReDim m_DBIndex(1)
        m_DBIndex(0) = New CClusteredIndex(Me)
    End Sub

    ''' <summary>
    ''' Appends one expense of the current agent, dated now.
    ''' </summary>
    Public Shared Function AgregarGasto(ByVal Importe As Decimal, ByVal CodGasto As String, ByVal Observaciones As String) As IErrorDesc
        Dim ErrRet As New CErrorDesc
        Dim Tabla As CGastoData = Nothing
        Dim Dr As CFileRow = Nothing
        Try
            Tabla = New CGastoData
            ErrRet = Tabla.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If ErrRet.IsError Then Return ErrRet

            ErrRet = Tabla.CrearFileRow(Dr)
            If ErrRet.IsError Then Return ErrRet

            Dr.Value(CampoIndex.c_COD_AGENTE) = CAgenteData.CodigoAgente
            Dr.Value(CampoIndex.c_COD_GASTO) = CodGasto
            Dr.Value(CampoIndex.c_IMPORTE) = CDbl(Importe)
            Dr.Value(CampoIndex.c_FECHA) = Date.Now
            Dr.Value(CampoIndex.c_OBSERVACIONES) = Observaciones

            ErrRet = Tabla.AgregarAlFinal(Dr)
        Catch ex As Exception
            ErrRet.Publish(ex, "CGastoData::AgregarGasto()")
        Finally
            If Tabla IsNot Nothing Then Tabla.Dispose()
        End Try
        Return ErrRet
    End Function
End Class

End Namespace
