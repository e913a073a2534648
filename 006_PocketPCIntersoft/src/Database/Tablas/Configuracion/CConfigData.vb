' Defines three fixed-width record tables kept in CFG files: file-transfer entries, FTP servers
' and printers, each built on CFileTable. Each constructor first gives the base class the
' directory, file name and extension, then lays out its columns by offset and width, sizes the
' record, builds one clustered index and a search object over the key. If the file does not yet
' exist at Ruta, the constructor seeds default rows through Inicializado and throws if that fails.
' Lookups either use a file the caller already opened or open and close it themselves when
' bAbrirFichero is True. The chosen FTP server position is stored apart, as the "FTPPos" value in
' CDatosConfigData.
Namespace Database.Tablas.Configuracion

    ''' <summary>
    ''' Table of transfer entries keyed by a 2-character code plus a 1-character direction, where
    ''' each row pairs a source file name with a destination name and a local directory.
    ''' </summary>
    Public Class CFileTransferData
        Inherits PocketPC.Intersoft.Database.CFileTable

        ''' <summary>
        ''' These values index m_Columnas directly, so they must stay in the same order as the
        ''' columns built in the constructor.
        ''' </summary>
        Public Enum CampoIndex
            c_COD_FTP = 0
            c_DIRECCION = 1
            c_FICHERO_ORIGEN = 2
            c_FICHERO_DESTINO = 3
            c_DIRECTORIO = 4
        End Enum

        ''' <summary>
        ''' BuscarPorCodigo turns e_Importacion into "I" and e_Exportacion into "E", which are the
        ''' letters stored in the c_DIRECCION column.
        ''' </summary>
        Public Enum eDireccion
            e_Importacion = 0
            e_Exportacion = 1
        End Enum

        ' datos
        Protected m_BusquedaCodigo As Database.Busqueda.CBusquedaTexto
        ''' <summary>
        ''' Shared fields, so every instance shares the same file name and extension that are handed
        ''' to the base constructor.
        ''' </summary>
        Protected Shared m_ExtensionFichero As String = "CFG"
        Protected Shared m_NombreFichero As String = "FTX"

        Public Shared ReadOnly Property Directorio() As String
            Get
                Return CTablasConfiguracion.Dir
            End Get
        End Property

        Public Shared ReadOnly Property NombreFichero() As String
            Get
                ' The table name is passed through CConfigDir.NombreFichero, and the base
                ' constructor uses whatever that returns as the file name.
                Return Preventa.Config.CConfigDir.NombreFichero(m_NombreFichero, False)
            End Get
        End Property

#Region "Propiedades"

        Public ReadOnly Property ObjetoBusquedaDicotomica() As Database.Busqueda.CBusquedaTexto
            Get
                Return Me.m_BusquedaCodigo
            End Get
        End Property

#End Region

#Region "Constructor"

        Public Sub New()
            MyBase.New(CFileTransferData.Directorio, CFileTransferData.NombreFichero, CFileTransferData.m_ExtensionFichero, False)
            Dim ErrRet As New Errors.CErrorDesc
            ' Columns are contiguous: offsets 0, 2, 3, 15, 27 with widths 2, 1, 12, 12, 260, so
            ' each offset is the previous offset plus its width and the row data ends at character
            ' 287.
            Me.m_Columnas = New Database.CFileColumn(5) {}
            Me.m_Columnas(0) = New Database.CFileColumn(0, 0, 2, DbType.String, True, "", Database.CFileColumn.eAlineacion.Derecha)
            Me.m_Columnas(1) = New Database.CFileColumn(1, 2, 1, DbType.String, True, "", Database.CFileColumn.eAlineacion.Izquierda)
            Me.m_Columnas(2) = New Database.CFileColumn(2, 3, 12, DbType.String, True, "", Database.CFileColumn.eAlineacion.Izquierda)
            Me.m_Columnas(3) = New Database.CFileColumn(3, 15, 12, DbType.String, True, "", Database.CFileColumn.eAlineacion.Izquierda)
            Me.m_Columnas(4) = New Database.CFileColumn(4, 27, 260, DbType.String, True, "", Database.CFileColumn.eAlineacion.Izquierda)
            ' Called only after every column is defined, storing the computed size in m_TamanoReg.
            TamanoRegistro(Me.m_TamanoReg)
            Me.m_DBIndex = New Database.IFileIndexBase(1) {}
            Me.m_DBIndex(0) = New Database.CClusteredIndex(Me)
            ' Indices de busqueda
            Me.m_BusquedaCodigo = New Busqueda.CBusquedaTexto(0, Me.m_Columnas(0).Ancho + Me.m_Columnas(1).Ancho)
            ' Seeding happens only when the file is missing, so an existing file, even an empty
            ' one, is left untouched.
            If System.IO.File.Exists(Me.Ruta) = False Then
                ErrRet = Me.Inicializado
                If ErrRet.IsError Then
                    Throw New Exception(ErrRet.ToString)
                End If
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Opens the file with OpenOrCreate, creates one row object and reuses it for two inserts:
        ''' an export row ("02", "E") pointing at the sales directory and an import row ("02", "I")
        ''' pointing at the temp directory. Each row's 3-character key is set before
        ''' InsertarOrdenado so the row goes into key order. The Finally block closes the file on
        ''' every path, including the early returns.
        ''' </summary>
        Public Function Inicializado() As Errors.IErrorDesc
            Dim Dr As Database.CFileRow
            Dim ErrRet As New Errors.CErrorDesc
            Dim NombreFuncion As String = GetType(CContadorData).Name & "::Inicializado()"

            Try
                ErrRet = Me.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                If ErrRet.IsError Then Return ErrRet
                ErrRet = Me.CrearFileRow(Dr)
                If ErrRet.IsError Then
                    Me.CerrarFichero()
                    Return ErrRet
                End If

                Dr.Value(0) = "02"
                Dr.Value(1) = "E"
                ' File names embed the company code, so a company code "001" gives "ven001.zip",
                ' 10 characters within the 12-character column.
                Dr.Value(2) = "ven" & CEmpresaData.CodigoEmpresa & ".zip"
                Dr.Value(3) = "ven" & CEmpresaData.CodigoEmpresa & ".zip"
                Dr.Value(4) = Preventa.Config.CConfigDir.GetDirectorio(PocketPC.Intersoft.Preventa.Config.CConfigDir.eCodDir.c_DIR_VENTA)
                ' busco si el que voy a insertar existe ya o no
                Me.m_BusquedaCodigo.TextoABuscar = Dr.Value(0) + Dr.Value(1)
                ' The same Dr is reused for the second insert below, so every field is overwritten
                ' before that call.
                ErrRet = Me.InsertarOrdenado(Dr, Me.m_BusquedaCodigo, True)
                If ErrRet.IsError Then
                    Me.CerrarFichero()
                    Return ErrRet
                End If

                Dr.Value(0) = "02"
                Dr.Value(1) = "I"
                Dr.Value(2) = "dat" & CEmpresaData.CodigoEmpresa & ".zip"
                Dr.Value(3) = "dat" & CEmpresaData.CodigoEmpresa & ".zip"
                Dr.Value(4) = Preventa.Config.CConfigDir.GetDirectorio(PocketPC.Intersoft.Preventa.Config.CConfigDir.eCodDir.c_DIR_TEMP)
                ' busco si el que voy a insertar existe ya o no
                Me.m_BusquedaCodigo.TextoABuscar = Dr.Value(0) + Dr.Value(1)
                ErrRet = Me.InsertarOrdenado(Dr, Me.m_BusquedaCodigo, True)
                If ErrRet.IsError Then
                    Me.CerrarFichero()
                    Return ErrRet
                End If

            Catch e As Exception
                ErrRet.Publish(e, NombreFuncion)

            Finally
                Me.CerrarFichero()
            End Try

            Return ErrRet
        End Function

        ''' <summary>
        ''' Builds the 3-character key by formatting the code and the direction letter through each
        ''' column's FormatToString, so padding and alignment match the stored text, then asks the
        ''' clustered index for every matching row. With bAbrirFichero False the caller must already
        ''' have the file open. A direction outside the two enum values matches no Case, and the
        ''' search runs with whatever key was set before.
        ''' </summary>
        Public Function BuscarPorCodigo(ByVal CodFTP As String, ByVal direccion As eDireccion, ByRef drs As Database.CFileRows, Optional ByVal bAbrirFichero As Boolean = False) As Errors.IErrorDesc
            Dim ErrRet As New Errors.CErrorDesc
            Dim NombreFuncion As String = "CFileTransferData::BuscarPorCodigo()"

            Try
                If bAbrirFichero = True Then
                    ErrRet = Me.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                    If ErrRet.IsError Then Return ErrRet
                End If

                Select Case direccion
                    Case eDireccion.e_Importacion
                        m_BusquedaCodigo.TextoABuscar = m_Columnas(CampoIndex.c_COD_FTP).FormatToString(CodFTP) + m_Columnas(CampoIndex.c_DIRECCION).FormatToString("I")
                    Case eDireccion.e_Exportacion
                        m_BusquedaCodigo.TextoABuscar = m_Columnas(CampoIndex.c_COD_FTP).FormatToString(CodFTP) + m_Columnas(CampoIndex.c_DIRECCION).FormatToString("E")
                End Select

                ' BuscarTodos fills drs with all rows matching the key rather than a single row.
                ErrRet = m_DBIndex(0).BuscarTodos(m_BusquedaCodigo, drs)

            Catch e As Exception
                ErrRet.Publish(e, NombreFuncion)

            Finally
                ' Closes only a file opened by this call, leaving a caller's open file as it was.
                If bAbrirFichero = True Then Me.CerrarFichero()
            End Try

            Return ErrRet
        End Function

    End Class
    ''' <summary>
    ''' Table of FTP servers keyed by a 2-character code, holding the address, port, credentials,
    ''' timeout, passive flag and extended user and address fields.
    ''' </summary>
    Public Class CServidorFTPData
        Inherits PocketPC.Intersoft.Database.CFileTable

        Public Enum CampoIndex
            c_CODIGO = 0
            c_DESCRIPCION = 1
            c_IP_FTP = 2
            c_PUERTO = 3
            c_USUARIO = 4
            c_PASSWORD = 5
            c_ASK_FILES = 6
            c_RX_TIME_OUT = 7
            c_NOMBRE_CONEXION_RAS = 8 'Reservado para Windows Mobile.
            c_PASSIVE = 9
            ''' <summary>
            ''' The two extended columns are alternates read by NombreUsuario and IP_FTP.
            ''' </summary>
            c_Usuario_Extendido = 10
            c_IP_FTP_Extendido = 11
            c_RESERVADO = 12
            c_DIR_REMOTO = 13
        End Enum

        ' datos
        Protected m_BusquedaCodigo As Database.Busqueda.CBusquedaCampo
        Protected Shared m_ExtensionFichero As String = "CFG"
        Protected Shared m_NombreFichero As String = "FTP"

        Public Shared ReadOnly Property Directorio() As String
            Get
                Return CTablasConfiguracion.Dir
            End Get
        End Property

#Region "Propiedades"

        Public ReadOnly Property ObjetoBusquedaDicotomica() As Database.Busqueda.CBusquedaCampo
            Get
                Return Me.m_BusquedaCodigo
            End Get
        End Property
#End Region

        Public Shared ReadOnly Property NombreFichero() As String
            Get
                Return Preventa.Config.CConfigDir.NombreFichero(m_NombreFichero, False)
            End Get
        End Property

        Public Sub New()
            MyBase.New(CServidorFTPData.Directorio, CServidorFTPData.NombreFichero, CServidorFTPData.m_ExtensionFichero, False)
            Dim ErrRet As New Errors.CErrorDesc
            ' Offsets run 0, 2, 32, 47, 52, 62, 72, 73, 77, 97, 98, 160, 210, 260 with each one
            ' following the previous width; the last column is 128 wide, so the row data ends at
            ' 388. The timeout column defaults to "2000" and the passive column to "S".
            Me.m_Columnas = New Database.CFileColumn(14) {}
            Me.m_Columnas(0) = New Database.CFileColumn(0, 0, 2, DbType.String, True, "", Database.CFileColumn.eAlineacion.Derecha)
            Me.m_Columnas(1) = New Database.CFileColumn(1, 2, 30, DbType.String, True, "", Database.CFileColumn.eAlineacion.Izquierda)
            Me.m_Columnas(2) = New Database.CFileColumn(2, 32, 15, DbType.String, True, "", Database.CFileColumn.eAlineacion.Izquierda)
            Me.m_Columnas(3) = New Database.CFileColumn(3, 47, 5, DbType.Int32, True, "", Database.CFileColumn.eAlineacion.Derecha)
            Me.m_Columnas(4) = New Database.CFileColumn(4, 52, 10, DbType.String, True, "", Database.CFileColumn.eAlineacion.Izquierda)
            Me.m_Columnas(5) = New Database.CFileColumn(5, 62, 10, DbType.String, True, "", Database.CFileColumn.eAlineacion.Izquierda)
            Me.m_Columnas(6) = New Database.CFileColumn(6, 72, 1, DbType.String, True, "", Database.CFileColumn.eAlineacion.Izquierda)
            Me.m_Columnas(7) = New Database.CFileColumn(7, 73, 4, DbType.Int32, True, "2000", Database.CFileColumn.eAlineacion.Derecha)
            Me.m_Columnas(8) = New Database.CFileColumn(8, 77, 20, DbType.String, True, "", Database.CFileColumn.eAlineacion.Izquierda)
            Me.m_Columnas(9) = New Database.CFileColumn(9, 97, 1, DbType.String, True, "S", Database.CFileColumn.eAlineacion.Izquierda)
            Me.m_Columnas(10) = New Database.CFileColumn(10, 98, 62, DbType.String, True, "", Database.CFileColumn.eAlineacion.Izquierda)
            Me.m_Columnas(11) = New Database.CFileColumn(11, 160, 50, DbType.String, True, "", Database.CFileColumn.eAlineacion.Izquierda)
            Me.m_Columnas(12) = New Database.CFileColumn(12, 210, 50, DbType.String, True, "", Database.CFileColumn.eAlineacion.Izquierda)
            Me.m_Columnas(13) = New Database.CFileColumn(13, 260, 128, DbType.String, True, "", Database.CFileColumn.eAlineacion.Izquierda)
            TamanoRegistro(Me.m_TamanoReg)
            Me.m_DBIndex = New Database.IFileIndexBase(1) {}
            Me.m_DBIndex(0) = New Database.CClusteredIndex(Me)
            ' Indices de busqueda
            Me.m_BusquedaCodigo = New Busqueda.CBusquedaCampo(Me.m_Columnas(0))
            If System.IO.File.Exists(Me.Ruta) = False Then
                ErrRet = Me.Inicializado
                If ErrRet.IsError Then
                    Throw New Exception(ErrRet.ToString)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Seeds a single server with code "01" on port 21 and a receive timeout of 1500, which
        ''' replaces the column default of "2000"; columns 8 to 13 are not assigned here. The
        ''' Finally block closes the file whether the insert succeeds, fails or throws.
        ''' </summary>
        Public Function Inicializado() As Errors.IErrorDesc
            Dim Dr As Database.CFileRow
            Dim ErrRet As New Errors.CErrorDesc
            Dim NombreFuncion As String = GetType(CContadorData).Name & "::Inicializado()"

            Try
                ErrRet = Me.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                If ErrRet.IsError Then Return ErrRet
                ErrRet = Me.CrearFileRow(Dr)
                If ErrRet.IsError Then
                    Me.CerrarFichero()
                    Return ErrRet
                End If

                Dr.Value(0) = "01"
                Dr.Value(1) = "Servidor FTP 1"
                Dr.Value(2) = "192.168.0.1"
                Dr.Value(3) = 21
                Dr.Value(4) = "usuario"
                Dr.Value(5) = "usuario"
                Dr.Value(6) = "Z"
                Dr.Value(7) = 1500

                ' busco si el que voy a insertar existe ya o no
                Me.m_BusquedaCodigo.Valor = Dr.Value(0)
                ErrRet = Me.InsertarOrdenado(Dr, Me.m_BusquedaCodigo, False)
                If ErrRet.IsError Then Return ErrRet

            Catch e As Exception
                ErrRet.Publish(e, NombreFuncion)

            Finally
                Me.CerrarFichero()
            End Try

            Return ErrRet
        End Function

        ''' <summary>
        ''' Shared, so it builds its own table instance, and that constructor may seed the file
        ''' first. It reads records by position from 0 upward with LeerAleatorio and appends each
        ''' one until a read returns Nothing. With one stored server, position 0 yields a row,
        ''' position 1 yields Nothing, and drs ends with one row. drs is always replaced by a new
        ''' collection, so on a read error it holds only the rows read so far.
        ''' </summary>
        Public Shared Function BuscarServidores(ByRef drs As Database.CFileRows) As Errors.IErrorDesc
            Dim oTabla As CServidorFTPData
            Dim drCliente As Database.CFileRow
            Dim ErrRet As New Errors.CErrorDesc
            Dim NombreFuncion As String = "CServidorData::BuscarServidores()"

            Try
                oTabla = New CServidorFTPData
                ErrRet = oTabla.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                If ErrRet.IsError Then Return ErrRet
                If drs IsNot Nothing Then
                    drs = Nothing
                End If
                drs = New Database.CFileRows
                Dim i As Integer = 0
                Do
                    ErrRet = oTabla.LeerAleatorio(i, drCliente)
                    If ErrRet.IsError Then Return ErrRet
                    If drCliente IsNot Nothing Then
                        drs.Agregar(drCliente)
                    End If
                    i += 1
                Loop While drCliente IsNot Nothing

            Catch e As Exception
                ErrRet.Publish(e, NombreFuncion)

            Finally
                ' Dispose in Finally runs on the early returns too, so the instance opened here is
                ' always released.
                If oTabla IsNot Nothing Then
                    oTabla.Dispose()
                    oTabla = Nothing
                End If
            End Try

            Return ErrRet
        End Function

        ''' <summary>
        ''' Reads the "FTPPos" value from the company scope of CDatosConfigData, passing "0" as the
        ''' third argument, and converts it to an integer. Non-numeric text makes Convert.ToInt32
        ''' throw; the exception is published and Pos is left unchanged.
        ''' </summary>
        Public Shared Function GetPosServidorSeleccionado(ByRef Pos As Integer) As Errors.IErrorDesc
            Dim c_Valor As String
            Dim ErrRet As New Errors.CErrorDesc
            Dim NombreFuncion As String = "CServidorFTPData::PosServidorSeleccionado()"

            Try
                ' busco en DATOS.CFG, empresa EMPRESAS, con el nombre marcado

                ErrRet = Configuracion.CDatosConfigData.BuscarValor(Configuracion.CDatosConfigData.AmbitoTabla.eDatosEmpresa, "FTPPos", "0", c_Valor, False)
                If ErrRet.IsError Then Return ErrRet

                Pos = Convert.ToInt32(c_Valor)

            Catch e As Exception
                ErrRet.Publish(e, NombreFuncion)

            End Try

            Return ErrRet
        End Function

        ''' <summary>
        ''' Stores Pos as a decimal string, the same text form that GetPosServidorSeleccionado
        ''' parses back with Convert.ToInt32.
        ''' </summary>
        Public Shared Function SetPosServidorSeleccionado(ByVal Pos As Integer) As Errors.IErrorDesc
            Dim ErrRet As New Errors.CErrorDesc
            Dim NombreFuncion As String = "CServidorFTPData::SetPosServidorSeleccionado(" + CStr(Pos) + ")"

            Try
                ' Guardo en DATOS.CFG, empresa EMPRESAS, con el nombre marcado
                ErrRet = Configuracion.CDatosConfigData.GuardarValor(Configuracion.CDatosConfigData.AmbitoTabla.eDatosEmpresa, "FTPPos", Pos.ToString)
                If ErrRet.IsError Then Return ErrRet

            Catch e As Exception
                ErrRet.Publish(e, NombreFuncion)

            End Try

            Return ErrRet
        End Function


        ''' <summary>
        ''' Sets the code on the column-0 search object and runs a binary search
        ''' (BusquedaDicotomica) for one row into dr. With bAbrirFichero False the caller must have
        ''' opened the file, and it is then left open.
        ''' </summary>
        Public Function BuscarPorCodigo(ByVal Codigo As String, ByRef dr As Database.CFileRow, Optional ByVal bAbrirFichero As Boolean = False) As Errors.IErrorDesc
            Dim ErrRet As New Errors.CErrorDesc
            Dim NombreFuncion As String = "CFormaPagoData::BuscarPorCodigo('" + Codigo + "')"

            Try
                If bAbrirFichero = True Then
                    ErrRet = Me.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                    If ErrRet.IsError Then Return ErrRet
                End If

                Me.m_BusquedaCodigo.Valor = Codigo
                ErrRet = BusquedaDicotomica(Me.m_BusquedaCodigo, dr)

            Catch e As Exception
                ErrRet.Publish(e, NombreFuncion)

            Finally
                If bAbrirFichero = True Then Me.CerrarFichero()
            End Try

            Return ErrRet
        End Function

        ''' <summary>
        ''' Prefers the 62-character extended user when it has any text after trimming and falls
        ''' back to the 10-character user otherwise. An extended value of only spaces trims to
        ''' empty, so the short user is returned. A Nothing row gives an empty string.
        ''' </summary>
        Public Shared Function NombreUsuario(ByVal drServidor As CFileRow) As String
            If drServidor Is Nothing Then Return String.Empty

            If CStr(drServidor.Value(CampoIndex.c_Usuario_Extendido)).Trim.Length > 0 Then
                Return CStr(drServidor.Value(CampoIndex.c_Usuario_Extendido)).Trim
            End If

            Return CStr(drServidor.Value(CampoIndex.c_USUARIO)).Trim
        End Function

        ''' <summary>
        ''' The precedence is the reverse of NombreUsuario: the 15-character address wins when it is
        ''' not blank, and the 50-character extended address is used only when the short one is
        ''' empty, so an address too long for 15 characters belongs in the extended column with the
        ''' short one left blank.
        ''' </summary>
        Public Shared Function IP_FTP(ByVal drServidor As CFileRow) As String
            If drServidor Is Nothing Then Return String.Empty

            If CStr(drServidor.Value(CampoIndex.c_IP_FTP)).Trim.Length > 0 Then
                Return CStr(drServidor.Value(CampoIndex.c_IP_FTP)).Trim
            End If

            Return CStr(drServidor.Value(CampoIndex.c_IP_FTP_Extendido)).Trim
        End Function

    End Class

    ''' <summary>
    ''' Table of printers keyed by a 2-character code, with a port name, a parameter string and two
    ''' numeric block settings.
    ''' </summary>
    Public Class CImpresoraData
        Inherits PocketPC.Intersoft.Database.CFileTable

        Public Enum CampoIndex
            c_CODIGO = 0
            c_DESCRIPCION = 1
            c_PUERTO = 2
            c_PARAMS = 3
            c_BLOQUE = 4
            c_BLOQUE_ESPERA = 5
            c_RESERVADO = 6
        End Enum

#Region "Datos"

        Protected m_BusquedaCodigo As Database.Busqueda.CBusquedaCampo

        Protected Shared m_ExtensionFichero As String = "CFG"
        Protected Shared m_NombreFichero As String = "PTR"

#End Region

#Region "Propiedades"

        ''' <summary>
        ''' Unlike the other two tables, this file lives in the application directory, and
        ''' NombreFichero returns "PTR" directly without passing it through
        ''' CConfigDir.NombreFichero.
        ''' </summary>
        Public Shared ReadOnly Property Directorio() As String
            Get
                Return Preventa.Config.CConfigDir.GetDirectorio(Preventa.Config.CConfigDir.eCodDir.c_DIR_APP)
            End Get
        End Property

        Public ReadOnly Property ObjetoBusquedaDicotomica() As Database.Busqueda.CBusquedaCampo
            Get
                Return Me.m_BusquedaCodigo
            End Get
        End Property

        Public Shared ReadOnly Property NombreFichero() As String
            Get
                Return m_NombreFichero
            End Get
        End Property

#End Region


        Public Sub New()
            MyBase.New(CImpresoraData.Directorio, CImpresoraData.NombreFichero, CImpresoraData.m_ExtensionFichero, False)
            Dim ErrRet As New Errors.CErrorDesc
            ' Offsets run 0, 2, 32, 37, 67, 73, 79 with contiguous widths; the last is 10 wide, so
            ' the row data ends at 89. The reserved column is the only one built with False as the
            ' fifth argument.
            Me.m_Columnas = New Database.CFileColumn(7) {}
            Me.m_Columnas(0) = New Database.CFileColumn(0, 0, 2, DbType.String, True, "", Database.CFileColumn.eAlineacion.Derecha)
            Me.m_Columnas(1) = New Database.CFileColumn(1, 2, 30, DbType.String, True, "", Database.CFileColumn.eAlineacion.Izquierda)
            Me.m_Columnas(2) = New Database.CFileColumn(2, 32, 5, DbType.String, True, "", Database.CFileColumn.eAlineacion.Izquierda)
            Me.m_Columnas(3) = New Database.CFileColumn(3, 37, 30, DbType.String, True, "", Database.CFileColumn.eAlineacion.Izquierda)
            ' Both block columns are 6-character integers that default to "0".
            Me.m_Columnas(4) = New Database.CFileColumn(4, 67, 6, DbType.Int32, True, "0", Database.CFileColumn.eAlineacion.Derecha)
            Me.m_Columnas(5) = New Database.CFileColumn(5, 73, 6, DbType.Int32, True, "0", Database.CFileColumn.eAlineacion.Derecha)
            Me.m_Columnas(6) = New Database.CFileColumn(6, 79, 10, DbType.String, False, "", Database.CFileColumn.eAlineacion.Izquierda)
            TamanoRegistro(Me.m_TamanoReg)
            Me.m_DBIndex = New Database.IFileIndexBase(1) {}
            Me.m_DBIndex(0) = New Database.CClusteredIndex(Me)
            Me.m_BusquedaCodigo = New Busqueda.CBusquedaCampo(Me.m_Columnas(0))
            If System.IO.File.Exists(Me.Ruta) = False Then
                ErrRet = Me.Inicializado
                If ErrRet.IsError Then
                    Throw New Exception(ErrRet.ToString)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Seeds three printers on one reused row object: "01" serial on port "BSP2" with
        ''' "19200,n,8,1" parameters, "02" infrared on "IrDA" with no parameters, and "03" raw
        ''' TCP/IP whose parameter string holds host and port. Each one sets every field and its
        ''' code key before InsertarOrdenado. Any error returns at once, and the Finally block still
        ''' closes the file.
        ''' </summary>
        Public Function Inicializado() As Errors.IErrorDesc
            Dim Dr As Database.CFileRow
            Dim ErrRet As New Errors.CErrorDesc
            Dim NombreFuncion As String = GetType(CContadorData).Name & "::Inicializado()"

            Try
                ErrRet = Me.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                If ErrRet.IsError Then Return ErrRet
                ErrRet = Me.CrearFileRow(Dr)
                If ErrRet.IsError Then Return ErrRet

                Dr.Value(0) = "01"
                Dr.Value(1) = "Impresora Serie"
                Dr.Value(2) = "BSP2"
                Dr.Value(3) = "19200,n,8,1"
                Dr.Value(4) = 10
                Dr.Value(5) = 100
                Dr.Value(6) = ""
                Me.m_BusquedaCodigo.Valor = Dr.Value(0)
                ErrRet = Me.InsertarOrdenado(Dr, Me.m_BusquedaCodigo, False)
                If ErrRet.IsError Then Return ErrRet


                Dr.Value(0) = "02"
                Dr.Value(1) = "Impresora Infrarrojo"
                Dr.Value(2) = "IrDA"
                Dr.Value(3) = ""
                Dr.Value(4) = 10
                Dr.Value(5) = 100
                Dr.Value(6) = ""
                Me.m_BusquedaCodigo.Valor = Dr.Value(0)
                ErrRet = Me.InsertarOrdenado(Dr, Me.m_BusquedaCodigo, False)
                If ErrRet.IsError Then Return ErrRet

                Dr.Value(0) = "03"
                Dr.Value(1) = "Impresora TCP/IP RAW"
                Dr.Value(2) = "TCPR"
                ' For the TCP/IP printer, the parameter column carries "host:port" instead of
                ' serial settings.
                Dr.Value(3) = "192.168.1.16:9100"
                Dr.Value(4) = 10
                Dr.Value(5) = 100
                Dr.Value(6) = ""
                Me.m_BusquedaCodigo.Valor = Dr.Value(0)
                ErrRet = Me.InsertarOrdenado(Dr, Me.m_BusquedaCodigo, False)
                If ErrRet.IsError Then Return ErrRet

            Catch e As Exception
                ErrRet.Publish(e, NombreFuncion)

            Finally
                Me.CerrarFichero()
            End Try

            Return ErrRet
        End Function

        ''' <summary>
        ''' Same flow as the server lookup: the code goes onto the column-0 search object and
        ''' BusquedaDicotomica returns one row in dr, opening and closing the file only when
        ''' bAbrirFichero is True.
        ''' </summary>
        Public Function BuscarPorCodigo(ByVal Codigo As String, ByRef dr As Database.CFileRow, Optional ByVal bAbrirFichero As Boolean = False) As Errors.IErrorDesc
            Dim ErrRet As New Errors.CErrorDesc
            Dim NombreFuncion As String = "CImpresoraData::BuscarPorCodigo('" + Codigo + "')"

            Try
                If bAbrirFichero = True Then
                    ErrRet = Me.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                    If ErrRet.IsError Then Return ErrRet
                End If

                Me.m_BusquedaCodigo.Valor = Codigo
                ErrRet = BusquedaDicotomica(Me.m_BusquedaCodigo, dr)

            Catch e As Exception
                ErrRet.Publish(e, NombreFuncion)

            Finally
                If bAbrirFichero = True Then Me.CerrarFichero()
            End Try

            Return ErrRet
        End Function

    End Class

End Namespace
