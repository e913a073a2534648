Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Importacion

''' <summary>
''' Suppliers, PRO&lt;emp&gt;.DAT sent by the office, kept in code order (7 characters,
''' right-aligned). An indirect note is taken for a supplier: frmSelTipoNota lists them by name
''' (1), CExclusividad reads the code (0), and the supplier list of plug-in 002 and the note
''' reports print code, name, address, town and CIF (0 to 4).
''' </summary>
Public Class CProveedorData
    Inherits CFileTable

    Public Enum CampoIndex
        c_CODIGO = 0                'Codigo del proveedor
        c_RAZON_SOCIAL = 1          'Razon social
        c_DIRECCION = 2             'Direccion
        c_POBLACION = 3             'Poblacion
        c_CIF = 4                   'CIF / NIF
    End Enum

    Protected m_BusquedaCodigo As CBusquedaCampo
    Protected Shared m_ExtensionFichero As String = "DAT"
    Protected Shared m_NombreFichero As String = "PRO"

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

        ReDim m_Columnas(5)
        ' The name, address, town and CIF have the widths of the client's.
        m_Columnas(CampoIndex.c_CODIGO) = New CFileColumn(CampoIndex.c_CODIGO, 0, 7, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_RAZON_SOCIAL) = New CFileColumn(CampoIndex.c_RAZON_SOCIAL, 7, 30, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_DIRECCION) = New CFileColumn(CampoIndex.c_DIRECCION, 37, 30, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_POBLACION) = New CFileColumn(CampoIndex.c_POBLACION, 67, 30, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_CIF) = New CFileColumn(CampoIndex.c_CIF, 97, 15, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        TamanoRegistro(m_TamanoReg)

        ReDim m_DBIndex(1)
        m_DBIndex(0) = New CClusteredIndex(Me)
        m_BusquedaCodigo = New CBusquedaCampo(m_Columnas(CampoIndex.c_CODIGO))
    End Sub

    ''' <summary>
    ''' The supplier with this code, or dr = Nothing. The whole file is searched whatever row dr
    ''' held before. The code is trimmed and aligned to the column.
    ''' </summary>
    Public Function BuscarPorCodigo(ByVal Codigo As String, ByRef dr As CFileRow, Optional ByVal bAbrirFichero As Boolean = False) As IErrorDesc
        Dim ErrRet As New CErrorDesc
        Try
            If bAbrirFichero Then
                ErrRet = AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                If ErrRet.IsError Then Return ErrRet
            End If
            dr = Nothing
            m_BusquedaCodigo.Valor = CStr(Codigo).Trim
            ErrRet = BusquedaDicotomica(m_BusquedaCodigo, dr)
        Catch ex As Exception
            ErrRet.Publish(ex, "CProveedorData::BuscarPorCodigo('" & Codigo & "')")
        Finally
            If bAbrirFichero Then CerrarFichero()
        End Try
        Return ErrRet
    End Function
End Class

End Namespace
