Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Importacion

''' <summary>
''' Predefined texts, TEX&lt;emp&gt;.DAT sent by the office: a one-character text type and the
''' text, kept in type order with any number of texts per type. frmVenta fills its remarks list
''' with the texts of types "1" and "3" (the text is as wide as the notes' remarks).
''' </summary>
Public Class CTextoData
    Inherits CFileTable

    Public Enum CampoIndex
        c_CODIGO = 0                'Tipo de texto
        c_TEXTO = 1                 'Texto
    End Enum

    Protected m_BusquedaCodigo As CBusquedaCampo
    Protected Shared m_ExtensionFichero As String = "DAT"
    Protected Shared m_NombreFichero As String = "TEX"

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

        ReDim m_Columnas(2)
        m_Columnas(CampoIndex.c_CODIGO) = New CFileColumn(CampoIndex.c_CODIGO, 0, 1, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_TEXTO) = New CFileColumn(CampoIndex.c_TEXTO, 1, 60, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        TamanoRegistro(m_TamanoReg)

        ReDim m_DBIndex(1)
        m_DBIndex(0) = New CClusteredIndex(Me)
        m_BusquedaCodigo = New CBusquedaCampo(m_Columnas(CampoIndex.c_CODIGO))
    End Sub

    ''' <summary>
    ''' All the texts of one type, in file order; drs is empty when there are none.
    ''' </summary>
    Public Function BuscarPorCodigo(ByVal Codigo As String, ByRef drs As CFileRows, Optional ByVal bAbrirFichero As Boolean = False) As IErrorDesc
        Dim ErrRet As New CErrorDesc
        Try
            If bAbrirFichero Then
                ErrRet = AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                If ErrRet.IsError Then Return ErrRet
            End If
            m_BusquedaCodigo.Valor = CStr(Codigo).Trim
            ErrRet = m_DBIndex(0).BuscarTodos(m_BusquedaCodigo, drs)
        Catch ex As Exception
            ErrRet.Publish(ex, "CTextoData::BuscarPorCodigo('" & Codigo & "')")
        Finally
            If bAbrirFichero Then CerrarFichero()
        End Try
        Return ErrRet
    End Function
End Class

End Namespace
