' Maps each eCodDir code to a folder path and creates that folder if it is missing. Per-company
' locations come from CEmpresaData.DatosPath when a company is loaded, with fixed subfolders under
' AppPath as the fallback otherwise. AppPath is shared state and must be set before any code that
' falls back to it. The class also builds company- and agent-qualified file names, decides whether
' a file name belongs to the current company, and picks unused temporary file names inside one of
' these folders.
Imports System.IO
Imports PocketPC.Intersoft.Database
Namespace Intersoft.Preventa.Config
Public Class CConfigDir

    ''' <summary>
    ''' Base folder of the application, expected without a trailing backslash because GetDirectorio
    ''' appends one. It is read for the root folder when no company is loaded and for the menu and
    ''' informe folders in every case.
    ''' </summary>
    Protected Shared m_strAppPath As String
    Private Const c_ROOT = "Brivilia"

    Public Shared Property AppPath() As String
        Get
            Return m_strAppPath
        End Get
        Set(ByVal Value As String)
            m_strAppPath = Value
        End Set
    End Property

    Public Enum eCodDir
        c_DIR_ROOT = 0
        c_DIR_CONFIG = 1
        c_DIR_IMAGES = 2
        c_DIR_FIRMA = 3
        c_DIR_VENTA = 4
        c_DIR_DATOS = 5
        c_DIR_TEMP = 6
        c_DIR_VentaBackup = 7
        c_DIR_MENU = 8
        c_DIR_APP = 9
        c_DIR_INFORME = 10
        c_DIR_VARIOS = 11
    End Enum

    ''' <summary>
    ''' For company-aware codes, a non-empty specific DatosPath field is used exactly as stored. An
    ''' empty one yields the company base path plus a fixed subfolder name, so the base path must
    ''' already end with a backslash. Without a company, those codes recurse into c_DIR_ROOT and
    ''' append a subfolder, which creates the root folder on the way.
    ''' </summary>
    Public Shared Function GetDirectorio(ByVal CodDir As eCodDir) As String
        Dim strPath As String = ""
        Dim di As DirectoryInfo

        Select Case CodDir
            Case eCodDir.c_DIR_ROOT
                ' With a company loaded, root is the company base path unchanged; otherwise it is
                ' AppPath plus a backslash.
                If Database.Tablas.Configuracion.CEmpresaData.Empresa IsNot Nothing Then
                    Dim strPathData As String = Tablas.Configuracion.CEmpresaData.DatosPath(Tablas.Configuracion.CEmpresaData.CampoIndex.c_DATOS_PATH)
                    strPath &= strPathData
                Else
                    strPath = m_strAppPath & "\"
                End If
            Case eCodDir.c_DIR_DATOS
                If Database.Tablas.Configuracion.CEmpresaData.Empresa IsNot Nothing Then
                    Dim strPathData As String = Tablas.Configuracion.CEmpresaData.DatosPath(Tablas.Configuracion.CEmpresaData.CampoIndex.c_DATOS_PATH)
                    Dim strPathData_Datos As String = Tablas.Configuracion.CEmpresaData.DatosPath(Tablas.Configuracion.CEmpresaData.CampoIndex.c_DATOS_PATH_DATOS)
                    ' Waits briefly for the configured folder to appear before building the path;
                    ' the wait gives up silently, so the path is returned either way.
                    If strPathData_Datos.Length = 0 Then
                        EsperaExistenciaDirectorio(strPathData.TrimEnd("\"))
                        strPath &= strPathData & "datos\"
                    Else
                        EsperaExistenciaDirectorio(strPathData_Datos.TrimEnd("\"))
                        strPath &= strPathData_Datos
                    End If
                Else
                    strPath = GetDirectorio(eCodDir.c_DIR_ROOT) & "datos\"
                End If
            Case eCodDir.c_DIR_FIRMA
                If Database.Tablas.Configuracion.CEmpresaData.Empresa IsNot Nothing Then
                    Dim strPathData As String = Tablas.Configuracion.CEmpresaData.DatosPath(Tablas.Configuracion.CEmpresaData.CampoIndex.c_DATOS_PATH)
                    Dim strPathData_Firma As String = Tablas.Configuracion.CEmpresaData.DatosPath(Tablas.Configuracion.CEmpresaData.CampoIndex.c_DATOS_PATH_FIRMA)
                    If strPathData_Firma.Length = 0 Then
                        EsperaExistenciaDirectorio(strPathData.TrimEnd("\"))
                        strPath &= strPathData & "firma\"
                    Else
                        EsperaExistenciaDirectorio(strPathData_Firma.TrimEnd("\"))
                        strPath &= strPathData_Firma
                    End If
                Else
                    strPath = GetDirectorio(eCodDir.c_DIR_ROOT) & "firma\"
                End If
            Case eCodDir.c_DIR_IMAGES
                If Database.Tablas.Configuracion.CEmpresaData.Empresa IsNot Nothing Then
                    Dim strPathData As String = Tablas.Configuracion.CEmpresaData.DatosPath(Tablas.Configuracion.CEmpresaData.CampoIndex.c_DATOS_PATH)
                    Dim strPathData_Imagen As String = Tablas.Configuracion.CEmpresaData.DatosPath(Tablas.Configuracion.CEmpresaData.CampoIndex.c_DATOS_PATH_IMAGEN)
                    If strPathData_Imagen.Length = 0 Then
                        EsperaExistenciaDirectorio(strPathData.TrimEnd("\"))
                        strPath &= strPathData & "imagen\"
                    Else
                        EsperaExistenciaDirectorio(strPathData_Imagen.TrimEnd("\"))
                        strPath &= strPathData_Imagen
                    End If
                Else
                    ' The fallback subfolder here is images while the company-based one is imagen,
                    ' so the two cases resolve to differently named folders.
                    strPath = GetDirectorio(eCodDir.c_DIR_ROOT) & "images\"
                End If
            Case eCodDir.c_DIR_TEMP
                If Database.Tablas.Configuracion.CEmpresaData.Empresa IsNot Nothing Then
                    Dim strPathData As String = Tablas.Configuracion.CEmpresaData.DatosPath(Tablas.Configuracion.CEmpresaData.CampoIndex.c_DATOS_PATH)
                    Dim strPathData_Temp As String = Tablas.Configuracion.CEmpresaData.DatosPath(Tablas.Configuracion.CEmpresaData.CampoIndex.c_DATOS_PATH_TEMP)

                    If strPathData_Temp.Length = 0 Then
                        EsperaExistenciaDirectorio(strPathData.TrimEnd("\"))
                        strPath &= strPathData & "temp\"
                    Else
                        EsperaExistenciaDirectorio(strPathData_Temp.TrimEnd("\"))
                        strPath &= strPathData_Temp
                    End If
                Else
                    strPath = GetDirectorio(eCodDir.c_DIR_ROOT) & "temp\"
                End If
            Case eCodDir.c_DIR_VARIOS
                ' Always under root, whether or not a company is loaded.
                strPath = GetDirectorio(eCodDir.c_DIR_ROOT) & "htm\"
            Case eCodDir.c_DIR_VENTA
                If Database.Tablas.Configuracion.CEmpresaData.Empresa IsNot Nothing Then
                    Dim strPathData As String = Tablas.Configuracion.CEmpresaData.DatosPath(Tablas.Configuracion.CEmpresaData.CampoIndex.c_DATOS_PATH)
                    Dim strPathData_Venta As String = Tablas.Configuracion.CEmpresaData.DatosPath(Tablas.Configuracion.CEmpresaData.CampoIndex.c_DATOS_PATH_VENTA)

                    If strPathData_Venta.Length = 0 Then
                        EsperaExistenciaDirectorio(strPathData.TrimEnd("\"))
                        strPath &= strPathData & "venta\"
                    Else
                        EsperaExistenciaDirectorio(strPathData_Venta.TrimEnd("\"))
                        strPath &= strPathData_Venta
                    End If
                Else
                    strPath = GetDirectorio(eCodDir.c_DIR_ROOT) & "venta\"
                End If
            Case eCodDir.c_DIR_CONFIG
                If Database.Tablas.Configuracion.CEmpresaData.Empresa IsNot Nothing Then
                    Dim strPathData As String = Tablas.Configuracion.CEmpresaData.DatosPath(Tablas.Configuracion.CEmpresaData.CampoIndex.c_DATOS_PATH)
                    Dim strPathData_Config As String = Tablas.Configuracion.CEmpresaData.DatosPath(Tablas.Configuracion.CEmpresaData.CampoIndex.c_DATOS_PATH_CONFIG)

                    If strPathData_Config.Length = 0 Then
                        EsperaExistenciaDirectorio(strPathData.TrimEnd("\"))
                        strPath &= strPathData & "config\"
                    Else
                        EsperaExistenciaDirectorio(strPathData_Config.TrimEnd("\"))
                        strPath &= strPathData_Config
                    End If
                Else
                    strPath = GetDirectorio(eCodDir.c_DIR_ROOT) & "config\"
                End If
            Case eCodDir.c_DIR_VentaBackup
                ' Sibling of the sales folder: with venta resolved to D:\Data\venta\, the parent
                ' is D:\Data and the result is D:\Data\000\.
                di = New DirectoryInfo(GetDirectorio(eCodDir.c_DIR_VENTA))
                strPath = di.Parent.FullName & "\000\"
            Case eCodDir.c_DIR_MENU
                strPath = m_strAppPath & "\menu\"
            Case eCodDir.c_DIR_APP
                ' Returned as stored, with no trailing backslash added, unlike the other codes
                ' built from AppPath.
                strPath = CConfigDir.AppPath
            Case eCodDir.c_DIR_INFORME
                strPath = m_strAppPath & "\informe\"
        End Select

        ' The trailing backslash is trimmed only for the existence check; CreateDirectory also
        ' creates any missing parent folders.
        If Not Directory.Exists(strPath.TrimEnd("\")) Then
            Directory.CreateDirectory(strPath)
        End If

        Return strPath
    End Function

    ''' <summary>
    ''' Polls up to 14 times at 250 ms intervals, about 3.5 s at most, and returns as soon as Ruta
    ''' exists. It reports nothing, so callers cannot tell a timeout from success.
    ''' </summary>
    Public Shared Sub EsperaExistenciaDirectorio(ByVal Ruta As String)
        If Directory.Exists(Ruta) = False Then
            For i As Integer = 0 To 13
                System.Threading.Thread.Sleep(250)
                If Directory.Exists(Ruta) Then Exit Sub
            Next
        End If
    End Sub

    ''' <summary>
    ''' Appends the current company code, and with bConAgente also the agent code, to ClaveFichero;
    ''' with key CLI, company 01 and agent 05 the result is CLI0105.
    ''' </summary>
    Public Shared Function NombreFichero(ByVal ClaveFichero As String, Optional ByVal bConAgente As Boolean = False) As String

        If bConAgente Then
            Return (ClaveFichero & Tablas.Configuracion.CEmpresaData.CodigoEmpresa & Tablas.Configuracion.CAgenteData.CodigoAgente)
        Else
            Return (ClaveFichero & Tablas.Configuracion.CEmpresaData.CodigoEmpresa)
        End If

    End Function

    ''' <summary>
    ''' Sets bOK to whether FileName belongs to the current company. Reports, templates and
    ''' executables are always accepted, and photos and signatures must start with the company code.
    ''' Any other name must carry the code at zero-based characters 3 and 4, as in CLI01 from
    ''' NombreFichero. A name too short for Substring throws, the exception is published in the
    ''' returned error, and bOK keeps the value the caller passed.
    ''' </summary>
    Public Shared Function EsFicheroDeEmpresa(ByVal FileName As String, ByRef bOK As Boolean) As Errors.IErrorDesc
        Dim o As New Errors.CErrorDesc
        Const c_Me As String = "CConfigDir::EsFicheroDeEmpresa"

        Try
            If CConfigExtension.IsInforme(FileName) Or CConfigExtension.IsPlantilla(FileName) Or CConfigExtension.IsEjecutable(FileName) Then
                bOK = True
                ' Exit Try skips the code-position check below once a file type has decided the
                ' answer.
                Exit Try
            ElseIf CConfigExtension.IsFoto(FileName) Then
                If (FileName.Substring(0, 2) = Tablas.Configuracion.CEmpresaData.CodigoEmpresa) Then
                    bOK = True
                Else
                    bOK = False
                End If
                Exit Try
            ElseIf CConfigExtension.IsFirma(FileName) Then
                If (FileName.Substring(0, 2) = Tablas.Configuracion.CEmpresaData.CodigoEmpresa) Then
                    bOK = True
                Else
                    bOK = False
                End If
                Exit Try
            End If

            If FileName.Substring(3, 2) = Tablas.Configuracion.CEmpresaData.CodigoEmpresa Then
                bOK = True
            Else
                bOK = False
            End If
        Catch ex As Exception
            o.Publish(ex, c_Me)
        End Try
        Return o
    End Function

    ''' <summary>
    ''' Obtiene un nombre de fichero temporal en el directorio indicado
    ''' </summary>
    ''' <param name="dir">Directorio en el que crear el fichero temporal</param>
    ''' <param name="strPathTemp">Nombre del fichero obtenido</param>
    Public Shared Function FicheroTemporal(ByVal dir As eCodDir, ByRef strPathTemp As String) As Errors.IErrorDesc
        Dim o As New Errors.CErrorDesc
        Const c_Me As String = "CConfigDir::FicheroTemporal"

        Try
            Dim i As Integer
            ' Tries TMP00000.tmp through TMP99999.tmp in order and returns the first name that
            ' doesn't exist. The file is not created, so the name is only free at the moment of
            ' the check. If every name exists, strPathTemp keeps its incoming value and no error
            ' is published. GetDirectorio runs on each try, so the folder is created if needed.
            For i = 0 To 99999
                Dim sNewFileName As String = GetDirectorio(dir) & "TMP" & i.ToString.PadLeft(5, "0"c) & ".tmp"
                If Not File.Exists(sNewFileName) Then
                    strPathTemp = sNewFileName
                    Exit For
                End If
            Next
        Catch ex As Exception
            o.Publish(ex, c_Me)
        End Try
        Return o
    End Function

End Class
End Namespace
