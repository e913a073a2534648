Imports System.Linq
Imports System.Windows.Forms
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Database.Tablas.Exportacion
Imports PocketPC.Intersoft.Preventa.Config

''' <summary>
''' The settlement of the day, through CMain: the sales review (frmVerNotas) and the totals screen
''' (frmLiqPantalla) with its two reports through plug-in 004.
''' </summary>
Public Class LiquidacionTests
    Inherits CarpetaPrograma

    Private Shared ReadOnly Hoy As Date = Date.Today

    ''' <summary>
    ''' Payment methods 1 cash and 3 card count as collected, 2 credit as pending; they are filed
    ''' 1, 3, 2, so the last record is not the highest code. Note N-1 (invoice,
    ''' yesterday): 100, 60 in cash and the rest on credit; N-2 (delivery note, today): 50, 20 on
    ''' credit and the rest by card.
    ''' </summary>
    Private Sub Datos()
        Empresa01()
        ImpresionTests.Alta(New CFormaPagoData, 0, "1", 1, "CONTADO", 3, "1")
        ImpresionTests.Alta(New CFormaPagoData, 0, "3", 1, "TARJETA", 3, "1")
        ImpresionTests.Alta(New CFormaPagoData, 0, "2", 1, "CREDITO", 3, "0")
        Nota("C1", "N-1", "1", 100.0R, 60.0R, "1", "2", Hoy.AddDays(-1).AddHours(9))
        Nota("C2", "N-2", "2", 50.0R, 20.0R, "2", "3", Hoy.AddHours(10))
    End Sub

    Private Shared Sub Nota(ByVal Cliente As String, ByVal Numero As String, ByVal Tipo As String, ByVal Importe As Double, _
                            ByVal Cobrado As Double, ByVal FormaPago1 As String, ByVal FormaPago2 As String, ByVal Fecha As Date)
        ImpresionTests.Alta(New CNotaCabeceraData, CNotaCabeceraData.CampoIndex.c_COD_CLIENTE, Cliente, CNotaCabeceraData.CampoIndex.c_NUM_NOTA, Numero, _
                            CNotaCabeceraData.CampoIndex.c_COD_TIPO_NOTA, Tipo, CNotaCabeceraData.CampoIndex.c_IMPORTE, Importe, _
                            CNotaCabeceraData.CampoIndex.c_COBRADO, Cobrado, CNotaCabeceraData.CampoIndex.c_COD_FPAGO1, FormaPago1, _
                            CNotaCabeceraData.CampoIndex.c_COD_FPAGO2, FormaPago2, CNotaCabeceraData.CampoIndex.c_FECHA, Fecha)
    End Sub

    Private Shared Sub Linea(ByVal Numero As String, ByVal Tipo As String, ByVal Articulo As String, ByVal Precio As Double, ByVal Unidades As Decimal)
        ImpresionTests.Alta(New CNotaLineaData, CNotaLineaData.CampoIndex.c_NUM_NOTA, Numero, CNotaLineaData.CampoIndex.c_COD_TIPO_NOTA, Tipo, _
                            CNotaLineaData.CampoIndex.c_COD_ARTICULO, Articulo, CNotaLineaData.CampoIndex.c_PRECIO, Precio, _
                            CNotaLineaData.CampoIndex.c_UNIDADES2, Unidades)
    End Sub

    Private Shared Function Textos(ByVal Lista As ListView) As String()
        Return (From Item As ListViewItem In Lista.Items _
                Select String.Join("|", (From s As ListViewItem.ListViewSubItem In Item.SubItems Select s.Text.Trim).ToArray)).ToArray
    End Function

    ''' <summary>
    ''' Each note with its amount collected and pending by its payment methods; the lines of the note
    ''' chosen (article name, price, units of sale); "Todas" ticks only the note whose print file is
    ''' kept, and Imprimir sends that file to the note type's printer.
    ''' </summary>
    <Fact>
    Public Sub VerVentasMuestraLoCobradoYPendienteLasLineasYReimprimeLaNota()
        Datos()
        ImpresionTests.Alta(New CArticuloData, CArticuloData.CampoIndex.c_CODIGO, "A1", CArticuloData.CampoIndex.c_NOMBRE, "TORNILLO")
        ImpresionTests.Alta(New CArticuloData, CArticuloData.CampoIndex.c_CODIGO, "A2", CArticuloData.CampoIndex.c_NOMBRE, "TUERCA")
        Linea("N-1", "1", "A2", 10.0R, 4D)
        Linea("N-1", "1", "A1", 2.5R, 24D)
        Linea("N-2", "2", "A1", 2.5R, 20D)
        ' A note whose type is not among the note types shows no type name.
        Nota("C3", "N-3", "7", 10.0R, 10.0R, "1", "", Hoy.AddHours(11))
        Assert.False(CDocImprimirData.GrabarDocumento(CDocImprimirData.eTipoDocumento.c_Factura, "Factura", "01", "NOTAS.INF").IsError)
        ' The print file of N-1 (invoice) as the sale left it: "NV" + company + number digits + type.
        Dim Impreso As Byte() = {&H46, &H41, &H43, &H54, &H55, &H52, &H41, &H20, &H4E, &H2D, &H31, &HD, &HA}
        System.IO.File.WriteAllBytes(CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_TEMP) & "NV0111.INF", Impreso)
        Dim Cabeceras As String() = Nothing, Lineas As String() = Nothing, Marcadas As New List(Of Boolean)
        Using Salida As New ImpresionTests.SalidaCE(Carpeta)
            Pantallas.AlAbrirse(Of frmVerNotas)(
                Sub(frm)
                    Cabeceras = Textos(frm.lvwCabecera)
                    frm.lvwCabecera.Items(0).Selected = True
                    frm.mnuAceptar.PerformClick()
                    Lineas = Textos(frm.lvwLineas)
                    frm.mnuAceptar.PerformClick()
                    frm.mnuSelTodas.PerformClick()
                    For Each Item As ListViewItem In frm.lvwCabecera.Items
                        Marcadas.Add(Item.Checked)
                    Next
                    frm.mnuImprimir.PerformClick()
                    frm.mnuCancelar.PerformClick()
                End Sub)

            Assert.Empty(ImpresionTests.Avisos(Sub() Assert.False(CMain.LiquidacionNotas(Nothing).IsError)))

            Assert.Equal(Impreso, System.IO.File.ReadAllBytes(Salida.Fichero("BSP2")))
        End Using
        Assert.Equal(New String() {"C1|N-1|Fac|" & Hoy.AddDays(-1).ToString("dd-MM") & "|100.00|60.00|40.00", _
                                   "C2|N-2|Alb|" & Hoy.ToString("dd-MM") & "|50.00|30.00|20.00", _
                                   "C3|N-3||" & Hoy.ToString("dd-MM") & "|10.00|10.00|0.00"}, Cabeceras)
        Assert.Equal(New String() {"A2|TUERCA|10|4", "A1|TORNILLO|2.5|24"}, Lineas)
        Assert.Equal(New Boolean() {True, False, False}, Marcadas.ToArray)
    End Sub

    ''' <summary>
    ''' Totals from the date of the first note to today: notes by type with what is collected and
    ''' pending, collections, expenses, the collected payment methods and the cash to hand in;
    ''' records before that date are left out. The detailed (10) and summary (11) settlements are
    ''' printed for the same dates.
    ''' </summary>
    <Fact>
    Public Sub LosTotalesSumanPorFormaDePagoEImprimenDetalladaYResumen()
        Datos()
        Nota("C1", "N-0", "1", 999.0R, 999.0R, "1", "", Hoy.AddDays(-5))
        ImpresionTests.Alta(New CCobroData, 0, "C1", 1, "N-7", 2, "1", 4, Hoy.AddDays(-9), 5, "R-1", 6, 30.0R, 7, Hoy.AddHours(11), 8, "1")
        ImpresionTests.Alta(New CCobroData, 0, "C1", 1, "N-8", 2, "1", 4, Hoy.AddDays(-9), 5, "R-0", 6, 70.0R, 7, Hoy.AddDays(-5), 8, "1")
        ImpresionTests.Alta(New CGastoData, 0, "001", 1, "G1", 2, 5.5R, 3, Hoy.AddHours(12))
        Assert.False(CDocImprimirData.GrabarDocumento(CDocImprimirData.eTipoDocumento.c_Liquidacion_Detallada, "Detallada", "01", "LIQUIDACION.INF").IsError)
        Assert.False(CDocImprimirData.GrabarDocumento(CDocImprimirData.eTipoDocumento.c_Liquidacion_Resumen, "Resumen", "01", "LIQUIDACION.INF").IsError)
        ' The serial printer without its pause between blocks.
        Using Tabla As New CImpresoraData
            Dim Dr As PocketPC.Intersoft.Database.CFileRow = Nothing
            Tabla.AbrirFichero(True, System.IO.FileMode.Open)
            Tabla.BuscarPorCodigo("01", Dr)
            Dr(CImpresoraData.CampoIndex.c_BLOQUE_ESPERA) = 0
            Assert.False(Tabla.Modificar(Dr).IsError)
        End Using
        Dim Detalles As String() = Nothing, Totales As String() = Nothing, Total As String = Nothing
        Dim Detallada As String() = Nothing, Resumen As String() = Nothing
        Using Salida As New ImpresionTests.SalidaCE(Carpeta)
            Pantallas.AlAbrirse(Of frmLiqPantalla)(
                Sub(frm)
                    Detalles = Textos(frm.lvwDetalles)
                    Totales = Textos(frm.lvwTotales)
                    Total = frm.lvwTotales.Columns(1).Text
                    frm.mnuImprDetallada.PerformClick()
                    Detallada = ImpresionTests.Lineas(System.IO.File.ReadAllBytes(Salida.Fichero("BSP2")))
                    System.IO.File.Delete(Salida.Fichero("BSP2"))
                    frm.mnuImprResumen.PerformClick()
                    Resumen = ImpresionTests.Lineas(System.IO.File.ReadAllBytes(Salida.Fichero("BSP2")))
                    frm.mnuAceptar.PerformClick()
                End Sub)

            Assert.Empty(ImpresionTests.Avisos(Sub() Assert.False(CMain.LiquidacionPantallas(Nothing).IsError)))
        End Using

        Assert.Equal(New String() {"1|Factura|100.00|60.00|40.00", "1|Albaran|50.00|30.00|20.00", "1|Cobros|30.00", "1|Gastos|5.50"}, Detalles)
        Assert.Equal("150", Total)
        Assert.Equal(New String() {"CONTADO|90.00", "TARJETA|30.00", "A ENTREGAR:|114.50"}, Totales)
        Dim Periodo As String = "Del " & Hoy.AddDays(-1).ToString("dd/MM/yyyy") & " al " & Hoy.ToString("dd/MM/yyyy")
        Assert.Equal(New String() {"LIQUIDACION DETALLADA", Periodo}, Detallada.Take(2).ToArray)
        Assert.Equal(New String() {"LIQUIDACION RESUMEN", Periodo}, Resumen.Take(2).ToArray)
        Assert.Contains(Resumen, Function(l) l.StartsWith("TARJETA"))
    End Sub
End Class
