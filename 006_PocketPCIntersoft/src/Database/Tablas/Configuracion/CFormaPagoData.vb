Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Configuracion

''' <summary>
''' Payment methods of the company, FPA&lt;emp&gt;.CFG in the configuration folder: a 1-character
''' code (a digit or a letter, see the Convertir functions of the settlement screens), the name,
''' a column no caller reads, and "1" in c_COBRADO for a method whose money the agent collects.
''' The file comes from the office with the other configuration files; without it the screens
''' list no payment method.
''' </summary>
Public Class CFormaPagoData
    Inherits CFileTable

    Public Enum CampoIndex
        c_CODIGO = 0
        c_DESCRIPCION = 1
        c_RESERVADO = 2
        c_COBRADO = 3
    End Enum

    Protected m_BusquedaCodigo As CBusquedaCampo
    Protected Shared m_ExtensionFichero As String = "CFG"
    Protected Shared m_NombreFichero As String = "FPA"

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

        ReDim m_Columnas(4)
        m_Columnas(CampoIndex.c_CODIGO) = New CFileColumn(CampoIndex.c_CODIGO, 0, 1, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_DESCRIPCION) = New CFileColumn(CampoIndex.c_DESCRIPCION, 1, 30, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_RESERVADO) = New CFileColumn(CampoIndex.c_RESERVADO, 31, 1, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        ' "1" marks collected money (it counts towards what the agent hands in); anything else is
        ' pending.
        m_Columnas(CampoIndex.c_COBRADO) = New CFileColumn(CampoIndex.c_COBRADO, 32, 1, DbType.String, True, "0", CFileColumn.eAlineacion.Izquierda)
        TamanoRegistro(m_TamanoReg)

        ReDim m_DBIndex(1)
        m_DBIndex(0) = New CClusteredIndex(Me)
        m_BusquedaCodigo = New CBusquedaCampo(m_Columnas(CampoIndex.c_CODIGO))
    End Sub

    ''' <summary>
    ''' With bAbrirFichero False the caller must already have the file open, and it is left open.
    ''' dr is Nothing, with no error, when the method is not in the file.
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
            ErrRet.Publish(ex, "CFormaPagoData::BuscarPorCodigo('" & Codigo & "')")
        Finally
            If bAbrirFichero Then CerrarFichero()
        End Try
        Return ErrRet
    End Function
End Class

End Namespace
