Imports System.IO
Imports System.IO.Compression
Imports System.Windows.Forms
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Preventa.Config
Imports PocketPC.Intersoft.Preventa.FTP
Imports Exp = PocketPC.Intersoft.Database.Tablas.Exportacion
Imports Tmp = PocketPC.Intersoft.Database.Tablas.Temporales

''' <summary>
''' The Comunicaciones commands against the office's stand-in, vsftpd on 127.0.0.1 (started before
''' the tests by stubs/ftp/start.sh; FTP_PORT and FTP_ROOT as there), each through CMain as the menu
''' calls it: import, export, backup export, delete sales and the servers screen.
''' </summary>
Public Class ComunicacionesTests
    Inherits CarpetaPrograma
    Implements IDisposable

    Private Shared ReadOnly Servidor As String = If(Environment.GetEnvironmentVariable("FTP_ROOT"), "/srv/pocketftp") & "/"
    Private Shared ReadOnly Puerto As Integer = CInt(If(Environment.GetEnvironmentVariable("FTP_PORT"), "2121"))

    ''' <summary>What the message boxes said, in order; each one is answered Yes (or OK).</summary>
    Private ReadOnly Mensajes As New List(Of String)
    Private ReadOnly Contestador As New Timer With {.Interval = 50}
    ''' <summary>The last line frmTXFiles showed.</summary>
    Private Final As String

    Public Sub New()
        For Each Fichero As String In Directory.GetFiles(Servidor)
            File.Delete(Fichero)
        Next
        Empresa01()
        ApuntarServidor(0, "01", "T")
        AddHandler Contestador.Tick, AddressOf Contestar
        Contestador.Start()
    End Sub

    Private Sub Terminar() Implements IDisposable.Dispose
        Contestador.Dispose()
        MyBase.Dispose()
    End Sub

    Private Sub Contestar(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms
            If f.Visible AndAlso f.GetType.Name = "MessageBoxForm" AndAlso f.DialogResult = DialogResult.None Then
                Mensajes.Add(CStr(f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                f.DialogResult = DialogResult.Yes
                Exit For
            End If
        Next
    End Sub

#Region "Servidor y ficheros"

    ''' <summary>
    ''' Row Posicion of FTP01.CFG (the seeded one, or a new one) pointed at the local vsftpd, through
    ''' the dial-up entry Conexion when one is given.
    ''' </summary>
    Private Shared Sub ApuntarServidor(ByVal Posicion As Integer, ByVal Codigo As String, ByVal Tipo As String, Optional ByVal Clave As String = "pocket01", Optional ByVal Conexion As String = "")
        Using Tabla As New CServidorFTPData
            Assert.False(Tabla.AbrirFichero(True, FileMode.Open).IsError)
            Dim Dr As CFileRow = Nothing
            Tabla.LeerAleatorio(Posicion, Dr)
            Dim bNuevo As Boolean = Dr Is Nothing
            If bNuevo Then Tabla.CrearFileRow(Dr)
            Dr(CServidorFTPData.CampoIndex.c_CODIGO) = Codigo
            Dr(CServidorFTPData.CampoIndex.c_DESCRIPCION) = "Servidor " & Codigo
            Dr(CServidorFTPData.CampoIndex.c_IP_FTP) = "127.0.0.1"
            Dr(CServidorFTPData.CampoIndex.c_PUERTO) = Puerto
            Dr(CServidorFTPData.CampoIndex.c_USUARIO) = "pocketftp"
            Dr(CServidorFTPData.CampoIndex.c_PASSWORD) = Clave
            Dr(CServidorFTPData.CampoIndex.c_ASK_FILES) = Tipo
            Dr(CServidorFTPData.CampoIndex.c_NOMBRE_CONEXION_RAS) = Conexion
            Assert.False(If(bNuevo, Tabla.AgregarAlFinal(Dr), Tabla.Modificar(Dr)).IsError)
        End Using
    End Sub

    Private Shared Function Dir(ByVal Codigo As CConfigDir.eCodDir) As String
        Return CConfigDir.GetDirectorio(Codigo).Replace("\", "/")
    End Function

    ''' <summary>
    ''' Rows written through the table's class in this company's folder, then moved to the server
    ''' as the office names them (KKK + company + agent 001); gives the file's bytes.
    ''' </summary>
    Private Shared Function AlServidor(Of T As {CFileTable, New})(ByVal ParamArray Filas()() As Object) As Byte()
        For Each Fila As Object() In Filas
            ImpresionTests.Alta(New T, Fila)
        Next
        Dim Ruta As String
        Using Tabla As New T
            Ruta = Tabla.Ruta.Replace("\", "/")
        End Using
        Dim Datos As Byte() = File.ReadAllBytes(Ruta)
        File.Move(Ruta, Servidor & Path.GetFileName(Ruta).Insert(5, "001"))
        Return Datos
    End Function

    ''' <summary>Files of the server moved into a new zip of the server.</summary>
    Private Shared Sub Comprimir(ByVal Zip As String, ByVal ParamArray Ficheros() As String)
        Using Archivo As ZipArchive = ZipFile.Open(Servidor & Zip, ZipArchiveMode.Create)
            For Each Fichero As String In Ficheros
                Archivo.CreateEntryFromFile(Servidor & Fichero, Fichero)
                File.Delete(Servidor & Fichero)
            Next
        End Using
    End Sub

    ''' <summary>The day's sales: a note and a collection through their tables, and a signature; gives the note file's bytes.</summary>
    Private Shared Function Ventas() As Byte()
        ImpresionTests.Alta(New Exp.CNotaCabeceraData, 0, "C1", 1, "N-1")
        ImpresionTests.Alta(New Exp.CCobroData, 0, "C1", 1, "N-1")
        File.WriteAllBytes(Dir(CConfigDir.eCodDir.c_DIR_FIRMA) & "01N1.BMP", New Byte() {66, 77})
        Return File.ReadAllBytes(Dir(CConfigDir.eCodDir.c_DIR_VENTA) & "NOC01.DES")
    End Function

    ''' <summary>
    ''' Runs the command as the menu does and closes frmTXFiles once its transfer has ended, keeping
    ''' its last line in Final; gives the command's error.
    ''' </summary>
    Private Function Transferir(ByVal Direccion As eTXDirection, Optional ByVal bBackup As Boolean = False) As IErrorDesc
        Final = Nothing
        Pantallas.AlAbrirse(Of frmTXFiles)(AddressOf AlTerminar)
        Return CMain.Comunicacion(Nothing, Direccion, bBackup)
    End Function

    Private Sub AlTerminar(ByVal frm As frmTXFiles)
        Dim Limite As Date = Date.Now.AddSeconds(60)
        Dim Reloj As New Timer With {.Interval = 100}
        AddHandler Reloj.Tick, Sub()
                                   Dim bFin As Boolean = frm.cmdCancelar.Enabled AndAlso frm.cmdCancelar.Text = "Cerrar" AndAlso _
                                                         (frm.lblInfo.Text.StartsWith("------") OrElse frm.lblInfo.Text.StartsWith("Transferencia"))
                                   If Not bFin AndAlso Date.Now < Limite Then Exit Sub
                                   Reloj.Dispose()
                                   Final = frm.lblInfo.Text
                                   If bFin Then frm.cmdCancelar.PerformClick() Else frm.CerrarForm()
                               End Sub
        Reloj.Start()
    End Sub

    ''' <summary>The transfer ends as it should: no error, no message.</summary>
    Private Sub Transferido(ByVal Direccion As eTXDirection, Optional ByVal bBackup As Boolean = False)
        Dim Err As IErrorDesc = Transferir(Direccion, bBackup)
        Assert.False(Err.IsError, Err.ToString)
        Assert.Equal("------ Finalizado ------", Final)
        Assert.Empty(Mensajes)
    End Sub

#End Region

#Region "Importacion y exportacion"

    ''' <summary>
    ''' An import brings this company's and agent's files into the folders their extensions say,
    ''' under the names the tables open (the office's zip is unpacked), rebuilds the route index even
    ''' when it looks newer than the routes received (out of a zip they keep their old dates), and
    ''' leaves the final file on the server; another agent's or company's files stay there.
    ''' </summary>
    <Fact>
    Public Sub LaImportacionTraeLosFicherosDeLaEmpresaYDelAgente()
        Dim Articulos = AlServidor(Of CArticuloData)(New Object() {CArticuloData.CampoIndex.c_CODIGO, "A1", CArticuloData.CampoIndex.c_NOMBRE, "TORNILLOS"})
        Dim FormasPago = AlServidor(Of CFormaPagoData)(New Object() {0, "1", 1, "CONTADO"})
        Dim Clientes = AlServidor(Of CClienteData)(New Object() {0, "C1"})
        AlServidor(Of CRutaData)(New Object() {0, "R1", 1, "1", 2, "C1"}, New Object() {0, "R2", 1, "2", 2, "C1"})
        Comprimir("DAT01001.ZIP", "CLI01001.DAT", "RUT01001.DAT")
        File.WriteAllText(Servidor & "ART01002.DAT", "otro agente")
        File.WriteAllText(Servidor & "ART02001.DAT", "otra empresa")
        ImpresionTests.Alta(New CRutaData, 0, "R1", 1, "1", 2, "C1")
        Dim Indice As String
        Using Rutas As New Tmp.CRutaTempData
            Indice = Rutas.Ruta.Replace("\", "/")
        End Using
        File.SetLastWriteTime(Indice, New Date(2099, 1, 1))

        Transferido(eTXDirection.e_Importacion)

        Assert.Equal(Articulos, File.ReadAllBytes(Dir(CConfigDir.eCodDir.c_DIR_DATOS) & "ART01.DAT"))
        Assert.Equal(FormasPago, File.ReadAllBytes(Dir(CConfigDir.eCodDir.c_DIR_CONFIG) & "FPA01.CFG"))
        Assert.Equal(Clientes, File.ReadAllBytes(Dir(CConfigDir.eCodDir.c_DIR_DATOS) & "CLI01.DAT"))
        Assert.False(File.Exists(Dir(CConfigDir.eCodDir.c_DIR_DATOS) & "ART02.DAT"))
        Dim Dr As CFileRow = Nothing
        Using Tabla As New CArticuloData
            Assert.False(Tabla.BuscarPorCodigo("A1", Dr, True).IsError)
        End Using
        Assert.Equal("TORNILLOS", CStr(Dr(CArticuloData.CampoIndex.c_NOMBRE)).Trim)
        Using Rutas As New Tmp.CRutaTempData
            Rutas.AbrirFichero(True, FileMode.Open)
            Assert.Equal(2, Rutas.NumRegs)
        End Using
        Assert.True(File.Exists(Servidor & "FIN01001.DES"))
    End Sub

    ''' <summary>
    ''' An export sends the sales files and signatures with the agent code in their names, and keeps
    ''' them on the device. Sent again, the files already on the server are replaced once the user
    ''' agrees.
    ''' </summary>
    <Fact>
    Public Sub LaExportacionEnviaLasVentasConElCodigoDelAgente()
        Dim Notas = Ventas()

        Transferido(eTXDirection.e_Exportacion)

        Assert.Equal(Notas, File.ReadAllBytes(Servidor & "NOC01001.DES"))
        Assert.True(File.Exists(Servidor & "COB01001.DES"))
        Assert.Equal(New Byte() {66, 77}, File.ReadAllBytes(Servidor & "01N1001.BMP"))
        Assert.True(File.Exists(Servidor & "FIN01001.DES"))
        Assert.True(File.Exists(Dir(CConfigDir.eCodDir.c_DIR_VENTA) & "NOC01.DES"))

        ImpresionTests.Alta(New Exp.CNotaCabeceraData, 0, "C2", 1, "N-2")
        Assert.False(Transferir(eTXDirection.e_Exportacion).IsError)
        Assert.Equal("------ Finalizado ------", Final)
        Assert.Equal(2, Mensajes.Count)
        Assert.StartsWith("El fichero:", Mensajes(0))
        Assert.Equal("¿Desea reemplazar los siguientes ficheros ya existentes?", Mensajes(1))
        Assert.Equal(File.ReadAllBytes(Dir(CConfigDir.eCodDir.c_DIR_VENTA) & "NOC01.DES"), File.ReadAllBytes(Servidor & "NOC01001.DES"))
    End Sub

    ''' <summary>
    ''' A server of type "Z" gets the sales packed in one zip, VEN + company + agent, through either
    ''' FTP client; the zip does not stay in the temp folder.
    ''' </summary>
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub UnServidorDeTipoZRecibeLasVentasEnUnZip(ByVal bRebex As Boolean)
        CDatosConfigData.SetFTPRebex(bRebex)
        ApuntarServidor(0, "01", "Z")
        Ventas()

        Transferido(eTXDirection.e_Exportacion)

        Using Archivo As ZipArchive = ZipFile.OpenRead(Servidor & "VEN01001.ZIP")
            Dim Nombres As New List(Of String)
            For Each Entrada As ZipArchiveEntry In Archivo.Entries
                Nombres.Add(Entrada.FullName)
            Next
            Nombres.Sort()
            Assert.Equal(New String() {"01N1001.BMP", "COB01001.DES", "NOC01001.DES"}, Nombres.ToArray)
        End Using
        Assert.False(File.Exists(Servidor & "NOC01001.DES"))
        Assert.Empty(Array.FindAll(Directory.GetFiles(Dir(CConfigDir.eCodDir.c_DIR_TEMP)), Function(f) f.ToUpper.EndsWith(".ZIP")))
    End Sub

    ''' <summary>
    ''' A server reached through the dial-up entry (stubs/ce: this machine's network) dials it, sends
    ''' the sales and hangs up.
    ''' </summary>
    <Fact>
    Public Sub UnServidorConConexionTelefonicaLlamaEnviaYCuelga()
        ApuntarServidor(0, "01", "T", Conexion:="Red local")
        Dim Notas = Ventas()

        Transferido(eTXDirection.e_Exportacion)

        Assert.Equal(Notas, File.ReadAllBytes(Servidor & "NOC01001.DES"))
        Dim Conexiones As Integer = -1
        Dim Ras As New PocketPC.Intersoft.NET.CRas
        AddHandler Ras.evEnumConnection, Sub(i, n, Nombre) Conexiones = n
        Ras.EnumerarConexiones()
        Assert.Equal(0, Conexiones)
    End Sub

    ''' <summary>With the Rebex client set (Configuracion General), a synchronisation fetches and sends through it.</summary>
    <Fact>
    Public Sub ConElClienteRebexLaSincronizacionTraeYEnvia()
        CDatosConfigData.SetFTPRebex(True)
        Dim Articulos = AlServidor(Of CArticuloData)(New Object() {0, "A1"})
        Dim Notas = Ventas()
        Dim Cliente As String = Nothing
        Pantallas.AlAbrirse(Of frmTXFiles)(Sub(frm) Cliente = GetType(frmTXFiles).GetField("_m_objFTP", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm)?.GetType.Name)

        Transferido(eTXDirection.e_Sincronizacion)

        Assert.Equal("FTPConnectionRebex", Cliente)
        Assert.Equal(Articulos, File.ReadAllBytes(Dir(CConfigDir.eCodDir.c_DIR_DATOS) & "ART01.DAT"))
        Assert.Equal(Notas, File.ReadAllBytes(Servidor & "NOC01001.DES"))
    End Sub

    ''' <summary>
    ''' With two servers the user picks one in frmSelServidorFTP and that one is used: here the one
    ''' whose password the server refuses, so the command returns the error and nothing is sent.
    ''' </summary>
    <Fact>
    Public Sub ConDosServidoresSeUsaElElegidoYSuErrorSeDevuelve()
        ApuntarServidor(1, "03", "T", "mala")
        Ventas()
        Dim Lista As New List(Of String)
        Pantallas.AlAbrirse(Of frmSelServidorFTP)(Sub(frm)
                                                      For Each Item As Object In frm.lstDescripcion.Items
                                                          Lista.Add(Item.ToString)
                                                      Next
                                                      frm.lstDescripcion.SelectedIndex = 1
                                                      frm.mnuAceptar.PerformClick()
                                                  End Sub)

        Dim Err As IErrorDesc = Transferir(eTXDirection.e_Exportacion)

        Assert.Equal(New String() {"Servidor 01", "Servidor 03"}, Lista.ToArray)
        Assert.True(Err.IsError)
        Assert.Equal("Transferencia con error", Final)
        Assert.Empty(Directory.GetFiles(Servidor))
    End Sub

    ''' <summary>
    ''' A server of type "S" fetches only the transfers FTX01.CFG configures for it, and lets the
    ''' user pick in frmSelTXFiles the files that go.
    ''' </summary>
    <Fact>
    Public Sub UnServidorDeTipoSUsaLasTransferenciasConfiguradasYDejaElegir()
        ApuntarServidor(0, "01", "S")
        Using Tabla As New CFileTransferData
            Tabla.AbrirFichero(True, FileMode.Open)
            Dim Dr As CFileRow = Nothing
            Tabla.CrearFileRow(Dr)
            Dr(0) = "01" : Dr(1) = "I" : Dr(2) = "DAT01001.ZIP" : Dr(3) = "DAT01.ZIP" : Dr(4) = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_TEMP)
            Tabla.ObjetoBusquedaDicotomica.TextoABuscar = "01I"
            Assert.False(Tabla.InsertarOrdenado(Dr, Tabla.ObjetoBusquedaDicotomica, True).IsError)
        End Using
        Dim Clientes = AlServidor(Of CClienteData)(New Object() {0, "C1"})
        Comprimir("DAT01001.ZIP", "CLI01001.DAT")
        AlServidor(Of CArticuloData)(New Object() {0, "A1"})
        Ventas()
        Dim Lista As New List(Of String)
        Pantallas.AlAbrirse(Of frmSelTXFiles)(Sub(frm)
                                                  For Each Item As ListViewItem In frm.lvwFiles.Items
                                                      Lista.Add(Item.Text)
                                                      Item.Checked = Item.Text <> "COB01.DES"
                                                  Next
                                                  frm.mnuAceptar.PerformClick()
                                              End Sub)

        Transferido(eTXDirection.e_Sincronizacion)

        Lista.Sort()
        Assert.Equal(New String() {"01N1.BMP", "COB01.DES", "DAT01001.ZIP", "NOC01.DES"}, Lista.ToArray)
        Assert.True(File.Exists(Servidor & "NOC01001.DES"))
        Assert.False(File.Exists(Servidor & "COB01001.DES"))
        Assert.Equal(Clientes, File.ReadAllBytes(Dir(CConfigDir.eCodDir.c_DIR_DATOS) & "CLI01.DAT"))
        Assert.False(File.Exists(Dir(CConfigDir.eCodDir.c_DIR_DATOS) & "ART01.DAT"))
    End Sub

#End Region

#Region "Backup"

    ''' <summary>
    ''' Borrado Ventas moves the sales files and signatures into a new backup folder (company +
    ''' yyMMdd - HHmmss), emptying the sales folders, and keeps only the newest NumBorrado (7) backups.
    ''' </summary>
    <Fact>
    Public Sub ElBorradoDeVentasLasPasaAUnBackupYGuardaLosUltimos()
        Dim Notas = Ventas()
        Dim Backups As String = Dir(CConfigDir.eCodDir.c_DIR_VentaBackup)
        For Dia As Integer = 1 To 7
            Directory.CreateDirectory(Backups & "01240" & Dia & "01 - 120000")
        Next
        Pantallas.AlAbrirse(Of frmCierre)(Sub(frm) frm.btnBorrar.PerformClick())

        Assert.False(CMain.ComunicacionBorradoVentas(Nothing).IsError)

        Assert.Equal(New String() {"¿Seguro que quieres borrar las ventas?", "Proceso concluido con exito"}, Mensajes.ToArray)
        Assert.Empty(Directory.GetFiles(Dir(CConfigDir.eCodDir.c_DIR_VENTA)))
        Assert.Empty(Directory.GetFiles(Dir(CConfigDir.eCodDir.c_DIR_FIRMA)))
        Dim Carpetas As String() = Directory.GetDirectories(Backups)
        Array.Sort(Carpetas)
        Assert.Equal(7, Carpetas.Length)
        Assert.EndsWith("01240201 - 120000", Carpetas(0))
        Dim Nueva As String = Carpetas(6)
        Assert.Matches("/01\d{6} - \d{6}$", Nueva)
        Assert.Equal(Notas, File.ReadAllBytes(Nueva & "/NOC01.DES"))
        Assert.True(File.Exists(Nueva & "/COB01.DES"))
        Assert.True(File.Exists(Nueva & "/01N1.BMP"))
    End Sub

    ''' <summary>
    ''' A backup that cannot be made (a file stands where the backup folder goes) shows its error,
    ''' leaves the sales where they are and does not report the process as done.
    ''' </summary>
    <Fact>
    Public Sub UnBorradoDeVentasSinBackupNoSeDaPorConcluido()
        Ventas()
        Dim Backups As String = Dir(CConfigDir.eCodDir.c_DIR_VentaBackup)
        If Directory.Exists(Backups) Then Directory.Delete(Backups, True)
        File.WriteAllText(Backups.TrimEnd("/"c, "\"c), "")
        Pantallas.AlAbrirse(Of frmCierre)(Sub(frm)
                                              frm.btnBorrar.PerformClick()
                                              frm.btnSalir.PerformClick()
                                          End Sub)

        Assert.False(CMain.ComunicacionBorradoVentas(Nothing).IsError)

        Assert.Equal(2, Mensajes.Count)
        Assert.DoesNotContain("Proceso concluido con exito", Mensajes)
        Assert.True(File.Exists(Dir(CConfigDir.eCodDir.c_DIR_VENTA) & "NOC01.DES"))
    End Sub

    ''' <summary>
    ''' Export. Backup lists the backups in frmSelBackup by their date and sends what the one chosen
    ''' holds, not what the sales folders hold.
    ''' </summary>
    <Fact>
    Public Sub LaExportacionDelBackupEnviaLoQueGuarda()
        Dim Notas = Ventas()
        Dim Backup As String = Dir(CConfigDir.eCodDir.c_DIR_VentaBackup) & "01240309 - 101500/"
        Directory.CreateDirectory(Backup)
        File.Move(Dir(CConfigDir.eCodDir.c_DIR_VENTA) & "NOC01.DES", Backup & "NOC01.DES")
        File.Move(Dir(CConfigDir.eCodDir.c_DIR_FIRMA) & "01N1.BMP", Backup & "01N1.BMP")
        Dim Listado As String = Nothing, Habilitado As Boolean
        Pantallas.AlAbrirse(Of frmSelBackup)(Sub(frm)
                                                 Listado = frm.lstBackup.Items(0).ToString
                                                 ' Aceptar before choosing: the button stays off until a backup is chosen.
                                                 frm.cmdAceptar.PerformClick()
                                                 frm.lstBackup.SelectedIndex = 0
                                                 Habilitado = frm.cmdAceptar.Enabled
                                                 If Habilitado Then frm.cmdAceptar.PerformClick() Else frm.cmdCancelar.PerformClick()
                                             End Sub)

        Transferido(eTXDirection.e_Exportacion, True)

        Assert.True(Habilitado)
        Assert.Equal("09-03-2024 10:15:00", Listado)
        Assert.Equal(Notas, File.ReadAllBytes(Servidor & "NOC01001.DES"))
        Assert.True(File.Exists(Servidor & "01N1001.BMP"))
        Assert.False(File.Exists(Servidor & "COB01001.DES"))
    End Sub

#End Region

#Region "Servidores"

    ''' <summary>
    ''' The servers screen loads a server picked in its list (frmBuscaTodo) to change it, and creates
    ''' one from a new code; the rows it writes give the transfer its address and user. A lower code
    ''' typed after that shows its server again.
    ''' </summary>
    <Fact>
    Public Sub LaPantallaDeServidoresModificaUnoYCreaOtro()
        Dim Anterior As String = Nothing
        Pantallas.AlAbrirse(Of frmMantConexion)(
            Sub(frm)
                Pantallas.AlAbrirse(Of frmBuscaTodo)(Sub(b)
                                                         b.lstDatos.SelectedIndex = 0
                                                         b.mnuAceptar.PerformClick()
                                                     End Sub)
                VentaAyudasTests.Pulsar(frm.picBusqueda)
                ' Saved with no port: the error is shown and the server stays as it was.
                frm.txtPuerto.Text = ""
                frm.mnuAceptar.PerformClick()
                frm.txtPuerto.Text = "2122"
                frm.mnuAceptar.PerformClick()

                frm.txtCodigo.Text = "3"
                VentaAyudasTests.Pulsar(frm.picBuscar)
                frm.txtNombre.Text = "Nuevo"
                frm.txtIP.Text = "127.0.0.1"
                frm.txtUsuario.Text = "pocketftp"
                frm.txtContraseña.Text = "pocket01"
                frm.mnuAceptar.PerformClick()

                frm.txtCodigo.Text = "1"
                VentaAyudasTests.Pulsar(frm.picBuscar)
                Anterior = frm.txtNombre.Text
                frm.mnuSalir.PerformClick()
            End Sub)

        Assert.False(CMain.ComunicacionConfiguracion(Nothing).IsError)

        Assert.Equal(1, Mensajes.Count)
        Assert.Equal("Servidor 01", Anterior)
        Dim Drs As CFileRows = Nothing
        Assert.False(CServidorFTPData.BuscarServidores(Drs).IsError)
        Assert.Equal(2, Drs.Count)
        Assert.Equal("Servidor 01", CStr(Drs.Item(0)(CServidorFTPData.CampoIndex.c_DESCRIPCION)).Trim)
        Assert.Equal(2122, CInt(Drs.Item(0)(CServidorFTPData.CampoIndex.c_PUERTO)))
        Assert.Equal("127.0.0.1", CServidorFTPData.IP_FTP(Drs.Item(0)))
        Assert.Equal("03", CStr(Drs.Item(1)(CServidorFTPData.CampoIndex.c_CODIGO)))
        Assert.Equal("127.0.0.1", CServidorFTPData.IP_FTP(Drs.Item(1)))
        Assert.Equal("pocketftp", CServidorFTPData.NombreUsuario(Drs.Item(1)))
        Assert.Equal("pocket01", CStr(Drs.Item(1)(CServidorFTPData.CampoIndex.c_PASSWORD)).Trim)
    End Sub

#End Region

End Class
