Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Configuracion

''' <summary>
''' The agent of this device, AGE.CFG in the application folder: a 3-character code, the name
''' and the password the menu asks for. CargarAgente loads the first record into the Shared
''' members. The agent code is part of the names of the files exchanged with the office:
''' KKKEEAAA.ext, table key, company and agent.
''' </summary>
Public Class CAgenteData
    Inherits CFileTable

    Public Enum CampoIndex
        c_CODIGO = 0
        c_NOMBRE = 1
        c_PASSWORD = 2
    End Enum

    Protected m_BusquedaCodigo As CBusquedaCampo
    Protected Shared m_ExtensionFichero As String = "CFG"
    Protected Shared m_NombreFichero As String = "AGE"
    Protected Shared m_strCodigoAgente As String = ""
    Protected Shared m_strNombreAgente As String = ""
    Protected Shared m_strPassword As String = ""

    Public Shared ReadOnly Property Directorio() As String
        Get
            Return CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_APP)
        End Get
    End Property

    Public Shared ReadOnly Property CodigoAgente() As String
        Get
            Return m_strCodigoAgente
        End Get
    End Property

    Public Shared ReadOnly Property NombreAgente() As String
        Get
            Return m_strNombreAgente
        End Get
    End Property

    ''' <summary>
    ''' The password that protects a menu entry with this password code; "" when the code is
    ''' blank or "0", or the agent has no password.
    ''' </summary>
    Public Shared ReadOnly Property Password(ByVal CodPassword As String) As String
        Get
            If CodPassword Is Nothing OrElse CodPassword.Trim = "" OrElse CodPassword.Trim = "0" Then Return ""
            Return m_strPassword
        End Get
    End Property

    Public ReadOnly Property ObjetoBusquedaDicotomica() As CBusquedaCampo
        Get
            Return m_BusquedaCodigo
        End Get
    End Property

    Public Sub New()
        MyBase.New(Directorio, m_NombreFichero, m_ExtensionFichero, False)
        Dim ErrRet As New CErrorDesc

        ReDim m_Columnas(3)
        m_Columnas(CampoIndex.c_CODIGO) = New CFileColumn(CampoIndex.c_CODIGO, 0, 3, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_NOMBRE) = New CFileColumn(CampoIndex.c_NOMBRE, 3, 30, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)
        m_Columnas(CampoIndex.c_PASSWORD) = New CFileColumn(CampoIndex.c_PASSWORD, 33, 10, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        TamanoRegistro(m_TamanoReg)

        ReDim m_DBIndex(1)
        m_DBIndex(0) = New CClusteredIndex(Me)
        m_BusquedaCodigo = New CBusquedaCampo(m_Columnas(CampoIndex.c_CODIGO))

        If System.IO.File.Exists(Ruta) = False Then
            ErrRet = Inicializado()
            If ErrRet.IsError Then Throw New Exception(ErrRet.ToString)
        End If
    End Sub

    ''' <summary>Writes the default agent 001 with no password.</summary>
    Public Function Inicializado() As IErrorDesc
        Dim ErrRet As New CErrorDesc
        Dim Dr As CFileRow
        Try
            ErrRet = AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If ErrRet.IsError Then Return ErrRet
            ErrRet = CrearFileRow(Dr)
            If ErrRet.IsError Then Return ErrRet
            Dr.Value(CampoIndex.c_CODIGO) = "001"
            Dr.Value(CampoIndex.c_NOMBRE) = "AGENTE 001"
            m_BusquedaCodigo.Valor = "001"
            ErrRet = InsertarOrdenado(Dr, m_BusquedaCodigo, False)
        Catch ex As Exception
            ErrRet.Publish(ex, "CAgenteData::Inicializado()")
        Finally
            CerrarFichero()
        End Try
        Return ErrRet
    End Function

    ''' <summary>Loads the first agent of the file into CodigoAgente, NombreAgente and Password.</summary>
    Public Shared Function CargarAgente() As IErrorDesc
        Dim ErrRet As New CErrorDesc
        Dim Tabla As CAgenteData = Nothing
        Dim Dr As CFileRow
        Try
            Tabla = New CAgenteData
            ErrRet = Tabla.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If ErrRet.IsError Then Return ErrRet
            ErrRet = Tabla.LeerAleatorio(0, Dr)
            If ErrRet.IsError Then Return ErrRet
            If Dr Is Nothing Then Throw New Exception("No hay ningun agente definido")
            m_strCodigoAgente = CStr(Dr.Value(CampoIndex.c_CODIGO)).Trim
            m_strNombreAgente = CStr(Dr.Value(CampoIndex.c_NOMBRE)).Trim
            m_strPassword = CStr(Dr.Value(CampoIndex.c_PASSWORD)).Trim
        Catch ex As Exception
            ErrRet.Publish(ex, "CAgenteData::CargarAgente()")
        Finally
            If Tabla IsNot Nothing Then Tabla.Dispose()
        End Try
        Return ErrRet
    End Function

    ''' <summary>
    ''' True for the files of this agent: characters 6 to 8 of the name hold its code. Reports,
    ''' templates, programs, photos and signatures carry no agent code and are always taken.
    ''' </summary>
    Public Shared Function EsFicheroDeAgente(ByVal FileName As String, ByRef bOK As Boolean) As IErrorDesc
        Dim ErrRet As New CErrorDesc
        Try
            bOK = False
            If CConfigExtension.IsInforme(FileName) Or CConfigExtension.IsPlantilla(FileName) Or _
               CConfigExtension.IsEjecutable(FileName) Or CConfigExtension.IsFoto(FileName) Or _
               CConfigExtension.IsFirma(FileName) Then
                bOK = True
            Else
                bOK = (FileName.Substring(5, 3) = m_strCodigoAgente)
            End If
        Catch ex As Exception
            ErrRet.Publish(ex, "CAgenteData::EsFicheroDeAgente('" & FileName & "')")
        End Try
        Return ErrRet
    End Function

    ''' <summary>Puts the agent code after the table key and company: FIN01.DES becomes FIN01001.DES.</summary>
    Public Shared Sub AddCodigoToFileName(ByRef FileName As String)
        FileName = FileName.Substring(0, 5) & m_strCodigoAgente & FileName.Substring(5)
    End Sub
End Class

End Namespace
