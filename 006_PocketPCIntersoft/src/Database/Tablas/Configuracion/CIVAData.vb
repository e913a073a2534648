Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Configuracion

''' <summary>
''' VAT types of the company, IVA&lt;emp&gt;.CFG in the configuration folder: a 1-character type
''' code (the n of the TipoIVAn slots of a note, "1" to "5") and its percentage. The file comes
''' from the office with the other configuration files; a missing type leaves the caller without
''' a percentage.
''' </summary>
Public Class CIVAData
    Inherits CFileTable

    Public Enum CampoIndex
        c_CODIGO = 0
        c_PORCENTAJE = 1
    End Enum

    Protected m_BusquedaCodigo As CBusquedaCampo
    Protected Shared m_ExtensionFichero As String = "CFG"
    Protected Shared m_NombreFichero As String = "IVA"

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
        m_Columnas(CampoIndex.c_CODIGO) = New CFileColumn(CampoIndex.c_CODIGO, 0, 1, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        ' The percentage, e.g. "21.00"; it reads back as a Decimal.
        m_Columnas(CampoIndex.c_PORCENTAJE) = New CFileColumn(CampoIndex.c_PORCENTAJE, 1, 6, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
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
            ErrRet.Publish(ex, "CIVAData::BuscarPorCodigo('" & Codigo & "')")
        Finally
            If bAbrirFichero Then CerrarFichero()
        End Try
        Return ErrRet
    End Function
End Class

End Namespace
