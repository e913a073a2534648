' Keeps a table that maps texts to translations in a fixed-width file in the application
' directory, and looks texts up in it. Each record holds a 50-character key followed by a
' 50-character translation. The constructor lays out these columns, builds the clustered index and
' a binary-search object on the key, and creates the file if it is missing. TRANS is the shared
' entry point: it builds one shared instance on first use, opens the file, searches it and closes
' it again in a Finally. BuscarPorCodigo runs the same search for callers that open and close the
' file themselves.
Imports PocketPC.Intersoft.Errors
Imports System.IO
Imports ConfigDir = PocketPC.Intersoft.Preventa.Config.CConfigDir

Namespace Intersoft.Database.Tablas.Configuracion
Public Class CIdiomaData
    Inherits CFileTable

    Enum CampoIndex
        c_CLAVE = 0
        c_TRADUCCION = 1
    End Enum

    ''' <summary>
    ''' Shared instance used by TRANS. The instance property IdiomaData reads and replaces this same
    ''' field, so setting it through any object changes what TRANS uses.
    ''' </summary>
    Protected Shared g_objIdioma As CIdiomaData
    Public Property IdiomaData() As CIdiomaData
        Get
            Return g_objIdioma
        End Get
        Set(ByVal Value As CIdiomaData)
            g_objIdioma = Value
        End Set
    End Property
    Public Shared ReadOnly Property Directorio() As String

        Get
            Dim folder As String
            folder = ConfigDir.GetDirectorio(ConfigDir.eCodDir.c_DIR_APP)
            Return folder
        End Get
    End Property

    Protected Shared m_ExtensionFichero As String = "CFG"
    Protected Shared m_NombreFichero As String = "LNG"
    ''' <summary>
    ''' Search object bound to the key column. Each lookup overwrites its Valor, so it serves one
    ''' search at a time.
    ''' </summary>
    Protected m_BusquedaCodigo As Busqueda.CBusquedaCampo

    Public ReadOnly Property ObjetoBusquedaDicotomica() As Busqueda.CBusquedaCampo
        Get
            Return m_BusquedaCodigo
        End Get
    End Property

    Public Shared ReadOnly Property NombreFichero() As String
        Get
            Return m_NombreFichero
        End Get
    End Property

    Public Sub New()
        MyBase.New(CIdiomaData.Directorio, CIdiomaData.NombreFichero, m_ExtensionFichero, False)
        Dim objErr As New PocketPC.Intersoft.Errors.CErrorDesc

        ' The key sits at offset 0 and the translation at offset 50, each 50 wide. That width is
        ' why TRANS refuses longer texts.
        ReDim m_Columnas(2)
        m_Columnas(CampoIndex.c_CLAVE) = New CFileColumn(CampoIndex.c_CLAVE, _
                                           0, 50, _
                                           Data.DbType.String, True, "", _
                                           CFileColumn.eAlineacion.Derecha)

        m_Columnas(CampoIndex.c_TRADUCCION) = New CFileColumn(CampoIndex.c_TRADUCCION, _
                                           50, 50, _
                                           Data.DbType.String, True, "", _
                                           CFileColumn.eAlineacion.Derecha)

        TamanoRegistro(m_TamanoReg)
        ReDim m_DBIndex(1)

        m_DBIndex(0) = New CClusteredIndex(Me)
        m_BusquedaCodigo = New Database.Busqueda.CBusquedaCampo(m_Columnas(CampoIndex.c_CLAVE))
        ' A missing file is created here with no records, and TRANS then returns texts unchanged.
        ' If the file cannot be created, the constructor throws.
        If Not File.Exists(Ruta) Then
            objErr = Inicializado()
            If objErr.IsError() Then
                Throw New Exception(objErr.ToString)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Opens the file with OpenOrCreate, prepares a row and always closes the file. Errors come
    ''' back in the returned descriptor, and caught exceptions are published into it.
    ''' </summary>
    Public Function Inicializado() As PocketPC.Intersoft.Errors.IErrorDesc

        Dim objErrHnd As New PocketPC.Intersoft.Errors.CErrorDesc
        Dim strMeth As String = GetType(CContadorData).Name & "::Inicializado()"

        Try
            objErrHnd = AbrirFichero(True, FileMode.OpenOrCreate)
            If objErrHnd.IsError() Then Return objErrHnd

            Dim dr As CFileRow
            objErrHnd = CrearFileRow(dr)
            If objErrHnd.IsError() Then Return objErrHnd

        Catch cEx As Exception
            objErrHnd.Publish(cEx, strMeth)
        Finally
            CerrarFichero()
        End Try
        Return objErrHnd
    End Function
    ''' <summary>
    ''' With bAbrirFichero False the caller must already have the file open and must close it. With
    ''' True the file is opened and closed around this one search. The found row, if any, is
    ''' returned in dr.
    ''' </summary>
    Public Function BuscarPorCodigo(ByVal Codigo As String, _
                                    ByRef dr As CFileRow, Optional ByVal bAbrirFichero As Boolean = False) As IErrorDesc

        Dim objErrHnd As New PocketPC.Intersoft.Errors.CErrorDesc
        Dim strMeth As String = "CIdiomaData::BuscarPorCodigo('" & Codigo & "')"

        Try
            If bAbrirFichero Then
                objErrHnd = AbrirFichero(True, FileMode.OpenOrCreate)
                If objErrHnd.IsError() Then Return objErrHnd

            End If
            m_BusquedaCodigo.Valor = Codigo

            objErrHnd = BusquedaDicotomica(m_BusquedaCodigo, dr)
        Catch cEx As Exception
            objErrHnd.Publish(cEx, strMeth)
        Finally
            If bAbrirFichero Then CerrarFichero()
        End Try

        Return objErrHnd
    End Function
    Public Shared Function TRANS(ByVal strTexto As String) As String
        Dim objErrHnd As New PocketPC.Intersoft.Errors.CErrorDesc

        Try
            ' Built on first use. The constructor throws if the file cannot be created.
            If g_objIdioma Is Nothing Then
                g_objIdioma = New CIdiomaData
            End If
            objErrHnd = g_objIdioma.AbrirFichero(True, FileMode.OpenOrCreate)
            ' There is no Catch, so a failed open or search reaches the caller as an exception,
            ' while the Finally still closes the file.
            If objErrHnd.IsError() Then Throw objErrHnd.InnerException
            If g_objIdioma.NumRegs = 0 Then Return strTexto.Trim

            ' A text longer than the 50-character key column cannot match any key, so it is
            ' reported and returned trimmed and untranslated.
            If strTexto.Trim.Length > 50 Then
                objErrHnd.Publish(New Exception("Texto demasiado Largo" & vbCrLf & strTexto.Trim), CType(Nothing, System.Collections.Specialized.NameValueCollection))
                Return strTexto.Trim
            End If

            g_objIdioma.ObjetoBusquedaDicotomica.Valor = strTexto
            Dim dr As CFileRow

            objErrHnd = g_objIdioma.BusquedaDicotomica(g_objIdioma.ObjetoBusquedaDicotomica, dr)
            If objErrHnd.IsError() Then Throw objErrHnd.InnerException

            ' If no key matches or the translation is blank, the trimmed input comes back; for
            ' example "Total" with no record returns "Total".
            If dr Is Nothing Then Return strTexto.Trim
            If CStr(dr.Value(CampoIndex.c_TRADUCCION)).Trim() <> "" Then _
                strTexto = CStr(dr.Value(CampoIndex.c_TRADUCCION)).Trim()

            Return strTexto.Trim

        Finally
            If Not g_objIdioma Is Nothing Then g_objIdioma.CerrarFichero()
        End Try
    End Function

End Class
End Namespace
