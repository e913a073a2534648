Imports System.Windows.Forms
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Crypto.Licencia

''' <summary>
''' The system commands through CMain (calculator, about, battery) and the registration reminder
''' that the start shows (frmRegistro), with its mail to the SMTP stand-in.
''' </summary>
Public Class SistemaTests
    Inherits CarpetaPrograma

    ''' <summary>
    ''' Runs Accion answering Yes to every message box it shows (an OK box just closes), and gives
    ''' their texts.
    ''' </summary>
    Private Shared Function Mensajes(ByVal Accion As Action) As List(Of String)
        Dim Textos As New List(Of String)
        Dim Reloj As New Timer With {.Interval = 50}
        AddHandler Reloj.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If f.Visible AndAlso f.GetType.Name = "MessageBoxForm" AndAlso f.DialogResult = DialogResult.None Then
                                           Textos.Add(CStr(f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                                           f.DialogResult = DialogResult.Yes
                                           Exit For
                                       End If
                                   Next
                               End Sub
        Reloj.Start()
        Try
            Accion()
        Finally
            Reloj.Dispose()
        End Try
        Return Textos
    End Function

    ''' <summary>
    ''' The registration reminder as the start asks for it; each time it shows, Respuesta answers it
    ''' (Nothing: it is closed). Gives how many times it showed.
    ''' </summary>
    Private Shared Function Recordatorios(ByVal Respuesta As Action(Of frmRegistro)) As Integer
        Dim Veces As Integer
        Dim Reloj As New Timer With {.Interval = 50}
        AddHandler Reloj.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If f.Visible AndAlso TypeOf f Is frmRegistro Then
                                           Reloj.Stop()
                                           Veces += 1
                                           If Respuesta Is Nothing Then
                                               CType(f, frmRegistro).CerrarForm()
                                           Else
                                               Respuesta(CType(f, frmRegistro))
                                           End If
                                           Reloj.Start()
                                           Exit For
                                       End If
                                   Next
                               End Sub
        Reloj.Start()
        Try
            Assert.False(frmRegistro.MostrarFormulario(Nothing, frmRegistro.eModoFormulario.eAviso).IsError)
        Finally
            Reloj.Dispose()
        End Try
        Return Veces
    End Function

    Private Shared Function InicioRegistro() As Date
        Dim Fecha As Date
        Assert.False(CDatosConfigData.GetFechaInicioRegistro(Fecha).IsError)
        Return Fecha
    End Function

    ''' <summary>
    ''' The calculator is this machine's xcalc, started as a child of the program, which waits until
    ''' it ends; a program that does not exist gives the launch error.
    ''' </summary>
    <Fact>
    Public Sub LaCalculadoraArrancaYSeEsperaHastaQueTermine()
        Dim Yo As Integer = Diagnostics.Process.GetCurrentProcess.Id
        Dim Calculadora As Integer = 0
        Dim Vigia As New Threading.Thread(
            Sub()
                Dim Limite As Date = Date.Now.AddSeconds(30)
                Do While Date.Now < Limite
                    For Each p As Diagnostics.Process In Diagnostics.Process.GetProcessesByName("xcalc")
                        Try
                            Dim Estado As String = System.IO.File.ReadAllText("/proc/" & p.Id & "/stat")
                            If CInt(Estado.Substring(Estado.LastIndexOf(")"c) + 2).Split(" "c)(1)) = Yo Then
                                Calculadora = p.Id
                                p.Kill()
                                Exit Sub
                            End If
                        Catch ex As System.IO.IOException
                        End Try
                    Next
                    Threading.Thread.Sleep(100)
                Loop
            End Sub)
        Vigia.Start()

        Dim Err = CMain.Calculadora(Nothing)

        Vigia.Join()
        Assert.False(Err.IsError, Err.ToString)
        Assert.NotEqual(0, Calculadora)

        Err = PocketPC.Intersoft.Tools.PocketPC.CLaunchProcess.RunApp("\Windows\nada.exe", "")
        Assert.True(Err.IsError)
        Assert.Equal("Failed to launch process. Code 2", Err.InnerException.Message)
    End Sub

    ''' <summary>The about screen lists the device's facts, and an unlicensed program as an evaluation.</summary>
    <Fact>
    Public Sub AcercaDeMuestraLosDatosDelEquipo()
        Dim Filas As New List(Of String), Logo As Boolean
        Pantallas.AlAbrirse(Of frmAbout)(
            Sub(frm)
                For Each Item As ListViewItem In frm.lvwInfo.Items
                    Filas.Add(Item.Text & If(Item.SubItems.Count > 1, Item.SubItems(1).Text, ""))
                Next
                Logo = frm.picLogo.Image IsNot Nothing
                frm.mnuSalir.PerformClick()
            End Sub)

        Assert.Empty(ImpresionTests.Avisos(Sub() Assert.False(CMain.About(Nothing).IsError)))

        Dim Propiedades = New CBriviliaProperties().Properties
        Assert.True(Logo)
        Assert.Equal(13, Filas.Count)
        Assert.Equal("Monocromo:False", Filas(2))
        Assert.Equal("Comp. Para:evaluación", Filas(3))
        Assert.Equal("ID Maquina:" & Propiedades("ID Maquina:"), Filas(7))
        Assert.Equal("Procesador:" & Propiedades("Procesador:"), Filas(9))
        Assert.Equal("evaluacion", Propiedades("Comp. Para:"))
    End Sub

    <Fact>
    Public Sub LaBateriaDiceSiHayCorrienteExterna()
        Dim Avisos = ImpresionTests.Avisos(Sub() Assert.False(CMain.Bateria(Nothing).IsError))

        Assert.Equal(1, Avisos.Count)
        Assert.StartsWith("Corriente externa: ", Avisos(0))
    End Sub

    ''' <summary>
    ''' The first start begins the 10 days without a reminder; after them it shows, and "Recordar mas
    ''' tarde" starts another 10 days from today.
    ''' </summary>
    <Fact>
    Public Sub RecordarMasTardeAplazaElAvisoDiezDias()
        Assert.Equal(0, Recordatorios(Nothing))
        Assert.Equal(Date.Today, InicioRegistro())

        CDatosConfigData.SetFechaFinRegistro(Date.Today.AddDays(-10))
        Assert.Equal(0, Recordatorios(Nothing))

        CDatosConfigData.SetFechaFinRegistro(Date.Today.AddDays(-11))
        Assert.Equal(1, Recordatorios(Sub(frm) frm.cmdRegistrarMasTarde.PerformClick()))
        Assert.Equal(Date.Today, InicioRegistro())
        Assert.Equal(0, Recordatorios(Nothing))
    End Sub

    ''' <summary>
    ''' Registrar: the form's data, the licence data and the program's properties go in one mail
    ''' from the user's address to the registration account on the configured server; the program is
    ''' then registered and the reminder does not show again. The licence file the mail needs is an
    ''' expired one of another volume, which licenses nothing.
    ''' </summary>
    <Fact>
    Public Sub RegistrarEnviaUnCorreoConLosDatosYNoVuelveAAvisar()
        Dim Buzon As String = Environment.GetEnvironmentVariable("PPC_CORREO")
        Assert.False(String.IsNullOrEmpty(Buzon), "PPC_CORREO: the mail folder of the SMTP stand-in (stubs/smtp)")
        Buzon = System.IO.Path.Combine(Buzon, "new")
        Dim Antes As New List(Of String)(System.IO.Directory.GetFiles(Buzon))
        CDatosConfigData.SetFechaFinRegistro(Date.Today.AddDays(-20))
        CDatosConfigData.GuardarValor(CDatosConfigData.AmbitoTabla.eDatosGlobales, "ServSMTP", "127.0.0.1")
        CDatosConfigData.GuardarValor(CDatosConfigData.AmbitoTabla.eDatosGlobales, "MailRegist", "registro@example.com")

        ' The licence file's path is fixed at its first use in this process.
        Dim Licencia As String = CLicencia.LicFilePath
        Dim CarpetaLicencia As String = System.IO.Path.GetDirectoryName(Licencia.Replace("\", "/"))
        Dim CarpetaNueva As Boolean = Not System.IO.Directory.Exists(CarpetaLicencia)
        Assert.False(System.IO.File.Exists(Licencia))
        System.IO.Directory.CreateDirectory(CarpetaLicencia)
        Dim Textos As List(Of String) = Nothing
        Try
            Assert.False(CLicencia.GenerarLicencia(Licencia, 12345, "0000", "00000000", Date.Today.AddDays(-1), "SERIE-T").IsError)
            Assert.False(CMain.ActivoUsuario)

            Dim Veces As Integer
            Textos = Mensajes(Sub() Veces = Recordatorios(
                Sub(frm)
                    frm.cmdRegistrar.PerformClick()
                    frm.txtNombre.Text = "Ana"
                    frm.txtEmpresa.Text = "Bares SL"
                    frm.txtTelefono.Text = "600000000"
                    frm.txtEmail.Text = "ana@example.com"
                    frm.mnuAceptar.PerformClick()
                End Sub))
            Assert.Equal(1, Veces)
            Assert.False(CMain.ActivoUsuario)
        Finally
            System.IO.File.Delete(Licencia)
            If CarpetaNueva Then System.IO.Directory.Delete(CarpetaLicencia)
        End Try

        Assert.Equal(3, Textos.Count)
        Assert.StartsWith("Su dirección de correo electronico es: 'ana@example.com'?", Textos(0))
        Assert.StartsWith("Muchas gracias por registrarse!", Textos(2))
        Dim Nuevos As New List(Of String)(System.IO.Directory.GetFiles(Buzon))
        Nuevos.RemoveAll(Function(f) Antes.Contains(f))
        Assert.Equal(1, Nuevos.Count)
        Dim Correo As String = System.IO.File.ReadAllText(Nuevos(0))
        Assert.Contains("Subject: [Registro]", Correo)
        Assert.Contains("From: ana@example.com", Correo)
        Assert.Contains("To: registro@example.com", Correo)
        For Each Dato As String In New String() {"key=""nombre"" valor=""Ana""", "key=""empresa"" valor=""Bares SL""", _
                                                 "key=""telefono"" valor=""600000000""", "key=""email"" valor=""ana@example.com""", _
                                                 "key=""num_vol"" valor=""12345""", _
                                                 "key=""Comp. Para:"" valor=""evaluacion"""}
            Assert.Contains(Dato, Correo)
        Next
        Dim Registrado As Boolean
        CDatosConfigData.GetRegistrado(Registrado)
        Assert.True(Registrado)
        CDatosConfigData.SetFechaFinRegistro(Date.Today.AddDays(-20))
        Assert.Equal(0, Recordatorios(Nothing))
    End Sub
End Class
