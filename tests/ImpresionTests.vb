Imports System.Linq
Imports System.Windows.Forms
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Database.Tablas.Exportacion
Imports PocketPC.Intersoft.Preventa.Config
Imports PocketPC.Intersoft.Print

''' <summary>
''' Printing: each report plug-in writes its document from the tables, each printer transport
''' delivers the bytes, and the print commands and screens join the two.
''' </summary>
Public Class ImpresionTests
    Inherits CarpetaPrograma

#Region "Datos y salida"

    ''' <summary>Adds a row to a table: pairs of column index and value (of the column's .NET type).</summary>
    Friend Shared Sub Alta(ByVal Tabla As CFileTable, ByVal ParamArray Valores() As Object)
        ' The Using disposes the table passed in, so every call consumes its table object and
        ' callers hand in a fresh New instance; OpenOrCreate lets the first row of a table also
        ' create its file.
        Using Tabla
            Assert.False(Tabla.AbrirFichero(True, System.IO.FileMode.OpenOrCreate).IsError)
            Dim Dr As CFileRow = Nothing
            ' CrearFileRow fills Dr by reference with an empty row of the table's shape, which the
            ' loop then fills column by column.
            Tabla.CrearFileRow(Dr)
            ' Valores is read in pairs, index at even positions and value at odd ones, so its
            ' length must be even or the last Valores(i + 1) is out of range. For example, (0,
            ' "C1", 1, "N-7") sets column 0 to "C1" and column 1 to "N-7".
            For i As Integer = 0 To Valores.Length - 1 Step 2
                ' CInt accepts both the CampoIndex enum members and plain integers as the column
                ' index.
                Dr(CInt(Valores(i))) = Valores(i + 1)
            Next
            ' Rows are appended, so the order of Alta calls is the order of the records in the
            ' file, and tests that read records in file order depend on it.
            Assert.False(Tabla.AgregarAlFinal(Dr).IsError)
        End Using
    End Sub

    Friend Shared Sub Cliente(ByVal Codigo As String, ByVal Nombre As String)
        ' Every other field is derived from the two arguments. Cliente("C1", "UNO") gives razon
        ' "UNO SL", direccion "CALLE C1", poblacion "VILLA" and CIF "BC1", and the listing
        ' assertions rebuild exactly these strings.
        Alta(New CClienteData, CClienteData.CampoIndex.c_CODIGO, Codigo, CClienteData.CampoIndex.c_NOMBRE, Nombre, _
             CClienteData.CampoIndex.c_RAZON_SOCIAL, Nombre & " SL", CClienteData.CampoIndex.c_DIRECCION, "CALLE " & Codigo, _
             CClienteData.CampoIndex.c_POBLACION, "VILLA", CClienteData.CampoIndex.c_CIF, "B" & Codigo)
    End Sub

    ''' <summary>The lines of a printed document (StarEncoding, CR LF).</summary>
    Friend Shared Function Lineas(ByVal Bytes() As Byte) As String()
        ' The split is on CR LF only, and StringSplitOptions.None keeps empty pieces. A document
        ' ending in CR LF therefore yields one extra empty element, which is why a 48-line page
        ' gives 49 entries.
        Return New PocketPC.Intersoft.Text.StarEncoding().GetString(Bytes).Split(New String() {vbCrLf}, StringSplitOptions.None)
    End Function

    ''' <summary>
    ''' Runs Accion answering No to every message box it shows, as a user declines the retry that a
    ''' failed print asks for, and gives their texts: a failure then ends the test instead of
    ''' asking for ever.
    ''' </summary>
    Friend Shared Function Avisos(ByVal Accion As Action) As List(Of String)
        Dim Textos As New List(Of String)
        ' This is a Windows Forms timer, so it ticks on the UI thread only while messages are
        ' pumped, which a modal message box does while it waits for an answer.
        Dim Reloj As New Timer With {.Interval = 50}
        AddHandler Reloj.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       ' The DialogResult.None check skips a box already answered
                                       ' but not yet closed, so one box is never recorded twice.
                                       If f.Visible AndAlso f.GetType.Name = "MessageBoxForm" AndAlso f.DialogResult = DialogResult.None Then
                                           ' The text is read from a private field by reflection.
                                           ' If the message box form has no field with this name,
                                           ' GetField returns Nothing and the call throws.
                                           Textos.Add(CStr(f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                                           ' Setting DialogResult on a modal form closes it with
                                           ' that answer. Exit For handles at most one box per
                                           ' tick, and the next box waits for a later tick.
                                           f.DialogResult = DialogResult.No
                                           Exit For
                                       End If
                                   Next
                               End Sub
        ' The timer starts before Accion so that a box shown at once is also answered. Disposing
        ' it in Finally stops it even when Accion throws, so no later test has its boxes answered.
        Reloj.Start()
        Try
            Accion()
        Finally
            Reloj.Dispose()
        End Try
        ' The texts come back in the order the boxes appeared, and tests compare either an empty
        ' list or that exact sequence.
        Return Textos
    End Function

    ''' <summary>Runs a plug-in as the program does and gives the lines of the file it writes.</summary>
    Private Function Generar(ByVal Informe As String, ByVal Codigo As String, ByVal ParamArray Parametros() As Object) As String()
        ' The file name is the same on every call, so each run overwrites the previous document.
        Dim Fichero As String = Carpeta & "informe.txt"
        ' For example, Generar("COBROS.INF", "02", "C1") passes {AppPath, Fichero, "01", "02",
        ' "C1"}.
        Dim Argumentos As New List(Of Object) From {CConfigDir.AppPath, Fichero, "01", Codigo}
        Argumentos.AddRange(Parametros)
        Dim Err As PocketPC.Intersoft.Errors.IErrorDesc = Nothing
        ' The argument list is wrapped in a one-element Object array, so the plug-in receives the
        ' whole list as a single argument rather than spread out. Err is set inside the lambda,
        ' and Assert.Empty requires the plug-in to show no message box.
        Assert.Empty(Avisos(Sub() Err = CImpresoraEngine.GenerarDocumento(CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_INFORME) & Informe, _
                                                                          Fichero, New Object() {Argumentos.ToArray})))
        Assert.False(Err.IsError, Err.ToString)
        Return Lineas(System.IO.File.ReadAllBytes(Fichero))
    End Function

    ''' <summary>Lines from Desde to the end of the document are blank (the page is filled to 48 lines).</summary>
    Private Shared Sub Blancas(ByVal L() As String, ByVal Desde As Integer, ByVal Hasta As Integer)
        ' Both ends are inclusive; Blancas(L, 8, 47) checks 40 lines, and the element after 47 is
        ' the empty piece left by the final CR LF.
        For i As Integer = Desde To Hasta
            Assert.True(L(i) = "", "linea " & i & ": " & L(i))
        Next
    End Sub

    ''' <summary>
    ''' The raw-TCP printer (PTR.CFG row 03) with a listener on 127.0.0.1 that keeps the bytes of one
    ''' connection.
    ''' </summary>
    Friend Class ImpresoraTCP
        Implements IDisposable

        ''' <summary>
        ''' Port 0 lets the system choose a free port, which the constructor reads back into Puerto.
        ''' </summary>
        Private ReadOnly Escucha As New System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0)
        Private ReadOnly Lectura As System.Threading.Tasks.Task(Of Byte())
        Public ReadOnly Puerto As Integer

        ''' <summary>With bApuntar the row 03 is pointed at the listener here, sending 512-byte blocks with no pause.</summary>
        Public Sub New(ByVal bApuntar As Boolean)
            Escucha.Start()
            Puerto = CType(Escucha.LocalEndpoint, System.Net.IPEndPoint).Port
            ' The task accepts only one connection, on a pool thread. CopyTo returns only when the
            ' sender closes the stream, so the bytes are complete once the task ends.
            Lectura = System.Threading.Tasks.Task.Run(
                Function()
                    Using Conexion = Escucha.AcceptTcpClient(), Datos As New System.IO.MemoryStream
                        Conexion.GetStream.CopyTo(Datos)
                        Return Datos.ToArray
                    End Using
                End Function)
            ' With bApuntar False, row 03 is left unchanged, for the test that sets it through the
            ' screens.
            If Not bApuntar Then Exit Sub
            Using Tabla As New CImpresoraData
                Dim Dr As CFileRow = Nothing
                ' FileMode.Open, not OpenOrCreate: the printers table and its row 03 are expected
                ' to be there already. BuscarPorCodigo fills Dr by reference.
                Tabla.AbrirFichero(True, System.IO.FileMode.Open)
                Tabla.BuscarPorCodigo("03", Dr)
                ' PARAMS takes the form "host:port", the same string the screen test checks after
                ' configuration.
                Dr(CImpresoraData.CampoIndex.c_PARAMS) = "127.0.0.1:" & Puerto
                Dr(CImpresoraData.CampoIndex.c_BLOQUE) = 512
                Dr(CImpresoraData.CampoIndex.c_BLOQUE_ESPERA) = 0
                Assert.False(Tabla.Modificar(Dr).IsError)
            End Using
        End Sub

        ''' <summary>The bytes of the connection, once the printer has closed it.</summary>
        Public Function Recibido() As Byte()
            ' Waits at most 20 seconds for the printer to close the connection. Result rethrows
            ' any failure of the reading task.
            Assert.True(Lectura.Wait(20000), "Nada ha llegado a la impresora")
            Return Lectura.Result
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Stopping the listener also ends a pending AcceptTcpClient with an exception, so the
            ' reading task cannot outlive the test.
            Escucha.Stop()
        End Sub
    End Class

    ''' <summary>
    ''' The folder where the CE stand-in writes what the serial and IrDA printers receive
    ''' (CESTUB_OUT, read at each opening of a port), until disposed.
    ''' </summary>
    Friend Class SalidaCE
        Implements IDisposable

        Private ReadOnly Carpeta As String

        Public Sub New(ByVal Carpeta As String)
            Me.Carpeta = Carpeta
            ' The variable is process-wide, and Fichero concatenates directly onto Carpeta, so
            ' Carpeta must end with a path separator.
            Environment.SetEnvironmentVariable("CESTUB_OUT", Carpeta)
        End Sub

        ''' <summary>The file of a port: "BSP2" or "IRDA".</summary>
        Public Function Fichero(ByVal Puerto As String) As String
            ' For example, Fichero("BSP2") is Carpeta & "BSP2.out".
            Return Carpeta & Puerto & ".out"
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Setting the variable to Nothing removes it from the process, so ports opened in
            ' later tests no longer write into this folder.
            Environment.SetEnvironmentVariable("CESTUB_OUT", Nothing)
        End Sub
    End Class

    ''' <summary>
    ''' These are the exact bytes every transport test writes through FicheroTicket and compares
    ''' byte for byte with what arrives.
    ''' </summary>
    Private Shared ReadOnly Ticket() As Byte = {&H54, &H49, &H43, &H4B, &H45, &H54, &HD, &HA, &HA4, &HC3, &H1B, &H40, &H0, &H46, &H49, &H4E, &HD, &HA}

    Private Function FicheroTicket() As String
        Dim Fichero As String = Carpeta & "ticket.prn"
        ' The file is rewritten on every call, so a test that deletes it can call this again.
        System.IO.File.WriteAllBytes(Fichero, Ticket)
        Return Fichero
    End Function

#End Region

#Region "Plug-ins"

    <Fact>
    Public Sub CobrosListaLosPendientesDelClientePedidoConSusTotales()
        Empresa01()
        Dim Dia As Date = Date.Today.AddDays(-3)
        ' Columns are given by position. The C2 row is excluded because only client "C1" is asked
        ' for, so the totals trace as 120.50 + 10.00 = 130.50 and 80.25 + 4.00 = 84.25.
        Alta(New CPendienteCobroData, 0, "C1", 1, "N-7", 2, "1", 3, "R1", 4, Dia, 5, 120.5R, 6, 80.25R)
        Alta(New CPendienteCobroData, 0, "C2", 1, "N-8", 2, "2", 3, "R2", 4, Dia, 5, 50.0R, 6, 50.0R)
        Alta(New CPendienteCobroData, 0, "C1", 1, "N-9", 2, "2", 3, "R3", 4, Dia.AddDays(1), 5, 10.0R, 6, 4.0R)

        Dim L = Generar("COBROS.INF", "02", "C1")

        Dim Raya As New String("-"c, 60)
        Assert.Equal(New String() {"COBROS PENDIENTES", "Fecha: " & Date.Today.ToString("dd/MM/yyyy") & "  Pagina: 1", "Agente: 001 AGENTE 001", Raya, _
                                   "C1         N-7        " & Dia.ToString("dd/MM/yyyy") & "       120.50        80.25", _
                                   "C1         N-9        " & Dia.AddDays(1).ToString("dd/MM/yyyy") & "        10.00         4.00", _
                                   Raya, "TOTAL:      130.50        84.25"}, L.Take(8).ToArray)
        ' The document has 8 content lines, then blanks up to 47, filling one page of 48 lines;
        ' the 49th element is the trailing empty piece.
        Blancas(L, 8, 47)
        Assert.Equal(49, L.Length)
    End Sub

    <Fact>
    Public Sub VariosListaLosClientes()
        Empresa01()
        Cliente("C1", "UNO")
        Cliente("C2", "DOS")

        Dim L = Generar("VARIOS.INF", "03")

        Assert.Equal("                    LISTADO DE ClIENTES", L(0))
        Assert.StartsWith("       001  AGENTE 001        " & Date.Today.ToString("dd/MM/yyyy") & " ", L(2))
        Dim i As Integer = 4
        For Each c As String() In New String()() {New String() {"C1", "UNO"}, New String() {"C2", "DOS"}}
            Assert.Equal(New String() {"NOMBRE    :" & c(1).PadRight(30), "RAZON     :" & (c(1) & " SL").PadRight(30), _
                                       "DIRECCION :" & ("CALLE " & c(0)).PadRight(30), "POBLACION :" & "VILLA".PadRight(30), _
                                       "CIF/NIF   :" & ("B" & c(0)).PadRight(15) & "   COD.:" & c(0).PadLeft(10), ""}, L.Skip(i).Take(6).ToArray)
            i += 6
        Next
        Blancas(L, 16, 39)
        Assert.Equal("TOTAL CLIENTES: 2", L(40))
        Assert.Equal(49, L.Length)
    End Sub

    <Fact>
    Public Sub LiquidacionDetalladaSumaNotasCobrosYGastosPorFormaDePago()
        Empresa01()
        Dim Hoy As Date = Date.Today
        Alta(New CFormaPagoData, 0, "1", 1, "CONTADO", 3, "1")
        ' Column 3 separates the methods. The expected CONTADO 84.50 is 60 paid in cash, plus the
        ' 30 collection, less the 5.50 expense; CREDITO 40.00 is 100 − 60.
        Alta(New CFormaPagoData, 0, "2", 1, "CREDITO", 3, "0")
        Alta(New CTipoGastoData, 0, "G1", 1, "GASOIL")
        ' A note of 100: 60 paid cash, 40 on credit; one of the day before the period is left out.
        Alta(New PocketPC.Intersoft.Database.Tablas.Exportacion.CNotaCabeceraData, 0, "C1", 1, "N-1", 2, "1", 32, 100.0R, 33, 60.0R, 34, "1", 35, "2", 36, Hoy.AddHours(9))
        ' N-0 is dated two days back, before the period start of yesterday, so its 999 amounts
        ' appear nowhere in the report.
        Alta(New PocketPC.Intersoft.Database.Tablas.Exportacion.CNotaCabeceraData, 0, "C1", 1, "N-0", 2, "1", 32, 999.0R, 33, 999.0R, 34, "1", 35, "2", 36, Hoy.AddDays(-2))
        ' This collection belongs to note N-0, outside the period, and its column 4 is two days
        ' back. It is still listed, with today's date from column 7.
        Alta(New CCobroData, 0, "C1", 1, "N-0", 2, "1", 4, Hoy.AddDays(-2), 5, "R-1", 6, 30.0R, 7, Hoy.AddHours(10), 8, "1")
        Alta(New CGastoData, 0, "001", 1, "G1", 2, 5.5R, 3, Hoy.AddHours(11))

        ' The period, from yesterday to today, follows the report code as two Date values.
        Dim L = Generar("LIQUIDACION.INF", "10", Hoy.AddDays(-1), Hoy)

        Dim d As String = Hoy.ToString("dd/MM/yyyy")
        ' Both pages repeat this three-line header after their titles.
        Dim Cabecera As String() = {"Del " & Hoy.AddDays(-1).ToString("dd/MM/yyyy") & " al " & d, "Agente: 001 AGENTE 001", New String("-"c, 42)}
        Assert.Equal({"LIQUIDACION DETALLADA"}.Concat(Cabecera).Concat( _
                     {"NOTAS", "N-1        C1         " & d & "    100.00", "   1 Factura                       100.00", _
                      "COBROS", "R-1        C1         " & d & "     30.00", "   1                                30.00", _
                      "GASTOS", "GASOIL                " & d & "      5.50", "   1                                 5.50"}).ToArray, L.Take(13).ToArray)
        Blancas(L, 13, 47)
        ' The summary on a page of its own: cash is what was collected in cash less the expenses.
        Assert.Equal({"LIQUIDACION RESUMEN"}.Concat(Cabecera).Concat( _
                     {"   1 Factura                       100.00", "   1 COBROS                         30.00", "   1 GASTOS                          5.50", _
                      "FORMAS DE PAGO", "CONTADO                             84.50", "CREDITO                             40.00", _
                      "TOTAL VENTA:    100.00", "A ENTREGAR:      84.50"}).ToArray, L.Skip(48).Take(12).ToArray)
        Blancas(L, 60, 95)
        ' Two pages of 48 lines plus the trailing empty piece give 97 elements.
        Assert.Equal(97, L.Length)
    End Sub

    <Fact>
    Public Sub NotasImprimeLaNotaConSusLineasYSuTotal()
        Empresa01()
        Cliente("C1", "UNO")
        Alta(New PocketPC.Intersoft.Database.Tablas.Temporales.CNotaCabeceraData, 0, 5, 1, "C1", 4, "F-12", 5, "1", 6, "FACTURA", _
             20, 20.0R, 25, 4.2R, 36, 24.2R, 40, New Date(2024, 3, 9, 10, 30, 0), 46, "S")
        ' Lines trace as 4 × 2.50 = 10.00 and 10 × 1.00 = 10.00. Their sum of 20.00 matches the
        ' header's base in column 20, with the tax of 4.20 and total of 24.20 taken from columns
        ' 25 and 36.
        Alta(New PocketPC.Intersoft.Database.Tablas.Temporales.CNotaLineaData(5), 0, 5, 1, "A1", 2, "TORNILLO", 3, 2.5R, 7, 4D, 10, 1, 39, 10.0R, 65, 1)
        Alta(New PocketPC.Intersoft.Database.Tablas.Temporales.CNotaLineaData(5), 0, 5, 1, "A2", 2, "TUERCA", 3, 1.0R, 7, 10D, 10, 1, 39, 10.0R, 65, 2)

        Dim L = Generar("NOTAS.INF", "12", "5", "1", "N")

        Dim Raya As New String("-"c, 60)
        Assert.Equal(New String() {"FACTURA N. F-12", "Fecha: 09/03/2024", "Cliente: C1 UNO", Raya, _
                                   "A1         TORNILLO                 4.00     2.50     10.00", _
                                   "A2         TUERCA                  10.00     1.00     10.00", _
                                   "IVA 1   0.00% Base:    20.00 IVA:    4.20 Total:    24.20", _
                                   Raya, New String(" "c, 41) & "TOTAL:       24.20"}, L.Take(9).ToArray)
        Blancas(L, 9, 47)
        Assert.Equal(49, L.Length)
    End Sub

#End Region

#Region "Impresoras"

    <Fact>
    Public Sub LaImpresoraSerieRecibeCadaCopiaDelFichero()
        Dim Fichero As String = FicheroTicket()
        Using Salida As New SalidaCE(Carpeta)
            ' With two copies requested, the port receives the file twice, back to back.
            Assert.Empty(Avisos(Sub() Assert.False(CImpresoraEngine.ImprimirDocumento("01", Fichero, 2).IsError)))

            Assert.Equal(Ticket.Concat(Ticket).ToArray, System.IO.File.ReadAllBytes(Salida.Fichero("BSP2")))
        End Using
        ' Without the fourth argument, the printed file is kept; compare the IrDA test, where True
        ' removes it.
        Assert.True(System.IO.File.Exists(Fichero))
    End Sub

    ''' <summary>Block size 0: byte by byte, every byte, zero and those above 127 too.</summary>
    <Fact>
    Public Sub LaImpresoraIrDARecibeByteAByteElFicheroQueLuegoSeBorra()
        Using Tabla As New CImpresoraData
            Dim Dr As CFileRow = Nothing
            Tabla.AbrirFichero(True, System.IO.FileMode.Open)
            Tabla.BuscarPorCodigo("02", Dr)
            ' Row 02's block size is set to 0 before printing.
            Dr(CImpresoraData.CampoIndex.c_BLOQUE) = 0
            Assert.False(Tabla.Modificar(Dr).IsError)
        End Using
        Dim Fichero As String = FicheroTicket()
        Using Salida As New SalidaCE(Carpeta)
            ' The fourth argument True makes the engine delete the file once it is sent, as the
            ' check after the Using shows.
            Assert.Empty(Avisos(Sub() Assert.False(CImpresoraEngine.ImprimirDocumento("02", Fichero, 1, True).IsError)))

            Assert.Equal(Ticket, System.IO.File.ReadAllBytes(Salida.Fichero("IRDA")))
        End Using
        Assert.False(System.IO.File.Exists(Fichero))
    End Sub

    <Fact>
    Public Sub UnaImpresoraQueNoExisteONoSeSoportaDaError()
        Alta(New CImpresoraData, 0, "04", 1, "Paralelo", 2, "LPT1", 4, 10, 5, 100)
        Dim Fichero As String = FicheroTicket()

        ' "09" has no row in the table, while "04" has a row whose kind the engine rejects, so the
        ' two cases give different messages.
        Dim Err = CImpresoraEngine.ImprimirDocumento("09", Fichero, 1)
        Assert.True(Err.IsError)
        Assert.Contains("'09' no esta configurada", Err.ToString)

        Err = CImpresoraEngine.ImprimirDocumento("04", Fichero, 1)
        Assert.True(Err.IsError)
        Assert.Contains("'04' no esta soportada", Err.ToString)
    End Sub

    ''' <summary>The TCP printer pointed at 127.0.0.1 through frmSelImpresora and frmMantTCPRaw, then used.</summary>
    <Fact>
    Public Sub LaImpresoraTCPSeConfiguraEnPantallaYRecibeElFichero()
        ' False leaves row 03 unchanged, because here the screens must write it.
        Using Impresora As New ImpresoraTCP(False)
            Pantallas.AlAbrirse(Of frmSelImpresora)(
                Sub(frm)
                    ' The handler for frmMantTCPRaw is registered before mnuConfigurar is clicked,
                    ' because that click opens the form.
                    Pantallas.AlAbrirse(Of frmMantTCPRaw)(
                        Sub(tcp)
                            tcp.txtIP.Text = "127.0.0.1"
                            tcp.txtPuerto.Text = CStr(Impresora.Puerto)
                            ' 500 differs from the 512 that ImpresoraTCP(True) writes, so the
                            ' later assertion shows the value came from this screen.
                            tcp.udTamBloque.Value = 500
                            tcp.udTiempoBloque.Value = 0
                            tcp.mnuAceptar.PerformClick()
                        End Sub)
                    ' The third item in the list is the one that ends up saved as row 03.
                    frm.lvwImpresora.Items(2).Selected = True
                    frm.mnuConfigurar.PerformClick()
                    frm.mnuAceptar.PerformClick()
                End Sub)

            Assert.Empty(Avisos(Sub() Assert.False(CMain.ConfiguracionImpresoras(Nothing).IsError)))

            Dim Dr As CFileRow = Nothing
            Using Tabla As New CImpresoraData
                Tabla.BuscarPorCodigo("03", Dr, True)
            End Using
            ' The stored field can carry padding, hence the Trim before comparing.
            Assert.Equal("127.0.0.1:" & Impresora.Puerto, CStr(Dr(CImpresoraData.CampoIndex.c_PARAMS)).Trim)
            Assert.Equal(500, CInt(Dr(CImpresoraData.CampoIndex.c_BLOQUE)))
            Assert.Equal(0, CInt(Dr(CImpresoraData.CampoIndex.c_BLOQUE_ESPERA)))

            Dim Fichero As String = FicheroTicket()
            Assert.Empty(Avisos(Sub() Assert.False(CImpresoraEngine.ImprimirDocumento("03", Fichero, 1).IsError)))
            ' Recibido blocks until the engine closes the connection, so the whole file is
            ' compared.
            Assert.Equal(Ticket, Impresora.Recibido)
        End Using
    End Sub

#End Region

#Region "Órdenes y pantallas"

    ''' <summary>
    ''' cmdImprimirClientes with two layouts of the list: the one chosen in frmSelInforme is built by
    ''' its plug-in and sent to its printer, and the temporary file is removed.
    ''' </summary>
    <Fact>
    Public Sub ImprimirClientesEnviaElListadoALaImpresoraDelInformeElegido()
        Empresa01()
        Cliente("C1", "UNO")
        Assert.False(CDocImprimirData.GrabarDocumento(CDocImprimirData.eTipoDocumento.c_Listado_Clientes, "Clientes serie", "01", "VARIOS.INF").IsError)
        ' Both documents use VARIOS.INF and differ only in printer, "01" for serial and "03" for
        ' TCP, so where the bytes arrive shows which choice was used.
        Assert.False(CDocImprimirData.GrabarDocumento(CDocImprimirData.eTipoDocumento.c_Listado_Clientes, "Clientes red", "03", "VARIOS.INF").IsError)
        Dim Opciones As New List(Of String)
        ' The serial output folder and a listener pointed at by row 03 are both watched, so a send
        ' to the wrong printer is caught.
        Using Serie As New SalidaCE(Carpeta), Impresora As New ImpresoraTCP(True)
            Pantallas.AlAbrirse(Of frmSelInforme)(
                Sub(frm)
                    For Each Item As ListViewItem In frm.lvwInforme.Items
                        Opciones.Add(Item.Text.Trim)
                        ' Every option is recorded, and only "Clientes red" is selected.
                        If Item.Text.Trim = "Clientes red" Then Item.Selected = True
                    Next
                    frm.mnuAceptar.PerformClick()
                End Sub)

            Assert.Empty(Avisos(Sub() Assert.False(CMain.Imprimir(Nothing, CDocImprimirData.eTipoDocumento.c_Listado_Clientes, Nothing, Nothing).IsError)))

            Dim L = Lineas(Impresora.Recibido)
            Assert.Equal("                    LISTADO DE ClIENTES", L(0))
            Assert.Equal("NOMBRE    :" & "UNO".PadRight(30), L(4))
            Assert.Equal("CIF/NIF   :" & "BC1".PadRight(15) & "   COD.:" & "C1".PadLeft(10), L(8))
            Assert.Equal("TOTAL CLIENTES: 1", L(40))
            Assert.Equal(49, L.Length)
            ' The serial port got no file, so only the chosen printer was used.
            Assert.False(System.IO.File.Exists(Serie.Fichero("BSP2")))
        End Using
        ' The order of the list in the screen is not asserted, hence the sort.
        Opciones.Sort()
        Assert.Equal(New String() {"Clientes red", "Clientes serie"}, Opciones.ToArray)
        ' The temporary folder is empty: the document built for printing was removed after
        ' sending.
        Assert.Empty(System.IO.Directory.GetFiles(CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_TEMP)))
    End Sub

    ''' <summary>
    ''' The document screen offers for the receipt only the plug-in that prints it, takes the printer
    ''' from frmSelImpresora and records the pair, so that a receipt now has a report.
    ''' </summary>
    <Fact>
    Public Sub ConfiguracionDocImprimirRegistraElInformeYLaImpresoraDelRecibo()
        Empresa01()
        Dim Informes As New List(Of String)
        Pantallas.AlAbrirse(Of frmMantDocImprimir)(
            Sub(frm)
                Pantallas.AlAbrirse(Of frmSelImpresora)(
                    Sub(sel)
                        ' The third printer in the list is saved, which is why the document row
                        ' reads "03".
                        sel.lvwImpresora.Items(2).Selected = True
                        sel.mnuAceptar.PerformClick()
                    End Sub)
                frm.cmbDocumento.SelectedIndex = 0
                ' The report options are recorded after the document type is chosen, so they show
                ' only what is offered for that type.
                For Each Item As Object In frm.cmbInforme.Items
                    Informes.Add(Item.ToString)
                Next
                frm.cmbInforme.SelectedIndex = 0
                ' This click opens frmSelImpresora, whose handler was registered above before it.
                frm.btnImpresora.PerformClick()
                ' The row is saved before the screen is closed.
                frm.mnuGrabar.PerformClick()
                frm.mnuCerrar.PerformClick()
            End Sub)

        Assert.Empty(Avisos(Sub() Assert.False(CMain.ConfiguracionDocImprimir(Nothing).IsError)))

        Assert.Equal(New String() {"COBROS.INF (Cobros 60 col. 48 lin.)"}, Informes.ToArray)
        Dim Docs As CFileRows = Nothing
        Using Tabla As New CDocImprimirData
            ' Searching by "01" fills a CFileRows collection by reference; exactly one row is
            ' expected.
            Tabla.BuscarPorCodigo("01", Docs, True)
        End Using
        Assert.Equal(1, Docs.Count)
        Assert.Equal("Recibo de Cobros", CStr(Docs.Item(0)(CDocImprimirData.CampoIndex.c_DESCRIPCION)).Trim)
        Assert.Equal("03", CStr(Docs.Item(0)(CDocImprimirData.CampoIndex.c_IMPRESORA)).Trim)
        Assert.Equal("COBROS.INF", CStr(Docs.Item(0)(CDocImprimirData.CampoIndex.c_FICHERO)).Trim)
        Dim bOk As Boolean
        ' HayInforme reports through its ByRef argument whether the receipt type now has a report.
        CDocImprimirData.HayInforme(CDocImprimirData.eTipoDocumento.c_Recibo_Cobros, bOk)
        Assert.True(bOk)
    End Sub

#End Region

End Class
