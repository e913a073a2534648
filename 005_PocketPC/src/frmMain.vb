' Builds a menu area that fills the form from a stored menu definition, then turns each command
' name the menu raises into a call to a matching CMain routine. Inicializado creates the menu
' area, so no command can arrive before it has run. The OnCommand handler passes every command to
' DoCommand. DoCommand shows the wait cursor and the shared wait form, checks the licence,
' dispatches on the command name and shows any error the routine returns. The menu area and the
' single wait form are the only state that commands share.
Imports System.Data.OleDb
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Preventa

''' <summary>
''' Main menu window, layered on frmBase; beyond the menu area it keeps only the wait form handed to
''' every command.
''' </summary>
Public Class frmMain
    Inherits frmBase

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

#Region "Declarations"
    ''' <summary>
    ''' Declared WithEvents so the OnCommand handler at the end of the class is wired up; it stays
    ''' Nothing until Inicializado assigns it.
    ''' </summary>
    Protected WithEvents m_objMenuArea As Intersoft.Controls.CMenuArea
    Protected m_objButton As Intersoft.Controls.CButtonMenu
    ''' <summary>
    ''' Created once with the form and reused for every command: the licence check and each CMain
    ''' routine receive this same instance.
    ''' </summary>
    Protected m_frmWait As frmWait = New frmWait
#End Region ' Declataionts

#Region "Construction"


    ''' <summary>
    ''' Shared, so the title is available without a frmMain instance.
    ''' </summary>
    Shared Function Caption() As String

        Return "Intersoft - BriviLia"

    End Function


    ''' <summary>
    ''' Returns True only when the menu definition loaded and the menu area was added; on any
    ''' failure an error message is shown and False is returned.
    ''' </summary>
    Public Function Inicializado() As Boolean

        Dim objError As CErrorDesc

        Try


            ' Points the shared hardware-button message window at this form; each call replaces
            ' whatever instance the shared field held before.
            Intersoft.Tools.PocketPC.HardButtons.HardBtnMessageWindow.g_objHardBtnMessageWindow = New Intersoft.Tools.PocketPC.HardButtons.HardBtnMessageWindow(Me)

            ' Crear el MenuArea
            m_objMenuArea = New Intersoft.Controls.CMenuArea(Me)
            ' Placed at the origin and given the form's size at this moment, so the menu area
            ' covers the whole form.
            m_objMenuArea.Location = New Drawing.Point(0, 0)
            m_objMenuArea.Size = New Drawing.Size(Me.Width, Me.Height)

            ' Cargar la definición del menú
            objError = m_objMenuArea.LoadFormFile(Tablas.Configuracion.CConfigMenuData.Ruta)
            ' A True result from MsgBoxError counts as failure; returning here, before
            ' Controls.Add, leaves the menu area off the form.
            If objError.MsgBoxError Then Return False
            Me.Controls.Add(m_objMenuArea)

            ' Fills in the agent shown by the menu once the definition is loaded; DoCommand
            ' repeats this call after agent maintenance.
            m_objMenuArea.ActualizarAgente()

            ' Fin
            Return True

        Catch ex As Exception
            objError.Publish(ex, Nothing)
            objError.MsgBoxError()
            Return False
        End Try

    End Function

#End Region

#Region "Commands"

    ''' <summary>
    ''' Runs one menu command from start to end. The wait cursor is switched off in Finally, so it
    ''' is restored on every exit, including Exit Sub and exceptions. The wait form is closed with
    ''' OK after any case, Case Else included, and with Cancel when the licence check fails.
    ''' </summary>
    Private Sub DoCommand(ByVal Cmd As String)

        Dim Correcto As Boolean
        Dim objError As CErrorDesc = New CErrorDesc

        Try

            ' Paired with the ShowWaitCursor(False) in the Finally block.
            Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(True)

            ' Abrir la ventana de espera
            m_frmWait.MostrarForm(Me, False)

            ' The licence is checked before every command, even About and Salir; Correcto is
            ' filled in by the call. For example, if the licence is not valid, Correcto comes back
            ' False, the wait form closes with Cancel and nothing is dispatched.
            objError = frmAskLicencia.ComprobarLicencia(m_frmWait, True, Correcto)
            ' The wait form is closed on these exits too, so the menu shows again.
            If objError.MsgBoxError Or Not Correcto Then
                m_frmWait.CerrarForm(DialogResult.Cancel)
                Exit Sub
            End If

            ' The names come from the menu definition loaded in Inicializado; a name with no
            ' matching case falls through to Case Else.
            Select Case Cmd

                Case "cmdNotas"
                    objError = CMain.CmdNotas(m_frmWait)
                    objError.MsgBoxError()

                Case "cmdReimprimir"

                Case "cmdCobrPend"
                    objError = CMain.CmdCobrPend(m_frmWait)
                    objError.MsgBoxError()

                Case "cmdCobrVarios"
                    objError = CMain.CmdCobrosVarios(m_frmWait)
                    objError.MsgBoxError()

                Case "cmdGastos"
                    objError = CMain.CmdGastos(m_frmWait)
                    objError.MsgBoxError()

                Case "cmdStock"
                    objError = CMain.ControlStock(m_frmWait)
                    objError.MsgBoxError()

                Case "cmdMantCliente"
                    objError = CMain.MantenimientoClientes(m_frmWait)
                    objError.MsgBoxError()

                Case "cmdMantRuta"
                    objError = CMain.MantenimientoRutas(m_frmWait)
                    objError.MsgBoxError()

                Case "cmdMantProveedores"
                    objError = CMain.MantenimientoProveedores(m_frmWait)
                    objError.MsgBoxError()

                Case "cmdMantFamilia"
                    objError = CMain.MantenimientoFamilia(m_frmWait)
                    objError.MsgBoxError()

                Case "cmdMantArticulo"
                    objError = CMain.MantenimientoArticulo(m_frmWait)
                    objError.MsgBoxError()

                Case "cmdMantContador"
                    objError = CMain.MantenimientoContador(m_frmWait)
                    objError.MsgBoxError()

                Case "cmdMantIVA"
                    objError = CMain.MantenimientoIVA(m_frmWait)
                    objError.MsgBoxError()

                Case "cmdMantAgente"
                    objError = CMain.MantenimientoAgente(m_frmWait)
                    objError.MsgBoxError()
                    ' Refreshed here so the menu at once shows whatever the agent maintenance
                    ' changed.
                    m_objMenuArea.ActualizarAgente()

                Case "cmdMantEmpresa"
                    objError = CMain.MantenimientoEmpresa(m_frmWait)
                    objError.MsgBoxError()

                Case "cmdMantFechaHora"
                    objError = CMain.MantenimientoFechaHora(m_frmWait)
                    objError.MsgBoxError()

                Case "cmdLiqNotas"
                    objError = CMain.LiquidacionNotas(m_frmWait)
                    objError.MsgBoxError()

                Case "cmdLiqPantalla"
                    objError = CMain.LiquidacionPantallas(m_frmWait)
                    objError.MsgBoxError()

                Case "cmdCommImportacion"
                    ' Import, export and synchronisation all go through Comunicacion and differ
                    ' only in the direction value; the third argument is False for each of them.
                    objError = CMain.Comunicacion(m_frmWait, FTP.eTXDirection.e_Importacion, False)
                    objError.MsgBoxError()

                Case "cmdCommExportacion"
                    objError = CMain.Comunicacion(m_frmWait, FTP.eTXDirection.e_Exportacion, False)
                    objError.MsgBoxError()

                Case "cmdCommExpBackup"
                    ' Same direction as cmdCommExportacion; the only difference is the True third
                    ' argument.
                    objError = CMain.Comunicacion(m_frmWait, FTP.eTXDirection.e_Exportacion, True)
                    objError.MsgBoxError()

                Case "cmdCommSincro"
                    objError = CMain.Comunicacion(m_frmWait, FTP.eTXDirection.e_Sincronizacion, False)
                    objError.MsgBoxError()

                Case "cmdCommBorradoVentas"
                    objError = CMain.ComunicacionBorradoVentas(m_frmWait)
                    objError.MsgBoxError()

                Case "cmdCommConfiguracion"
                    objError = CMain.ComunicacionConfiguracion(m_frmWait)
                    objError.MsgBoxError()

                Case "cmdCalculadora"
                    objError = CMain.Calculadora(m_frmWait)
                    objError.MsgBoxError()

                Case "cmdConfImpresoras"
                    objError = CMain.ConfiguracionImpresoras(m_frmWait)
                    objError.MsgBoxError()

                Case "cmdConfDocumentos"
                    objError = CMain.ConfiguracionDocImprimir(m_frmWait)
                    objError.MsgBoxError()

                Case "cmdImprPendientes"
                    ' This listing passes an empty string as the third argument, where the other
                    ' listings pass Nothing.
                    objError = CMain.Imprimir(m_frmWait, Tablas.Configuracion.CDocImprimirData.eTipoDocumento.c_Listado_Cobros_pendientes, "", Nothing)
                    objError.MsgBoxError()

                Case "cmdImprimirClientes"
                    objError = CMain.Imprimir(m_frmWait, Tablas.Configuracion.CDocImprimirData.eTipoDocumento.c_Listado_Clientes, Nothing, Nothing)
                    objError.MsgBoxError()

                Case "cmdImprimirStock"
                    objError = CMain.Imprimir(m_frmWait, Tablas.Configuracion.CDocImprimirData.eTipoDocumento.c_Listado_Stock, Nothing, Nothing)
                    objError.MsgBoxError()

                Case "cmdImprimirCarga"
                    objError = CMain.Imprimir(m_frmWait, Tablas.Configuracion.CDocImprimirData.eTipoDocumento.c_Listado_Carga, Nothing, Nothing)
                    objError.MsgBoxError()

                Case "cmdImprimirDevol"
                    objError = CMain.Imprimir(m_frmWait, Tablas.Configuracion.CDocImprimirData.eTipoDocumento.c_Listado_Devoluciones, Nothing, Nothing)
                    objError.MsgBoxError()

                Case "cmdImprimirStock2"
                    objError = CMain.Imprimir(m_frmWait, Tablas.Configuracion.CDocImprimirData.eTipoDocumento.c_Listado_Stock2, Nothing, Nothing)
                    objError.MsgBoxError()

                Case "cmdAbout"
                    objError = CMain.About(m_frmWait)
                    objError.MsgBoxError()

                Case "cmdBateria"
                    objError = CMain.Bateria(m_frmWait)
                    objError.MsgBoxError()

                ' Exit Sub skips the CerrarForm(DialogResult.OK) after the Select; the Finally
                ' block still restores the cursor.
                Case "cmdSalir"
                    Me.CerrarForm() ' ends the main form's wait loop, so Main returns
                    System.Windows.Forms.Application.Exit()
                    Exit Sub

                Case "cmdCarga"
                    ' Load, unload, inventory and warehouse order all share CargaCamion and differ
                    ' only by the eTipoCarga value.
                    objError = CMain.CargaCamion(m_frmWait, Tablas.Temporales.CCargaLineaData.eTipoCarga.c_Carga)
                    objError.MsgBoxError()

                Case "cmdDescarga"
                    objError = CMain.CargaCamion(m_frmWait, Tablas.Temporales.CCargaLineaData.eTipoCarga.c_Descarga)
                    objError.MsgBoxError()

                Case "cmdInventario"
                    objError = CMain.CargaCamion(m_frmWait, Tablas.Temporales.CCargaLineaData.eTipoCarga.c_Inventario)
                    objError.MsgBoxError()

                Case "cmdPedidoAlmacen"
                    objError = CMain.CargaCamion(m_frmWait, Tablas.Temporales.CCargaLineaData.eTipoCarga.c_Pedido_Almacen)
                    objError.MsgBoxError()

                Case "cmdVerNotasCarga"
                    objError = CMain.VerNotasCarga(m_frmWait)
                    objError.MsgBoxError()

                Case "cmdMantInventario"
                    objError = CMain.Inventario(m_frmWait)
                    objError.MsgBoxError()

                Case "cmdConfig"
                    objError = CMain.Config(m_frmWait)
                    objError.MsgBoxError()

                Case "cmdConfigEmpresa"
                    objError = CMain.ConfigEmpresa(m_frmWait)
                    objError.MsgBoxError()

                Case "cmdActualizarStock"
                    objError = CMain.ActualizarStock(m_frmWait)
                    objError.MsgBoxError()

                Case "cmdCalculadora"
                    objError = CMain.Calculadora(m_frmWait)
                    objError.MsgBoxError()

                Case "cmdVerRecibos"
                    objError = CMain.VerRecibos(m_frmWait)
                    objError.MsgBoxError()

                Case Else
                    ' The unknown name is echoed in the message; the wait form is still closed
                    ' with OK afterwards.
                    MsgBox("No Implementado: '" & Cmd & "'")

            End Select
            ' Cerrar la ventana de espera
            m_frmWait.CerrarForm(DialogResult.OK)

        Catch ex As Exception

            ' An exception from the licence check or from any routine is recorded in objError and
            ' shown; it is not rethrown, so the menu event returns normally.
            objError.Publish(ex, Nothing)
            objError.MsgBoxError()

        Finally

            ' Runs on every path out of the Try, so the cursor never stays in wait mode.
            Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)

        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Receives the command name raised by the menu area and passes it to DoCommand unchanged.
    ''' </summary>
    Private Sub m_objMenuArea_OnCommand(ByVal Comando As String) Handles m_objMenuArea.OnCommand

        DoCommand(Comando)

    End Sub

End Class
