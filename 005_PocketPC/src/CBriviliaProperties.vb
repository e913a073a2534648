' Builds a list of label and value pairs that describe the running application and the device. The
' constructor fills a NameValueCollection in a fixed order: fixed markers, OEM and platform
' strings, the monochrome flag, build and OS flavour from configuration, version and device
' identifiers, the .NET Compact Framework service level, and processor fields from a SYSTEM_INFO
' structure. Every label passes through Traducir, so the keys are the translated text and change
' with the active language. The OEM, platform, monochrome and processor reads each store a
' translated unknown marker on failure instead of stopping construction.
Imports PocketPC.Intersoft.CEWinAPI
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Preventa.Config
Imports PocketPC.Intersoft.Tools.PocketPC

Public Class CBriviliaProperties
  ''' <summary>
  ''' Keys are translated labels. NameValueCollection keeps insertion order, and adding the same key
  ''' twice joins the values under one key separated by a comma.
  ''' </summary>
  Protected m_colProperties As Collections.Specialized.NameValueCollection
  Public ReadOnly Property Properties() As Collections.Specialized.NameValueCollection
    Get
      Return m_colProperties
    End Get
  End Property

  Public Sub New()
    m_colProperties = New Collections.Specialized.NameValueCollection
    m_colProperties.Add(Traducir("V.Brivilia:"), "1" & "R")
    ' Empty until GetSystemInformation fills it further down; the four processor entries at the
    ' end read its fields.
    Dim SysInfo As New SystemInformation.SYSTEM_INFO
    Dim str As String
    Try
      str = CSystemInfo.GetPlatformName(SystemInformation.SystemParametersInfoOptions.SPI_GETOEMINFO)
    Catch ex As Exception
      str = Traducir("<desconocido>")
    End Try
    m_colProperties.Add(Traducir("OEM Info:"), str)

    Try
      str = CSystemInfo.GetPlatformName(SystemInformation.SystemParametersInfoOptions.SPI_GETPLATFORMTYPE)
    Catch ex As Exception
      str = Traducir("<desconocido>")
    End Try
    m_colProperties.Add(Traducir("Plataforma:"), str)

    Try
      str = CSystemInfo.IsMonocromo.ToString
    Catch ex As Exception
      str = Traducir("<desconocido>")
    End Try
    m_colProperties.Add(Traducir("Monocromo:"), str)
    ' The build type depends on whether a user is active: "evaluacion" when CMain.ActivoUsuario is
    ' False, otherwise "estandar".
    If Not CMain.ActivoUsuario Then
      m_colProperties.Add(Traducir("Comp. Para:"), "evaluacion")
    Else
      m_colProperties.Add(Traducir("Comp. Para:"), "estandar")
    End If
    ' Only a Compilacion value of 1 is reported as Windows CE; every other value is reported as
    ' PocketPC.
    If CDatosConfigData.Compilacion = 1 Then
      m_colProperties.Add(Traducir("SO:"), "Windows CE")
    Else
      m_colProperties.Add(Traducir("SO:"), "PocketPC")
    End If
    ' These three calls have no Try around them, so an exception here leaves the constructor and
    ' no instance is built.
    m_colProperties.Add(Traducir("Version:"), CSystemInfo.Version)
    m_colProperties.Add(Traducir("Compilacion:"), CSystemInfo.CompilationNumber)
    m_colProperties.Add(Traducir("ID Maquina:"), CSystemInfo.GetDeviceID)

    ' Maps the detected service level to a label and appends the runtime version as "label -
    ' (Major.Minor.Build)". An enum value outside the five tested adds no entry. Any exception is
    ' swallowed, so the entry is simply missing.
    Try
      ' Versión NET CF
      Dim nVer As CSystemInfo.eNETCFVersion
      nVer = CSystemInfo.VersionNETCF
      If nVer = CSystemInfo.eNETCFVersion.eNETCF_Unknown Then
        m_colProperties.Add(Traducir("V. NET CF:"), String.Format("{0} - ({1}.{2}.{3})", Traducir("Desconocida"), Environment.Version.Major, Environment.Version.Minor, Environment.Version.Build))
      ElseIf nVer = CSystemInfo.eNETCFVersion.eNETCF_RTM Then
        m_colProperties.Add(Traducir("V. NET CF:"), String.Format("{0} - ({1}.{2}.{3})", Traducir("RTM"), Environment.Version.Major, Environment.Version.Minor, Environment.Version.Build))
      ElseIf nVer = CSystemInfo.eNETCFVersion.eNETCF_SP1 Then
        m_colProperties.Add(Traducir("V. NET CF:"), String.Format("{0} - ({1}.{2}.{3})", Traducir("SP1"), Environment.Version.Major, Environment.Version.Minor, Environment.Version.Build))
      ElseIf nVer = CSystemInfo.eNETCFVersion.eNETCF_SP2 Then
        m_colProperties.Add(Traducir("V. NET CF:"), String.Format("{0} - ({1}.{2}.{3})", Traducir("SP2"), Environment.Version.Major, Environment.Version.Minor, Environment.Version.Build))
      ElseIf nVer = CSystemInfo.eNETCFVersion.eNETCF_SP3 Then
        m_colProperties.Add(Traducir("V. NET CF:"), String.Format("{0} - ({1}.{2}.{3})", Traducir("SP3"), Environment.Version.Major, Environment.Version.Minor, Environment.Version.Build))
      End If
    Catch
    End Try

    ' Fills SysInfo by reference. Unlike the reads that follow, this call is unguarded.
    CSystemInfo.GetSystemInformation(SysInfo)

    Try
      str = SysInfo.dwProcessorType.ToString
    Catch ex As Exception
      str = Traducir("<desconocido>")
    End Try
    m_colProperties.Add(Traducir("Procesador:"), str)
    Try
      str = SysInfo.wProcessorArchitecture.ToString
    Catch ex As Exception
      str = Traducir("<desconocido>")
    End Try
    m_colProperties.Add(Traducir("Arquitectura:"), str)
    Try
      str = SysInfo.wProcessorLevel.ToString
    Catch ex As Exception
      str = Traducir("<desconocido>")
    End Try
    m_colProperties.Add(Traducir("Proc. Level:"), str)
    Try
      str = SysInfo.wProcessorRevision.ToString
    Catch ex As Exception
      str = Traducir("<desconocido>")
    End Try
    m_colProperties.Add(Traducir("Proc. Rev:"), str)


  End Sub

  ''' <summary>
  ''' Used for every key and for the fallback "&lt;desconocido&gt;" text, so the displayed labels
  ''' follow CIdiomaData's current translation.
  ''' </summary>
  Protected Function Traducir(ByVal strTexto As String) As String

    Return CIdiomaData.TRANS(strTexto)

  End Function
End Class
