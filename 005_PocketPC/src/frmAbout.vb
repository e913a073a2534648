' Shows the About dialog. The constructor loads the logo from an embedded resource and translates
' the captions. Inicializar then fills a two-column list view with one row per platform or build
' property read from CSystemInfo and the configuration data. The constructor does not fill the
' list, so it stays empty until Inicializar is called.
Imports PocketPC.Intersoft.Forms
Imports PocketPC.Intersoft.Controls
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Tools.PocketPC

Public Class frmAbout

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Dim bmpLogo As Bitmap
        Dim strRes As String
        ' The resource name is the namespace prefix from CMenuArea plus the file name; if no
        ' resource matches, GetManifestResourceStream returns Nothing and the Bitmap constructor
        ' throws, so construction fails.
        strRes = CMenuArea.g_NamespaceName & ".brivilia.gif"
        bmpLogo = New Bitmap(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(strRes))
        picLogo.Image = bmpLogo
        InicializarDisposicionControles()
        Traducir(mnuSalir, "Aceptar")
        Traducir(Me, "Acerca de...")
    End Sub

    ''' <summary>
    ''' Rebuilds the list from scratch on each call. Each value is read inside its own Try with an
    ''' empty Catch, so a probe that fails leaves its row showing only the translated label. Returns
    ''' True once every row is added.
    ''' </summary>
    Public Function Inicializar() As Boolean
        Dim objErr As New CErrorDesc
        Dim lviItem As System.Windows.Forms.ListViewItem
        Dim strValue As String
        Dim strSubvalue As String
        Dim sSys As PocketPC.Intersoft.CEWinAPI.SystemInformation.SYSTEM_INFO
        strValue = ""

        lvwInfo.Clear()
        ' Details view with hidden headers shows each row as a label and value pair; Clear also
        ' removed the columns, which is why both are added again here.
        lvwInfo.View = View.Details
        lvwInfo.HeaderStyle = ColumnHeaderStyle.None
        lvwInfo.FullRowSelect = True
        lvwInfo.Columns.Add("Dato", 100, HorizontalAlignment.Left)
        lvwInfo.Columns.Add("Info", 200, HorizontalAlignment.Left)

        lviItem = New System.Windows.Forms.ListViewItem(Traducir("OEM Info:"))
        Try
            lviItem.SubItems.Add(CSystemInfo.GetPlatformName(PocketPC.Intersoft.CEWinAPI.SystemInformation.SystemParametersInfoOptions.SPI_GETOEMINFO))
        Catch
        End Try
        lvwInfo.Items.Add(lviItem)

        lviItem = New System.Windows.Forms.ListViewItem(Traducir("Plataforma:"))
        Try
            lviItem.SubItems.Add(CSystemInfo.GetPlatformName(PocketPC.Intersoft.CEWinAPI.SystemInformation.SystemParametersInfoOptions.SPI_GETPLATFORMTYPE))
        Catch
        End Try
        lvwInfo.Items.Add(lviItem)

        lviItem = New System.Windows.Forms.ListViewItem(Traducir("Monocromo:"))
        Try
            lviItem.SubItems.Add(CSystemInfo.IsMonocromo.ToString)
        Catch
        End Try
        lvwInfo.Items.Add(lviItem)

        ' Two Comp. Para rows are shown: a fixed evaluación row, then one chosen by the configured
        ' Compilacion value, where 1 means CE 4.0 and any other value Pocket PC.
        lviItem = New System.Windows.Forms.ListViewItem(Traducir("Comp. Para:"))
        lviItem.SubItems.Add("evaluación")
        lvwInfo.Items.Add(lviItem)

        If PocketPC.Intersoft.Database.Tablas.Configuracion.CDatosConfigData.Compilacion = 1 Then
            lviItem = New System.Windows.Forms.ListViewItem(Traducir("Comp. Para:"))
            lviItem.SubItems.Add("CE 4.0")
            lvwInfo.Items.Add(lviItem)
        Else
            lviItem = New System.Windows.Forms.ListViewItem(Traducir("Comp. Para:"))
            lviItem.SubItems.Add("Pocket PC")
            lvwInfo.Items.Add(lviItem)
        End If

        lviItem = New System.Windows.Forms.ListViewItem(Traducir("Versión:"))
        Try
            lviItem.SubItems.Add(CSystemInfo.Version)
        Catch
        End Try
        lvwInfo.Items.Add(lviItem)

        lviItem = New System.Windows.Forms.ListViewItem(Traducir("Compilación:"))
        Try
            lviItem.SubItems.Add(CSystemInfo.CompilationNumber)
        Catch
        End Try
        lvwInfo.Items.Add(lviItem)

        lviItem = New System.Windows.Forms.ListViewItem(Traducir("ID Maquina:"))
        Try
            lviItem.SubItems.Add(CSystemInfo.GetDeviceID)
        Catch
        End Try
        lvwInfo.Items.Add(lviItem)

        lviItem = New System.Windows.Forms.ListViewItem(Traducir("V. NET CF:"))
        Try
            ' Maps the known .NET Compact Framework versions to a translated label; a value
            ' matching none of them adds no subitem, so the row keeps only its label.
            Dim vNET As PocketPC.Intersoft.Tools.PocketPC.CSystemInfo.eNETCFVersion
            vNET = CSystemInfo.VersionNETCF
            If vNET = CSystemInfo.eNETCFVersion.eNETCF_Unknown Then
                lviItem.SubItems.Add(Traducir("Desconocida"))
            Else
                If vNET = CSystemInfo.eNETCFVersion.eNETCF_RTM Then
                    lviItem.SubItems.Add(Traducir("RTM"))
                Else
                    If vNET = CSystemInfo.eNETCFVersion.eNETCF_SP1 Then
                        lviItem.SubItems.Add(Traducir("SP1"))
                    Else
                        If vNET = CSystemInfo.eNETCFVersion.eNETCF_SP2 Then
                            lviItem.SubItems.Add(Traducir("SP2"))
                        Else
                            If vNET = CSystemInfo.eNETCFVersion.eNETCF_SP3 Then
                                lviItem.SubItems.Add(Traducir("SP3"))
                            End If
                        End If
                    End If
                End If
            End If
        Catch
        End Try
        lvwInfo.Items.Add(lviItem)

        lviItem = New System.Windows.Forms.ListViewItem(Traducir("Procesador:"))
        Try
            ' GetSystemInformation fills sSys; the four processor rows below read its fields
            ' outside any Try, showing whatever sSys holds after this call.
            CSystemInfo.GetSystemInformation(sSys)
        Catch
        End Try
        lviItem.SubItems.Add(sSys.dwProcessorType.ToString)
        lvwInfo.Items.Add(lviItem)

        lviItem = New System.Windows.Forms.ListViewItem(Traducir("Arquitectura:"))
        lviItem.SubItems.Add(sSys.wProcessorArchitecture.ToString)
        lvwInfo.Items.Add(lviItem)

        lviItem = New System.Windows.Forms.ListViewItem(Traducir("Proc. Level:"))
        lviItem.SubItems.Add(sSys.wProcessorLevel.ToString)
        lvwInfo.Items.Add(lviItem)

        lviItem = New System.Windows.Forms.ListViewItem(Traducir("Proc. Rev:"))
        lviItem.SubItems.Add(sSys.wProcessorRevision.ToString)
        lvwInfo.Items.Add(lviItem)
        Inicializar = True
    End Function

    Private Sub mnuSalir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSalir.Click
        CerrarForm(DialogResult.OK)
    End Sub
End Class
