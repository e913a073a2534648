Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Importacion

''' <summary>
''' Column numbers of COfertaData under the names CCalculoPrecio reads them by
''' (drOferta.Value(eOfertaCampos.Precio) and so on). CCalculoPrecio names this enum without its
''' class, so it stands in the namespace and not inside the table class.
''' </summary>
Public Enum eOfertaCampos
    Seccion = COfertaData.CampoIndex.c_SECCION
    Codigo = COfertaData.CampoIndex.c_CODIGO
    Articulo = COfertaData.CampoIndex.c_ARTICULO
    FechaInicio = COfertaData.CampoIndex.c_FECHA_INICIO
    FechaFinal = COfertaData.CampoIndex.c_FECHA_FINAL
    Precio = COfertaData.CampoIndex.c_PRECIO
    Dto1 = COfertaData.CampoIndex.c_DTO1
    Dto2 = COfertaData.CampoIndex.c_DTO2
    Dto3 = COfertaData.CampoIndex.c_DTO3
    Acumulado = COfertaData.CampoIndex.c_ACUMULADO
    UniMin = COfertaData.CampoIndex.c_UNI_MIN
    UniMax = COfertaData.CampoIndex.c_UNI_MAX
    Regalo1 = COfertaData.CampoIndex.c_REGALO1
    Regalo2 = COfertaData.CampoIndex.c_REGALO2
    CodRegalo = COfertaData.CampoIndex.c_COD_REGALO
End Enum

''' <summary>
''' Offers, OFE&lt;emp&gt;.DAT sent by the office. The key is a section ("1" to "4"), a code and an
''' article code, and several offers may share one key; the file comes sorted on the key.
''' CCalculoPrecio.RecalcularOfertas searches, in this order: client + article, client + family,
''' client's town (Poblacion) + article, town + family, client + 18 zeros, 10 zeros +
''' article, 10 zeros + 18 zeros. An offer holds a validity period, price and discounts (-1 = not
''' set, so the special price or tariff fills them in), the quantity already taken (Acumulado), the
''' quantity range (both 0 = any quantity) and a gift: Regalo2 units of CodRegalo for every Regalo1
''' units sold.
''' </summary>
Public Class COfertaData
    Inherits CFileTable

    Public Enum CampoIndex
        c_SECCION = 0
        c_CODIGO = 1
        c_ARTICULO = 2
        c_FECHA_INICIO = 3
        c_FECHA_FINAL = 4
        c_PRECIO = 5
        c_DTO1 = 6
        c_DTO2 = 7
        c_DTO3 = 8
        c_ACUMULADO = 9
        c_UNI_MIN = 10
        c_UNI_MAX = 11
        c_REGALO1 = 12
        c_REGALO2 = 13
        c_COD_REGALO = 14
    End Enum

    ''' <summary>Section, code and article together: the first 1 + 30 + 18 characters.</summary>
    Protected m_BusquedaCodigo As CBusquedaTexto
    Protected Shared m_ExtensionFichero As String = "DAT"
    Protected Shared m_NombreFichero As String = "OFE"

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

        ReDim m_Columnas(15)
        m_Columnas(CampoIndex.c_SECCION) = New CFileColumn(CampoIndex.c_SECCION, 0, 1, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        ' Client code or the client's town (CClienteData.c_POBLACION, 30 wide), or ten zeros
        ' for any client.
        m_Columnas(CampoIndex.c_CODIGO) = New CFileColumn(CampoIndex.c_CODIGO, 1, 30, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        ' Article code or family code, or eighteen zeros for any article.
        m_Columnas(CampoIndex.c_ARTICULO) = New CFileColumn(CampoIndex.c_ARTICULO, 31, 18, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_FECHA_INICIO) = New CFileColumn(CampoIndex.c_FECHA_INICIO, 49, 10, DbType.Date, True, CFileColumn.FechaToString(Nothing, 10), CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_FECHA_FINAL) = New CFileColumn(CampoIndex.c_FECHA_FINAL, 59, 10, DbType.Date, True, CFileColumn.FechaToString(Nothing, 10), CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_PRECIO) = New CFileColumn(CampoIndex.c_PRECIO, 69, 10, DbType.Double, True, "-1", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_DTO1) = New CFileColumn(CampoIndex.c_DTO1, 79, 8, DbType.Double, True, "-1", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_DTO2) = New CFileColumn(CampoIndex.c_DTO2, 87, 8, DbType.Double, True, "-1", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_DTO3) = New CFileColumn(CampoIndex.c_DTO3, 95, 8, DbType.Double, True, "-1", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_ACUMULADO) = New CFileColumn(CampoIndex.c_ACUMULADO, 103, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_UNI_MIN) = New CFileColumn(CampoIndex.c_UNI_MIN, 111, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_UNI_MAX) = New CFileColumn(CampoIndex.c_UNI_MAX, 119, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_REGALO1) = New CFileColumn(CampoIndex.c_REGALO1, 127, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_REGALO2) = New CFileColumn(CampoIndex.c_REGALO2, 135, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_COD_REGALO) = New CFileColumn(CampoIndex.c_COD_REGALO, 143, 18, DbType.String, False, "", CFileColumn.eAlineacion.Derecha)
        TamanoRegistro(m_TamanoReg)

        ReDim m_DBIndex(1)
        m_DBIndex(0) = New CClusteredIndex(Me)
        m_BusquedaCodigo = New CBusquedaTexto(0, m_Columnas(CampoIndex.c_SECCION).Ancho + m_Columnas(CampoIndex.c_CODIGO).Ancho + m_Columnas(CampoIndex.c_ARTICULO).Ancho)
    End Sub

    ''' <summary>
    ''' The offers of one key, one per call: with bPrimero True the first offer of the key, with
    ''' False the offer after the one returned last; dr is Nothing when there are no more. The
    ''' caller opens and closes the file. The codes are trimmed and aligned to their columns, so
    ''' padded values read from other tables match.
    ''' </summary>
    Public Function BuscarPorCodigo(ByVal Seccion As String, ByVal Codigo As String, ByVal Articulo As String, ByRef dr As CFileRow, Optional ByVal bPrimero As Boolean = True) As IErrorDesc
        Dim ErrRet As New CErrorDesc
        Try
            m_BusquedaCodigo.TextoABuscar = m_Columnas(CampoIndex.c_SECCION).FormatToString(CStr(Seccion).Trim) & _
                                            m_Columnas(CampoIndex.c_CODIGO).FormatToString(CStr(Codigo).Trim) & _
                                            m_Columnas(CampoIndex.c_ARTICULO).FormatToString(CStr(Articulo).Trim)
            If bPrimero Then
                ErrRet = m_DBIndex(0).BuscarPrimero(m_BusquedaCodigo, dr)
            Else
                ErrRet = m_DBIndex(0).BuscarSiguiente(m_BusquedaCodigo, dr)
            End If
        Catch ex As Exception
            ErrRet.Publish(ex, "COfertaData::BuscarPorCodigo('" & Seccion & "', '" & Codigo & "', '" & Articulo & "')")
        End Try
        Return ErrRet
    End Function
End Class

End Namespace
