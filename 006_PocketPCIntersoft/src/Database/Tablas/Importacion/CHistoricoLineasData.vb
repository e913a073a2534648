Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Importacion

''' <summary>
''' Lines of the client's past notes, HIL&lt;emp&gt;.DAT sent by the office (the headers come in
''' HIC&lt;emp&gt;.DAT). Sorted on the note's key, the note number and the client code, which are
''' columns 1 and 2 of the header row frmHistorico passes to BuscarPorCodigo. frmHistorico lists
''' columns 2 to 10 (code, name, price, units 1-3, discounts 1-3) and hands the chosen line back as
''' its Articulo.
''' </summary>
Public Class CHistoricoLineasData
    Inherits CFileTable

    Public Enum CampoIndex
        c_NUM_NOTA = 0
        c_COD_CLIENTE = 1
        c_COD_ARTICULO = 2
        c_NOMBRE = 3
        c_PRECIO = 4
        c_DESC1 = 5
        c_DESC2 = 6
        c_DESC3 = 7
        c_UNIDADES1 = 8
        c_UNIDADES2 = 9
        c_UNIDADES3 = 10
    End Enum

    ''' <summary>Note number and client together: the first 10 + 10 characters.</summary>
    Protected m_BusquedaCodigo As CBusquedaTexto
    Protected Shared m_ExtensionFichero As String = "DAT"
    Protected Shared m_NombreFichero As String = "HIL"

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

        ReDim m_Columnas(11)
        ' Note number, as wide and aligned as CNotaCabeceraData.c_NUM_NOTA.
        m_Columnas(CampoIndex.c_NUM_NOTA) = New CFileColumn(CampoIndex.c_NUM_NOTA, 0, 10, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_COD_CLIENTE) = New CFileColumn(CampoIndex.c_COD_CLIENTE, 10, 10, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_COD_ARTICULO) = New CFileColumn(CampoIndex.c_COD_ARTICULO, 20, 18, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_NOMBRE) = New CFileColumn(CampoIndex.c_NOMBRE, 38, 30, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        ' Price as sold ("Precio ya viene calculado" in frmHistorico).
        m_Columnas(CampoIndex.c_PRECIO) = New CFileColumn(CampoIndex.c_PRECIO, 68, 10, DbType.Double, True, "0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_DESC1) = New CFileColumn(CampoIndex.c_DESC1, 78, 8, DbType.Double, True, "0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_DESC2) = New CFileColumn(CampoIndex.c_DESC2, 86, 8, DbType.Double, True, "0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_DESC3) = New CFileColumn(CampoIndex.c_DESC3, 94, 8, DbType.Double, True, "0", CFileColumn.eAlineacion.Derecha)
        ' Units in the three formats (boxes, bottles, cans).
        m_Columnas(CampoIndex.c_UNIDADES1) = New CFileColumn(CampoIndex.c_UNIDADES1, 102, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_UNIDADES2) = New CFileColumn(CampoIndex.c_UNIDADES2, 110, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_UNIDADES3) = New CFileColumn(CampoIndex.c_UNIDADES3, 118, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
        TamanoRegistro(m_TamanoReg)

        ReDim m_DBIndex(1)
        m_DBIndex(0) = New CClusteredIndex(Me)
        m_BusquedaCodigo = New CBusquedaTexto(0, m_Columnas(CampoIndex.c_NUM_NOTA).Ancho + m_Columnas(CampoIndex.c_COD_CLIENTE).Ancho)
    End Sub

    ''' <summary>
    ''' All the lines of one note, in file order; drs is empty when there are none. The values are
    ''' trimmed and aligned to their columns, so padded values of the header row match.
    ''' </summary>
    Public Function BuscarPorCodigo(ByVal NumNota As String, ByVal CodCliente As String, ByRef drs As CFileRows, Optional ByVal bAbrirFichero As Boolean = False) As IErrorDesc
        Dim ErrRet As New CErrorDesc
        Try
            If bAbrirFichero Then
                ErrRet = AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                If ErrRet.IsError Then Return ErrRet
            End If
            m_BusquedaCodigo.TextoABuscar = m_Columnas(CampoIndex.c_NUM_NOTA).FormatToString(CStr(NumNota).Trim) & _
                                            m_Columnas(CampoIndex.c_COD_CLIENTE).FormatToString(CStr(CodCliente).Trim)
            ErrRet = m_DBIndex(0).BuscarTodos(m_BusquedaCodigo, drs)
        Catch ex As Exception
            ErrRet.Publish(ex, "CHistoricoLineasData::BuscarPorCodigo('" & NumNota & "', '" & CodCliente & "')")
        Finally
            If bAbrirFichero Then CerrarFichero()
        End Try
        Return ErrRet
    End Function
End Class

End Namespace
