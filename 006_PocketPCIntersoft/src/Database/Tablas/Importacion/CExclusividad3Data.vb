Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Importacion

''' <summary>
''' Exclusivity 3, EX3&lt;emp&gt;.DAT sent by the office, sorted on the key: an article code and
''' a supplier code, plus the alternative article code to use. CExclusividad.SePuedeVenderArticulo
''' looks here on direct notes when the client (or note type) exclusivity is "2".
''' </summary>
Public Class CExclusividad3Data
    Inherits CFileTable

    Public Enum CampoIndex
        c_ARTICULO = 0
        c_PROVEEDOR = 1
        c_COD_ALTERNATIVO = 2
    End Enum

    ''' <summary>Article and supplier together: the first 18 + 7 characters.</summary>
    Protected m_BusquedaCodigo As CBusquedaTexto
    Protected Shared m_ExtensionFichero As String = "DAT"
    Protected Shared m_NombreFichero As String = "EX3"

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

        ReDim m_Columnas(3)
        m_Columnas(CampoIndex.c_ARTICULO) = New CFileColumn(CampoIndex.c_ARTICULO, 0, 18, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_PROVEEDOR) = New CFileColumn(CampoIndex.c_PROVEEDOR, 18, 7, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        ' Read as Value(2) and trimmed into CExclusividad.CodAlternativo.
        m_Columnas(CampoIndex.c_COD_ALTERNATIVO) = New CFileColumn(CampoIndex.c_COD_ALTERNATIVO, 25, 18, DbType.String, False, "", CFileColumn.eAlineacion.Derecha)
        TamanoRegistro(m_TamanoReg)

        ReDim m_DBIndex(1)
        m_DBIndex(0) = New CClusteredIndex(Me)
        m_BusquedaCodigo = New CBusquedaTexto(0, m_Columnas(CampoIndex.c_ARTICULO).Ancho + m_Columnas(CampoIndex.c_PROVEEDOR).Ancho)
    End Sub

    ''' <summary>
    ''' The record of one article and supplier, or dr = Nothing. The codes are trimmed and aligned
    ''' to their columns, so padded values read from other tables match.
    ''' </summary>
    Public Function BuscarPorCodigo(ByVal Articulo As String, ByVal Proveedor As String, ByRef dr As CFileRow, Optional ByVal bAbrirFichero As Boolean = False) As IErrorDesc
        Dim ErrRet As New CErrorDesc
        Try
            If bAbrirFichero Then
                ErrRet = AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                If ErrRet.IsError Then Return ErrRet
            End If
            m_BusquedaCodigo.TextoABuscar = m_Columnas(CampoIndex.c_ARTICULO).FormatToString(CStr(Articulo).Trim) & _
                                            m_Columnas(CampoIndex.c_PROVEEDOR).FormatToString(CStr(Proveedor).Trim)
            dr = Nothing
            ErrRet = BusquedaDicotomica(m_BusquedaCodigo, dr)
        Catch ex As Exception
            ErrRet.Publish(ex, "CExclusividad3Data::BuscarPorCodigo('" & Articulo & "', '" & Proveedor & "')")
        Finally
            If bAbrirFichero Then CerrarFichero()
        End Try
        Return ErrRet
    End Function
End Class

End Namespace
