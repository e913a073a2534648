Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Configuracion

''' <summary>
''' No-sale reason (incidence) types of the company, TIN&lt;emp&gt;.CFG in the configuration
''' folder: a 3-character code, right-aligned, and the name shown in the incidence screen and
''' printed in the settlement. The file comes from the office with the other configuration files;
''' without it the incidence screen offers no reason.
''' </summary>
Public Class CTipoIncidenciasData
    Inherits CFileTable

    Public Enum CampoIndex
        c_CODIGO = 0
        c_DESCRIPCION = 1
    End Enum

    Protected m_BusquedaCodigo As CBusquedaCampo
    Protected Shared m_ExtensionFichero As String = "CFG"
    Protected Shared m_NombreFichero As String = "TIN"

    Public Shared ReadOnly Property Directorio() As String
        Get
            Return CTablasConfiguracion.Dir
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
        m_Columnas(CampoIndex.c_CODIGO) = New CFileColumn(CampoIndex.c_CODIGO, 0, 3, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_DESCRIPCION) = New CFileColumn(CampoIndex.c_DESCRIPCION, 3, 30, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)
        ' The settlement report looks a type up with the untrimmed code of the exported record, so
        ' this width and alignment are those of that record's code.
        TamanoRegistro(m_TamanoReg)

        ReDim m_DBIndex(1)
        m_DBIndex(0) = New CClusteredIndex(Me)
        m_BusquedaCodigo = New CBusquedaCampo(m_Columnas(CampoIndex.c_CODIGO))
    End Sub

    ''' <summary>
    ''' With bAbrirFichero False the caller must already have the file open, and it is left open.
    ''' dr is Nothing, with no error, when the type is not in the file.
    ''' </summary>
    Public Function BuscarPorCodigo(ByVal Codigo As String, ByRef dr As CFileRow, Optional ByVal bAbrirFichero As Boolean = False) As IErrorDesc
        Dim ErrRet As New CErrorDesc
        Try
            If bAbrirFichero Then
                ErrRet = AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                If ErrRet.IsError Then Return ErrRet
            End If
            dr = Nothing
            m_BusquedaCodigo.Valor = Codigo
            ErrRet = BusquedaDicotomica(m_BusquedaCodigo, dr)
        Catch ex As Exception
            ErrRet.Publish(ex, "CTipoIncidenciasData::BuscarPorCodigo('" & Codigo & "')")
        Finally
            If bAbrirFichero Then CerrarFichero()
        End Try
        Return ErrRet
    End Function
End Class

End Namespace
