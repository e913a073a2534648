' Stores the program's settings as key/value text records in a fixed-width file, in two scopes:
' one global file in the application folder and one file per company folder. Each record has a
' 10-character key and a 20-character value, kept in key order so that a key is found by binary
' search. BuscarValor and GuardarValor do all file access: each call opens a new table, finds the
' key, inserts or updates the record, and disposes the table. The typed Get/Set helpers wrap them
' with a fixed key and default, often reading one character of a multi-character value as a flag.
' Only the exclusive-mode flag and the build value are cached, in shared fields filled by
' InicializarDatosGlobales.
Imports PocketPC.Intersoft.Preventa.Config
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Tools


Namespace Database.Tablas.Configuracion

Public Class CDatosConfigData
    Inherits CFileTable

    ''' <summary>
    ''' These values are positions both in m_Columnas and in a row's Value, and c_CLAVE is also the
    ''' slot of the clustered index in m_DBIndex.
    ''' </summary>
    Public Enum CampoIndex
        c_CLAVE = 0
        c_VALOR = 1
    End Enum
    ''' <summary>
    ''' Chooses both the folder (Directorio) and the file name (NombreFichero) of the table, so the
    ''' two scopes never share a file.
    ''' </summary>
    Public Enum AmbitoTabla
        eDatosGlobales
        eDatosEmpresa
    End Enum
    ''' <summary>
    ''' Values of the global "Compila" setting (Compilacion). 0 and 1 are the two entries of the
    ''' configuration screen, Pocket PC and Windows CE; the Almetra build lays its forms out under
    ''' a 20 pixel top band.
    ''' </summary>
    Public Enum eCompilacion
        ciPocketPC = 0
        ciWindowsCE = 1
        ciAlmetra = 2
    End Enum

    ''' <summary>
    ''' Shared cache of the "Compila" setting. It stays 0 until GetCompilacion or SetCompilacion
    ''' runs, and InicializarDatosGlobales calls GetCompilacion.
    ''' </summary>
    Protected Shared m_intCompilacion As Integer

    ''' <summary>
    ''' Scope this instance was opened with. Directorio and NombreFichero have already been applied
    ''' to the base constructor when it is stored.
    ''' </summary>
    Protected m_eAmbito As AmbitoTabla

    ''' <summary>
    ''' Search object bound to the key column. Callers set its Valor before each BusquedaDicotomica
    ''' or InsertarOrdenado.
    ''' </summary>
    Protected m_BusquedaCodigo As CBusquedaCampo

    ''' <summary>
    ''' True until GetExclusivo or SetExclusivo sets it. This matches the "S" default that
    ''' GetExclusivo stores when the key is missing.
    ''' </summary>
    Protected Shared m_bAppExclusiva As Boolean = True
    ''' <summary>
    ''' Both scopes use the base name "DAT" with extension "CFG". For company scope the name is
    ''' further passed through CConfigDir.NombreFichero.
    ''' </summary>
    Protected Shared m_ExtensionFichero As String = "CFG"
    Protected Shared m_NombreFichero As String = "DAT"

#Region "Propiedades"

    Public Shared ReadOnly Property AppExclusiva() As Boolean
        Get
            Return m_bAppExclusiva
        End Get
    End Property

    ''' <summary>
    ''' Returns the cached value only, without reading the file. Call InicializarDatosGlobales
    ''' first, or this returns 0.
    ''' </summary>
    Public Shared ReadOnly Property Compilacion() As Integer
        Get
            Return m_intCompilacion
        End Get
    End Property

#End Region

#Region " READ / WRITE DATABASE DEFINITION "
    ''' <summary>
    ''' Loads the two cached global settings at startup. "AppExc" is read first; if that read fails,
    ''' the build value is not read at all. The device check only picks the value stored when
    ''' "Compila" does not exist yet; an existing stored value is kept whatever the device.
    ''' </summary>
    Public Shared Function InicializarDatosGlobales() As IErrorDesc

        Dim cError As CErrorDesc = New CErrorDesc
        Dim strFunction As String = "CDatosConfigData::InicializarDatosGlobales"

        Try

            cError = GetExclusivo(m_bAppExclusiva)
            If cError.IsError Then Return cError
            ' A device without both shell DLLs gets "1" as the first stored build value, and any
            ' other device gets "0".
            If CDatosConfigData.IsWindowsCE = True Then
                cError = GetCompilacion(m_intCompilacion, "1")
            Else
                cError = GetCompilacion(m_intCompilacion, "0")
            End If

            If cError.IsError Then Return cError

        Catch ex As Exception
            cError.Publish(ex, strFunction)
        End Try

        Return cError

    End Function

    ''' <summary>
    ''' Scans the file names in \windows\, comparing them case-insensitively through ToUpper. It
    ''' returns True when at least one of AYGSHELL.DLL and DOCLIST.DLL is absent, and False only
    ''' when both are found.
    ''' </summary>
    Public Shared Function IsWindowsCE() As Boolean

        Dim bstrAygshell As Boolean = False
        Dim bstrDoclist As Boolean = False
        Dim files() As String = System.IO.Directory.GetFiles("\windows\")

        For Each file As String In files
            If System.IO.Path.GetFileName(file).ToUpper = "AYGSHELL.DLL" Then
                bstrAygshell = True
            End If
            If System.IO.Path.GetFileName(file).ToUpper = "DOCLIST.DLL" Then
                bstrDoclist = True
            End If

        Next
        ' Or here means one missing DLL is enough to return True.
        If bstrAygshell = False Or bstrDoclist = False Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Shadows the base member so the folder can be chosen by scope before an instance exists, as
    ''' the constructor needs.
    ''' </summary>
    Public Shared Shadows ReadOnly Property Directorio(ByVal ambito As AmbitoTabla) As String
        Get
            Select Case ambito
                Case AmbitoTabla.eDatosEmpresa
                    Return CTablasConfiguracion.Dir
                Case AmbitoTabla.eDatosGlobales
                    ' Global settings live in the application folder, so they are shared by every
                    ' company.
                    Return PocketPC.Intersoft.Preventa.Config.CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_APP)
            End Select
        End Get
    End Property

    ''' <summary>
    ''' The company file name is built by CConfigDir.NombreFichero from "DAT". The global file uses
    ''' "DAT" unchanged.
    ''' </summary>
    Public Shared Shadows ReadOnly Property NombreFichero(ByVal ambito As AmbitoTabla) As String
        Get
            Select Case ambito
                Case AmbitoTabla.eDatosEmpresa
                    Return CConfigDir.NombreFichero(m_NombreFichero, False)
                Case AmbitoTabla.eDatosGlobales
                    Return m_NombreFichero
            End Select
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Exposes the key search object, so the shared helpers can set the key and pass the same
    ''' object to the base search and insert methods.
    ''' </summary>
    ReadOnly Property ObjetoBusquedaDicotomica() As CBusquedaCampo
        Get
            Return m_BusquedaCodigo
        End Get
    End Property

    ''' <summary>
    ''' Builds the table layout for one scope: the file location, two string columns, the record
    ''' size and a clustered index on the key.
    ''' </summary>
    Sub New(ByVal ambito As AmbitoTabla)
        MyBase.New(CDatosConfigData.Directorio(ambito), CDatosConfigData.NombreFichero(ambito), m_ExtensionFichero, False)

        Dim cError As CErrorDesc = New CErrorDesc

        Me.m_eAmbito = ambito

        m_Columnas = New CFileColumn(2) {}
        ' The key takes characters 0 to 9 and the value characters 10 to 29, so each record holds
        ' 30 characters. Keys such as "NumBorrado" or "TecladoAut" use the full 10 characters.
        m_Columnas(0) = New CFileColumn(CampoIndex.c_CLAVE, 0, 10, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        m_Columnas(1) = New CFileColumn(CampoIndex.c_VALOR, 10, 20, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
        ' Runs only after both columns exist, so the record size is worked out from the final
        ' layout.
        Me.TamanoRegistro(m_TamanoReg)

        m_DBIndex = New IFileIndexBase(1) {}
        ' A clustered index on the key matches the sorted physical order that InsertarOrdenado
        ' keeps and BusquedaDicotomica depends on.
        m_DBIndex(CampoIndex.c_CLAVE) = New CClusteredIndex(Me)

        Me.m_BusquedaCodigo = New CBusquedaCampo(m_Columnas(CampoIndex.c_CLAVE))

    End Sub

    ''' <summary>
    ''' Looks up Clave in the file of the given scope and returns its trimmed value. If the key is
    ''' missing, Valor receives ValPorDefecto, and when bCreate is True (the default) that default
    ''' is also written. Each call therefore persists the default, and every later read returns the
    ''' stored value instead. Exceptions are published into the returned error and leave Valor
    ''' unchanged.
    ''' </summary>
    Shared Function BuscarValor(ByVal Ambito As AmbitoTabla, ByVal Clave As String, ByVal ValPorDefecto As String, ByRef Valor As String, Optional ByVal bCreate As Boolean = True) As IErrorDesc
        Dim cError As CErrorDesc = New CErrorDesc
        Dim strFunction As String = "CDatosDonfigData::BuscarValor('" & Clave & "')"
        Dim cDatos As CDatosConfigData = Nothing
        Dim cReg As CFileRow = Nothing

        Try
            cDatos = New CDatosConfigData(Ambito)

            ' OpenOrCreate makes the first read in a new folder create an empty file instead of
            ' failing.
            cError = cDatos.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If cError.IsError Then Return cError

            cDatos.ObjetoBusquedaDicotomica.Valor = Clave

            ' cReg stays Nothing when the key is not present, and an error is returned only for
            ' file failures.
            cError = cDatos.BusquedaDicotomica(cDatos.ObjetoBusquedaDicotomica, cReg)
            If cError.IsError Then Return cError

            If cReg Is Nothing Then

                If bCreate = True Then
                    cError = cDatos.CrearFileRow(cReg)
                    If cError.IsError Then Return cError

                    cReg.Value(CampoIndex.c_CLAVE) = Clave
                    cReg.Value(CampoIndex.c_VALOR) = ValPorDefecto

                    ' The key is set again before insertion so the insertion point is searched for
                    ' this key, which keeps the file sorted for later binary searches.
                    cDatos.ObjetoBusquedaDicotomica.Valor = Clave

                    cError = cDatos.InsertarOrdenado(cReg, cDatos.ObjetoBusquedaDicotomica, False)
                    If cError.IsError Then Return cError

                End If

                ' The default is returned as given, untrimmed, both when it has just been stored
                ' and when bCreate is False.
                Valor = ValPorDefecto
                Return cError

            Else
                ' Stored values are padded to the 20-character column, so they are trimmed.
                Valor = CStr(cReg.Value(CampoIndex.c_VALOR)).Trim
            End If

        Catch ex As Exception
            cError.Publish(ex, strFunction)
        Finally
            ' The table is disposed on every exit, including the early Returns inside Try, so each
            ' call reopens the file.
            If cDatos IsNot Nothing Then
                cDatos.Dispose()
                cDatos = Nothing
            End If
        End Try

        Return cError

    End Function

    ''' <summary>
    ''' Writes Valor under Clave: it inserts a new record in key order when the key is missing, or
    ''' overwrites the value of the existing record through Modificar. Like BuscarValor, it opens
    ''' and disposes its own table instance.
    ''' </summary>
    Shared Function GuardarValor(ByVal Ambito As AmbitoTabla, ByVal Clave As String, ByVal Valor As String) As IErrorDesc

        Dim cError As CErrorDesc = New CErrorDesc
        Dim strFunction As String = "CDatosDonfigData::GuardarValor('" & Clave & "')"
        Dim cDatos As CDatosConfigData = Nothing
        Dim cReg As CFileRow = Nothing

        Try
            'Comprobar la existencia de ficheros
            cDatos = New CDatosConfigData(Ambito)

            cError = cDatos.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If cError.IsError Then Return cError

            cDatos.ObjetoBusquedaDicotomica.Valor = Clave

            cError = cDatos.BusquedaDicotomica(cDatos.ObjetoBusquedaDicotomica, cReg)
            If cError.IsError Then Return cError

            If cReg Is Nothing Then

                cError = cDatos.CrearFileRow(cReg)
                If cError.IsError Then Return cError

                cReg.Value(CampoIndex.c_CLAVE) = Clave
                cReg.Value(CampoIndex.c_VALOR) = Valor

                cDatos.ObjetoBusquedaDicotomica.Valor = Clave

                cError = cDatos.InsertarOrdenado(cReg, cDatos.ObjetoBusquedaDicotomica, False)
                If cError.IsError Then Return cError

            Else
                ' Only the value column changes, so the record keeps its place in the key order.
                cReg.Value(CampoIndex.c_VALOR) = Valor
                cError = cDatos.Modificar(cReg)
                If cError.IsError Then Return cError
            End If

        Catch ex As Exception
            cError.Publish(ex, strFunction)
        Finally
            If cDatos IsNot Nothing Then
                cDatos.Dispose()
                cDatos = Nothing
            End If
        End Try

        Return cError

    End Function

    ''' <summary>
    ''' Company setting "PosRuta", default "0". A stored value that is not numeric makes
    ''' Convert.ToInt32 throw; the error is published and PosicionRuta is left unchanged.
    ''' </summary>
    Shared Function GetPosicionRuta(ByRef PosicionRuta As Integer) As IErrorDesc

        Dim cError As CErrorDesc = New CErrorDesc
        Dim strFunction As String = "CDatosDonfigData::GetPosicionRuta()"
        Dim Valor As String = Nothing

        Try

            cError = BuscarValor(AmbitoTabla.eDatosEmpresa, "PosRuta", "0", Valor, True)
            If cError.IsError Then Return cError
            PosicionRuta = Convert.ToInt32(Valor)

        Catch ex As Exception
            cError.Publish(ex, strFunction)
        End Try

        Return cError

    End Function

    ''' <summary>
    ''' Stores the route position as decimal text; IncrementarRutaActual uses this after moving to
    ''' the next position.
    ''' </summary>
    Shared Function SetPosicionRuta(ByVal PosicionRuta As Integer) As IErrorDesc
        Dim cError As CErrorDesc = New CErrorDesc
        Dim strFunction As String = "CDatosDonfigData::GetPosicionRuta()"

        Try

            cError = GuardarValor(AmbitoTabla.eDatosEmpresa, "PosRuta", PosicionRuta.ToString)
            If cError.IsError Then Return cError

        Catch ex As Exception
            cError.Publish(ex, strFunction)
        End Try

        Return cError

    End Function

    ''' <summary>
    ''' "TC" holds five flag characters, default "NNSSS": index 0 is read here, index 1 by
    ''' GetMostrarSeries and indexes 2 to 4 by GetDescripcionSerie. A stored value shorter than the
    ''' index read makes Substring throw; that is published and the output is left unchanged.
    ''' </summary>
    Shared Function GetTallasColores(ByRef bActivo As Boolean) As IErrorDesc

        Dim cError As CErrorDesc = New CErrorDesc
        Dim strFunction As String = "CDatosDonfigData::GetTallasColores()"
        Dim strResult As String = Nothing

        Try

            cError = BuscarValor(AmbitoTabla.eDatosEmpresa, "TC", "NNSSS", strResult, True)
            If cError.IsError Then Return cError

            bActivo = CConversion.FromCharToBool(strResult.Substring(0, 1))

        Catch ex As Exception
            cError.Publish(ex, strFunction)
        End Try

        Return cError

    End Function

    Shared Function GetMostrarSeries(ByRef bMostrar As Boolean) As IErrorDesc

        Dim cError As CErrorDesc = New CErrorDesc
        Dim strFunction As String = "CDatosDonfigData::GetTallasColores()"
        Dim strResult As String = Nothing

        Try

            cError = BuscarValor(AmbitoTabla.eDatosEmpresa, "TC", "NNSSS", strResult, True)
            If cError.IsError Then Return cError

            bMostrar = CConversion.FromCharToBool(strResult.Substring(1, 1))

        Catch ex As Exception
            cError.Publish(ex, strFunction)
        End Try

        Return cError

    End Function
    ''' <summary>
    ''' Chooses which "TC" character to read from Serie: 2 reads index 3 and 3 reads index 4, and
    ''' every other number, 1 included, reads index 2. With the default "NNSSS", each series gets
    ''' "S".
    ''' </summary>
    Shared Function GetDescripcionSerie(ByVal Serie As Integer, ByRef bDescripcion As Boolean) As IErrorDesc

        Dim cError As CErrorDesc = New CErrorDesc
        Dim strFunction As String = "CDatosDonfigData::GetTallasColores()"
        Dim strResult As String = Nothing

        Try

            cError = BuscarValor(AmbitoTabla.eDatosEmpresa, "TC", "NNSSS", strResult, True)
            If cError.IsError Then Return cError

            Select Case Serie
                Case 2
                    bDescripcion = CConversion.FromCharToBool(strResult.Substring(3, 1))
                Case 3
                    bDescripcion = CConversion.FromCharToBool(strResult.Substring(4, 1))
                Case Else
                    bDescripcion = CConversion.FromCharToBool(strResult.Substring(2, 1))
            End Select

        Catch ex As Exception
            cError.Publish(ex, strFunction)
        End Try

        Return cError

    End Function


#Region "Nuevo Fichero Config"


    ''' <summary>
    ''' Global "AppExc", default "S". Only the first character is converted, and
    ''' InicializarDatosGlobales stores the result in m_bAppExclusiva.
    ''' </summary>
    Shared Function GetExclusivo(ByRef bExclusivo As Boolean) As IErrorDesc
        Dim cError As CErrorDesc = New CErrorDesc
        Dim strFunction As String = "CDatosDonfigData::GetExclusivo()"
        Dim strResult As String = Nothing

        Try

            cError = BuscarValor(AmbitoTabla.eDatosGlobales, "AppExc", "S", strResult, True)
            If cError.IsError Then Return cError

            bExclusivo = CConversion.FromCharToBool(strResult.Substring(0, 1))

        Catch ex As Exception
            cError.Publish(ex, strFunction)
        End Try

        Return cError

    End Function

    Shared Function SetExclusivo(ByVal bExclusivo As Boolean) As IErrorDesc
        Dim cError As CErrorDesc = New CErrorDesc
        Dim strFunction As String = "CDatosDonfigData::GetExclusivo()"


        Try
            ' The cache is updated before saving, so AppExclusiva shows the new value even if the
            ' write then fails.
            m_bAppExclusiva = bExclusivo
            cError = GuardarValor(AmbitoTabla.eDatosGlobales, "AppExc", CConversion.FromBoolToChar(m_bAppExclusiva))
            If cError.IsError Then Return cError

        Catch ex As Exception
            cError.Publish(ex, strFunction)
        End Try

        Return cError

    End Function


    ''' <summary>
    ''' "LOTE" keeps one character per Tipo, with Tipo counted from 1, and default "NN". "P" enables
    ''' lots for any note; "S" enables them only when strCodTipoNota is "1" to "4"; any other
    ''' character disables them. A Tipo outside the stored length makes Substring throw, and bActivo
    ''' is then left unchanged.
    ''' </summary>
    Shared Function GetLote(ByVal Tipo As Integer, ByRef bActivo As Boolean, ByVal strCodTipoNota As String) As IErrorDesc

        Dim cError As CErrorDesc = New CErrorDesc
        Dim strFunction As String = "CDatosDonfigData::GetLote()"
        Dim strResult As String = Nothing
        Dim strPorVenta As String

        Try

            cError = BuscarValor(AmbitoTabla.eDatosEmpresa, "LOTE", "NN", strResult, True)
            If cError.IsError Then Return cError

            strPorVenta = strResult.Substring((Tipo - 1), 1)
            ' For example, with "NS" and Tipo 2 the character is "S": note type "3" gives True and
            ' note type "5" gives False.
            Select Case strPorVenta
                Case "P"
                    bActivo = True
                Case "S"
                    If strCodTipoNota = "1" Or strCodTipoNota = "2" Or strCodTipoNota = "3" Or strCodTipoNota = "4" Then
                        bActivo = True
                    Else
                        bActivo = False
                    End If
                Case Else
                    bActivo = False
            End Select

        Catch ex As Exception
            cError.Publish(ex, strFunction)
        End Try

        Return cError
    End Function

    ''' <summary>
    ''' Company setting "MostrarDAR", default "S"; only the first character is converted.
    ''' </summary>
    Shared Function GetMostrarDAR(ByRef bMostrar As Boolean) As IErrorDesc

        Dim cError As CErrorDesc = New CErrorDesc
        Dim strFunction As String = "CDatosDonfigData::GetMostrarDAR()"
        Dim strResult As String = Nothing

        Try

            cError = BuscarValor(AmbitoTabla.eDatosEmpresa, "MostrarDAR", "S", strResult, True)
            If cError.IsError Then Return cError

            bMostrar = CConversion.FromCharToBool(strResult.Substring(0, 1))

        Catch ex As Exception
            cError.Publish(ex, strFunction)
        End Try

        Return cError

    End Function

    Shared Function SetMostrarDAR(ByVal bMostrar As Boolean) As IErrorDesc
        Dim cError As CErrorDesc = New CErrorDesc
        Dim strFunction As String = "CDatosDonfigData::SetMostrarDAR()"

        Try

            cError = GuardarValor(AmbitoTabla.eDatosEmpresa, "MostrarDAR", CConversion.FromBoolToChar(bMostrar))
            If cError.IsError Then Return cError

        Catch ex As Exception
            cError.Publish(ex, strFunction)
        End Try

        Return cError

    End Function

    ''' <summary>
    ''' Company setting "NumBorrado", default "7". If the text is not numeric, the exception path
    ''' still returns 7; when BuscarValor reports an error, Cantidad is left unchanged.
    ''' </summary>
    Shared Function GetNumBorrados(ByRef Cantidad As Integer) As IErrorDesc

        Dim cError As CErrorDesc = New CErrorDesc
        Dim strFunction As String = "CDatosDonfigData::GetNumBorrados()"
        Dim Valor As String = Nothing

        Try

            cError = BuscarValor(AmbitoTabla.eDatosEmpresa, "NumBorrado", "7", Valor, True)
            If cError.IsError Then Return cError
            Cantidad = Convert.ToInt32(Valor)

        Catch ex As Exception
            cError.Publish(ex, strFunction)
            Cantidad = 7
        End Try

        Return cError

    End Function

    Shared Function SetNumBorrados(ByVal Cantidad As Integer) As IErrorDesc
        Dim cError As CErrorDesc = New CErrorDesc
        Dim strFunction As String = "CDatosDonfigData::SetNumBorrados()"

        Try

            cError = GuardarValor(AmbitoTabla.eDatosEmpresa, "NumBorrado", Cantidad.ToString)
            If cError.IsError Then Return cError

        Catch ex As Exception
            cError.Publish(ex, strFunction)
        End Try

        Return cError

    End Function

    ''' <summary>
    ''' Global "Compila". ValorCreacion is used only when the key does not exist yet. Every
    ''' successful read also refreshes the shared cache behind Compilacion.
    ''' </summary>
    Shared Function GetCompilacion(ByRef intCompilacion As Integer, Optional ByVal ValorCreacion As String = "1") As IErrorDesc

        Dim cError As CErrorDesc = New CErrorDesc
        Dim strFunction As String = "CDatosDonfigData::GetCompilacion()"
        Dim strResult As String = Nothing

        Try

            cError = BuscarValor(AmbitoTabla.eDatosGlobales, "Compila", ValorCreacion, strResult, True)
            If cError.IsError Then Return cError

            intCompilacion = Convert.ToInt32(strResult)
            m_intCompilacion = intCompilacion

        Catch ex As Exception
            cError.Publish(ex, strFunction)
        End Try

        Return cError

    End Function

    ''' <summary>
    ''' Updates the cache before writing, like SetExclusivo. The ByRef argument is only read.
    ''' </summary>
    Shared Function SetCompilacion(ByRef intCompilacion As Integer) As IErrorDesc
        Dim cError As CErrorDesc = New CErrorDesc
        Dim strFunction As String = "CDatosDonfigData::SetCompilacion()"


        Try
            m_intCompilacion = intCompilacion
            cError = GuardarValor(AmbitoTabla.eDatosGlobales, "Compila", m_intCompilacion.ToString)
            If cError.IsError Then Return cError

        Catch ex As Exception
            cError.Publish(ex, strFunction)
        End Try

        Return cError

    End Function

    ''' <summary>
    ''' Returns the raw stored text of "Monocromo" (default "N") without converting it to a flag.
    ''' </summary>
    Shared Function GetEsMonocromo(ByRef monocromo As String) As IErrorDesc
        Dim cError As CErrorDesc = New CErrorDesc
        Dim strFunction As String = "CDatosDonfigData::GetEsMonocromo()"

        Try
            cError = BuscarValor(AmbitoTabla.eDatosGlobales, "Monocromo", "N", monocromo, True)
            If cError.IsError Then Return cError

        Catch ex As Exception
            cError.Publish(ex, strFunction)
        End Try

        Return cError

    End Function

    Shared Function SetEsMonocromo(ByRef monocromo As String) As IErrorDesc
        Dim cError As CErrorDesc = New CErrorDesc
        Dim strFunction As String = "CDatosDonfigData::SetEsMonocromo()"

        Try
            cError = GuardarValor(AmbitoTabla.eDatosGlobales, "Monocromo", monocromo)
            If cError.IsError Then Return cError

        Catch ex As Exception
            cError.Publish(ex, strFunction)
        End Try

        Return cError

    End Function

    ''' <summary>
    ''' "UnidCarga" keeps one flag per unit, with NumUnidad counted from 1, and default "NSN". With
    ''' the default, unit 2 is shown and units 1 and 3 are not. A number outside the stored length
    ''' makes Substring throw, and the exception path then shows the unit.
    ''' </summary>
    Shared Function MostrarUnidadStock(ByVal NumUnidad As Integer, ByRef bMostrar As Boolean) As IErrorDesc

        Dim cError As CErrorDesc = New CErrorDesc
        Dim strFunction As String = "CDatosDonfigData::MostrarUnidadStock()"
        Dim strResult As String = Nothing

        Try

            cError = BuscarValor(AmbitoTabla.eDatosEmpresa, "UnidCarga", "NSN", strResult, True)
            If cError.IsError Then Return cError

            bMostrar = CConversion.FromCharToBool(strResult.Substring((NumUnidad - 1), 1))

        Catch ex As Exception
            cError.Publish(ex, strFunction)
            bMostrar = True
        End Try

        Return cError

    End Function

    ''' <summary>
    ''' "HotKeys" keeps one flag per key, with NumTecla counted from 1, and default "NNNNN", so all
    ''' keys start inactive. A number outside the stored length makes Substring throw; that is
    ''' published and bActiva is left unchanged.
    ''' </summary>
    Shared Function GetTeclaActiva(ByVal NumTecla As Integer, ByRef bActiva As Boolean) As IErrorDesc

        Dim cError As CErrorDesc = New CErrorDesc
        Dim strFunction As String = "CDatosDonfigData::GetTeclaActiva()"
        Dim strResult As String = Nothing

        Try

            cError = BuscarValor(AmbitoTabla.eDatosGlobales, "HotKeys", "NNNNN", strResult, True)
            If cError.IsError Then Return cError

            strResult = strResult.Substring((NumTecla - 1), 1)
            bActiva = CConversion.FromCharToBool(strResult)

        Catch ex As Exception
            cError.Publish(ex, strFunction)
        End Try

        Return cError

    End Function

    ''' <summary>
    ''' Screen width the forms are scaled to, global "AnchoPant". The default 240 is the design
    ''' width, so forms are not scaled. Read on every call; on failure 240 is returned.
    ''' </summary>
    Public Shared ReadOnly Property AnchoPantalla() As Integer
        Get
            Dim cError As CErrorDesc = New CErrorDesc
            Dim strFunction As String = "CDatosDonfigData::AnchoPantalla()"
            Dim strResult As String = Nothing

            Try
                ' Even though this is a read-only property, the first read writes the "240"
                ' default to the global file.
                cError = BuscarValor(AmbitoTabla.eDatosGlobales, "AnchoPant", "240", strResult, True)
                If cError.IsError Then Return 240

                Return Convert.ToInt32(strResult)

            Catch ex As Exception
                cError.Publish(ex, strFunction)
            End Try

            Return 240
        End Get
    End Property

    ''' <summary>
    ''' Global "TecladoAut": S shows the input panel when a text box gets the focus. On by
    ''' default; on failure False is returned.
    ''' </summary>
    Public Shared ReadOnly Property TecladoAutomatico() As Boolean
        Get
            Dim cError As CErrorDesc = New CErrorDesc
            Dim strFunction As String = "CDatosDonfigData::TecladoAutomatico()"
            Dim strResult As String = Nothing

            Try
                ' Like the other getters, the first read stores the "S" default in the global
                ' file.
                cError = BuscarValor(AmbitoTabla.eDatosGlobales, "TecladoAut", "S", strResult, True)
                If cError.IsError Then Return False

                Return CConversion.FromCharToBool(strResult.Substring(0, 1))

            Catch ex As Exception
                cError.Publish(ex, strFunction)
            End Try

            Return False
        End Get
    End Property

    ''' <summary>
    ''' Global "FTPRebex": S makes the transfers use the Rebex FTP client instead of the program's
    ''' own. Off by default; on failure False is returned.
    ''' </summary>
    Shared Function GetFTPRebex() As Boolean
        Dim cError As CErrorDesc = New CErrorDesc
        Dim strFunction As String = "CDatosDonfigData::GetFTPRebex()"
        Dim strResult As String = Nothing

        Try
            ' The first read stores "N", so later reads return whatever SetFTPRebex saved last.
            cError = BuscarValor(AmbitoTabla.eDatosGlobales, "FTPRebex", "N", strResult, True)
            If cError.IsError Then Return False

            Return CConversion.FromCharToBool(strResult.Substring(0, 1))

        Catch ex As Exception
            cError.Publish(ex, strFunction)
        End Try

        Return False

    End Function

    Shared Function SetFTPRebex(ByVal bRebex As Boolean) As IErrorDesc
        Dim cError As CErrorDesc = New CErrorDesc
        Dim strFunction As String = "CDatosDonfigData::SetFTPRebex()"

        Try
            cError = GuardarValor(AmbitoTabla.eDatosGlobales, "FTPRebex", CConversion.FromBoolToChar(bRebex))
            If cError.IsError Then Return cError

        Catch ex As Exception
            cError.Publish(ex, strFunction)
        End Try

        Return cError

    End Function

    ''' <summary>
    ''' Global "ServSMTP": the mail server for the registration and for sending notes. Empty
    ''' until it is stored; at most 20 characters, like every value of this table.
    ''' </summary>
    Shared Function GetServidorSMTP(ByRef strServidor As String) As IErrorDesc
        Dim cError As CErrorDesc = New CErrorDesc
        Dim strFunction As String = "CDatosDonfigData::GetServidorSMTP()"

        Try
            cError = BuscarValor(AmbitoTabla.eDatosGlobales, "ServSMTP", "", strServidor, True)
            If cError.IsError Then Return cError

        Catch ex As Exception
            cError.Publish(ex, strFunction)
        End Try

        Return cError

    End Function

    ''' <summary>
    ''' Global "MailRegist": the address the registration mail is sent to. Empty until it is
    ''' stored.
    ''' </summary>
    Shared Function GetCuentaEmailRegistro(ByRef strCuenta As String) As IErrorDesc
        Dim cError As CErrorDesc = New CErrorDesc
        Dim strFunction As String = "CDatosDonfigData::GetCuentaEmailRegistro()"

        Try
            cError = BuscarValor(AmbitoTabla.eDatosGlobales, "MailRegist", "", strCuenta, True)
            If cError.IsError Then Return cError

        Catch ex As Exception
            cError.Publish(ex, strFunction)
        End Try

        Return cError

    End Function

    ''' <summary>
    ''' Global "MailNotas": the sender address of the notes sent by mail. Empty until it is
    ''' stored.
    ''' </summary>
    Shared Function GetCuentaEmailEnvioNotas(ByRef strCuenta As String) As IErrorDesc
        Dim cError As CErrorDesc = New CErrorDesc
        Dim strFunction As String = "CDatosDonfigData::GetCuentaEmailEnvioNotas()"

        Try
            cError = BuscarValor(AmbitoTabla.eDatosGlobales, "MailNotas", "", strCuenta, True)
            If cError.IsError Then Return cError

        Catch ex As Exception
            cError.Publish(ex, strFunction)
        End Try

        Return cError

    End Function

    ''' <summary>
    ''' Global "LastMail": the destination address the notes screen starts with. Empty until it
    ''' is stored.
    ''' </summary>
    Shared Function GetLastMailAddress(ByRef strMail As String) As IErrorDesc
        Dim cError As CErrorDesc = New CErrorDesc
        Dim strFunction As String = "CDatosDonfigData::GetLastMailAddress()"

        Try
            cError = BuscarValor(AmbitoTabla.eDatosGlobales, "LastMail", "", strMail, True)
            If cError.IsError Then Return cError

        Catch ex As Exception
            cError.Publish(ex, strFunction)
        End Try

        Return cError

    End Function

    ''' <summary>
    ''' Global "Registrado": S once the registration mail has been sent. N by default.
    ''' </summary>
    Shared Function GetRegistrado(ByRef bRegistrado As Boolean) As IErrorDesc
        Dim cError As CErrorDesc = New CErrorDesc
        Dim strFunction As String = "CDatosDonfigData::GetRegistrado()"
        Dim strResult As String = Nothing

        Try
            cError = BuscarValor(AmbitoTabla.eDatosGlobales, "Registrado", "N", strResult, True)
            If cError.IsError Then Return cError

            bRegistrado = CConversion.FromCharToBool(strResult.Substring(0, 1))

        Catch ex As Exception
            cError.Publish(ex, strFunction)
        End Try

        Return cError

    End Function

    Shared Function SetRegistrado(ByVal bRegistrado As Boolean) As IErrorDesc
        Dim cError As CErrorDesc = New CErrorDesc
        Dim strFunction As String = "CDatosDonfigData::SetRegistrado()"

        Try
            cError = GuardarValor(AmbitoTabla.eDatosGlobales, "Registrado", CConversion.FromBoolToChar(bRegistrado))
            If cError.IsError Then Return cError

        Catch ex As Exception
            cError.Publish(ex, strFunction)
        End Try

        Return cError

    End Function

    ''' <summary>
    ''' Global "FecRegistr" (yyyy/MM/dd): the day the registration reminder period started. The
    ''' first read stores today, so the first use of the program starts it; SetFechaFinRegistro
    ''' ("remind me later") starts it again.
    ''' </summary>
    Shared Function GetFechaInicioRegistro(ByRef Fecha As Date) As IErrorDesc
        Dim cError As CErrorDesc = New CErrorDesc
        Dim strFunction As String = "CDatosDonfigData::GetFechaInicioRegistro()"
        Dim strResult As String = Nothing

        Try
            ' The default is today's date, recomputed on each call but written only when the key
            ' is missing. Later reads therefore keep returning the first stored day until
            ' SetFechaFinRegistro overwrites it.
            cError = BuscarValor(AmbitoTabla.eDatosGlobales, "FecRegistr", CFileColumn.FechaToString(Date.Now, 10), strResult, True)
            If cError.IsError Then Return cError

            Fecha = CFileColumn.StringToFecha(strResult, False)

        Catch ex As Exception
            cError.Publish(ex, strFunction)
        End Try

        Return cError

    End Function

    ''' <summary>
    ''' Ends the current reminder period on Fecha, so the reminder waits again from that day.
    ''' </summary>
    Shared Function SetFechaFinRegistro(ByVal Fecha As Date) As IErrorDesc
        Dim cError As CErrorDesc = New CErrorDesc
        Dim strFunction As String = "CDatosDonfigData::SetFechaFinRegistro()"

        Try
            ' Writes the same "FecRegistr" key that GetFechaInicioRegistro reads, using the same
            ' 10-character date format.
            cError = GuardarValor(AmbitoTabla.eDatosGlobales, "FecRegistr", CFileColumn.FechaToString(Fecha, 10))
            If cError.IsError Then Return cError

        Catch ex As Exception
            cError.Publish(ex, strFunction)
        End Try

        Return cError

    End Function

#End Region

    ''' <summary>
    ''' Moves the saved route position one step forward within the customer range of the current
    ''' route, saves it with SetPosicionRuta and returns it in PosRutaRet. The route code comes from
    ''' the CRutaData record at PosRutaUsada. The range comes from the CRutaTempData record with
    ''' that code.
    ''' </summary>
    Shared Function IncrementarRutaActual(ByVal PosRutaUsada As Integer, ByRef PosRutaRet As Integer) As IErrorDesc

        Dim cError As CErrorDesc = New CErrorDesc
        Dim datosRuta As Importacion.CRutaData = Nothing
        Dim cRutaTmp As Temporales.CRutaTempData = Nothing
        Dim cRowRuta As CFileRow = Nothing
        Dim cRowRutaTmp As CFileRow = Nothing
        Dim strCodRutaUsada As String
        Dim strFunction As String = "CDatosConfigData::IncrementarRutaActual"

        Try

            'Comprobar la existencia de ficheros
            datosRuta = New Importacion.CRutaData

            cError = datosRuta.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If cError.IsError Then Return cError


            ' An out-of-range position falls back to the first route record, so LeerAleatorio
            ' always gets a valid index. For example, -1 or NumRegistros both become 0.
            If PosRutaUsada < 0 Or PosRutaUsada >= datosRuta.NumRegistros Then PosRutaUsada = 0

            cError = datosRuta.LeerAleatorio(PosRutaUsada, cRowRuta)
            If cError.IsError Then Return cError
            If cRowRuta Is Nothing Then Return cError
            ' Column 0 of the route record is the code used as the key of the temporary route
            ' table.
            strCodRutaUsada = CStr(cRowRuta.Value(0)).Trim

            ' The route file is closed before the second table is opened; Dispose in Finally still
            ' runs for both tables.
            datosRuta.CerrarFichero()

            Dim ValorIni As Integer
            Dim ValorFin As Integer

            cRutaTmp = New Temporales.CRutaTempData
            cError = cRutaTmp.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If cError.IsError Then Return cError

            cRutaTmp.ObjetoBusquedaDicotomica.Valor = strCodRutaUsada

            cError = cRutaTmp.BusquedaDicotomica(cRutaTmp.ObjetoBusquedaDicotomica, cRowRutaTmp)
            If cError.IsError Then Return cError

            ' If the route code has no temporary record, the method returns without incrementing
            ' or saving, and PosRutaRet gets the possibly clamped position.
            If cRowRutaTmp Is Nothing Then Return cError

            ' Wraps around the range: with eClienIni 3 and eClienFin 7, position 7 becomes 8 and
            ' wraps to 3, and position 1 becomes 2 and jumps to 7.
            PosRutaUsada += 1

            ValorIni = CInt(cRowRutaTmp.Value(Temporales.CRutaTempData.CampoIndex.eClienIni))
            ValorFin = CInt(cRowRutaTmp.Value(Temporales.CRutaTempData.CampoIndex.eClienFin))
            If PosRutaUsada > ValorFin Then
                PosRutaUsada = ValorIni
            End If
            If PosRutaUsada < ValorIni Then
                PosRutaUsada = ValorFin
            End If

            ' The new position is saved to the company "PosRuta" key.
            cError = CDatosConfigData.SetPosicionRuta(PosRutaUsada)
            If cError.IsError Then Return cError


        Catch ex As Exception
            cError.Publish(ex, strFunction)
        Finally
            If datosRuta IsNot Nothing Then
                datosRuta.Dispose()
                datosRuta = Nothing
            End If
            If cRutaTmp IsNot Nothing Then
                cRutaTmp.Dispose()
                cRutaTmp = Nothing
            End If
            ' Assigned in Finally, so PosRutaRet is set on every exit path, including early
            ' returns and exceptions. It then holds whatever PosRutaUsada had reached.
            PosRutaRet = PosRutaUsada
        End Try

        Return cError

    End Function

End Class

End Namespace
