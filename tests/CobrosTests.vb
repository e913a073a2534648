Imports System.Linq
Imports System.Windows.Forms
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Database.Tablas.Exportacion

''' <summary>
''' Collections and expenses: the pending documents collected with frmPendiente, other collections
''' (frmCobroVarios), expenses (frmGasto) and the reprint of receipts (frmVerRecibos), through CMain.
''' </summary>
Public Class CobrosTests
    Inherits CarpetaPrograma

    ''' <summary>
    ''' The fixed note date makes the receipt lines print "09/03/2024" on any day the tests run,
    ''' while the collection's own date is today.
    ''' </summary>
    Private Shared ReadOnly Dia As New Date(2024, 3, 9)

    ''' <summary>Client C1 with two pending documents, another client's one between them, and two payment methods.</summary>
    Private Sub Datos()
        ' Empresa01 comes first so the tables below open in company 01's folder and agent 001 is
        ' loaded for the receipt header.
        Empresa01()
        ImpresionTests.Cliente("C1", "UNO")
        ImpresionTests.Cliente("C2", "DOS")
        ' The pairs are column and value. Column 5 stays as the note's total (c_IMPORTE) and
        ' column 6 is what is pending; type "1" prints as Factura and "2" as Albaran on the
        ' receipt.
        ImpresionTests.Alta(New CPendienteCobroData, 0, "C1", 1, "N-7", 2, "1", 3, "R1", 4, Dia, 5, 120.5R, 6, 80.25R)
        ' Client C2's row sits between C1's two rows, so the search must filter by client: C1's
        ' list shows N-7 then N-9, and Items(1) is N-9.
        ImpresionTests.Alta(New CPendienteCobroData, 0, "C2", 1, "N-8", 2, "2", 3, "R2", 4, Dia, 5, 50.0R, 6, 50.0R)
        ImpresionTests.Alta(New CPendienteCobroData, 0, "C1", 1, "N-9", 2, "2", 3, "R3", 4, Dia, 5, 10.0R, 6, 4.0R)
        ' Payment method index 1 in the screens is TALON, code "2"; index 0 is CONTADO, code "1".
        ImpresionTests.Alta(New CFormaPagoData, 0, "1", 1, "CONTADO", 3, "1")
        ImpresionTests.Alta(New CFormaPagoData, 0, "2", 1, "TALON", 3, "1")
    End Sub

    ''' <summary>The receipt (document 01) is printed by plug-in 001 on the TCP printer.</summary>
    Private Shared Sub ReciboEnImpresoraTCP()
        ' The result is asserted here, so a failure to record the document shows up at this line
        ' and not as a missing print.
        Assert.False(CDocImprimirData.GrabarDocumento(CDocImprimirData.eTipoDocumento.c_Recibo_Cobros, "Recibo", "03", "COBROS.INF").IsError)
    End Sub

    ''' <summary>
    ''' Filas reads record n at step n, with n taken from Lista.Count. It stops when LeerAleatorio
    ''' leaves Dr as Nothing. OpenOrCreate makes a table with no file give an empty list, and Using
    ''' disposes the table the caller passed in.
    ''' </summary>
    Private Shared Function Filas(ByVal Tabla As CFileTable) As List(Of CFileRow)
        Dim Lista As New List(Of CFileRow)
        Using Tabla
            Tabla.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            Dim Dr As CFileRow = Nothing
            Do
                Tabla.LeerAleatorio(Lista.Count, Dr)
                If Dr Is Nothing Then Exit Do
                Lista.Add(Dr)
            Loop
        End Using
        Return Lista
    End Function

    ''' <summary>
    ''' Only the counter's text is returned. Traced from the tests: an unset counter gives receipt
    ''' "1" and then reads "2"; after setting 41, the collection gets "42" and the counter reads
    ''' "43".
    ''' </summary>
    Private Shared Function Contador() As String
        Dim Texto As String = Nothing, Numero As Integer
        CContadorData.GetValor(CType(frmPendiente.c_CONTADOR_RECIBO, CContadorData.CodContador), Texto, Numero)
        Return Texto
    End Function

    ''' <summary>
    ''' Part of a pending document of the client is collected: the collection is recorded after the
    ''' earlier ones under a new receipt with the document's data, what stays pending is lowered in
    ''' its record and in the list, and that receipt (and no other) is printed.
    ''' </summary>
    <Fact>
    Public Sub CobrarParteDeUnPendienteLoGrabaRebajaElPendienteEImprimeElRecibo()
        Datos()
        ReciboEnImpresoraTCP()
        ' An earlier collection of another client (receipt R-7) is already stored. The new row
        ' must come after it (Cobros(1)), and the print must not include it. Here the columns are
        ' 0 client, 1 series, 2 type, 4 note date, 5 receipt, 6 amount, 7 date, 8 payment method.
        ImpresionTests.Alta(New CCobroData, 0, "C2", 1, "N-8", 2, "2", 4, Dia, 5, "R-7", 6, 9.0R, 7, Dia.AddDays(1), 8, "1")
        Dim Listados As New List(Of String()), Propuesto As String = Nothing
        ' The TCP printer collects in Recibido what the program sends; it is read inside the
        ' Using, before it is disposed.
        Using Impresora As New ImpresionTests.ImpresoraTCP(True)
            Pantallas.AlAbrirse(Of frmPendiente)(
                Sub(frm)
                    frm.txtCliente.Text = "C1"
                    frm.cmdBuscar.PerformClick()
                    ' Each entry is the trimmed series plus SubItems(3), the pending amount,
                    ' formatted with two decimals.
                    Listados.Add((From i As ListViewItem In frm.lvwPendiente.Items Select i.Text.Trim & " " & i.SubItems(3).Text).ToArray)
                    ' Selecting N-9 proposes its pending amount, so Propuesto reads "4".
                    frm.lvwPendiente.Items(1).Selected = True
                    Propuesto = frm.txtImporte.Text
                    ' Collecting 1.50 of the 4.00 pending leaves 2.50, which the list must show at
                    ' once.
                    frm.txtImporte.Text = "1.50"
                    frm.cboFormaPago.SelectedIndex = 1
                    frm.mnuCobrar.PerformClick()
                    Listados.Add((From i As ListViewItem In frm.lvwPendiente.Items Select i.Text.Trim & " " & i.SubItems(3).Text).ToArray)
                    ' Cancelling closes the screen, so CmdCobrPend returns and the checks below
                    ' can run.
                    frm.mnuCancelar.PerformClick()
                End Sub)

            ' Avisos returns the warnings raised during the action; an empty result means the
            ' receipt printed without any warning.
            Assert.Empty(ImpresionTests.Avisos(Sub() Assert.False(CMain.CmdCobrPend(Nothing).IsError)))

            Dim Recibo = ImpresionTests.Lineas(Impresora.Recibido)
            ' The receipt carries number 1 from the counter (padded), today's date rather than the
            ' note's, the note date 09/03/2024, and type 2 printed as Albaran.
            Assert.Equal(New String() {"RECIBO DE COBROS", "Recibo: 1         ", "Fecha: " & Date.Today.ToString("dd/MM/yyyy"), _
                                       "Cliente:         C1 " & "UNO".PadRight(30), "Agente: 001 AGENTE 001", New String("-"c, 60), _
                                       "N-9        Albaran              09/03/2024         1.50", New String("-"c, 60), _
                                       "TOTAL COBRADO:        1.50"}, Recibo.Take(9).ToArray)
        End Using

        Assert.Equal(New String() {"N-7 80.25", "N-9 4.00"}, Listados(0))
        Assert.Equal("4", Propuesto)
        Assert.Equal(New String() {"N-7 80.25", "N-9 2.50"}, Listados(1))

        ' The whole table is read, so the earlier C2 collection plus the new one give 2 rows.
        Dim Cobros = Filas(New CCobroData)
        Assert.Equal(2, Cobros.Count)
        Dim c = Cobros(1)
        Assert.Equal("C1", CStr(c(eCobroDataColumn.c_CodCliente)).Trim)
        Assert.Equal("N-9", CStr(c(eCobroDataColumn.c_Serie)).Trim)
        Assert.Equal("2", CStr(c(eCobroDataColumn.c_TipoNota)))
        ' The remittance is copied from the pending row R3, not typed on the screen.
        Assert.Equal("R3", CStr(c(eCobroDataColumn.c_Remesa)).Trim)
        Assert.Equal(Dia, CDate(c(eCobroDataColumn.c_FechaNota)))
        Assert.Equal("1", CStr(c(eCobroDataColumn.c_idRecibo)).Trim)
        Assert.Equal(1.5D, CDec(c(eCobroDataColumn.c_Importe)))
        Assert.Equal(Date.Today, CDate(c(eCobroDataColumn.c_Fecha)).Date)
        Assert.Equal("2", CStr(c(eCobroDataColumn.c_FormaPago)))
        ' The receipt counter has moved on past the number used.
        Assert.Equal("2", Contador())

        Dim Pendientes = Filas(New CPendienteCobroData)
        ' Pending rows come back in file order. Only N-9 changes, 4 - 1.50 = 2.50, and its total
        ' in c_IMPORTE stays 10.
        Assert.Equal(New Decimal() {80.25D, 50D, 2.5D}, Pendientes.Select(Function(p) CDec(p(CPendienteCobroData.CampoIndex.c_PENDIENTE))).ToArray)
        Assert.Equal(10D, CDec(Pendientes(2)(CPendienteCobroData.CampoIndex.c_IMPORTE)))
    End Sub

    ''' <summary>
    ''' The checks of the collection screen, each refused with its message and nothing recorded: an
    ''' unknown client, no document chosen, an empty amount, more than is pending, no payment method.
    ''' </summary>
    <Fact>
    Public Sub UnCobroIncompletoOMayorQueElPendienteSeRechazaConSuMensaje()
        Datos()
        Dim Mensajes As New List(Of String)
        Pantallas.AlAbrirse(Of frmPendiente)(
            Sub(frm)
                Dim Anotar As Action(Of String) = Sub(m) Mensajes.Add(m)
                ' Each handler is set before a click that should show a message, so Mensajes ends
                ' with one entry per check, in order. The C1 search at the next click sets none,
                ' because it must show nothing.
                frm.txtCliente.Text = "C9"
                Pantallas.AlMostrarMensaje(Anotar)
                frm.cmdBuscar.PerformClick()
                frm.txtCliente.Text = "C1"
                frm.cmdBuscar.PerformClick()
                ' A payment method is set first, so the next click fails only for the missing
                ' selection.
                frm.cboFormaPago.SelectedIndex = 0
                Pantallas.AlMostrarMensaje(Anotar)
                frm.mnuCobrar.PerformClick()
                frm.lvwPendiente.Items(0).Selected = True
                ' Item 0 is N-7, pending 80.25; with the amount cleared, only the empty amount is
                ' refused.
                frm.txtImporte.Text = ""
                Pantallas.AlMostrarMensaje(Anotar)
                frm.mnuCobrar.PerformClick()
                ' 80.26 is one cent over the 80.25 pending. At exactly 80.25 the amount passes,
                ' and only the cleared payment method fails.
                frm.txtImporte.Text = "80.26"
                Pantallas.AlMostrarMensaje(Anotar)
                frm.mnuCobrar.PerformClick()
                frm.txtImporte.Text = "80.25"
                frm.cboFormaPago.SelectedIndex = -1
                Pantallas.AlMostrarMensaje(Anotar)
                frm.mnuCobrar.PerformClick()
                frm.mnuCancelar.PerformClick()
            End Sub)

        Assert.False(CMain.CmdCobrPend(Nothing).IsError)

        Assert.Equal(New String() {"No se ha encontrado ningun cliente", "Debe seleccionar un elemento de la lista", "Debe introducir un importe", _
                                   "El importe no puede ser mayor que el pendiente", "Debe seleccionar una forma de pago"}, Mensajes.ToArray)
        ' After all five refusals, nothing is recorded and N-7 is still fully pending.
        Assert.Empty(Filas(New CCobroData))
        Assert.Equal(80.25D, CDec(Filas(New CPendienteCobroData)(0)(CPendienteCobroData.CampoIndex.c_PENDIENTE)))
    End Sub

    ''' <summary>
    ''' A collection tied to no document takes the next number of the receipt counter and today's
    ''' date; with no report for receipts nothing is printed.
    ''' </summary>
    <Fact>
    Public Sub UnCobroVarioSeGrabaConElSiguienteReciboSinNota()
        Datos()
        ' With the counter set to 41, the collection below is traced to receipt 42 and the counter
        ' to 43.
        Assert.False(CContadorData.SetValor(CType(frmPendiente.c_CONTADOR_RECIBO, CContadorData.CodContador), 41).IsError)
        Pantallas.AlAbrirse(Of frmCobroVarios)(
            Sub(frm)
                frm.txtCliente.Text = "C2"
                frm.txtImporte.Text = "12.5"
                frm.lstFormaPago.SelectedIndex = 0
                frm.mnuAceptar.PerformClick()
            End Sub)

        ' No receipt document is recorded in this test, so nothing is printed and no warning is
        ' expected.
        Assert.Empty(ImpresionTests.Avisos(Sub() Assert.False(CMain.CmdCobrosVarios(Nothing).IsError)))

        Dim Cobros = Filas(New CCobroData)
        Assert.Equal(1, Cobros.Count)
        Dim c = Cobros(0)
        Assert.Equal("C2", CStr(c(eCobroDataColumn.c_CodCliente)).Trim)
        ' A collection with no note has an empty series and takes today as its note date.
        Assert.Equal("", CStr(c(eCobroDataColumn.c_Serie)).Trim)
        Assert.Equal(Date.Today, CDate(c(eCobroDataColumn.c_FechaNota)))
        Assert.Equal("42", CStr(c(eCobroDataColumn.c_idRecibo)).Trim)
        Assert.Equal(12.5D, CDec(c(eCobroDataColumn.c_Importe)))
        Assert.Equal("1", CStr(c(eCobroDataColumn.c_FormaPago)))
        Assert.Equal("43", Contador())
        ' The temp folder stays empty, so no print file was produced.
        Assert.Empty(System.IO.Directory.GetFiles(PocketPC.Intersoft.Preventa.Config.CConfigDir.GetDirectorio(PocketPC.Intersoft.Preventa.Config.CConfigDir.eCodDir.c_DIR_TEMP)))
    End Sub

    <Fact>
    Public Sub UnGastoSeGuardaConSuTipoImporteYObservaciones()
        ' Only the company and the expense types are needed here; Datos is not called.
        Empresa01()
        ImpresionTests.Alta(New CTipoGastoData, 0, "G1", 1, "GASOIL")
        ImpresionTests.Alta(New CTipoGastoData, 0, "G2", 1, "COMIDA")
        Dim Conceptos As New List(Of String)
        Pantallas.AlAbrirse(Of frmGasto)(
            Sub(frm)
                For Each Item As Object In frm.lstConcepto.Items
                    Conceptos.Add(Item.ToString)
                Next
                frm.txtImporte.Text = "7.30"
                ' The concepts list keeps insertion order, so index 1 is COMIDA, code G2.
                frm.lstConcepto.SelectedIndex = 1
                frm.txtObservaciones.Text = "menu del dia"
                frm.mnuAceptar.PerformClick()
            End Sub)

        Assert.Empty(ImpresionTests.Avisos(Sub() Assert.False(CMain.CmdGastos(Nothing).IsError)))

        Assert.Equal(New String() {"GASOIL", "COMIDA"}, Conceptos.ToArray)
        Dim Gastos = Filas(New CGastoData)
        Assert.Equal(1, Gastos.Count)
        Dim g = Gastos(0)
        ' The agent code is compared without Trim, so it is stored exactly as "001", as Empresa01
        ' loaded it.
        Assert.Equal("001", CStr(g(CGastoData.CampoIndex.c_COD_AGENTE)))
        Assert.Equal("G2", CStr(g(CGastoData.CampoIndex.c_COD_GASTO)).Trim)
        Assert.Equal(7.3D, CDec(g(CGastoData.CampoIndex.c_IMPORTE)))
        Assert.Equal(Date.Today, CDate(g(CGastoData.CampoIndex.c_FECHA)).Date)
        Assert.Equal("menu del dia", CStr(g(CGastoData.CampoIndex.c_OBSERVACIONES)).Trim)
    End Sub

    ''' <summary>
    ''' The receipt list groups the records of each receipt; the one chosen is printed again by
    ''' plug-in 001 with all its notes and its total.
    ''' </summary>
    <Fact>
    Public Sub UnReciboSeReimprimeConTodasSusNotasEnLaImpresora()
        Datos()
        ReciboEnImpresoraTCP()
        ' This collection time prints as the receipt date "10/03/2024" and shows in the list as
        ' "10-03 12:05".
        Dim Cobrado As New Date(2024, 3, 10, 12, 5, 0)
        ' Receipt "7" holds C2's one note; receipt "8" holds two C1 notes, 20.00 + 4.00.
        ImpresionTests.Alta(New CCobroData, 0, "C2", 1, "N-8", 2, "2", 4, Dia, 5, "7", 6, 50.0R, 7, Cobrado, 8, "1")
        ImpresionTests.Alta(New CCobroData, 0, "C1", 1, "N-7", 2, "1", 4, Dia, 5, "8", 6, 20.0R, 7, Cobrado, 8, "1")
        ImpresionTests.Alta(New CCobroData, 0, "C1", 1, "N-9", 2, "2", 4, Dia, 5, "8", 6, 4.0R, 7, Cobrado, 8, "1")
        Dim Lista As New List(Of String)
        Using Impresora As New ImpresionTests.ImpresoraTCP(True)
            Pantallas.AlAbrirse(Of frmVerRecibos)(
                Sub(frm)
                    For Each Item As ListViewItem In frm.lvwRecibo.Items
                        ' A row joins receipt, first series, note count, total and date. For
                        ' receipt 8: N-7, 2 notes, 24.00.
                        Lista.Add(String.Join("|", (From s As ListViewItem.ListViewSubItem In Item.SubItems Select s.Text.Trim).ToArray))
                    Next
                    ' Items(1) is receipt 8, so both of its notes must print.
                    frm.lvwRecibo.Items(1).Selected = True
                    frm.mnuImprimir.PerformClick()
                    frm.mnuCancelar.PerformClick()
                End Sub)

            Assert.Empty(ImpresionTests.Avisos(Sub() Assert.False(CMain.VerRecibos(Nothing).IsError)))

            Dim Recibo = ImpresionTests.Lineas(Impresora.Recibido)
            Assert.Equal(New String() {"RECIBO DE COBROS", "Recibo: 8         ", "Fecha: 10/03/2024", _
                                       "Cliente:         C1 " & "UNO".PadRight(30), "Agente: 001 AGENTE 001", New String("-"c, 60), _
                                       "N-7        Factura              09/03/2024        20.00", _
                                       "N-9        Albaran              09/03/2024         4.00", New String("-"c, 60), _
                                       "TOTAL COBRADO:       24.00"}, Recibo.Take(10).ToArray)
            ' Only the first 10 lines are compared; the line count checks the rest of the print's
            ' length.
            Assert.Equal(49, Recibo.Length)
        End Using
        Assert.Equal(New String() {"7|N-8|1|50.00|10-03 12:05", "8|N-7|2|24.00|10-03 12:05"}, Lista.ToArray)
    End Sub
End Class
