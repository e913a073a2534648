' Sets up the application at startup and holds the command functions that its menu calls. Main
' records the program folder as AppPath, loads the agent behind a splash screen, builds and
' initialises the main form, then shows the registration reminder and the main form. Each command
' takes the form to hide as parent and returns an IErrorDesc. Several commands first run
' frmSelEmpresa.SeleccionarEmpresa and stop when it reports an error or no selection. The
' form-opening helpers create a screen, show it only when its Inicializar succeeds, publish any
' exception under the given ClassName, and dispose the screen in Finally.
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Tablas.Configuracion

Partial Public Class CMain
    Shared Function Main() As Integer
        Dim main2 As frmMain
        Dim objError As New CErrorDesc
        Dim objfile As System.IO.FileInfo

        ' AppPath is the folder of the running assembly plus a trailing backslash, so file names
        ' can be appended directly. It is set before the agent and the main form load.
        objfile = New System.IO.FileInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)
        Intersoft.Preventa.Config.CConfigDir.AppPath = objfile.DirectoryName & "\"

        ' The splash stays up while the agent and the menu load.
        Dim splash As New frmSplash
        splash.Show()
        splash.Refresh()

        ' MsgBoxError is the error test at each startup step. A failure here ends Main with -1
        ' before the main form exists.
        objError = CAgenteData.CargarAgente
        If objError.MsgBoxError Then
            Return -1
        End If
        splash.prgSplash.Value = 50

        ' The main form is created only now: its wait form reads the language table under AppPath.
        main2 = New frmMain
        ' If the main form cannot initialise, Main also returns -1, with the splash still at 50.
        If Not main2.Inicializado() Then Return -1
        splash.prgSplash.Value = 100
        splash.Close()
        splash.Dispose()

        ' Registration reminder, shown by its own rule.
        frmRegistro.MostrarFormulario(main2, frmRegistro.eModoFormulario.eAviso).MsgBoxError()

        ' After this call returns, Main reaches End Function without a Return. It therefore yields
        ' the Integer default 0, which differs from the -1 startup failures.
        main2.MostrarForm(Nothing)

    End Function

    ''' <summary>True when a valid licence is installed on this device.</summary>
    Public Shared Function ActivoUsuario() As Boolean
        Dim bCorrecto As Boolean
        ' bCorrecto starts False, so the answer stays False unless ComprobarLicencia sets it
        ' through its last argument.
        frmAskLicencia.ComprobarLicencia(Nothing, False, bCorrecto)
        Return bCorrecto
    End Function

    ''' <summary>
    ''' Opens a screen of type TipoForm that needs only Inicializar(): created after the company is
    ''' chosen (when bEmpresa), shown if it initialises, then disposed.
    ''' </summary>
    Private Shared Function AbrirPantalla(ByVal frmParent As Form, ByVal TipoForm As Type, ByVal bEmpresa As Boolean, ByVal ClassName As String) As IErrorDesc
        Dim Err As New CErrorDesc
        ' frm is typed Object, so Inicializar, MostrarForm and Dispose are bound late. TipoForm
        ' needs a public parameterless constructor for Activator and must have these members; a
        ' missing member surfaces as an exception that is published under ClassName.
        Dim frm As Object = Nothing
        Try
            If bEmpresa Then
                Dim bOk As Boolean
                Err = frmSelEmpresa.SeleccionarEmpresa(frmParent, bOk)
                ' The screen opens only when SeleccionarEmpresa reports no error and sets bOk to
                ' True. Otherwise its Err is returned while frm is still Nothing, so Finally
                ' disposes nothing.
                If Err.IsError() Or Not bOk Then Return Err
            End If
            frm = Activator.CreateInstance(TipoForm)
            ' The True argument is the wait-loop flag of MostrarForm (bWaitLoop in frmBase), so
            ' Dispose in Finally follows the screen's own closing.
            If frm.Inicializar() Then frm.MostrarForm(frmParent, True)
        Catch e As Exception
            Err.Publish(e, ClassName)
        Finally
            If Not frm Is Nothing Then frm.Dispose()
        End Try
        Return Err
    End Function

    ''' <summary>
    ''' These one-line commands pass the parent straight to a screen's own shared entry point and
    ''' return its IErrorDesc unchanged.
    ''' </summary>
    Public Shared Function CmdCobrPend(ByVal frmParent As Form) As IErrorDesc
        Return frmPendiente.CobrarPendientes(frmParent)
    End Function

    Public Shared Function CmdCobrosVarios(ByVal frmParent As Form) As IErrorDesc
        Return frmCobroVarios.Cobrar(frmParent)
    End Function

    Public Shared Function ControlStock(ByVal frmParent As Form) As IErrorDesc
        Return frmStock.MostrarStock(frmParent)
    End Function

    Public Shared Function Inventario(ByVal frmParent As Form) As IErrorDesc
        Return frmInventario.Inventariar(frmParent)
    End Function

    Public Shared Function CargaCamion(ByVal frmParent As Form, ByVal Tipo As Intersoft.Database.Tablas.Temporales.CCargaLineaData.eTipoCarga) As IErrorDesc
        Return frmCargaCamion.Cargar(frmParent, Tipo)
    End Function

    ''' <summary>
    ''' The table-maintenance commands all go through frmMantTabla.Mantener and differ only in the
    ''' eTablaMant value they pass.
    ''' </summary>
    Public Shared Function MantenimientoClientes(ByVal frmParent As Form) As IErrorDesc
        Return frmMantTabla.Mantener(frmParent, frmMantTabla.eTablaMant.Clientes)
    End Function

    Public Shared Function MantenimientoProveedores(ByVal frmParent As Form) As IErrorDesc
        Return frmMantTabla.Mantener(frmParent, frmMantTabla.eTablaMant.Proveedores)
    End Function

    Public Shared Function MantenimientoFamilia(ByVal frmParent As Form) As IErrorDesc
        Return frmMantTabla.Mantener(frmParent, frmMantTabla.eTablaMant.Familias)
    End Function

    Public Shared Function MantenimientoArticulo(ByVal frmParent As Form) As IErrorDesc
        Return frmMantTabla.Mantener(frmParent, frmMantTabla.eTablaMant.Articulos)
    End Function

    Public Shared Function MantenimientoIVA(ByVal frmParent As Form) As IErrorDesc
        Return frmMantTabla.Mantener(frmParent, frmMantTabla.eTablaMant.IVA)
    End Function

    Public Shared Function MantenimientoAgente(ByVal frmParent As Form) As IErrorDesc
        Return frmMantTabla.Mantener(frmParent, frmMantTabla.eTablaMant.Agentes)
    End Function

    Public Shared Function MantenimientoEmpresa(ByVal frmParent As Form) As IErrorDesc
        Return frmMantTabla.Mantener(frmParent, frmMantTabla.eTablaMant.Empresas)
    End Function

    Public Shared Function MantenimientoRutas(ByVal frmParent As Form) As IErrorDesc
        ' Screens opened through AbrirPantalla with True ask for a company before they are
        ' created. Config and About pass False and open directly.
        Return AbrirPantalla(frmParent, GetType(frmMantRuta), True, "CMain::MantenimientoRutas")
    End Function

    Public Shared Function MantenimientoContador(ByVal frmParent As Form) As IErrorDesc
        Return AbrirPantalla(frmParent, GetType(frmContadores), True, "CMain::MantenimientoContador")
    End Function

    Public Shared Function Config(ByVal frmParent As Form) As IErrorDesc
        Return AbrirPantalla(frmParent, GetType(frmConfig), False, "CMain::Config")
    End Function

    Public Shared Function ConfigEmpresa(ByVal frmParent As Form) As IErrorDesc
        Return AbrirPantalla(frmParent, GetType(frmConfigEmpresa), True, "CMain::ConfigEmpresa")
    End Function

    Public Shared Function About(ByVal frmParent As Form) As IErrorDesc
        Return AbrirPantalla(frmParent, GetType(frmAbout), False, "CMain::About")
    End Function

    Public Shared Function LiquidacionNotas(ByVal frmParent As Form) As IErrorDesc
        Return AbrirPantalla(frmParent, GetType(frmVerNotas), True, "CMain::LiquidacionNotas")
    End Function

    Public Shared Function VerRecibos(ByVal frmParent As Form) As IErrorDesc
        Return AbrirPantalla(frmParent, GetType(FrmVerRecibos), True, "CMain::VerRecibos")
    End Function

    Public Shared Function CmdGastos(ByVal frmParent As Form) As IErrorDesc
        Return AbrirPantalla(frmParent, GetType(frmGasto), True, "CMain::CmdGastos")
    End Function

    Public Shared Function MantenimientoFechaHora(ByVal frmParent As Form) As IErrorDesc
        Return frmFecha.MostrarFormulario(frmParent)
    End Function

    Public Shared Function LiquidacionPantallas(ByVal frmParent As Form) As IErrorDesc
        Return frmLiqPantalla.MostrarLiquidacion(frmParent)
    End Function

    Public Shared Function VerNotasCarga(ByVal frmParent As Form) As IErrorDesc
        Return AbrirPantalla(frmParent, GetType(frmVerNotasCarga), True, "CMain::VerNotasCarga")
    End Function

    ''' <summary>frmCierre with the sales: copy them to the backup folder and delete them.</summary>
    Public Shared Function ComunicacionBorradoVentas(ByVal frmParent As Form) As IErrorDesc
        Return AbrirCierre(frmParent, False, "CMain::ComunicacionBorradoVentas")
    End Function

    ''' <summary>frmCierre for the stock only.</summary>
    Public Shared Function ActualizarStock(ByVal frmParent As Form) As IErrorDesc
        Return AbrirCierre(frmParent, True, "CMain::ActualizarStock")
    End Function

    ''' <summary>
    ''' Same shape as AbrirPantalla, but typed to frmCierre so that bSoloStock can reach
    ''' Inicializar. Company selection always comes first.
    ''' </summary>
    Private Shared Function AbrirCierre(ByVal frmParent As Form, ByVal bSoloStock As Boolean, ByVal ClassName As String) As IErrorDesc
        Dim Err As New CErrorDesc
        Dim frm As frmCierre = Nothing
        Try
            Dim bOk As Boolean
            Err = frmSelEmpresa.SeleccionarEmpresa(frmParent, bOk)
            If Err.IsError() Or Not bOk Then Return Err
            frm = New frmCierre
            If frm.Inicializar(bSoloStock) Then frm.MostrarForm(frmParent, True)
        Catch e As Exception
            Err.Publish(e, ClassName)
        Finally
            If Not frm Is Nothing Then frm.Dispose()
        End Try
        Return Err
    End Function

    ''' <summary>The printers (PTR.CFG, global): frmSelImpresora with its port screens.</summary>
    Public Shared Function ConfiguracionImpresoras(ByVal frmParent As Form) As IErrorDesc
        Dim Err As New CErrorDesc
        Dim frm As frmSelImpresora = Nothing
        Try
            frm = New frmSelImpresora
            ' No company is chosen first: the printer screen is shown once Inicializado(False)
            ' succeeds.
            If frm.Inicializado(False) Then frm.MostrarForm(frmParent, True)
        Catch e As Exception
            Err.Publish(e, "CMain::ConfiguracionImpresoras")
        Finally
            If Not frm Is Nothing Then frm.Dispose()
        End Try
        Return Err
    End Function

    ''' <summary>The device's calculator, run until it closes.</summary>
    Public Shared Function Calculadora(ByVal frmParent As Form) As IErrorDesc
        ' frmParent is not used. The result comes straight from RunApp, called with an empty
        ' argument string.
        Return Intersoft.Tools.PocketPC.CLaunchProcess.RunApp("\Windows\calc.exe", "")
    End Function

    ''' <summary>Shows the power state: external power and battery charge.</summary>
    Public Shared Function Bateria(ByVal frmParent As Form) As IErrorDesc
        Dim Err As New CErrorDesc
        Try
            Dim Estado As New Intersoft.CEWinAPI.SystemInformation.SYSTEM_POWER_STATUS
            ' A zero return means the power status could not be read. The translated message is
            ' thrown into the Catch and published, not shown by this method.
            If Intersoft.CEWinAPI.SystemInformation.GetSystemPowerStatusEx(Estado) = 0 Then
                Throw New Exception(CIdiomaData.TRANS("No se puede leer el estado de la bateria"))
            End If
            ' ACLineStatus 1 reads as Si; any other value reads as No.
            Dim strMsg As String = CIdiomaData.TRANS("Corriente externa:") & " " & CIdiomaData.TRANS(IIf(Estado.ACLineStatus = 1, "Si", "No"))
            ' BatteryFlag 128: no battery; BatteryPercent 255: charge unknown.
            If Estado.BatteryFlag = 128 Then
                strMsg &= vbCrLf & CIdiomaData.TRANS("Sin bateria")
            ElseIf Estado.BatteryPercent <> 255 Then
                strMsg &= vbCrLf & CIdiomaData.TRANS("Bateria:") & " " & Estado.BatteryPercent & " %"
            End If
            ' Example messages: with BatteryFlag 128 only Sin bateria is added, whatever the
            ' percent. Otherwise a percent of 80 adds "Bateria: 80 %", and 255 adds no second
            ' line.
            MsgBox(strMsg, MsgBoxStyle.Information, CIdiomaData.TRANS("Bateria"))
        Catch e As Exception
            Err.Publish(e, "CMain::Bateria")
        End Try
        Return Err
    End Function

    ''' <summary>
    ''' Runs an FTP transfer in the given direccion after up to three choices: the company, the
    ''' server and, when bBackup is set, a backup folder. Each choice ends the command early when it
    ''' returns an error or its flag comes back False.
    ''' </summary>
    Public Shared Function Comunicacion(ByVal frmParent As Form, _
                                        ByVal direccion As Intersoft.Preventa.FTP.eTXDirection, _
                                        ByVal bBackup As Boolean) As Intersoft.Errors.IErrorDesc

        Dim Err As Intersoft.Errors.CErrorDesc = New Intersoft.Errors.CErrorDesc
        Const ClassName As String = "CMain::Comunicacion"

        Try

            Dim bCancel As Boolean

            ' Despite its name, bCancel is True when a step completed: the code continues only
            ' when it is True, as with bOk in AbrirPantalla. The same variable is reused for every
            ' step.
            Err = frmSelEmpresa.SeleccionarEmpresa(frmParent, bCancel)

            If Err.IsError() Then
                Return Err
            End If

            If Not bCancel Then
                Return Err
            End If

            Dim FileServ As Intersoft.Database.CFileRow

            ' FileServ receives the chosen server row, which is later handed to
            ' TransferirArchivos.
            Err = Intersoft.Preventa.FTP.Comunicacion.SeleccionarServidorFTP(frmParent, FileServ, bCancel)

            If Err.IsError() Then
                Return Err
            End If

            If Not bCancel Then
                Return Err
            End If


            ' A backup export re-sends the backup folder the user picks.
            Dim DirBackup As String = ""
            If bBackup Then
                Dim frm As New frmSelBackup
                If frm.Inicializar() Then frm.MostrarForm(frmParent, True)
                DirBackup = frm.Directorio
                ' The backup step counts as completed only when frmSelBackup exited with c_ES_OK.
                ' If Inicializar fails, the form is never shown and the outcome rests on whatever
                ' ExitSeleccion already holds.
                bCancel = (frm.ExitSeleccion = frmSelBackup.eExitSeleccion.c_ES_OK)
                frm.Dispose()
                If Not bCancel Then Return Err
            End If

            Dim com As Intersoft.Preventa.FTP.Comunicacion = New Intersoft.Preventa.FTP.Comunicacion

            ' DirBackup stays empty for a normal transfer and holds the chosen folder for a backup
            ' export.
            Err = com.TransferirArchivos(frmParent, FileServ, DirBackup, direccion, bCancel)

            If Err.IsError() Then
                Return Err
            End If

            If Not bCancel Then
                Return Err
            End If

        Catch e As Exception
            Err.Publish(e, ClassName)
        Finally

        End Try

        Return Err

    End Function

    ''' <summary>
    ''' Asks for a company, then opens frmMantConexion, with the same early-return rule as
    ''' Comunicacion and disposal in Finally.
    ''' </summary>
    Public Shared Function ComunicacionConfiguracion(ByVal frmParent As Form) As Intersoft.Errors.IErrorDesc
        Dim Err As Intersoft.Errors.CErrorDesc = New Intersoft.Errors.CErrorDesc
        Const ClassName As String = "CMain::ComunicacionConfiguracion"

        Dim frm As frmMantConexion = Nothing

        Try

            Dim bCancel As Boolean

            Err = frmSelEmpresa.SeleccionarEmpresa(frmParent, bCancel)

            If Err.IsError() Then
                Return Err
            End If

            If Not bCancel Then
                Return Err
            End If

            frm = New frmMantConexion
            If frm.Inicializar() Then
                frm.MostrarForm(frmParent, True)
            End If

        Catch e As Exception
            Err.Publish(e, ClassName)
        Finally
            If Not frm Is Nothing Then
                frm.Dispose()
            End If
        End Try

        Return Err

    End Function

End Class
