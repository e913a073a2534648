Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Importacion

''' <summary>
''' Exclusivity 1, EX1&lt;emp&gt;.DAT sent by the office, sorted on the key: a type (1 = client
''' code, 3 = client category), the client code or category and an article code, plus the
''' alternative article code to use. CExclusividad.SePuedeVenderArticulo looks here on indirect
''' notes, first by client, then by the client's category.
''' </summary>
Public Class CExclusividad1Data
    Inherits CFileTable

    Public Enum CampoIndex
        c_TIPO = 0
        c_CODIGO = 1
        c_ARTICULO = 2
        c_COD_ALTERNATIVO = 3
    End Enum

    ''' <summary>Type, code and article together: the first 1 + 10 + 18 characters.</summary>
    Protected m_BusquedaCodigo As CBusquedaTexto
    Protected Shared m_ExtensionFichero As String = "DAT"
    Protected Shared m_NombreFichero As String = "EX1"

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

        ReDim m_Columnas(4)
        m_Columnas(CampoIndex.c_TIPO) = New CFileColumn(CampoIndex.c_TIPO, 0, 1, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        ' Client code (type 1) or client category (type 3).
        m_Columnas(CampoIndex.c_CODIGO) = New CFileColumn(CampoIndex.c_CODIGO, 1, 10, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_ARTICULO) = New CFileColumn(CampoIndex.c_ARTICULO, 11, 18, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        ' Read as Value(3) and trimmed into CExclusividad.CodAlternativo.
        m_Columnas(CampoIndex.c_COD_ALTERNATIVO) = New CFileColumn(CampoIndex.c_COD_ALTERNATIVO, 29, 18, DbType.String, False, "", CFileColumn.eAlineacion.Derecha)
        TamanoRegistro(m_TamanoReg)

        ReDim m_DBIndex(1)
        m_DBIndex(0) = New CClusteredIndex(Me)
        m_BusquedaCodigo = New CBusquedaTexto(0, m_Columnas(CampoIndex.c_TIPO).Ancho + m_Columnas(CampoIndex.c_CODIGO).Ancho + m_Columnas(CampoIndex.c_ARTICULO).Ancho)
    End Sub

    ''' <summary>
    ''' The record of one type, client (or category) and article, or dr = Nothing. The codes are
    ''' trimmed and aligned to their columns, so padded values read from other tables match.
    ''' </summary>
    Public Function BuscarPorCodigo(ByVal Tipo As Integer, ByVal Codigo As String, ByVal Articulo As String, ByRef dr As CFileRow, Optional ByVal bAbrirFichero As Boolean = False) As IErrorDesc
        Dim ErrRet As New CErrorDesc
        Try
            If bAbrirFichero Then
                ErrRet = AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                If ErrRet.IsError Then Return ErrRet
            End If
            m_BusquedaCodigo.TextoABuscar = m_Columnas(CampoIndex.c_TIPO).FormatToString(CStr(Tipo)) & _
                                            m_Columnas(CampoIndex.c_CODIGO).FormatToString(CStr(Codigo).Trim) & _
                                            m_Columnas(CampoIndex.c_ARTICULO).FormatToString(CStr(Articulo).Trim)
            dr = Nothing
            ErrRet = BusquedaDicotomica(m_BusquedaCodigo, dr)
        Catch ex As Exception
            ErrRet.Publish(ex, "CExclusividad1Data::BuscarPorCodigo(" & Tipo & ", '" & Codigo & "', '" & Articulo & "')")
        Finally
            If bAbrirFichero Then CerrarFichero()
        End Try
        Return ErrRet
    End Function
End Class

End Namespace
