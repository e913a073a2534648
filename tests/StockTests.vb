Imports System.Windows.Forms
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Database.Tablas.Temporales
Imports Exp = PocketPC.Intersoft.Database.Tablas.Exportacion

''' <summary>
''' The van's stock and its load notes, through CMain: the stock list, the count, the load screen
''' with its print through plug-in 002, the viewer of the notes sent, and the stock update of frmCierre.
''' </summary>
Public Class StockTests
    Inherits CarpetaPrograma

    ''' <summary>Articles A1 and B2 in the company's article table, and the stock of A1.</summary>
    Private Sub Datos()
        ' Articles A1 and B2 are inserted through InsertarOrdenado, searched on the first column
        ' by their code, so rows land in code order whatever the file already holds. OpenOrCreate
        ' lets Datos run on a fresh folder.
        Empresa01()
        Using Tabla As New CArticuloData
            Tabla.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            For Each Articulo As String() In New String()() {New String() {"A1", "TORNILLOS"}, New String() {"B2", "TUERCAS"}}
                Dim Dr As CFileRow = Nothing
                Tabla.CrearFileRow(Dr)
                Dr(CArticuloData.CampoIndex.c_CODIGO) = Articulo(0)
                Dr(CArticuloData.CampoIndex.c_NOMBRE) = Articulo(1)
                Tabla.InsertarOrdenado(Dr, New CBusquedaCampo(Tabla.Columnas(0)) With {.Valor = Articulo(0)})
            Next
        End Using
        Using Stock As New CStockData
            Stock.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            ' Only the fourth argument is non-zero, and it lands in the unit 2 columns: later
            ' tests read A1's c_INICIAL2 as 10. The four movements give A1 opening 10, loads 5,
            ' sales 3 and faulty 1; B2 has no stock row.
            Stock.IncrementarUnidades("A1", CStockData.eTipoStock.c_Inicial, 0, 10, 0)
            Stock.IncrementarUnidades("A1", CStockData.eTipoStock.c_Carga, 0, 5, 0)
            Stock.IncrementarUnidades("A1", CStockData.eTipoStock.c_Venta, 0, 3, 0)
            Stock.IncrementarUnidades("A1", CStockData.eTipoStock.c_Defectuoso, 0, 1, 0)
        End Using
    End Sub

    ''' <summary>The stock rows, code and the columns asked for, one text per article.</summary>
    Private Shared Function Stock(ByVal ParamArray Columnas() As CStockData.CampoIndex) As List(Of String)
        ' Rows are code, then "|" and each asked-for column in the order given. "0.##" drops
        ' trailing zeros, so 12.00 gives "12" and 1.5 gives "1.5". With no columns only the code
        ' is left.
        Dim Filas As New List(Of String)
        Using Tabla As New CStockData
            ' A missing stock file gives an empty list instead of opening it. The last check of
            ' the update test relies on this.
            If Not System.IO.File.Exists(Tabla.Ruta) Then Return Filas
            Tabla.AbrirFichero(True, System.IO.FileMode.Open)
            Dim Dr As CFileRow = Nothing
            Dim i As Integer = 0
            Do
                ' Records are read by position until LeerAleatorio leaves Dr as Nothing, which
                ' ends the list. Dr is reused between reads.
                Tabla.LeerAleatorio(i, Dr)
                If Dr Is Nothing Then Exit Do
                Dim Texto As String = CStr(Dr(CStockData.CampoIndex.c_COD_ARTICULO)).Trim
                For Each Columna As CStockData.CampoIndex In Columnas
                    Texto &= "|" & CDec(Dr(Columna)).ToString("0.##")
                Next
                Filas.Add(Texto)
                i += 1
            Loop
        End Using
        Return Filas
    End Function

    ''' <summary>
    ''' Each row is the item's sub-item texts joined by "|". The first sub-item holds the item's own
    ''' text, so a row reads like "A1|TORNILLOS|12".
    ''' </summary>
    Private Shared Function Textos(ByVal Lista As ListView) As List(Of String)
        Dim Filas As New List(Of String)
        For Each Item As ListViewItem In Lista.Items
            Dim Partes As New List(Of String)
            For Each SubItem As ListViewItem.ListViewSubItem In Item.SubItems
                Partes.Add(SubItem.Text)
            Next
            Filas.Add(String.Join("|", Partes.ToArray))
        Next
        Return Filas
    End Function

    <Fact>
    Public Sub LaListaDeStockMuestraLosArticulosDelFicheroDeStock()
        Datos()
        ' An article the office sent in the stock but not in the article table keeps its stored name.
        Using Tabla As New CStockData
            ' C3 is appended straight to the stock file with AgregarAlFinal and its own name. It
            ' never goes into the article table, so the list can only take its name from the stock
            ' row.
            Tabla.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            Dim Dr As CFileRow = Nothing
            Tabla.CrearFileRow(Dr)
            Dr(CStockData.CampoIndex.c_COD_ARTICULO) = "C3"
            Dr(CStockData.CampoIndex.c_NOMBRE) = "ARANDELAS"
            Dr(CStockData.CampoIndex.c_INICIAL2) = 7D
            Tabla.AgregarAlFinal(Dr)
        End Using
        Dim Filas As List(Of String) = Nothing
        ' The handler is armed before ControlStock, because the screen runs in the call's own loop
        ' and the timer acts while it is open. Cancelling closes the screen so that ControlStock
        ' returns.
        Pantallas.AlAbrirse(Of frmStock)(Sub(frm)
                                             Filas = Textos(frm.lvwStock)
                                             frm.mnuCancelar.PerformClick()
                                         End Sub)

        Assert.False(CMain.ControlStock(Nothing).IsError)

        ' Under the default UnidCarga "NSN" only unit 2 is shown: opening + loads - sales.
        Assert.Equal(New String() {"A1|TORNILLOS|12", "C3|ARANDELAS|7"}, Filas.ToArray)
    End Sub

    <Fact>
    Public Sub ElInventarioSumaLoContadoYRechazaUnArticuloDesconocido()
        Datos()
        Dim Mensaje As String = Nothing
        Pantallas.AlAbrirse(Of frmInventario)(
            Sub(frm)
                ' "a1" is typed in lower case on purpose. The expected count 5 = 4 + 1 shows the
                ' code is matched to A1 without regard to case.
                For Each Cuenta As String() In New String()() {New String() {"A1", "4"}, New String() {"B2", "2"}, New String() {"a1", "1"}}
                    frm.txtCodigo.Text = Cuenta(0)
                    frm.txtUnidad2.Text = Cuenta(1)
                    frm.mnuAceptar.PerformClick()
                Next
                frm.txtCodigo.Text = "ZZ"
                frm.txtUnidad2.Text = "9"
                ' The message handler is armed just before the unknown code is accepted. The
                ' message box would block PerformClick, so the timer has to be waiting already.
                Pantallas.AlMostrarMensaje(Sub(m) Mensaje = m)
                frm.mnuAceptar.PerformClick()
                frm.mnuCancelar.PerformClick()
            End Sub)

        Assert.False(CMain.Inventario(Nothing).IsError)

        ' A1 keeps its opening 10 and counts 5. B2 had no stock row, so it gets one with opening 0
        ' and count 2.
        Assert.Equal("No existe el articulo: ZZ", Mensaje)
        ' The count adds up per article ("a1" is A1); an article without stock gets its row.
        Assert.Equal(New String() {"A1|10|5", "B2|0|2"}, Stock(CStockData.CampoIndex.c_INICIAL2, CStockData.CampoIndex.c_INVENTARIO2).ToArray)
    End Sub

    <Fact>
    Public Sub UnaNotaDeCargaSeGuardaParaLaOficinaYSeImprimeConElPlugin002()
        Datos()
        ' The note's document goes to the raw TCP printer 03, here a listener of the test.
        Dim Escucha As New System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0)
        Escucha.Start()
        ' One connection is accepted and read until the client closes it. The bytes are decoded as
        ' ASCII, so the printed text can be searched.
        Dim Recibido = System.Threading.Tasks.Task.Run(Function()
                                                           Using Cliente = Escucha.AcceptTcpClient(), Bytes As New System.IO.MemoryStream
                                                               Cliente.GetStream.CopyTo(Bytes)
                                                               Return System.Text.Encoding.ASCII.GetString(Bytes.ToArray)
                                                           End Using
                                                       End Function)
        Using Impresoras As New CImpresoraData
            Dim Dr As CFileRow = Nothing
            Impresoras.AbrirFichero(True, System.IO.FileMode.Open)
            Impresoras.BuscarPorCodigo("03", Dr)
            Dr(CImpresoraData.CampoIndex.c_PARAMS) = "127.0.0.1:" & CType(Escucha.LocalEndpoint, System.Net.IPEndPoint).Port
            Dr(CImpresoraData.CampoIndex.c_BLOQUE) = 4096
            Dr(CImpresoraData.CampoIndex.c_BLOQUE_ESPERA) = 0
            Impresoras.Modificar(Dr)
        End Using
        Assert.False(CDocImprimirData.GrabarDocumento(CDocImprimirData.eTipoDocumento.c_Nota_Carga, "Nota Carga", "03", "VARIOS.INF").IsError)

        Dim Abierta As Boolean
        Pantallas.AlAbrirse(Of frmCargaCamion)(
            Sub(frm)
                ' Column 1 is unit 2, the only unit used in loads under the default UnidCarga "NSN".
                frm.grdLineas(0, 0) = "A1"
                ' Row 1 is left empty. Only two lines are expected later, so an empty grid row
                ' makes no line.
                frm.grdLineas(0, 1) = "3"
                frm.grdLineas(2, 0) = "B2"
                frm.grdLineas(2, 1) = "5"
                frm.txtObservaciones.Text = "MANANA"
                frm.mnuAceptar.PerformClick()
                ' Abierta records whether accepting left the screen open. The test requires that
                ' it closed, and cancelling is only a fallback so that CargaCamion still returns.
                Abierta = frm.Visible
                If Abierta Then frm.mnuCancelar.PerformClick()
            End Sub)

        Assert.False(CMain.CargaCamion(Nothing, CCargaLineaData.eTipoCarga.c_Carga).IsError)
        Assert.False(Abierta)

        ' One header and its two lines, numbered alike, of type "1", in the sales folder.
        Dim Cabecera As CFileRow = Nothing, Linea As CFileRow = Nothing, Lineas As New List(Of String)
        Using Tabla As New Exp.CCargaCabeceraData
            Tabla.AbrirFichero(True, System.IO.FileMode.Open)
            Assert.Equal(1, Tabla.NumRegs)
            Tabla.LeerAleatorio(0, Cabecera)
        End Using
        ' The note number is read back from the header instead of being predicted. The line checks
        ' and the temp file name are then built from it.
        Dim Numero As String = CStr(Cabecera(Exp.CCargaCabeceraData.CampoIndex.c_NUM_CARGA)).Trim
        Assert.Equal("1", CStr(Cabecera(Exp.CCargaCabeceraData.CampoIndex.c_COD_TIPO_CARGA)))
        Assert.Equal("001", CStr(Cabecera(Exp.CCargaCabeceraData.CampoIndex.c_COD_AGENTE)))
        Assert.Equal("MANANA", CStr(Cabecera(Exp.CCargaCabeceraData.CampoIndex.c_OBSERVACIONES)).Trim)
        Using Tabla As New Exp.CCargaLineaData
            Tabla.AbrirFichero(True, System.IO.FileMode.Open)
            For i As Integer = 0 To Tabla.NumRegs - 1
                Tabla.LeerAleatorio(i, Linea)
                ' Each line text is the note number followed directly by the type, then article
                ' and units. For note N the first line must read N & "1|A1|3".
                Lineas.Add(CStr(Linea(Exp.CCargaLineaData.CampoIndex.c_NUM_CARGA)).Trim & CStr(Linea(Exp.CCargaLineaData.CampoIndex.c_COD_TIPO_CARGA)) & "|" & _
                           CStr(Linea(Exp.CCargaLineaData.CampoIndex.c_COD_ARTICULO)).Trim & "|" & CDec(Linea(Exp.CCargaLineaData.CampoIndex.c_UNIDADES_2)).ToString("0.##"))
            Next
        End Using
        Assert.Equal(New String() {Numero & "1|A1|3", Numero & "1|B2|5"}, Lineas.ToArray)
        Assert.True(System.IO.File.Exists(Carpeta & "01/venta/CAC01.DES"))
        Assert.True(System.IO.File.Exists(Carpeta & "01/venta/CAL01.DES"))

        ' The working load is emptied; the printed note stays for the reprint of frmVerNotasCarga.
        Using Tabla As New CCargaLineaData(CCargaLineaData.eTipoCarga.c_Carga)
            ' Only the file's path is checked. The working load for type c_Carga must be gone once
            ' the note is saved.
            Assert.False(System.IO.File.Exists(Tabla.Ruta))
        End Using
        ' The reprint copy in temp is named NC01, the number and the type "1", with any extension.
        ' Exactly one such file must exist.
        Assert.Equal(1, System.IO.Directory.GetFiles(Carpeta & "01/temp", "NC01" & Numero & "1.*").Length)
        ' The print must arrive within 10 seconds. The listener is stopped only after the wait, so
        ' a late client can still connect.
        Assert.True(Recibido.Wait(10000))
        Escucha.Stop()
        Dim Impreso As String = Recibido.Result
        Assert.Contains("NOTA DE CARGA", Impreso)
        Assert.Contains("Nota: " & Numero, Impreso)
        Assert.Contains("A1", Impreso)
        Assert.Contains("TORNILLOS", Impreso)
        Assert.Contains("TUERCAS", Impreso)
    End Sub

    <Fact>
    Public Sub ElVisorDeNotasDeCargaMuestraLasLineasYPasaUnPedidoALaCarga()
        Datos()
        ' A load note and a warehouse order as the load screen leaves them for the office.
        Using Cabeceras As New Exp.CCargaCabeceraData, Lineas As New Exp.CCargaLineaData
            Cabeceras.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            Lineas.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            ' Each note holds its number and type, then article and units pairs; k walks those
            ' pairs in steps of 2. The first note, of type "1", is a load with B2 9. The second,
            ' of type "4", is an order with A1 7 and B2 2.
            For Each Nota As String() In New String()() {New String() {"0101090000", "1", "B2", "9"}, New String() {"0102090000", "4", "A1", "7", "B2", "2"}}
                Dim Dr As CFileRow = Nothing
                Cabeceras.CrearFileRow(Dr)
                Dr(Exp.CCargaCabeceraData.CampoIndex.c_NUM_CARGA) = Nota(0)
                Dr(Exp.CCargaCabeceraData.CampoIndex.c_COD_TIPO_CARGA) = Nota(1)
                Dr(Exp.CCargaCabeceraData.CampoIndex.c_COD_AGENTE) = "001"
                Dr(Exp.CCargaCabeceraData.CampoIndex.c_FECHA) = New Date(2024, 1, 2, 9, 0, 0)
                Cabeceras.AgregarAlFinal(Dr)
                For k As Integer = 2 To Nota.Length - 1 Step 2
                    Lineas.CrearFileRow(Dr)
                    Dr(Exp.CCargaLineaData.CampoIndex.c_NUM_CARGA) = Nota(0)
                    Dr(Exp.CCargaLineaData.CampoIndex.c_COD_TIPO_CARGA) = Nota(1)
                    Dr(Exp.CCargaLineaData.CampoIndex.c_COD_ARTICULO) = Nota(k)
                    Dr(Exp.CCargaLineaData.CampoIndex.c_UNIDADES_2) = CDec(Nota(k + 1))
                    Lineas.AgregarAlFinal(Dr)
                Next
            Next
        End Using

        Dim Notas As List(Of String) = Nothing, LineasPedido As List(Of String) = Nothing, Mensaje As String = Nothing
        Pantallas.AlAbrirse(Of frmVerNotasCarga)(
            Sub(frm)
                Notas = Textos(frm.lvwCabecera)
                ' The order in the second row is selected, and the first accept fills lvwLineas
                ' with its lines. Those lines are read before the second accept.
                frm.lvwCabecera.Items(1).Selected = True
                frm.mnuAceptar.PerformClick()
                LineasPedido = Textos(frm.lvwLineas)
                frm.mnuAceptar.PerformClick()
                ' Only a warehouse order passes to a load.
                frm.lvwCabecera.Items(1).Selected = False
                frm.lvwCabecera.Items(0).Selected = True
                ' This handler catches the message refusing the load in row 0. The next click
                ' passes the order, which may close the screen, hence the visibility check before
                ' cancelling.
                Pantallas.AlMostrarMensaje(Sub(m) Mensaje = m)
                frm.mnuPedidoACarga.PerformClick()
                frm.lvwCabecera.Items(0).Selected = False
                frm.lvwCabecera.Items(1).Selected = True
                frm.mnuPedidoACarga.PerformClick()
                If frm.Visible Then frm.mnuCancelar.PerformClick()
            End Sub)

        Assert.False(CMain.VerNotasCarga(Nothing).IsError)

        ' The type shows as "Car." for "1" and "Ped." for "4". The last column of each row is
        ' empty.
        Assert.Equal(New String() {"0101090000|Car.|02-01|", "0102090000|Ped.|02-01|"}, Notas.ToArray)
        Assert.Equal(New String() {"A1|7", "B2|2"}, LineasPedido.ToArray)
        Assert.Equal("Debe seleccionar un Pedido Almacen", Mensaje)
        ' The order's lines are now the open load, with the names of the article table.
        Dim Carga As New List(Of String)
        Using Tabla As New CCargaLineaData(CCargaLineaData.eTipoCarga.c_Carga)
            Tabla.AbrirFichero(True, System.IO.FileMode.Open)
            Dim Dr As CFileRow = Nothing
            For i As Integer = 0 To Tabla.NumRegs - 1
                Tabla.LeerAleatorio(i, Dr)
                Carga.Add(CStr(Dr(CCargaLineaData.CampoIndex.c_COD_ARTICULO)).Trim & "|" & CStr(Dr(CCargaLineaData.CampoIndex.c_NOMBRE)).Trim & "|" & CDec(Dr(CCargaLineaData.CampoIndex.c_UNIDADES_2)).ToString("0.##"))
            Next
        End Using
        ' The order's lines carried no names, so TORNILLOS and TUERCAS come from the article table
        ' when the lines move into the open load.
        Assert.Equal(New String() {"A1|TORNILLOS|7", "B2|TUERCAS|2"}, Carga.ToArray)
    End Sub

    ''' <summary>Runs Actualizar Stock with the option chosen; gives its two messages.</summary>
    Private Shared Function ActualizarStock(ByVal Opcion As Func(Of frmCierre, RadioButton)) As String()
        Dim Mensajes As New List(Of String)
        Pantallas.AlAbrirse(Of frmCierre)(
            Sub(frm)
                ' The first message handler closes the confirmation and, from inside, arms a
                ' second one for the result message. A handler stops its timer after one match, so
                ' the second box needs its own.
                Opcion(frm).Checked = True
                Pantallas.AlMostrarMensaje(Sub(m)
                                               Mensajes.Add(m)
                                               Pantallas.AlMostrarMensaje(Sub(m2) Mensajes.Add(m2))
                                           End Sub)
                frm.btnBorrar.PerformClick()
                ' Salir is clicked only if the screen is still open after Borrar. Either way,
                ' CMain.ActualizarStock can then return.
                If frm.Visible Then frm.btnSalir.PerformClick()
            End Sub)
        Assert.False(CMain.ActualizarStock(Nothing).IsError)
        Return Mensajes.ToArray
    End Function

    <Fact>
    Public Sub ActualizarStockHaceLoQueDiceLaOpcionElegida()
        Datos()
        Using Tabla As New CStockData
            Tabla.AbrirFichero(True, System.IO.FileMode.Open)
            ' B2 gets a count of 6 and nothing else. This lets each option show what it does with
            ' the count.
            Tabla.IncrementarUnidades("B2", CStockData.eTipoStock.c_Inventario, 0, 6, 0)
        End Using
        ' The column order fixes how the expected rows read: opening, loads, sales, faulty, count.
        Dim Columnas() As CStockData.CampoIndex = {CStockData.CampoIndex.c_INICIAL2, CStockData.CampoIndex.c_CARGA2, CStockData.CampoIndex.c_VENTA2, CStockData.CampoIndex.c_DEFECTUOSO2, CStockData.CampoIndex.c_INVENTARIO2}

        ' "Mantener Stock. Mantener Malos": opening + loads - sales; faulty goods and the count stay.
        Assert.Equal(New String() {"¿Seguro que quieres actualizar el Stock?", "Proceso concluido con exito"}, ActualizarStock(Function(f) f.rbtMantenerSoloMalos))
        ' A1's opening becomes 12 = 10 + 5 - 3, with loads and sales cleared and faulty 1 kept.
        ' B2's count of 6 stays.
        Assert.Equal(New String() {"A1|12|0|0|1|0", "B2|0|0|0|0|6"}, Stock(Columnas).ToArray)

        ' "Actualizar con el Inventario": the count becomes the opening stock, the rest starts again.
        ActualizarStock(Function(f) f.rbtnInventario)
        ' Each count moves into the opening stock and every other column is cleared. A1 had
        ' counted 0, so it ends at 0; B2 opens with 6.
        Assert.Equal(New String() {"A1|0|0|0|0|0", "B2|6|0|0|0|0"}, Stock(Columnas).ToArray)

        ' "Vaciar el Camion Completo": no stock left, and then nothing to manage (no screen).
        ActualizarStock(Function(f) f.rbtnVaciar)
        ' After emptying the van, the stock has no rows at all.
        Assert.Empty(Stock())
        ' No screen handler is armed here. The call has to return without showing frmCierre, or it
        ' would wait on a screen nobody closes.
        Assert.False(CMain.ActualizarStock(Nothing).IsError)
    End Sub
End Class
