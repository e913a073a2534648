Imports System.xml
Imports System.xml.XPath
Imports System.IO
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Tablas
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database.Tablas.Configuracion.CEmpresaData.CampoIndex

Namespace Preventa.Config

  Public Class CConfigExtension
    Public Enum eCodExtension
      c_DIR_CONFIG = 1
      c_DIR_FIRMA = 3
      c_DIR_VENTA = 4
      c_DIR_DATOS = 5
      c_DIR_TEMP = 6
      c_DIR_INFORME = 10
      c_DIR_ZIP = 11
      c_DIR_PLANTILLA = 12
    End Enum

    'Resuelve las Extensiones Conocidas
    Public Shared Function GetExtension(ByVal CodExt As eCodExtension) As String

      ' Each enum member maps to an upper-case extension without the leading dot. A value cast
      ' from an integer outside the enum matches no case, so the function returns Nothing.
      Select Case CodExt

        Case eCodExtension.c_DIR_CONFIG
          GetExtension = "CFG"
        Case eCodExtension.c_DIR_FIRMA
          GetExtension = "BMP"
        Case eCodExtension.c_DIR_DATOS
          GetExtension = "DAT"
        Case eCodExtension.c_DIR_TEMP
          GetExtension = "TMP"
        Case eCodExtension.c_DIR_VENTA
          GetExtension = "DES"
        Case eCodExtension.c_DIR_INFORME
          GetExtension = "INF"
        Case eCodExtension.c_DIR_ZIP
          GetExtension = "ZIP"
        Case eCodExtension.c_DIR_PLANTILLA
          GetExtension = "PID"
      End Select

    End Function
    ''' <summary>
    ''' Path.GetExtension returns the extension with its dot, and ToUpper makes the test
    ''' case-insensitive, so "a.jpg" and "A.JPG" match but "a.jpeg" does not.
    ''' </summary>
    Public Shared Function IsFoto(ByVal strFileName As String) As Boolean
      If System.IO.Path.GetExtension(strFileName).ToUpper = ".JPG" Then
        IsFoto = True
      Else
        IsFoto = False
      End If
    End Function
    Public Shared Function IsFirma(ByVal strFileName As String) As Boolean
      ' The expected value is built as "." plus "BMP", giving ".BMP". A name without an extension
      ' yields an empty string from GetExtension and so returns False.
      If System.IO.Path.GetExtension(strFileName).ToUpper = "." + GetExtension(eCodExtension.c_DIR_FIRMA) Then
        IsFirma = True
      Else
        IsFirma = False
      End If
    End Function

    ''' <summary>
    ''' This works like IsFirma, checking against ".ZIP". IsInforme and IsPlantilla below do the
    ''' same with ".INF" and ".PID".
    ''' </summary>
    Public Shared Function IsZIP(ByVal strFileName As String) As Boolean
      If System.IO.Path.GetExtension(strFileName).ToUpper = "." + GetExtension(eCodExtension.c_DIR_ZIP) Then
        IsZIP = True
      Else
        IsZIP = False
      End If
    End Function

    Public Shared Function IsInforme(ByVal strFileName As String) As Boolean
      If System.IO.Path.GetExtension(strFileName).ToUpper = "." + GetExtension(eCodExtension.c_DIR_INFORME) Then
        IsInforme = True
      Else
        IsInforme = False
      End If
    End Function

    Public Shared Function IsPlantilla(ByVal strFileName As String) As Boolean
      If System.IO.Path.GetExtension(strFileName).ToUpper = "." + GetExtension(eCodExtension.c_DIR_PLANTILLA) Then
        IsPlantilla = True
      Else
        IsPlantilla = False
      End If
    End Function

    ''' <summary>
    ''' This is a fixed ".EXE" test, since eCodExtension has no member for executables.
    ''' </summary>
    Public Shared Function IsEjecutable(ByVal strFileName As String) As Boolean
      If System.IO.Path.GetExtension(strFileName).ToUpper = ".EXE" Then
        IsEjecutable = True
      Else
        IsEjecutable = False
      End If
    End Function

    ''' <summary>
    ''' This detects extensions made of "I" followed by two digits. For "clientes.i01", the text
    ''' after the last dot is "i01": the first character upper-cased is "I" and the next two are
    ''' digits, so the result is True.
    ''' </summary>
    Public Shared Function IsIndex(ByVal strFileName As String) As Boolean
      Dim index As Integer
      Dim StrExt As String

      ' If there is no dot, LastIndexOfAny returns -1 and Substring(0) takes the whole name. A
      ' bare name like "I12" therefore also counts as an index.
      index = strFileName.LastIndexOfAny(".")
      strExt = strFileName.Substring(index + 1)
      ' Only the first three characters are examined, so "x.I01B" is also True. "x.I1" is False
      ' because the length is under 3.
      If strExt.Length >= 3 AndAlso strExt.Substring(0, 1).ToUpper = "I" AndAlso Char.IsDigit(strExt.Substring(1, 1)) = True AndAlso Char.IsDigit(strExt.Substring(2, 1)) = True Then
        IsIndex = True
      Else
        IsIndex = False
      End If

    End Function

  End Class

  ''' <summary>
  ''' Resolves the application's working directories and makes sure each one exists before returning
  ''' it. When company data is loaded, the per-company paths come from it. Otherwise the paths fall
  ''' back to AppPath.
  ''' </summary>
  Public Class CConfigDir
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
    ''' AppPath should end with a backslash, because GetDirectorio appends folder names such as
    ''' "menu\" directly to it.
    ''' </summary>
    Protected Shared m_strAppPath As String

    Private Const c_ROOT As String = "Brivilia"
    Public Shared Property AppPath() As String
      Get
        AppPath = m_strAppPath
      End Get
      Set(ByVal Value As String)
        m_strAppPath = Value
      End Set
    End Property

    ''' <summary>
    ''' Apart from c_DIR_VentaBackup, each result is a path ending in a backslash that GetDirectorio
    ''' creates if it is missing. For example, with no company loaded, AppPath "\App\" and
    ''' c_DIR_DATOS, the result is "\App\datos\".
    ''' </summary>
    Public Shared Function GetDirectorio(ByVal CodDir As eCodDir) As String
      Dim dir As String = ""
      Select Case CodDir

        Case eCodDir.c_DIR_ROOT

          ' The root comes from the company's configured path when a company is loaded, otherwise
          ' from AppPath.
          If Not CEmpresaData.Empresa Is Nothing Then
            Dim root As String = CEmpresaData.DatosPath(CEmpresaData.CampoIndex.c_DATOS_PATH)
            dir = dir & root
          Else
            dir = m_strAppPath
          End If

        Case eCodDir.c_DIR_DATOS

          If Not CEmpresaData.Empresa Is Nothing Then

            Dim root As String = CEmpresaData.DatosPath(CEmpresaData.CampoIndex.c_DATOS_PATH)
            Dim DatosPath As String = CEmpresaData.DatosPath(CEmpresaData.CampoIndex.c_DATOS_PATH_DATOS)
            ' If the company has no specific path for this folder, a fixed subfolder is appended
            ' to the company root, which is expected to end with a backslash. The code first waits
            ' briefly for the root itself to appear.
            If DatosPath.Length = 0 Then
              EsperaExistenciaDirectorio(root.TrimEnd("\"c))
              dir = dir + root + "datos\"
            Else
              ' A configured path is used as stored. It is waited for with its trailing backslash
              ' removed.
              EsperaExistenciaDirectorio(DatosPath.TrimEnd("\"c))
              dir = dir + DatosPath
            End If
          Else
            dir = GetDirectorio(eCodDir.c_DIR_ROOT) + "datos\"
          End If
        Case eCodDir.c_DIR_FIRMA

          If Not CEmpresaData.Empresa Is Nothing Then

            Dim root As String = CEmpresaData.DatosPath(CEmpresaData.CampoIndex.c_DATOS_PATH)
            Dim DatosPath As String = CEmpresaData.DatosPath(CEmpresaData.CampoIndex.c_DATOS_PATH_FIRMA)
            If DatosPath.Length = 0 Then
              EsperaExistenciaDirectorio(root.TrimEnd("\"c))
              dir = dir + root + "firma\"
            Else
              EsperaExistenciaDirectorio(DatosPath.TrimEnd("\"c))
              dir = dir + DatosPath
            End If
          Else
            dir = GetDirectorio(eCodDir.c_DIR_ROOT) + "firma\"
          End If

        Case eCodDir.c_DIR_IMAGES

          If Not CEmpresaData.Empresa Is Nothing Then

            Dim root As String = CEmpresaData.DatosPath(CEmpresaData.CampoIndex.c_DATOS_PATH)
            Dim DatosPath As String = CEmpresaData.DatosPath(CEmpresaData.CampoIndex.c_DATOS_PATH_IMAGEN)
            If DatosPath.Length = 0 Then
              EsperaExistenciaDirectorio(root.TrimEnd("\"c))
              dir = dir + root + "imagen\"
            Else
              EsperaExistenciaDirectorio(DatosPath.TrimEnd("\"c))
              dir = dir + DatosPath
            End If
          Else
            ' The fallback subfolder here is "images\", while the company-root case above uses
            ' "imagen\".
            dir = GetDirectorio(eCodDir.c_DIR_ROOT) + "images\"
          End If


        Case eCodDir.c_DIR_TEMP

          If Not CEmpresaData.Empresa Is Nothing Then

            Dim root As String = CEmpresaData.DatosPath(CEmpresaData.CampoIndex.c_DATOS_PATH)
            Dim DatosPath As String = CEmpresaData.DatosPath(CEmpresaData.CampoIndex.c_DATOS_PATH_TEMP)
            If DatosPath.Length = 0 Then
              EsperaExistenciaDirectorio(root.TrimEnd("\"c))
              dir = dir + root + "temp\"
            Else
              EsperaExistenciaDirectorio(DatosPath.TrimEnd("\"c))
              dir = dir + DatosPath
            End If
          Else
            dir = GetDirectorio(eCodDir.c_DIR_ROOT) + "temp\"
          End If

        Case eCodDir.c_DIR_VARIOS
          ' This case always builds from the root, with no per-company override.
          dir = GetDirectorio(eCodDir.c_DIR_ROOT) + "htm\"

        Case eCodDir.c_DIR_VENTA

          If Not CEmpresaData.Empresa Is Nothing Then

            Dim root As String = CEmpresaData.DatosPath(CEmpresaData.CampoIndex.c_DATOS_PATH)
            Dim datosPath As String = CEmpresaData.DatosPath(CEmpresaData.CampoIndex.c_DATOS_PATH_VENTA)
            If DatosPath.Length = 0 Then
              EsperaExistenciaDirectorio(root.TrimEnd("\"c))
              dir = dir + root + "venta\"
            Else
              EsperaExistenciaDirectorio(DatosPath.TrimEnd("\"c))
              dir = dir + DatosPath
            End If
          Else
            dir = GetDirectorio(eCodDir.c_DIR_ROOT) + "venta\"
          End If

        Case eCodDir.c_DIR_CONFIG

          If Not CEmpresaData.Empresa Is Nothing Then

            Dim root As String = CEmpresaData.DatosPath(CEmpresaData.CampoIndex.c_DATOS_PATH)
            Dim DatosPath As String = CEmpresaData.DatosPath(CEmpresaData.CampoIndex.c_DATOS_PATH_CONFIG)
            If DatosPath.Length = 0 Then
              EsperaExistenciaDirectorio(root.TrimEnd("\"c))
              dir = dir + root + "config\"
            Else
              EsperaExistenciaDirectorio(DatosPath.TrimEnd("\"c))
              dir = dir + DatosPath
            End If
          Else
            dir = GetDirectorio(eCodDir.c_DIR_ROOT) + "config\"
          End If

        Case eCodDir.c_DIR_VentaBackup
          ' The backup folder is formed by appending "000\" to the full path of the venta folder's
          ' parent. It returns early, so the creation step at the end of the method is skipped.
          Dim dirInfo As New System.IO.DirectoryInfo(GetDirectorio(eCodDir.c_DIR_VENTA))
          Return dirInfo.Parent.FullName + "000\"
        Case eCodDir.c_DIR_MENU
          ' The menu, application and report folders always come from AppPath, whether or not a
          ' company is loaded.
          dir = m_strAppPath + "menu\"
        Case eCodDir.c_DIR_APP
          dir = m_strAppPath
        Case eCodDir.c_DIR_INFORME
          dir = m_strAppPath + "informe\"
      End Select

      ' Existence is checked without the trailing backslash. CreateDirectory also creates any
      ' missing parent folders.
      If Not System.IO.Directory.Exists(dir.TrimEnd("\")) Then
        System.IO.Directory.CreateDirectory(dir)
      End If
      Return dir
    End Function

    ''' <summary>
    ''' This polls for a folder that may appear late, checking up to 14 times at 250 ms intervals,
    ''' which is about 3.5 seconds. It returns silently whether or not the folder appeared and never
    ''' creates it.
    ''' </summary>
    Public Shared Sub EsperaExistenciaDirectorio(ByVal Ruta As String)

      If Not System.IO.Directory.Exists(Ruta) Then
        Dim i As Integer
        For i = 0 To 13
          Threading.Thread.Sleep(250)
          If System.IO.Directory.Exists(Ruta) Then
            Return
          End If
        Next
      End If
    End Sub

    ''' <summary>
    ''' The name is built by plain concatenation. For example, key "CLI", company "01" and agent
    ''' "005" give "CLI01005" when bConAgente is set.
    ''' </summary>
    Public Shared Function NombreFichero(ByVal ClaveFichero As String, Optional ByVal bConAgente As Boolean = False) As String

      If bConAgente Then
        NombreFichero = ClaveFichero + CEmpresaData.CodigoEmpresa + CAgenteData.CodigoAgente
      Else
        NombreFichero = ClaveFichero + CEmpresaData.CodigoEmpresa
      End If

    End Function

    ''' <summary>
    ''' Reports through bOK whether a file belongs to the current company; exceptions are published
    ''' into the returned error object. Reports, templates and executables always belong. Photos and
    ''' signatures carry the company code in their first two characters, and every other file
    ''' carries it at positions 3–4.
    ''' </summary>
    Public Shared Function EsFicheroDeEmpresa(ByVal FileName As String, ByRef bOK As Boolean) As IErrorDesc
      Dim o_Error As CErrorDesc = New CErrorDesc
      Dim m_Desc As String = "CConfigDir::EsFicheroDeEmpresa"

      Try

        If CConfigExtension.IsInforme(FileName) Or _
           CConfigExtension.IsPlantilla(FileName) Or _
           CConfigExtension.IsEjecutable(FileName) Then
          ' Ficheros NO codificados con empresa
          bOK = True
          Return o_Error
        ElseIf CConfigExtension.IsFoto(FileName) Then
          ' The comparison takes exactly two characters, so it can only match a two-character
          ' company code.
          If FileName.Substring(0, 2) = CEmpresaData.CodigoEmpresa Then
            bOK = True
          Else
            bOK = False
          End If
          Return o_Error
        ElseIf CConfigExtension.IsFirma(FileName) Then
          If FileName.Substring(0, 2) = CEmpresaData.CodigoEmpresa Then
            bOK = True
          Else
            bOK = False
          End If
          Return o_Error
        End If


        ' This matches names built by NombreFichero with a three-character key. For
        ' "CLI01005.DAT", Substring(3, 2) is "01". A name shorter than five characters throws, and
        ' the exception is published with bOK left unchanged.
        If FileName.Substring(3, 2) = CEmpresaData.CodigoEmpresa Then
          bOK = True
        Else
          bOK = False
        End If
      Catch ex As Exception
        o_Error.Publish(ex, m_Desc)
      End Try
      Return o_Error

    End Function

    ''' <summary>
    ''' Returns the first unused name from TMP00000.tmp to TMP99999.tmp in the given folder. The
    ''' file itself is not created. If every name exists, strPathTemp is left unchanged and no error
    ''' is set.
    ''' </summary>
    Public Shared Function FicheroTemporal(ByVal dir As eCodDir, ByRef strPathTemp As String) As IErrorDesc
      Dim o_Error As CErrorDesc = New CErrorDesc
      Dim m_Desc As String = "CConfigDir::FicheroTemporal"
      Try
        Dim i As Integer
        Dim strTemp As String
        For i = 0 To 99999
          ' GetDirectorio runs on every iteration, which also creates the folder if needed.
          ' PadLeft gives fixed-width numbers, so i = 42 produces "TMP00042.tmp".
          strTemp = CConfigDir.GetDirectorio(dir) + "TMP" + i.ToString.PadLeft(5, "0"c) + ".tmp"

          If Not File.Exists(strTemp) Then
            strPathTemp = strTemp
            Return o_Error
          End If
        Next
      Catch ex As Exception
        o_Error.Publish(ex, m_Desc)
      End Try
      Return o_Error
    End Function

  End Class
End Namespace
