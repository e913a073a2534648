Imports System.Windows.Forms
Imports PocketPC.Intersoft.Controls
Imports PocketPC.Intersoft.Database.Tablas.Configuracion

''' <summary>The program's start: agent, menu, main screen, and the licence check before commands.</summary>
Public Class ArranqueTests
    Inherits CarpetaPrograma

    ''' <summary>
    ''' The handler for frmMain is set before CMain.Main, so it runs while the program starts; the
    ''' asserts after Main read only what it captured.
    ''' </summary>
    <Fact>
    Public Sub ElProgramaArrancaConElMenuYElAgenteYUnaOrdenPideLicencia()
        ' Pestanas starts at -1 so that, if the handler never ran, the tab count check fails
        ' instead of matching a default 0.
        Dim Pestanas As Integer = -1, Botones As New List(Of String), LicenciaPedida As Boolean
        Pantallas.AlAbrirse(Of frmMain)(
            Sub(frm)
                Dim Area As CMenuArea = CType(frm.Controls(0), CMenuArea)
                Pestanas = Area.MainMenu.Count
                ' Index 1 is the second tab; the buttons of its selected group are read in order
                ' and compared by command name below.
                Dim Ventas As CMainMenu = CType(Area.MainMenu(1), CMainMenu)
                For Each b As CButtonMenu In Ventas.SubMenuSeleccionado.Buttons
                    Botones.Add(b.Comando)
                Next
                ' "Cerrar", the seventh button of the first group: the licence screen comes first.
                Pantallas.AlAbrirse(Of frmAskLicencia)(Sub(lic)
                                                           ' Cancelling the licence screen keeps the command
                                                           ' from running, so the main screen must still be
                                                           ' visible afterwards.
                                                           LicenciaPedida = True
                                                           lic.cmdCancelar.PerformClick()
                                                       End Sub)
                Pantallas.Pulsar(Area, 110, 215)
                Assert.True(frm.Visible)
                ' Closing the main screen lets CMain.Main return, so the asserts below run.
                frm.CerrarForm()
            End Sub)

        CMain.Main()

        Assert.Equal(3, Pestanas)
        Assert.Equal(New String() {"cmdNotas", "cmdCobrPend", "cmdCobrVarios", "cmdImprPendientes", "cmdGastos", "cmdCalculadora", "cmdSalir"}, Botones.ToArray)
        Assert.Equal("001", CAgenteData.CodigoAgente)
        Assert.True(LicenciaPedida)
        Assert.False(CMain.ActivoUsuario)
    End Sub

    <Fact>
    Public Sub UnCodigoDeActivacionFalsoSeRechaza()
        Dim Mensaje As String = Nothing, Correcto As Boolean = True
        Pantallas.AlAbrirse(Of frmAskLicencia)(
            Sub(lic)
                lic.txtCodigo.Text = "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123"
                ' The message handler is set just before Aceptar, so the text it captures is the
                ' one that click shows.
                Pantallas.AlMostrarMensaje(Sub(m) Mensaje = m)
                lic.cmdAceptar.PerformClick()
                lic.cmdCancelar.PerformClick()
            End Sub)

        ' The rejection comes back through Correcto; the returned error stays clear.
        Assert.False(frmAskLicencia.ComprobarLicencia(Nothing, True, Correcto).IsError)

        Assert.False(Correcto)
        Assert.Equal("Codigo no valido", Mensaje)
        Assert.False(System.IO.File.Exists(PocketPC.Intersoft.Crypto.Licencia.CLicencia.LicFilePath))
    End Sub
End Class
