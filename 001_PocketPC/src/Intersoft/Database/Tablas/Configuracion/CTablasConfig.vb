' Defines three fixed-width configuration tables that are stored as files: file-transfer entries
' keyed by a server code plus a direction letter, FTP server entries keyed by a code, and printer
' entries keyed by a code. Each class lays out its columns by offset and width, then builds a
' clustered index and a search object over the key. Its constructor seeds default rows through
' Inicializado when the table file does not exist yet, and throws if that seeding reports an
' error. Lookups set the search object's key and then search the open file; callers either open
' the file themselves or pass bAbrirFichero so the method opens and closes it around the search.
' The FTP server class also lists every server by reading records by position, and keeps the
' selected position as a company-scope configuration value.
#Region "Imports"

Imports System.IO
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Media
Imports PocketPC.Intersoft.Probe
Imports PocketPC.Intersoft.Strings
Imports PocketPC.Intersoft.Preventa
Imports PocketPC.Intersoft.Preventa.Config
Imports PocketPC.Intersoft.Preventa.Domain
Imports PocketPC.Intersoft.VentasPDA.Domain
Imports System.Math

#End Region

Namespace Intersoft.Database.Tablas.Configuracion


    ''' <summary>
    ''' Each record holds a two-character server code, a direction letter, source and target file
    ''' names and a directory. The code plus the direction form the search key, so one code can
    ''' carry separate import and export entries, as Inicializado does for code "02".
    ''' </summary>
    Public Class CFileTransferData : Inherits Database.Tablas.CFileTable

#Region "Declaraciones"

        ''' <summary>
        ''' Positions of the columns in m_Columnas. Each value is also the column number passed to
        ''' its CFileColumn and used to index rows, so changing a value changes which array slot and
        ''' row field that name reaches.
        ''' </summary>
        Public Enum CampoIndex
            c_COD_FTP = 0
            c_DIRECCION = 1
            c_FICHERO_ORIGEN = 2
            c_FICHERO_DESTINO = 3
            c_DIRECTORIO = 4
        End Enum

        ''' <summary>
        ''' Selects which direction letter BuscarPorCodigo appends to the code: e_Importacion maps
        ''' to "I" and e_Exportacion to "E".
        ''' </summary>
        Public Enum eDireccion As Integer
            e_Importacion = 0 'I se trae a la pda
            e_Exportacion = 1 'E se envia al servidor
        End Enum

        ''' <summary>
        ''' Text search over the first three characters of a record (code plus direction). Every
        ''' insert and lookup in this class shares it, and each one overwrites TextoABuscar before
        ''' use.
        ''' </summary>
        Protected m_BusquedaCodigo As CBusquedaTexto

        ' Extension de los ficheros.
        Protected Shared m_ExtensionFichero As String = "CFG"
        ''' <summary>
        ''' Base name and extension of the table file. NombreFichero passes the base name through
        ''' CConfigDir.NombreFichero before the constructor hands it to the base table.
        ''' </summary>
        Protected Shared m_NombreFichero As String = "FTX"

#End Region

#Region "New"

        ''' <summary>
        ''' Exposes the same search instance this class reuses, so a value a caller leaves in
        ''' TextoABuscar is replaced by the next insert or lookup here.
        ''' </summary>
        Public ReadOnly Property ObjetoBusquedaDicotomica() As CBusquedaTexto
            Get
                Return m_BusquedaCodigo
            End Get
        End Property


        ''' <summary>
        ''' The transfer and server tables share the configuration directory from
        ''' CTablasConfiguracion.Dir, while the printer table uses the application directory.
        ''' </summary>
        Public Shared ReadOnly Property Directorio() As String
            Get
                Return CTablasConfiguracion.Dir
            End Get
        End Property

        Public Shared ReadOnly Property NombreFichero() As String
            Get
                Return PocketPC.Intersoft.Preventa.Config.CConfigDir.NombreFichero(m_NombreFichero, False)
            End Get
        End Property
        ' Constructor.
        '
        Public Sub New()
            ' The base table receives directory, name and extension before any column exists.
            ' Columns, record size, index and search object are set afterwards, and the check on
            ' Ruta comes last because Inicializado uses all of them.
            MyBase.New(Directorio, NombreFichero, m_ExtensionFichero, False)

            Dim ErrDesc As New CErrorDesc

            ' Inicializar la descripcion de las columnas.
            '
            ReDim m_Columnas(5)

            ' Codigo Servidor FTP
            m_Columnas(CFileTransferData.CampoIndex.c_COD_FTP) = _
                New CFileColumn(CFileTransferData.CampoIndex.c_COD_FTP, _
                                0, _
                                2, _
                                DbType.String, _
                                True, _
                                "", _
                                CFileColumn.eAlineacion.Derecha)
            ' Direccion I: Importacion, E: exportacion
            m_Columnas(CFileTransferData.CampoIndex.c_DIRECCION) = _
                New CFileColumn(CFileTransferData.CampoIndex.c_DIRECCION, _
                                2, _
                                1, _
                                DbType.String, _
                                True, _
                                "", _
                                CFileColumn.eAlineacion.Izquierda)
            'Fichero origen
            m_Columnas(CFileTransferData.CampoIndex.c_FICHERO_ORIGEN) = _
                New CFileColumn(CFileTransferData.CampoIndex.c_FICHERO_ORIGEN, _
                                3, _
                                12, _
                                DbType.String, _
                                True, _
                                "", _
                                CFileColumn.eAlineacion.Izquierda)
            'Fichero destino
            m_Columnas(CFileTransferData.CampoIndex.c_FICHERO_DESTINO) = _
                New CFileColumn(CFileTransferData.CampoIndex.c_FICHERO_DESTINO, _
                                15, _
                                12, _
                                DbType.String, _
                                True, _
                                "", _
                                CFileColumn.eAlineacion.Izquierda)
            'Directorio
            m_Columnas(CFileTransferData.CampoIndex.c_DIRECTORIO) = _
                New CFileColumn(CFileTransferData.CampoIndex.c_DIRECTORIO, _
                                27, _
                                260, _
                                DbType.String, _
                                True, _
                                "", _
                                CFileColumn.eAlineacion.Izquierda)

            ' Column offsets are contiguous: each begins where the previous one ends (0+2=2,
            ' 2+1=3, 3+12=15, 15+12=27). The directory column ends at 27+260=287, so a new column
            ' must start at 287, and TamanoRegistro is called only once every column is placed.
            TamanoRegistro(m_TamanoReg)

            ' Inicializar la descripcion de los indices.
            '
            ReDim m_DBIndex(1)

            ' A single clustered index; BuscarPorCodigo reaches it as m_DBIndex(c_COD_FTP), which
            ' is slot 0 because c_COD_FTP is 0. The text search built next starts at offset 0 and
            ' spans the code and direction widths, 2 + 1 = 3 characters, as in "02E".
            m_DBIndex(0) = New CClusteredIndex(Me)

            ' Inicializar los objetos de busqueda.
            '
            m_BusquedaCodigo = New CBusquedaTexto( _
                0, _
                m_Columnas(CFileTransferData.CampoIndex.c_COD_FTP).Ancho + _
                m_Columnas(CFileTransferData.CampoIndex.c_DIRECCION).Ancho)

            ' Only a missing table file triggers seeding; an existing file is left as it is. A
            ' seeding error is turned into an exception, so construction fails instead of
            ' returning an object over an unseeded file.
            If Not System.IO.File.Exists(Ruta) Then
                ErrDesc = CType(Inicializado(), CErrorDesc)
                If ErrDesc.IsError Then
                    Throw New System.Exception(ErrDesc.ToString())
                End If
            End If
        End Sub

#End Region

#Region "Metodos publicos"

        ' Metodo para inicializar la tabla con valores por defecto.
        '
        Public Function Inicializado() As IErrorDesc
            ' Opens or creates the file, inserts one export row and one import row for server code
            ' "02" in key order, and closes the file. The same row object dr is refilled for the
            ' second record after the first has been inserted.
            Dim ErrDesc As New CErrorDesc
            Dim dr As CFileRow
            Dim Descrip As String = GetType(CContadorData).Name & "::Inicializado()"

            Try
                ErrDesc = CType(AbrirFichero(True, FileMode.OpenOrCreate), CErrorDesc)
                If ErrDesc.IsError Then
                    Return ErrDesc
                End If

                ErrDesc = CType(CrearFileRow(dr), CErrorDesc)
                If ErrDesc.IsError Then
                    CerrarFichero()
                    Return ErrDesc
                End If


                dr(CFileTransferData.CampoIndex.c_COD_FTP) = "02"
                dr(CFileTransferData.CampoIndex.c_DIRECCION) = "E"
                ' The export entry sends "ven" plus the company code plus ".zip" from the sales
                ' directory. With the 3-character prefix and the 4-character extension, the name
                ' fits the 12-character file columns only when the company code has at most 5
                ' characters.
                dr(CFileTransferData.CampoIndex.c_FICHERO_ORIGEN) = "ven" & CEmpresaData.CodigoEmpresa & ".zip"
                dr(CFileTransferData.CampoIndex.c_FICHERO_DESTINO) = "ven" & CEmpresaData.CodigoEmpresa & ".zip"
                dr(CFileTransferData.CampoIndex.c_DIRECTORIO) = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_VENTA)

                ' The key joins the stored code and direction, so "02" and "E" give "02E". This
                ' matches the 3-character span of m_BusquedaCodigo, which lets InsertarOrdenado
                ' place the row by key.
                m_BusquedaCodigo.TextoABuscar = CStr(dr.Value(CFileTransferData.CampoIndex.c_COD_FTP) + dr.Value(CFileTransferData.CampoIndex.c_DIRECCION))

                ErrDesc = CType(InsertarOrdenado(dr, m_BusquedaCodigo, True), CErrorDesc)
                If ErrDesc.IsError Then
                    CerrarFichero()
                    Return ErrDesc
                End If

                ' The import entry uses "dat" plus the company code plus ".zip" and the temporary
                ' directory. Its key "02I" differs from the export key only in the direction
                ' letter.
                dr(CFileTransferData.CampoIndex.c_COD_FTP) = "02"
                dr(CFileTransferData.CampoIndex.c_DIRECCION) = "I"
                dr(CFileTransferData.CampoIndex.c_FICHERO_ORIGEN) = "dat" & CEmpresaData.CodigoEmpresa & ".zip"
                dr(CFileTransferData.CampoIndex.c_FICHERO_DESTINO) = "dat" & CEmpresaData.CodigoEmpresa & ".zip"
                dr(CFileTransferData.CampoIndex.c_DIRECTORIO) = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_TEMP)

                m_BusquedaCodigo.TextoABuscar = CStr(dr.Value(CFileTransferData.CampoIndex.c_COD_FTP) + dr.Value(CFileTransferData.CampoIndex.c_DIRECCION))
                ErrDesc = CType(InsertarOrdenado(dr, m_BusquedaCodigo, True), CErrorDesc)
                If ErrDesc.IsError Then
                    CerrarFichero()
                    Return ErrDesc
                End If

            Catch ex As Exception
                ' Exceptions are recorded in ErrDesc with the method description instead of
                ' propagating, so callers see a failure only through the returned IErrorDesc.
                ErrDesc.Publish(ex, Descrip)

            Finally
                ' Runs on every exit, including the early Returns above, so the file is closed
                ' whatever happens after it was opened.
                CerrarFichero()
            End Try
            Return ErrDesc
        End Function

#End Region

#Region "Busqueda por Codigo"

        ' Busqueda de registro por codigo.
        '
        Public Function BuscarPorCodigo(ByVal CodFTP As String, _
                                         ByVal direccion As CFileTransferData.eDireccion, _
                                         ByRef drs As CFileRows, _
                               Optional ByVal bAbrirFichero As Boolean = False) As IErrorDesc

            ' Returns in drs every row whose code and direction match; for example, CodFTP "02"
            ' with e_Exportacion searches for the formatted code followed by "E". When
            ' bAbrirFichero is False, the caller must already have the file open, and it stays
            ' open afterwards.
            Dim ErrDesc As New CErrorDesc
            Dim Descrip As String = "CFileTransferData::BuscarPorCodigo()"

            Try
                ' Abrir el fichero.
                '
                If bAbrirFichero Then
                    ErrDesc = CType(AbrirFichero(True, FileMode.OpenOrCreate), CErrorDesc)

                    If ErrDesc.IsError Then Return ErrDesc
                End If

                ' The code is formatted to its column's width and right alignment, so the key has
                ' the same 3-character shape as stored records before BuscarTodos runs on the
                ' clustered index. A direccion outside the two enum values leaves TextoABuscar as
                ' the previous operation set it.
                Select Case direccion
                    Case eDireccion.e_Importacion
                        ' Codigo a buscar.
                        m_BusquedaCodigo.TextoABuscar = CStr(m_Columnas(CFileTransferData.CampoIndex.c_COD_FTP).FormatToString(CodFTP) & m_Columnas(CFileTransferData.CampoIndex.c_DIRECCION).FormatToString("I"))
                    Case eDireccion.e_Exportacion
                        ' Codigo a buscar.
                        m_BusquedaCodigo.TextoABuscar = CStr(m_Columnas(CFileTransferData.CampoIndex.c_COD_FTP).FormatToString(CodFTP) & m_Columnas(CFileTransferData.CampoIndex.c_DIRECCION).FormatToString("E"))
                End Select

                ' Buscar los registros del codigo y la direccion.
                '
                ErrDesc = CType(m_DBIndex(CFileTransferData.CampoIndex.c_COD_FTP).BuscarTodos(m_BusquedaCodigo, drs), CErrorDesc)

            Catch ex As Exception
                ErrDesc.Publish(ex, Descrip)

            Finally
                ' Closes the file only when this call opened it, so a caller that opened it for
                ' several lookups keeps it open.
                If bAbrirFichero Then CerrarFichero()
            End Try

            Return ErrDesc

        End Function

#End Region

    End Class 'CFileTransferData

    ''' <summary>
    ''' Each record describes one FTP server: code, description, address, port, credentials, an
    ''' ask-files flag, timeout, dial-up connection name, passive flag, longer alternate user and
    ''' address fields, a reserved area and a remote directory, 388 characters in all.
    ''' </summary>
    Public Class CServidorFTPData
        Inherits Database.Tablas.CFileTable

#Region "Declaraciones"

        ''' <summary>
        ''' Values run from 0 upward in declaration order and double as column numbers and
        ''' m_Columnas slots.
        ''' </summary>
        Public Enum CampoIndex
            c_CODIGO = 0
            c_DESCRIPCION
            c_IP_FTP
            c_PUERTO
            c_USUARIO
            c_PASSWORD
            c_ASK_FILES
            c_RX_TIME_OUT
            c_NOMBRE_CONEXION_RAS
            c_PASSIVE
            c_Usuario_Extendido
            c_IP_FTP_Extendido
            c_RESERVADO
            c_DIR_REMOTO
        End Enum

        ''' <summary>
        ''' Field search on the code column, set to a code before each ordered insert or binary
        ''' search.
        ''' </summary>
        Protected m_BusquedaCodigo As CBusquedaCampo

        ' Extension de los ficheros.
        Protected Shared m_ExtensionFichero As String = "CFG"
        Protected Shared m_NombreFichero As String = "FTP"

#End Region

#Region "New"

        Public Shared ReadOnly Property Directorio() As String
            Get
                Return CTablasConfiguracion.Dir
            End Get
        End Property

        Public ReadOnly Property ObjetoBusquedaDicotomica() As CBusquedaCampo
            Get
                Return m_BusquedaCodigo
            End Get
        End Property

        ''' <summary>
        ''' Built like the transfer table's name, by passing the base name "FTP" through
        ''' CConfigDir.NombreFichero.
        ''' </summary>
        Public Shared ReadOnly Property NombreFichero() As String
            Get
                Return PocketPC.Intersoft.Preventa.Config.CConfigDir.NombreFichero(m_NombreFichero, False)
            End Get
        End Property

        ' Constructor.
        '
        Public Sub New()
            ' Same order as the transfer table: base table first, then columns, record size, index
            ' and search object, then seeding if the file at Ruta is absent.
            MyBase.New(Directorio, NombreFichero, m_ExtensionFichero, False)

            Dim ErrDesc As New CErrorDesc

            ' Inicializar la descripcion de las columnas.
            '
            ReDim m_Columnas(14)

            ' Codigo del servidor.
            '
            m_Columnas(CServidorFTPData.CampoIndex.c_CODIGO) = _
                New CFileColumn(CServidorFTPData.CampoIndex.c_CODIGO, _
                                 0, _
                                 2, _
                                 DbType.String, _
                                 True, _
                                 "", _
                                 CFileColumn.eAlineacion.Derecha)

            ' Descripcion.
            '
            m_Columnas(CServidorFTPData.CampoIndex.c_DESCRIPCION) = _
                New CFileColumn(CServidorFTPData.CampoIndex.c_DESCRIPCION, _
                                 2, _
                                 30, _
                                 DbType.String, _
                                 True, _
                                 "", _
                                 CFileColumn.eAlineacion.Izquierda)

            ' Direccion IP FTP
            '
            m_Columnas(CServidorFTPData.CampoIndex.c_IP_FTP) = _
                New CFileColumn(CServidorFTPData.CampoIndex.c_IP_FTP, _
                                 32, _
                                 15, _
                                 DbType.String, _
                                 True, _
                                 "", _
                                 CFileColumn.eAlineacion.Izquierda)

            ' Puerto
            '
            m_Columnas(CServidorFTPData.CampoIndex.c_PUERTO) = _
                New CFileColumn(CServidorFTPData.CampoIndex.c_PUERTO, _
                                 47, _
                                 5, _
                                 DbType.Int32, _
                                 True, _
                                 "", _
                                 CFileColumn.eAlineacion.Derecha)

            ' Usuario
            '
            m_Columnas(CServidorFTPData.CampoIndex.c_USUARIO) = _
                New CFileColumn(CServidorFTPData.CampoIndex.c_USUARIO, _
                                 52, _
                                 10, _
                                 DbType.String, _
                                 True, _
                                 "", _
                                 CFileColumn.eAlineacion.Izquierda)


            ' Password
            '
            m_Columnas(CServidorFTPData.CampoIndex.c_PASSWORD) = _
                New CFileColumn(CServidorFTPData.CampoIndex.c_PASSWORD, _
                                 62, _
                                 10, _
                                 DbType.String, _
                                 True, _
                                 "", _
                                 CFileColumn.eAlineacion.Izquierda)


            ' Ask files
            '
            m_Columnas(CServidorFTPData.CampoIndex.c_ASK_FILES) = _
                New CFileColumn(CServidorFTPData.CampoIndex.c_ASK_FILES, _
                                 72, _
                                 1, _
                                 DbType.String, _
                                 True, _
                                 "", _
                                 CFileColumn.eAlineacion.Izquierda)

            ' Timeout
            '
            m_Columnas(CServidorFTPData.CampoIndex.c_RX_TIME_OUT) = _
                New CFileColumn(CServidorFTPData.CampoIndex.c_RX_TIME_OUT, _
                                 73, _
                                 4, _
                                 DbType.Int32, _
                                 True, _
                                 "2000", _
                                 CFileColumn.eAlineacion.Derecha)

            ' Nombre conexion RAS
            '
            m_Columnas(CServidorFTPData.CampoIndex.c_NOMBRE_CONEXION_RAS) = _
                New CFileColumn(CServidorFTPData.CampoIndex.c_NOMBRE_CONEXION_RAS, _
                                 77, _
                                 20, _
                                 DbType.String, _
                                 True, _
                                 "", _
                                 CFileColumn.eAlineacion.Izquierda)

            ' Passive
            '
            m_Columnas(CServidorFTPData.CampoIndex.c_PASSIVE) = _
                New CFileColumn(CServidorFTPData.CampoIndex.c_PASSIVE, _
                                 97, _
                                 1, _
                                 DbType.String, _
                                 True, _
                                 "S", _
                                 CFileColumn.eAlineacion.Izquierda)

            ' Usuario Extendido
            '
            m_Columnas(CServidorFTPData.CampoIndex.c_Usuario_Extendido) = _
                New CFileColumn(CServidorFTPData.CampoIndex.c_Usuario_Extendido, _
                                 98, _
                                 62, _
                                 DbType.String, _
                                 True, "", _
                                 CFileColumn.eAlineacion.Izquierda)

            ' Direccion IP FTP Extendido
            '
            m_Columnas(CServidorFTPData.CampoIndex.c_IP_FTP_Extendido) = _
                New CFileColumn(CServidorFTPData.CampoIndex.c_IP_FTP_Extendido, _
                                 160, _
                                 50, _
                                 DbType.String, _
                                 True, "", _
                                 CFileColumn.eAlineacion.Izquierda)

            ' Reservado
            '
            m_Columnas(CServidorFTPData.CampoIndex.c_RESERVADO) = _
                New CFileColumn(CServidorFTPData.CampoIndex.c_RESERVADO, _
                                 210, _
                                 50, _
                                 DbType.String, _
                                 True, "", _
                                 CFileColumn.eAlineacion.Izquierda)

            ' Directorio remoto
            '
            m_Columnas(CServidorFTPData.CampoIndex.c_DIR_REMOTO) = _
                New CFileColumn(CServidorFTPData.CampoIndex.c_DIR_REMOTO, _
                                 260, _
                                 128, _
                                 DbType.String, _
                                 True, "", _
                                 CFileColumn.eAlineacion.Izquierda)
            ' Offsets are contiguous, each column starting where the previous one ends; for
            ' example 77 + 20 = 97 for the passive flag, and 98 + 62 = 160 where the extended
            ' address begins. The remote directory ends at 260 + 128 = 388, where any new column
            ' must begin. Port and timeout are Int32 columns stored in 5 and 4 characters; the
            ' timeout defaults to "2000" and the passive flag to "S".
            TamanoRegistro(m_TamanoReg)


            ' Inicializar la descripcion de los indices.
            '
            ReDim m_DBIndex(1)

            ' One clustered index, then a search object bound to the 2-character code column, so
            ' lookups compare whole codes such as "01".
            m_DBIndex(0) = New CClusteredIndex(Me)

            ' Inicializar los objetos de busqueda.
            '
            m_BusquedaCodigo = New CBusquedaCampo(m_Columnas(CServidorFTPData.CampoIndex.c_CODIGO))

            ' Seeds one default server when the file is missing; a seeding error aborts
            ' construction with an exception.
            If Not System.IO.File.Exists(Ruta) Then
                ErrDesc = CType(Inicializado(), CErrorDesc)
                If ErrDesc.IsError Then
                    Throw New System.Exception(ErrDesc.ToString())
                End If
            End If
        End Sub

#End Region

#Region "Metodos publicos"

        ' Metodo para inicializar la tabla con valores por defecto.
        '
        Public Function Inicializado() As IErrorDesc
            ' Opens or creates the file and inserts a single server with code "01" on port 21, the
            ' standard FTP control port, with a receive timeout of 1500 instead of the column
            ' default of 2000. Fields not assigned here keep the values the row came with from
            ' CrearFileRow.
            Dim ErrDesc As New CErrorDesc
            Dim dr As CFileRow
            Dim Descrip As String = GetType(CContadorData).Name & "::Inicializado()"

            Try
                ErrDesc = CType(AbrirFichero(True, FileMode.OpenOrCreate), CErrorDesc)
                If ErrDesc.IsError Then
                    Return ErrDesc
                End If

                ErrDesc = CType(CrearFileRow(dr), CErrorDesc)
                If ErrDesc.IsError Then
                    CerrarFichero()
                    Return ErrDesc
                End If

                dr(CServidorFTPData.CampoIndex.c_CODIGO) = "01"
                dr(CServidorFTPData.CampoIndex.c_DESCRIPCION) = "Servidor FTP 1"
                dr(CServidorFTPData.CampoIndex.c_IP_FTP) = "192.168.0.1"
                dr(CServidorFTPData.CampoIndex.c_PUERTO) = 21
                dr(CServidorFTPData.CampoIndex.c_USUARIO) = "usuario"
                dr(CServidorFTPData.CampoIndex.c_PASSWORD) = "<PASSWORD>"
                dr(CServidorFTPData.CampoIndex.c_ASK_FILES) = "Z"
                dr(CServidorFTPData.CampoIndex.c_RX_TIME_OUT) = 1500
                ' The search value is taken from the row itself, so InsertarOrdenado positions the
                ' record by its code.
                m_BusquedaCodigo.Valor = dr.Value(CServidorFTPData.CampoIndex.c_CODIGO)

                ErrDesc = CType(InsertarOrdenado(dr, m_BusquedaCodigo, False), CErrorDesc)
                If ErrDesc.IsError Then Return ErrDesc

            Catch ex As Exception
                ErrDesc.Publish(ex, Descrip)

            Finally
                ' Closes the file on every exit, including the early Returns above.
                CerrarFichero()
            End Try
            Return ErrDesc
        End Function

        ''' <summary>
        ''' Creates its own table instance, whose constructor may seed the file, then opens it and
        ''' reads records at positions 0, 1, 2 and so on until LeerAleatorio yields no row,
        ''' appending each one to a fresh drs. A read error returns at once, with drs holding the
        ''' rows read so far. The instance is disposed in Finally in every case.
        ''' </summary>
        Public Shared Function BuscarServidores(ByRef drs As CFileRows) As IErrorDesc
            Dim ErrDesc As New CErrorDesc
            Dim Descrip As String = "CServidorData::BuscarServidores()"
            Dim i As Integer
            Dim dr As CFileRow
            Dim CliData As CServidorFTPData
            Try
                CliData = New CServidorFTPData
                ErrDesc = CType(CliData.AbrirFichero(True, FileMode.OpenOrCreate), CErrorDesc)
                If ErrDesc.IsError Then Return ErrDesc

                ' Any list passed in is replaced, not cleared, so rows are never appended to the
                ' caller's previous list.
                If Not drs Is Nothing Then drs = Nothing
                drs = New CFileRows

                i = 0
                ' While 1 converts to True, so the loop ends only through Exit While, when no row
                ' comes back at position i, or through a Return on error. With three records,
                ' positions 0 to 2 are added and the read at position 3 ends the loop.
                While 1
                    ErrDesc = CType(CliData.LeerAleatorio(i, dr), CErrorDesc)
                    If ErrDesc.IsError Then Return ErrDesc

                    If dr Is Nothing Then Exit While
                    drs.Agregar(dr)
                    i += 1
                End While


            Catch ex As Exception
                ErrDesc.Publish(ex, Descrip)

            Finally
                ' CliData is still Nothing if the constructor threw, so this check skips Dispose
                ' in that case.
                If Not CliData Is Nothing Then
                    CliData.Dispose()
                    CliData = Nothing
                End If
            End Try

            Return ErrDesc

        End Function

        ''' <summary>
        ''' Reads the selected server position stored under the key "FTPPos" in company-scope
        ''' configuration data, passing "0" as the default, and converts it to an integer. Text that
        ''' is not a valid integer raises an exception that is published, and Pos keeps its previous
        ''' value.
        ''' </summary>
        Public Shared Function GetPosServidorSeleccionado(ByRef Pos As Integer) As IErrorDesc
            Dim ErrDesc As New CErrorDesc
            Dim Descrip As String = "CServidorFTPData::PosServidorSeleccionado()"
            Dim strPos As String
            Try
                ErrDesc = CDatosConfigData.BuscarValor(CDatosConfigData.AmbitoTabla.eDatosEmpresa, _
                                                        "FTPPos", _
                                                        "0", _
                                                        strPos, _
                                                        False)

                If ErrDesc.IsError Then Return ErrDesc

                Pos = Convert.ToInt32(strPos)

            Catch ex As Exception
                ErrDesc.Publish(ex, Descrip)
            End Try
            Return ErrDesc
        End Function

        ''' <summary>
        ''' Stores Pos as text under the same "FTPPos" key that GetPosServidorSeleccionado reads, so
        ''' setting 2 writes "2" and a later Get returns 2.
        ''' </summary>
        Public Shared Function SetPosServidorSeleccionado(ByVal Pos As Integer) As IErrorDesc
            Dim ErrDesc As New CErrorDesc
            Dim Descrip As String = "CServidorFTPData::SetPosServidorSeleccionado(" & CStr(Pos) & ")"
            Try
                ErrDesc = CDatosConfigData.GuardarValor(CDatosConfigData.AmbitoTabla.eDatosEmpresa, _
                                                        "FTPPos", _
                                                        Pos.ToString())

                If ErrDesc.IsError Then Return ErrDesc

            Catch ex As Exception
                ErrDesc.Publish(ex, Descrip)
            End Try
            Return ErrDesc
        End Function

        ' Busqueda de registro por codigo.
        '
        Public Function BuscarPorCodigo(ByVal Codigo As String, _
                                        ByRef dr As CFileRow, _
                               Optional ByVal bAbrirFichero As Boolean = False) As IErrorDesc
            ' Binary search by code, so the file must stay sorted by code; the ordered inserts in
            ' Inicializado maintain that order. When bAbrirFichero is False, the caller must have
            ' opened the file. dr receives whatever BusquedaDicotomica returns for the code.
            Dim ErrDesc As New CErrorDesc
            Dim Descrip As String = "CFormaPagoData::BuscarPorCodigo('" & Codigo & "')"

            Try
                ' Abrir el fichero.
                '
                If bAbrirFichero Then
                    ErrDesc = CType(AbrirFichero(True, FileMode.OpenOrCreate), CErrorDesc)

                    If ErrDesc.IsError Then Return ErrDesc
                End If

                ' Codigo a buscar.
                m_BusquedaCodigo.Valor = Codigo
                ' Buscar el servidor seleccionado.
                ErrDesc = CType(BusquedaDicotomica(m_BusquedaCodigo, dr), CErrorDesc)

            Catch ex As Exception
                ErrDesc.Publish(ex, Descrip)

            Finally
                ' Closes only a file that this call opened.
                If bAbrirFichero Then CerrarFichero()
            End Try

            Return ErrDesc

        End Function

        ''' <summary>
        ''' Prefers the 10-character user column and falls back to the 62-character extended user
        ''' only when the short one is blank after trimming. For example, a user of spaces with an
        ''' extended user "ftpuser" returns "ftpuser". A Nothing row gives an empty string.
        ''' </summary>
        Public Shared Function NombreUsuario(ByVal drServidor As CFileRow) As String
            If drServidor Is Nothing Then
                Return ""
            Else
                If CType(drServidor.Value(CServidorFTPData.CampoIndex.c_USUARIO), String).Trim.Length > 0 Then
                    Return CType(drServidor.Value(CServidorFTPData.CampoIndex.c_USUARIO), String).Trim
                Else
                    Return CType(drServidor.Value(CServidorFTPData.CampoIndex.c_Usuario_Extendido), String).Trim
                End If
            End If
        End Function

        ''' <summary>
        ''' Same fallback for the address: the 15-character column, long enough for a dotted
        ''' four-part numeric address, is used when it has non-blank text; otherwise the
        ''' 50-character extended column is used. A Nothing row gives an empty string.
        ''' </summary>
        Public Shared Function IP_FTP(ByVal drServidor As CFileRow) As String
            If drServidor Is Nothing Then
                Return ""
            Else
                If CType(drServidor.Value(CServidorFTPData.CampoIndex.c_IP_FTP), String).Trim.Length > 0 Then
                    Return CType(drServidor.Value(CServidorFTPData.CampoIndex.c_IP_FTP), String).Trim
                Else
                    Return CType(drServidor.Value(CServidorFTPData.CampoIndex.c_IP_FTP_Extendido), String).Trim
                End If
            End If
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Each printer record holds a code, description, port name, port parameters, a block size, a
    ''' wait between blocks and a reserved area, 89 characters in all. Unlike the other two tables,
    ''' its file lives in the application directory under the unmodified name "PTR".
    ''' </summary>
    Public Class CImpresoraData
        Inherits Database.Tablas.CFileTable

#Region "Declaraciones"

        Public Enum CampoIndex
            c_CODIGO = 0
            c_DESCRIPCION
            c_PUERTO
            c_PARAMS
            c_BLOQUE
            c_BLOQUE_ESPERA
            c_RESERVADO
        End Enum

        ''' <summary>
        ''' Field search on the 2-character code column, set before each ordered insert and each
        ''' binary search.
        ''' </summary>
        Protected m_BusquedaCodigo As CBusquedaCampo

        ' Extension de los ficheros.
        Protected Shared m_ExtensionFichero As String = "CFG"
        Protected Shared m_NombreFichero As String = "PTR"

#End Region

#Region "New"

        Public Shared ReadOnly Property Directorio() As String
            Get
                Return CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_APP)
            End Get
        End Property

        Public ReadOnly Property ObjetoBusquedaDicotomica() As CBusquedaCampo
            Get
                Return m_BusquedaCodigo
            End Get
        End Property

        ''' <summary>
        ''' Returns the base name as is, without the CConfigDir.NombreFichero step that the other
        ''' two tables apply.
        ''' </summary>
        Public Shared ReadOnly Property NombreFichero() As String
            Get
                Return m_NombreFichero
            End Get
        End Property
        ' Constructor.
        '
        Public Sub New()
            MyBase.New(Directorio, NombreFichero, m_ExtensionFichero, False)

            Dim ErrDesc As New CErrorDesc

            ' Inicializar la descripcion de las columnas.
            '
            ReDim m_Columnas(7)

            ' Codigo.
            '
            m_Columnas(CImpresoraData.CampoIndex.c_CODIGO) = _
                New CFileColumn(CImpresoraData.CampoIndex.c_CODIGO, _
                                 0, _
                                 2, _
                                 DbType.String, _
                                 True, _
                                 "", _
                                 CFileColumn.eAlineacion.Derecha)

            ' Descripcion.
            '
            m_Columnas(CImpresoraData.CampoIndex.c_DESCRIPCION) = _
                New CFileColumn(CImpresoraData.CampoIndex.c_DESCRIPCION, _
                                 2, _
                                 30, _
                                 DbType.String, _
                                 True, _
                                 "", _
                                 CFileColumn.eAlineacion.Izquierda)

            ' Puerto
            '
            m_Columnas(CImpresoraData.CampoIndex.c_PUERTO) = _
                New CFileColumn(CImpresoraData.CampoIndex.c_PUERTO, _
                                 32, _
                                 5, _
                                 DbType.String, _
                                 True, _
                                 "", _
                                 CFileColumn.eAlineacion.Izquierda)

            ' Parametros
            '
            m_Columnas(CImpresoraData.CampoIndex.c_PARAMS) = _
                New CFileColumn(CImpresoraData.CampoIndex.c_PARAMS, _
                                 37, _
                                 30, _
                                 DbType.String, _
                                 True, _
                                 "", _
                                 CFileColumn.eAlineacion.Izquierda)

            ' Bloque
            '
            m_Columnas(CImpresoraData.CampoIndex.c_BLOQUE) = _
                New CFileColumn(CImpresoraData.CampoIndex.c_BLOQUE, _
                                 67, _
                                 6, _
                                 DbType.Int32, _
                                 True, _
                                 "0", _
                                 CFileColumn.eAlineacion.Derecha)


            ' Espera entre bloques
            '
            m_Columnas(CImpresoraData.CampoIndex.c_BLOQUE_ESPERA) = _
                New CFileColumn(CImpresoraData.CampoIndex.c_BLOQUE_ESPERA, _
                                 73, _
                                 6, _
                                 DbType.Int32, _
                                 True, _
                                 "0", _
                                 CFileColumn.eAlineacion.Derecha)


            ' Reservado
            '
            m_Columnas(CImpresoraData.CampoIndex.c_RESERVADO) = _
                New CFileColumn(CImpresoraData.CampoIndex.c_RESERVADO, _
                                 79, _
                                 10, _
                                 DbType.String, _
                                 False, "", _
                                 CFileColumn.eAlineacion.Izquierda)


            ' Offsets are contiguous (32 + 5 = 37, 37 + 30 = 67, 67 + 6 = 73, 73 + 6 = 79), and
            ' the reserved column ends at 79 + 10 = 89. Block and wait are Int32 columns of 6
            ' characters defaulting to "0", and the reserved column is the only one built with
            ' False as its fifth argument.
            TamanoRegistro(m_TamanoReg)


            ' Inicializar la descripcion de los indices.
            '
            ReDim m_DBIndex(1)

            ' One clustered index, then the code search used by both Inicializado and
            ' BuscarPorCodigo.
            m_DBIndex(0) = New CClusteredIndex(Me)

            ' Inicializar los objetos de busqueda.
            '
            m_BusquedaCodigo = New CBusquedaCampo(m_Columnas(CImpresoraData.CampoIndex.c_CODIGO))

            ' A missing file is seeded with two default printers; a seeding error becomes an
            ' exception, so construction fails.
            If Not System.IO.File.Exists(Ruta) Then
                ErrDesc = CType(Inicializado(), CErrorDesc)
                If ErrDesc.IsError Then
                    Throw New System.Exception(ErrDesc.ToString())
                End If
            End If
        End Sub

#End Region

#Region "Metodos publicos"


        ' Metodo para inicializar la tabla con valores por defecto.
        '
        Public Function Inicializado() As IErrorDesc
            ' Inserts two printers in code order: "01" on serial port BSP2 with "19200,n,8,1" as
            ' its port parameters (speed, parity, data bits, stop bits), and "02" on IrDA with
            ' none. Both get block 10 and wait 100. Because dr is reused, every field, including
            ' the empty reserved one, is assigned again for the second row.
            Dim ErrDesc As New CErrorDesc
            Dim dr As CFileRow
            Dim Descrip As String = GetType(CContadorData).Name & "::Inicializado()"

            Try
                ErrDesc = CType(AbrirFichero(True, FileMode.OpenOrCreate), CErrorDesc)
                If ErrDesc.IsError Then Return ErrDesc

                ErrDesc = CType(CrearFileRow(dr), CErrorDesc)
                ' Early Returns still pass through Finally, so the file is closed on every error
                ' path.
                If ErrDesc.IsError Then Return ErrDesc

                dr(CImpresoraData.CampoIndex.c_CODIGO) = "01"
                dr(CImpresoraData.CampoIndex.c_DESCRIPCION) = "Impresora Serie"
                dr(CImpresoraData.CampoIndex.c_PUERTO) = "BSP2"
                dr(CImpresoraData.CampoIndex.c_PARAMS) = "19200,n,8,1"
                dr(CImpresoraData.CampoIndex.c_BLOQUE) = 10
                dr(CImpresoraData.CampoIndex.c_BLOQUE_ESPERA) = 100
                dr(CImpresoraData.CampoIndex.c_RESERVADO) = ""
                m_BusquedaCodigo.Valor = dr.Value(CImpresoraData.CampoIndex.c_CODIGO)

                ErrDesc = CType(InsertarOrdenado(dr, m_BusquedaCodigo, False), CErrorDesc)
                If ErrDesc.IsError Then Return ErrDesc

                dr(CImpresoraData.CampoIndex.c_CODIGO) = "02"
                dr(CImpresoraData.CampoIndex.c_DESCRIPCION) = "Impresora Infrarrojo"
                dr(CImpresoraData.CampoIndex.c_PUERTO) = "IrDA"
                dr(CImpresoraData.CampoIndex.c_PARAMS) = ""
                dr(CImpresoraData.CampoIndex.c_BLOQUE) = 10
                dr(CImpresoraData.CampoIndex.c_BLOQUE_ESPERA) = 100
                dr(CImpresoraData.CampoIndex.c_RESERVADO) = ""
                m_BusquedaCodigo.Valor = dr.Value(CImpresoraData.CampoIndex.c_CODIGO)

                ErrDesc = CType(InsertarOrdenado(dr, m_BusquedaCodigo, False), CErrorDesc)
                If ErrDesc.IsError Then Return ErrDesc

            Catch ex As Exception
                ErrDesc.Publish(ex, Descrip)

            Finally
                CerrarFichero()
            End Try
            Return ErrDesc
        End Function

        ' Busqueda de registro por codigo.
        '
        Public Function BuscarPorCodigo(ByVal Codigo As String, _
                                        ByRef dr As CFileRow, _
                               Optional ByVal bAbrirFichero As Boolean = False) As IErrorDesc
            ' Same pattern as the server lookup: set the code, run the binary search over the
            ' code-sorted file, and close the file only when bAbrirFichero made this call open it.
            Dim ErrDesc As New CErrorDesc
            Dim Descrip As String = "CImpresoraData::BuscarPorCodigo('" & Codigo & "')"

            Try
                ' Abrir el fichero.
                '
                If bAbrirFichero Then
                    ErrDesc = CType(AbrirFichero(True, FileMode.OpenOrCreate), CErrorDesc)

                    If ErrDesc.IsError Then Return ErrDesc
                End If

                ' Codigo a buscar.
                m_BusquedaCodigo.Valor = Codigo
                ' Buscar la impresora seleccionada.
                ErrDesc = CType(BusquedaDicotomica(m_BusquedaCodigo, dr), CErrorDesc)

            Catch ex As Exception
                ErrDesc.Publish(ex, Descrip)

            Finally
                If bAbrirFichero Then CerrarFichero()
            End Try

            Return ErrDesc

        End Function

#End Region

    End Class

End Namespace
