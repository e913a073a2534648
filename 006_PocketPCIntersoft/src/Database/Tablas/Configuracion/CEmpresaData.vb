Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Preventa.Config

Namespace Database.Tablas.Configuracion

''' <summary>
''' Companies, EMP.CFG in the application folder, keyed by a 2-character code. The selected
''' company's row is kept in the Shared Empresa and gives the company folders and decimals.
''' </summary>
Public Class CEmpresaData
    Inherits CFileTable

    ''' <summary>
    ''' c_DATOS_PATH through c_DATOS_PATH_CONFIG must stay consecutive. The constructor's loop
    ''' computes each folder column's offset from its distance to c_DATOS_PATH.
    ''' </summary>
    Public Enum CampoIndex
        c_CODIGO = 0
        c_NOMBRE = 1
        c_DATOS_PATH = 2
        c_DATOS_PATH_DATOS = 3
        c_DATOS_PATH_FIRMA = 4
        c_DATOS_PATH_IMAGEN = 5
        c_DATOS_PATH_TEMP = 6
        c_DATOS_PATH_VENTA = 7
        c_DATOS_PATH_CONFIG = 8
        c_NUM_DECIMALES_1 = 9
        c_NUM_DECIMALES_2 = 10
    End Enum

    Protected m_BusquedaCodigo As CBusquedaCampo
    Protected Shared m_ExtensionFichero As String = "CFG"
    Protected Shared m_NombreFichero As String = "EMP"
    ''' <summary>
    ''' One selected-company row is shared by all instances and set through Empresa. CodigoEmpresa
    ''' returns "" when no company is selected. DatosPath, NumDecimales1/2 and both Format functions
    ''' read the row directly, so a company must be selected before they are called.
    ''' </summary>
    Protected Shared m_drEmpresa As CFileRow = Nothing

    Public Shared ReadOnly Property Directorio() As String
        Get
            Return CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_APP)
        End Get
    End Property

    ''' <summary>The selected company, Nothing when none is selected.</summary>
    Public Shared Property Empresa() As CFileRow
        Get
            Return m_drEmpresa
        End Get
        Set(ByVal Value As CFileRow)
            m_drEmpresa = Value
        End Set
    End Property

    Public Shared ReadOnly Property CodigoEmpresa() As String
        Get
            If m_drEmpresa Is Nothing Then Return ""
            ' Trimmed because the stored code is padded to its fixed 2-character width.
            Return CStr(m_drEmpresa.Value(CampoIndex.c_CODIGO)).Trim
        End Get
    End Property

    ''' <summary>A folder column of the selected company; "" means the default folder.</summary>
    Public Shared ReadOnly Property DatosPath(ByVal Campo As CampoIndex) As String
        Get
            ' Any CampoIndex works here, but only the seven folder columns hold paths. Trim turns
            ' an all-blank field into "", the default-folder case.
            Return CStr(m_drEmpresa.Value(Campo)).Trim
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
        Dim i As Integer

        ' Record layout: code 0-1, name 2-31, seven folders of 128 characters at 32-927, and the
        ' two decimals fields at 928 and 929.
        ReDim m_Columnas(11)
        m_Columnas(CampoIndex.c_CODIGO) = New CFileColumn(CampoIndex.c_CODIGO, 0, 2, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_NOMBRE) = New CFileColumn(CampoIndex.c_NOMBRE, 2, 30, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)
        ' Seven folders of 128 characters from position 32: the company root, then the overrides
        ' of its datos, firma, imagen, temp, venta and config folders.
        For i = CampoIndex.c_DATOS_PATH To CampoIndex.c_DATOS_PATH_CONFIG
            ' Offset example: c_DATOS_PATH_FIRMA (4) starts at 32 + (4-2)*128 = 288, and
            ' c_DATOS_PATH_CONFIG (8) starts at 32 + 6*128 = 800, ending at 927, just before the
            ' first decimals field.
            m_Columnas(i) = New CFileColumn(i, 32 + (i - CampoIndex.c_DATOS_PATH) * 128, 128, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
        Next
        ' Each decimals field is one character wide with default text "2", so it holds a single
        ' digit.
        m_Columnas(CampoIndex.c_NUM_DECIMALES_1) = New CFileColumn(CampoIndex.c_NUM_DECIMALES_1, 928, 1, DbType.Int32, True, "2", CFileColumn.eAlineacion.Derecha)
        m_Columnas(CampoIndex.c_NUM_DECIMALES_2) = New CFileColumn(CampoIndex.c_NUM_DECIMALES_2, 929, 1, DbType.Int32, True, "2", CFileColumn.eAlineacion.Derecha)
        TamanoRegistro(m_TamanoReg)

        ReDim m_DBIndex(1)
        m_DBIndex(0) = New CClusteredIndex(Me)
        m_BusquedaCodigo = New CBusquedaCampo(m_Columnas(CampoIndex.c_CODIGO))

        ' As in the other configuration tables, a missing file gets the default row, and a failure
        ' becomes an exception thrown from the constructor.
        If System.IO.File.Exists(Ruta) = False Then
            ErrRet = Inicializado()
            If ErrRet.IsError Then Throw New Exception(ErrRet.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Writes the default company 01, whose folders hang from "01" in the application folder.
    ''' </summary>
    Public Function Inicializado() As IErrorDesc
        Dim ErrRet As New CErrorDesc
        Dim Dr As CFileRow
        Try
            ErrRet = AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If ErrRet.IsError Then Return ErrRet
            ErrRet = CrearFileRow(Dr)
            If ErrRet.IsError Then Return ErrRet
            Dr.Value(CampoIndex.c_CODIGO) = "01"
            Dr.Value(CampoIndex.c_NOMBRE) = "EMPRESA 01"
            ' Only the company root is set: the application folder followed by "01\". The six
            ' override columns are left empty, meaning default folders.
            Dr.Value(CampoIndex.c_DATOS_PATH) = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_APP) & "01\"
            m_BusquedaCodigo.Valor = "01"
            ErrRet = InsertarOrdenado(Dr, m_BusquedaCodigo, False)
        Catch ex As Exception
            ErrRet.Publish(ex, "CEmpresaData::Inicializado()")
        Finally
            CerrarFichero()
        End Try
        Return ErrRet
    End Function

    ''' <summary>
    ''' Same contract as the other tables: dr is cleared first and stays Nothing when the code is
    ''' absent. bAbrirFichero decides whether this call opens and closes the file itself.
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
            ErrRet.Publish(ex, "CEmpresaData::BuscarPorCodigo('" & Codigo & "')")
        Finally
            If bAbrirFichero Then CerrarFichero()
        End Try
        Return ErrRet
    End Function

    ''' <summary>
    ''' Converts the stored one-digit field to an integer; it needs a selected company.
    ''' </summary>
    Public Shared Function NumDecimales1() As Integer
        Return CInt(m_drEmpresa.Value(CampoIndex.c_NUM_DECIMALES_1))
    End Function

    Public Shared Function NumDecimales2() As Integer
        Return CInt(m_drEmpresa.Value(CampoIndex.c_NUM_DECIMALES_2))
    End Function

    ''' <summary>An amount with the company's first number of decimals, e.g. 12.5 as "12.50".</summary>
    Public Shared Function FormatImporte(ByVal Valor As Decimal) As String
        Return Formatear(Valor, NumDecimales1())
    End Function

    ''' <summary>An amount with the company's second number of decimals.</summary>
    Public Shared Function FormatImporteTemp(ByVal Valor As Decimal) As String
        Return Formatear(Valor, NumDecimales2())
    End Function

    Private Shared Function Formatear(ByVal Valor As Decimal, ByVal NumDigitos As Integer) As String
        ' Zero or a negative count gives a whole number with no decimal point.
        If NumDigitos <= 0 Then Return Valor.ToString("0")
        ' The mask is "0." followed by NumDigitos zeros. Example: 3 gives "0.000", so 12.5 becomes
        ' "12.500".
        Return Valor.ToString("0." & New String("0"c, NumDigitos))
    End Function
End Class

End Namespace
