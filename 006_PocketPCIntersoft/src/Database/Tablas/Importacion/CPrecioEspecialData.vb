Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Importacion

''' <summary>
''' Column numbers of CPrecioEspecialData under the names CCalculoPrecio reads them by
''' (drPrecio.Value(ePrecioEspecialCampos.Precio) and so on). CCalculoPrecio names this enum
''' without its class, so it stands in the namespace and not inside the table class.
''' </summary>
Public Enum ePrecioEspecialCampos
    Orden = CPrecioEspecialData.CampoIndex.c_ORDEN
    Codigo = CPrecioEspecialData.CampoIndex.c_CODIGO
    Articulo = CPrecioEspecialData.CampoIndex.c_ARTICULO
    Precio = CPrecioEspecialData.CampoIndex.c_PRECIO
    Dto1 = CPrecioEspecialData.CampoIndex.c_DTO1
    Dto2 = CPrecioEspecialData.CampoIndex.c_DTO2
    Dto3 = CPrecioEspecialData.CampoIndex.c_DTO3
End Enum

''' <summary>
''' Special prices, PRE&lt;emp&gt;.DAT sent by the office, sorted on the key: an order ("1" to "4"),
''' a code and an article code. CCalculoPrecio.PrecioEspecial searches, in this order: "1" client
''' + article, "2" client + family, "3" client's town (Poblacion) + article, "4" town +
''' family, "1" client + 18 zeros, "1" 10 zeros + article, "1" 10 zeros + 18 zeros; the first
''' record found gives the price and the three discounts (-1 = not set, so the tariff fills it in).
''' </summary>
Public Class CPrecioEspecialData
    Inherits CFileTable

    Public Enum CampoIndex
        c_ORDEN = 0
        c_CODIGO = 1
        c_ARTICULO = 2
        c_PRECIO = 3
        c_DTO1 = 4
        c_DTO2 = 5
        c_DTO3 = 6
    End Enum

    ''' <summary>Order, code and article together: the first 1 + 30 + 18 characters.</summary>
    Protected m_BusquedaCodigo As CBusquedaTexto
    Protected Shared m_ExtensionFichero As String = "DAT"
    Protected Shared m_NombreFichero As String = "PRE"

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
        m_Columnas(CampoIndex.c_ORDEN) = New CFileColumn(CampoIndex.c_ORDEN, 0, 1, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        ' Client code or the client's town (CClienteData.c_POBLACION, 30 wide), or ten zeros
        ' for any client.
        m_Columnas(CampoIndex.c_CODIGO) = New CFileColumn(CampoIndex.c_CODIGO, 1, 30, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        ' Article code or family code, or eighteen zeros for any article.
        m_Columnas(CampoIndex.c_ARTICULO) = New CFileColumn(CampoIndex.c_ARTICULO, 31, 18, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_PRECIO) = New CFileColumn(CampoIndex.c_PRECIO, 49, 10, DbType.Double, True, "-1", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_DTO1) = New CFileColumn(CampoIndex.c_DTO1, 59, 8, DbType.Double, True, "-1", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_DTO2) = New CFileColumn(CampoIndex.c_DTO2, 67, 8, DbType.Double, True, "-1", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_DTO3) = New CFileColumn(CampoIndex.c_DTO3, 75, 8, DbType.Double, True, "-1", CFileColumn.eAlineacion.Derecha)
        TamanoRegistro(m_TamanoReg)

        ReDim m_DBIndex(1)
        m_DBIndex(0) = New CClusteredIndex(Me)
        m_BusquedaCodigo = New CBusquedaTexto(0, m_Columnas(CampoIndex.c_ORDEN).Ancho + m_Columnas(CampoIndex.c_CODIGO).Ancho + m_Columnas(CampoIndex.c_ARTICULO).Ancho)
    End Sub

    ''' <summary>
    ''' The special price of one key, or dr = Nothing. The codes are trimmed and aligned to their
    ''' columns, so padded values read from other tables match.
    ''' </summary>
    Public Function BuscarPorCodigo(ByVal Orden As String, ByVal Codigo As String, ByVal Articulo As String, ByRef dr As CFileRow, Optional ByVal bAbrirFichero As Boolean = False) As IErrorDesc
        Dim ErrRet As New CErrorDesc
        Try
            If bAbrirFichero Then
                ErrRet = AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                If ErrRet.IsError Then Return ErrRet
            End If
            m_BusquedaCodigo.TextoABuscar = m_Columnas(CampoIndex.c_ORDEN).FormatToString(CStr(Orden).Trim) & _
                                            m_Columnas(CampoIndex.c_CODIGO).FormatToString(CStr(Codigo).Trim) & _
                                            m_Columnas(CampoIndex.c_ARTICULO).FormatToString(CStr(Articulo).Trim)
            dr = Nothing
            ErrRet = BusquedaDicotomica(m_BusquedaCodigo, dr)
        Catch ex As Exception
            ErrRet.Publish(ex, "CPrecioEspecialData::BuscarPorCodigo('" & Orden & "', '" & Codigo & "', '" & Articulo & "')")
        Finally
            If bAbrirFichero Then CerrarFichero()
        End Try
        Return ErrRet
    End Function
End Class

End Namespace
