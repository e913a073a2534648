Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Importacion

''' <summary>
''' Extra data of an article for a client, DAR&lt;emp&gt;.DAT sent by the office: the client code
''' and the article code as key, kept in key order with any number of records per key, and four
''' lines of text that frmVerDatosExtra shows (2 to 5, blank lines are skipped).
''' </summary>
Public Class CDatosArticuloData
    Inherits CFileTable

    Public Enum CampoIndex
        c_COD_CLIENTE = 0           'Codigo del cliente
        c_COD_ARTICULO = 1          'Codigo del articulo
        c_TEXTO_1 = 2               'Lineas de texto
        c_TEXTO_2 = 3
        c_TEXTO_3 = 4
        c_TEXTO_4 = 5
    End Enum

    ''' <summary>Client and article together: the first 10 + 18 characters.</summary>
    Protected m_BusquedaCodigo As CBusquedaTexto
    Protected Shared m_ExtensionFichero As String = "DAT"
    Protected Shared m_NombreFichero As String = "DAR"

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
        Dim i As Integer

        ReDim m_Columnas(6)
        m_Columnas(CampoIndex.c_COD_CLIENTE) = New CFileColumn(CampoIndex.c_COD_CLIENTE, 0, 10, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_COD_ARTICULO) = New CFileColumn(CampoIndex.c_COD_ARTICULO, 10, 18, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        ' Four lines of 40 characters from position 28.
        For i = CampoIndex.c_TEXTO_1 To CampoIndex.c_TEXTO_4
            m_Columnas(i) = New CFileColumn(i, 28 + (i - CampoIndex.c_TEXTO_1) * 40, 40, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        Next
        TamanoRegistro(m_TamanoReg)

        ReDim m_DBIndex(1)
        m_DBIndex(0) = New CClusteredIndex(Me)
        m_BusquedaCodigo = New CBusquedaTexto(0, m_Columnas(CampoIndex.c_COD_CLIENTE).Ancho + m_Columnas(CampoIndex.c_COD_ARTICULO).Ancho)
    End Sub

    ''' <summary>
    ''' All the records of this client and article, in file order; drs is empty when there are
    ''' none. The caller opens and closes the file. The codes are trimmed and aligned to their
    ''' columns, so padded values read from other tables match.
    ''' </summary>
    Public Function BuscarDatosExtra(ByVal CodCliente As String, ByVal CodArticulo As String, ByRef drs As CFileRows) As IErrorDesc
        Dim ErrRet As New CErrorDesc
        Try
            m_BusquedaCodigo.TextoABuscar = m_Columnas(CampoIndex.c_COD_CLIENTE).FormatToString(CStr(CodCliente).Trim) & _
                                            m_Columnas(CampoIndex.c_COD_ARTICULO).FormatToString(CStr(CodArticulo).Trim)
            ErrRet = m_DBIndex(0).BuscarTodos(m_BusquedaCodigo, drs)
        Catch ex As Exception
            ErrRet.Publish(ex, "CDatosArticuloData::BuscarDatosExtra('" & CodCliente & "', '" & CodArticulo & "')")
        End Try
        Return ErrRet
    End Function
End Class

End Namespace
