Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Importacion

''' <summary>
''' Headers of the client's past notes, HIC&lt;emp&gt;.DAT sent by the office ("Cabecera
''' Historico"); their lines are in CHistoricoLineasData (HIL). frmHistorico lists the headers of
''' one client (frmVenta.OnShowHistoricos reads them with BuscarPorCliente): the note type (0,
''' shown through CTipoNotaData.NombreTipoNota), the note number (1), the date (3, shown dd-MM),
''' the amount (4), the three discounts (5 to 7) and the remarks (8); it passes columns 1 and 2
''' (note number and client) to CHistoricoLineasData.BuscarPorCodigo to list the note's lines.
''' </summary>
Public Class CHistoricoCabeceraData
    Inherits CFileTable

    Public Enum CampoIndex
        c_COD_TIPO_NOTA = 0
        c_NUM_NOTA = 1
        c_COD_CLIENTE = 2
        c_FECHA = 3
        c_IMPORTE = 4
        c_DESC1 = 5
        c_DESC2 = 6
        c_DESC3 = 7
        c_OBSERVACIONES = 8
    End Enum

    Protected m_BusquedaCliente As CBusquedaCampo
    Protected Shared m_ExtensionFichero As String = "DAT"
    Protected Shared m_NombreFichero As String = "HIC"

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
        ' Fields are packed end to end: each offset is the previous offset plus its width.
        m_Columnas(CampoIndex.c_COD_TIPO_NOTA) = New CFileColumn(CampoIndex.c_COD_TIPO_NOTA, 0, 1, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        ' Note number and client as wide and aligned as CHistoricoLineasData's, whose lines they find.
        m_Columnas(CampoIndex.c_NUM_NOTA) = New CFileColumn(CampoIndex.c_NUM_NOTA, 1, 10, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_COD_CLIENTE) = New CFileColumn(CampoIndex.c_COD_CLIENTE, 11, 10, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_FECHA) = New CFileColumn(CampoIndex.c_FECHA, 21, 10, DbType.Date, True, CFileColumn.FechaToString(Nothing, 10), CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_IMPORTE) = New CFileColumn(CampoIndex.c_IMPORTE, 31, 10, DbType.Double, True, "0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_DESC1) = New CFileColumn(CampoIndex.c_DESC1, 41, 8, DbType.Double, True, "0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_DESC2) = New CFileColumn(CampoIndex.c_DESC2, 49, 8, DbType.Double, True, "0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_DESC3) = New CFileColumn(CampoIndex.c_DESC3, 57, 8, DbType.Double, True, "0", CFileColumn.eAlineacion.Derecha)
        ' As wide as the remarks of the note headers (CNotaCabeceraData.c_OBSERVACIONES).
        m_Columnas(CampoIndex.c_OBSERVACIONES) = New CFileColumn(CampoIndex.c_OBSERVACIONES, 65, 60, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        TamanoRegistro(m_TamanoReg)

        ReDim m_DBIndex(1)
        m_DBIndex(0) = New CClusteredIndex(Me)
        m_BusquedaCliente = New CBusquedaCampo(m_Columnas(CampoIndex.c_COD_CLIENTE))
    End Sub

    ''' <summary>
    ''' The headers of one client, in file order; drs is empty when there are none. The file is
    ''' read from the first record to the last, so it need not be sorted on the client.
    ''' </summary>
    Public Function BuscarPorCliente(ByVal CodCliente As String, ByRef drs As CFileRows, Optional ByVal bAbrirFichero As Boolean = False) As IErrorDesc
        Dim ErrRet As New CErrorDesc
        Dim dr As CFileRow = Nothing
        Try
            If bAbrirFichero Then
                ErrRet = AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                If ErrRet.IsError Then Return ErrRet
            End If
            drs = New CFileRows
            m_BusquedaCliente.Valor = CStr(CodCliente).Trim
            ' Passing the last match back continues the search after it.
            Do
                ErrRet = BusquedaSecuencial(m_BusquedaCliente, dr, True)
                If ErrRet.IsError Then Return ErrRet
                If Not dr Is Nothing Then drs.Agregar(dr)
            Loop While Not dr Is Nothing
        Catch ex As Exception
            ErrRet.Publish(ex, "CHistoricoCabeceraData::BuscarPorCliente('" & CodCliente & "')")
        Finally
            If bAbrirFichero Then CerrarFichero()
        End Try
        Return ErrRet
    End Function
End Class

End Namespace
