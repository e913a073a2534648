Imports System.Linq
Imports System.Windows.Forms
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Preventa
Imports Tmp = PocketPC.Intersoft.Database.Tablas.Temporales
Imports Exp = PocketPC.Intersoft.Database.Tablas.Exportacion

''' <summary>
''' "Pedido/Factura" through CMain.CmdNotas: the client of the route or one searched for, the note
''' entered line by line in frmVenta, finished, numbered, printed, or cancelled with the reason
''' of the visit (frmIncidencia).
''' </summary>
Public Class NotasTests
    Inherits CarpetaPrograma

    ''' <summary>
    ''' Route R01 with clients C1 and C2 (tariff 1, note type 1 "Factura" fixed); article A1 with
    ''' tariffs 2.5 and 2.2 and VAT type 1 (21 %); the invoice counter at A41; the invoice printed
    ''' without asking and with no signature; one reason for no sale.
    ''' </summary>
    Private Sub Datos()
        Empresa01()
        Cliente("C1", "1")
        Cliente("C2", "1")
        ImpresionTests.Alta(New CRutaData, CRutaData.CampoIndex.c_CODIGO, "R01", CRutaData.CampoIndex.c_DIA, "1", CRutaData.CampoIndex.c_CLIENTE, "C1")
        ImpresionTests.Alta(New CRutaData, CRutaData.CampoIndex.c_CODIGO, "R01", CRutaData.CampoIndex.c_DIA, "1", CRutaData.CampoIndex.c_CLIENTE, "C2")
        Articulo("A1", "AGUA 1,5L", 2.5R)
        ImpresionTests.Alta(New CIVAData, CIVAData.CampoIndex.c_CODIGO, "1", CIVAData.CampoIndex.c_PORCENTAJE, 21D)
        ImpresionTests.Alta(New CTipoIncidenciasData, CTipoIncidenciasData.CampoIndex.c_CODIGO, "1", CTipoIncidenciasData.CampoIndex.c_DESCRIPCION, "CERRADO")
        Using Tabla As New CTipoNotaData
            Dim Dr As CFileRow = Nothing
            Tabla.BuscarPorCodigo("1", Dr, True)
            Dr(CTipoNotaData.CampoIndex.c_FIRMA) = "N"
            Dr(CTipoNotaData.CampoIndex.c_IMPRIMIR) = "1"
            Tabla.AbrirFichero(True, System.IO.FileMode.Open)
            Assert.False(Tabla.Modificar(Dr).IsError)
        End Using
        Using Tabla As New CContadorData
            Dim Dr As CFileRow = Nothing
            Tabla.BuscarPorCodigo("01", Dr, True)
            Dr(CContadorData.iSerie) = "A"
            Dr(CContadorData.iNumero) = 41
            Tabla.AbrirFichero(True, System.IO.FileMode.Open)
            Assert.False(Tabla.Modificar(Dr).IsError)
        End Using
    End Sub

    ''' <summary>A client of tariff 1 whose notes are all of type TipoNota.</summary>
    Private Shared Sub Cliente(ByVal Codigo As String, ByVal TipoNota As String, Optional ByVal Exclusividad As String = "")
        ImpresionTests.Alta(New CClienteData, CClienteData.CampoIndex.c_CODIGO, Codigo, CClienteData.CampoIndex.c_NOMBRE, "BAR " & Codigo, _
                            CClienteData.CampoIndex.c_RAZON_SOCIAL, "RAZON " & Codigo, CClienteData.CampoIndex.c_TARIFA, 1, _
                            CClienteData.CampoIndex.c_COD_TIPO_NOTA, TipoNota, CClienteData.CampoIndex.c_TIPO_NOTA_OBLIGATORIO, "1", _
                            CClienteData.CampoIndex.c_EXCLUSIVIDAD, Exclusividad)
    End Sub

    Private Shared Sub Articulo(ByVal Codigo As String, ByVal Nombre As String, ByVal Tarifa1 As Double)
        ImpresionTests.Alta(New CArticuloData, CArticuloData.CampoIndex.c_CODIGO, Codigo, CArticuloData.CampoIndex.c_NOMBRE, Nombre, _
                            CArticuloData.CampoIndex.c_TARIFA_1, Tarifa1, CArticuloData.CampoIndex.c_TARIFA_2, 2.2R, _
                            CArticuloData.CampoIndex.c_TIPO_IVA, "1")
    End Sub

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

    ''' <summary>Columns of a row as text, trimmed, joined with "|".</summary>
    Private Shared Function Texto(ByVal Dr As CFileRow, ByVal ParamArray Columnas() As Integer) As String
        Return String.Join("|", (From c In Columnas Select CStr(Dr(c)).Trim).ToArray)
    End Function

    ''' <summary>The lines of the note on screen: article, price, units 2, amount, remarks.</summary>
    Private Shared Function Lineas(ByVal v As frmVenta) As String()
        Dim L As New List(Of String)
        For i As Integer = 0 To CInt(v.objCNota.Lineas.NumRegistros) - 1
            Dim Dr As CFileRow = Nothing
            v.objCNota.Lineas.LeerAleatorio(i, Dr)
            L.Add(Texto(Dr, Tmp.CNotaLineaData.CampoIndex.c_COD_ARTICULO, Tmp.CNotaLineaData.CampoIndex.c_PRECIO, Tmp.CNotaLineaData.CampoIndex.c_UNIDADES2, _
                        Tmp.CNotaLineaData.CampoIndex.c_IMPORTE, Tmp.CNotaLineaData.CampoIndex.c_OBSERVACIONES))
        Next
        Return L.ToArray
    End Function

    Private Shared Function PosicionRuta() As Integer
        Dim Pos As Integer
        Assert.False(CDatosConfigData.GetPosicionRuta(Pos).IsError)
        Return Pos
    End Function

    ''' <summary>
    ''' Answers the next message box with Respuesta (Yes/No set before closing it) and gives its
    ''' text; Luego runs first, to register the answer to the box that follows.
    ''' </summary>
    Private Shared Sub Responder(ByVal Respuesta As DialogResult, Optional ByVal Textos As List(Of String) = Nothing, Optional ByVal Luego As Action = Nothing)
        Dim Reloj As New Timer With {.Interval = 50}
        AddHandler Reloj.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If f.Visible AndAlso f.GetType.Name = "MessageBoxForm" Then
                                           Reloj.Dispose()
                                           If Textos IsNot Nothing Then Textos.Add(CStr(f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                                           If Luego IsNot Nothing Then Luego()
                                           f.DialogResult = Respuesta
                                           f.Close()
                                           Exit Sub
                                       End If
                                   Next
                               End Sub
        Reloj.Start()
    End Sub

    ''' <summary>
    ''' Runs the command. A message box that no answer was registered for is closed (No) after two
    ''' to four seconds, so that a test that breaks still ends, and fails with the text of that box.
    ''' </summary>
    Private Shared Sub Ejecutar()
        Dim Vistos As New List(Of Form), Inesperados As New List(Of String)
        Dim Vigia As New Timer With {.Interval = 2000}
        AddHandler Vigia.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray
                                       If Not (f.Visible AndAlso f.GetType.Name = "MessageBoxForm") Then Continue For
                                       If Vistos.Contains(f) Then
                                           Inesperados.Add(CStr(f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                                           f.DialogResult = DialogResult.No
                                           f.Close()
                                       Else
                                           Vistos.Add(f)
                                       End If
                                   Next
                               End Sub
        Vigia.Start()
        Try
            Assert.False(CMain.CmdNotas(New Form).IsError)
        Finally
            Vigia.Dispose()
        End Try
        Assert.Empty(Inesperados)
    End Sub

    ''' <summary>Enter in a field of the screen.</summary>
    Private Shared Sub Intro(ByVal Campo As Control)
        GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Campo, New Object() {New KeyPressEventArgs(ChrW(13))})
    End Sub

    Private Shared Sub Boton(ByVal v As frmVenta, ByVal b As ToolBarButton)
        GetType(ToolBar).GetMethod("OnButtonClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(v.tbMain, New Object() {New ToolBarButtonClickEventArgs(b)})
    End Sub

    ''' <summary>Types the article code and Enter; gives the description the screen shows.</summary>
    Private Shared Function Codigo(ByVal v As frmVenta, ByVal Cod As String) As String
        v.txtCodArticulo.Text = Cod
        Intro(v.txtCodArticulo)
        Return v.txtDescArticulo.Text
    End Function

    ''' <summary>Cancels the note (Yes) and answers the question of the reason with bIncidencia.</summary>
    Private Shared Sub Anular(ByVal v As frmVenta, ByVal bIncidencia As Boolean)
        Responder(DialogResult.Yes, Luego:=Sub() Responder(If(bIncidencia, DialogResult.Yes, DialogResult.No)))
        v.mnuAnular.PerformClick()
    End Sub

    ''' <summary>
    ''' The route client C1 takes a line at its tariff (2.5 x 4) and one at the tariff chosen in the
    ''' list with a remark (2.2 x 2): the finished note A42 goes to the office tables with its lines
    ''' and totals (14.40 + 21 % VAT), the counter and the route move on, the invoice is printed and
    ''' its print file is kept under the name the reprint looks for.
    ''' </summary>
    <Fact>
    Public Sub UnaNotaDeDosLineasAlClienteDeLaRutaSeGrabaNumeraEImprime()
        Datos()
        Assert.False(CDocImprimirData.GrabarDocumento(CDocImprimirData.eTipoDocumento.c_Factura, "Factura", "03", "NOTAS.INF").IsError)
        Dim Avisos As New List(Of String), Precios As New List(Of String)
        Using Impresora As New ImpresionTests.ImpresoraTCP(True)
            Responder(DialogResult.Yes, Avisos)
            Pantallas.AlAbrirse(Of frmVenta)(
                Sub(v)
                    Codigo(v, "A1")
                    Precios.Add(v.txtPrecio.Text)
                    v.txtUnidad2.Text = "4"
                    Boton(v, v.tbAgregar)
                    Codigo(v, "A1")
                    v.cmbPrecios.SelectedIndex = 1
                    Precios.Add(v.txtPrecio.Text)
                    v.txtUnidad2.Text = "2"
                    v.txtObservaciones.Text = "SIN HIELO"
                    Boton(v, v.tbAgregar)
                    Boton(v, v.tbFinalizarNota)
                End Sub)

            Ejecutar()

            Dim Impreso As Byte() = Impresora.Recibido
            Dim L = ImpresionTests.Lineas(Impreso)
            Assert.Equal(New String() {"Factura N. A42", "Fecha: " & Date.Today.ToString("dd/MM/yyyy"), "Cliente: C1 BAR C1", New String("-"c, 60), _
                                       "A1         AGUA 1,5L                4.00     2.50     10.00", _
                                       "A1         AGUA 1,5L                2.00     2.20      4.40", _
                                       "IVA 1  21.00% Base:    14.40 IVA:    3.02 Total:    17.42", _
                                       New String("-"c, 60), New String(" "c, 41) & "TOTAL:       17.42"}, L.Take(9).ToArray)
            Dim Cabeceras = Filas(New Exp.CNotaCabeceraData)
            Assert.Equal(1, Cabeceras.Count)
            Dim Fichero As String = Nothing
            Assert.True(CNota.ExisteFicheroTemporalImpresion(Cabeceras(0), False, Fichero))
            Assert.Equal(Impreso, System.IO.File.ReadAllBytes(Fichero))
            Assert.Equal("C1|A42|1|14.4|3.02|17.42", Texto(Cabeceras(0), Exp.CNotaCabeceraData.CampoIndex.c_COD_CLIENTE, Exp.CNotaCabeceraData.CampoIndex.c_NUM_NOTA, _
                                                           Exp.CNotaCabeceraData.CampoIndex.c_COD_TIPO_NOTA, Exp.CNotaCabeceraData.CampoIndex.c_B_IMPONIBLE1, _
                                                           Exp.CNotaCabeceraData.CampoIndex.c_IVA1, Exp.CNotaCabeceraData.CampoIndex.c_IMPORTE))
        End Using
        Assert.Equal(New String() {"Siguiente cliente de la ruta:" & vbCrLf & "C1 BAR C1" & vbCrLf & "¿Hacer la nota a este cliente? (No: buscar otro cliente)"}, Avisos.ToArray)
        Assert.Equal(New String() {"2.5", "2.2"}, Precios.ToArray)
        Assert.Equal(New String() {"A42|1|A1|2.5|4|", "A42|1|A1|2.2|2|SIN HIELO"}, _
                     (From Dr In Filas(New Exp.CNotaLineaData) _
                      Select Texto(Dr, Exp.CNotaLineaData.CampoIndex.c_NUM_NOTA, Exp.CNotaLineaData.CampoIndex.c_COD_TIPO_NOTA, Exp.CNotaLineaData.CampoIndex.c_COD_ARTICULO, _
                                   Exp.CNotaLineaData.CampoIndex.c_PRECIO, Exp.CNotaLineaData.CampoIndex.c_UNIDADES2, Exp.CNotaLineaData.CampoIndex.c_OBSERVACIONES)).ToArray)
        Dim Contador As CFileRow = Nothing
        Using Tabla As New CContadorData
            Tabla.BuscarPorCodigo("01", Contador, True)
        End Using
        Assert.Equal(42, CInt(Contador(CContadorData.iNumero)))
        Assert.Equal(1, PosicionRuta())
    End Sub

    ''' <summary>
    ''' A sale (4 x 2.5) and a line marked in frmSelTipoDevolucion as a return (2 x 2.5): the return
    ''' counts against the note in its lines, its totals and its printed VAT block.
    ''' </summary>
    <Fact>
    Public Sub UnaLineaDeDevolucionRestaDeLaNotaYLaFacturaImprimeSuIVA()
        Datos()
        Assert.False(CDocImprimirData.GrabarDocumento(CDocImprimirData.eTipoDocumento.c_Factura, "Factura", "03", "NOTAS.INF").IsError)
        Using Impresora As New ImpresionTests.ImpresoraTCP(True)
            Responder(DialogResult.Yes)
            Pantallas.AlAbrirse(Of frmSelTipoDevolucion)(
                Sub(s)
                    s.listDevolucion.SelectedIndex = 0
                    s.mnuAceptar.PerformClick()
                End Sub)
            Pantallas.AlAbrirse(Of frmVenta)(
                Sub(v)
                    Codigo(v, "A1")
                    v.txtUnidad2.Text = "4"
                    Boton(v, v.tbAgregar)
                    Codigo(v, "A1")
                    v.txtUnidad2.Text = "2"
                    VentaAyudasTests.Pulsar(v.picRegalo)
                    Boton(v, v.tbAgregar)
                    Boton(v, v.tbFinalizarNota)
                End Sub)

            Ejecutar()

            Assert.Equal(New String() {"A1         AGUA 1,5L                4.00     2.50     10.00", _
                                       "A1         AGUA 1,5L               -2.00     2.50     -5.00", _
                                       "IVA 1  21.00% Base:     5.00 IVA:    1.05 Total:     6.05"}, ImpresionTests.Lineas(Impresora.Recibido).Skip(4).Take(3).ToArray)
        End Using
        Assert.Equal("5|1.05|6.05", Texto(Filas(New Exp.CNotaCabeceraData)(0), Exp.CNotaCabeceraData.CampoIndex.c_B_IMPONIBLE1, _
                                           Exp.CNotaCabeceraData.CampoIndex.c_IVA1, Exp.CNotaCabeceraData.CampoIndex.c_IMPORTE))
        Assert.Equal(New String() {"4|0", "-2|1"}, (From Dr In Filas(New Exp.CNotaLineaData) _
                                                  Select Texto(Dr, Exp.CNotaLineaData.CampoIndex.c_UNIDADES2, Exp.CNotaLineaData.CampoIndex.c_TIPO_LINEA)).ToArray)
    End Sub

    ''' <summary>
    ''' An offer of the client for A1 (1.90) and a special price of the client for A2 (2.75) come
    ''' before the client's tariff, and the line is saved with them.
    ''' </summary>
    <Fact>
    Public Sub LaOfertaOElPrecioEspecialDelClienteDanElPrecioDeLaLinea()
        Datos()
        Articulo("A2", "ZUMO", 3.0R)
        ImpresionTests.Alta(New COfertaData, COfertaData.CampoIndex.c_SECCION, "1", COfertaData.CampoIndex.c_CODIGO, "C1", COfertaData.CampoIndex.c_ARTICULO, "A1", _
                            COfertaData.CampoIndex.c_FECHA_INICIO, Date.Today.AddDays(-1), COfertaData.CampoIndex.c_FECHA_FINAL, Date.Today.AddDays(1), _
                            COfertaData.CampoIndex.c_PRECIO, 1.9R)
        ImpresionTests.Alta(New CPrecioEspecialData, CPrecioEspecialData.CampoIndex.c_ORDEN, "1", CPrecioEspecialData.CampoIndex.c_CODIGO, "C1", _
                            CPrecioEspecialData.CampoIndex.c_ARTICULO, "A2", CPrecioEspecialData.CampoIndex.c_PRECIO, 2.75R)
        Dim Guardadas As String() = Nothing
        Responder(DialogResult.Yes)
        Pantallas.AlAbrirse(Of frmVenta)(
            Sub(v)
                Codigo(v, "A1")
                v.txtUnidad2.Text = "10"
                Boton(v, v.tbAgregar)
                Codigo(v, "A2")
                v.txtUnidad2.Text = "4"
                Boton(v, v.tbAgregar)
                Guardadas = Lineas(v)
                Anular(v, False)
            End Sub)

        Ejecutar()

        Assert.Equal(New String() {"A1|1.9|10|19|", "A2|2.75|4|11|"}, Guardadas)
    End Sub

    ''' <summary>
    ''' Client C4, searched for, buys only through supplier notes (type 4) and is "Libre": the
    ''' article that the supplier sells it exclusively elsewhere (EX1 row for C4 and A2) is refused,
    ''' another one is taken.
    ''' </summary>
    <Fact>
    Public Sub UnArticuloExclusivoSeRechazaEnLaNotaDeProveedor()
        Datos()
        Cliente("C4", "4", "2")
        Articulo("A2", "ZUMO", 3.0R)
        ImpresionTests.Alta(New CProveedorData, CProveedorData.CampoIndex.c_CODIGO, "P1", CProveedorData.CampoIndex.c_RAZON_SOCIAL, "DISTRIBUCIONES")
        ImpresionTests.Alta(New CExclusividad1Data, CExclusividad1Data.CampoIndex.c_TIPO, "1", CExclusividad1Data.CampoIndex.c_CODIGO, "C4", _
                            CExclusividad1Data.CampoIndex.c_ARTICULO, "A2")
        Dim Textos As New List(Of String)
        Responder(DialogResult.No)
        Pantallas.AlAbrirse(Of frmBusca)(
            Sub(b)
                b.txtBuscarPor.Text = "C4"
                b.mnuBuscar.PerformClick()
                b.mnuAceptar.PerformClick()
            End Sub)
        Pantallas.AlAbrirse(Of frmSelTipoNota)(
            Sub(s)
                s.lstProveedor.SelectedIndex = 0
                s.mnuAceptar.PerformClick()
            End Sub)
        Pantallas.AlAbrirse(Of frmVenta)(
            Sub(v)
                Textos.Add(v.lblCliente.Text & " " & CStr(v.objCNota.Cabecera(Tmp.CNotaCabeceraData.CampoIndex.c_COD_PROVEEDOR)).Trim)
                Textos.Add(Codigo(v, "A2"))
                Textos.Add(Codigo(v, "A1"))
                Anular(v, False)
            End Sub)

        Ejecutar()

        Assert.Equal(New String() {"Cliente:C4 P1", "**No se puede vender este articulo**", "AGUA 1,5L"}, Textos.ToArray)
    End Sub

    ''' <summary>A code that is no article says so, and the line cannot be saved.</summary>
    <Fact>
    Public Sub UnCodigoDesconocidoSeRechazaConSuMensaje()
        Datos()
        Dim Textos As New List(Of String)
        Responder(DialogResult.Yes)
        Pantallas.AlAbrirse(Of frmVenta)(
            Sub(v)
                Textos.Add(Codigo(v, "A9"))
                v.txtUnidad2.Text = "3"
                Responder(DialogResult.OK, Textos)
                Boton(v, v.tbAgregar)
                Textos.Add(CStr(v.objCNota.Lineas.NumRegistros))
                Anular(v, False)
            End Sub)

        Ejecutar()

        Assert.Equal(New String() {"**No se ha encontrado el articulo**", "Debe introducir un articulo", "0"}, Textos.ToArray)
    End Sub

    ''' <summary>
    ''' A sale (4 x 2.5) and a return (-5 x 2.5); the sale is deleted and the totals follow the
    ''' return alone. Cancelling the note removes its header and lines and sends nothing to the
    ''' office; the reason given for the visit is recorded and the route moves on.
    ''' </summary>
    <Fact>
    Public Sub BorrarUnaLineaYAnularLaNotaDejanLasTablasYLaIncidenciaMueveLaRuta()
        Datos()
        Dim Guardadas As New List(Of String())
        Dim Total As String = Nothing
        Responder(DialogResult.Yes)
        Pantallas.AlAbrirse(Of frmVenta)(
            Sub(v)
                Codigo(v, "A1")
                v.txtUnidad2.Text = "4"
                Boton(v, v.tbAgregar)
                Codigo(v, "A1")
                v.txtUnidad2.Text = "-5"
                Boton(v, v.tbAgregar)
                Guardadas.Add(Lineas(v))
                v.mnuNavPrimero.PerformClick()
                Responder(DialogResult.Yes)
                Boton(v, v.tbBorrar)
                Guardadas.Add(Lineas(v))
                Total = Texto(v.objCNota.Cabecera, Tmp.CNotaCabeceraData.CampoIndex.c_B_IMPONIBLE1, Tmp.CNotaCabeceraData.CampoIndex.c_IVA1, Tmp.CNotaCabeceraData.CampoIndex.c_IMPORTE)
                Pantallas.AlAbrirse(Of frmIncidencia)(
                    Sub(i)
                        i.listIncidencias.SelectedIndex = 0
                        i.txtObservacion.Text = "VUELVE EL LUNES"
                        i.mnuAceptar.PerformClick()
                    End Sub)
                Anular(v, True)
            End Sub)

        Ejecutar()

        Assert.Equal(New String() {"A1|2.5|4|10|", "A1|2.5|-5|-12.5|"}, Guardadas(0))
        Assert.Equal(New String() {"A1|2.5|-5|-12.5|"}, Guardadas(1))
        Assert.Equal("-12.5|-2.63|-15.13", Total)
        Assert.Empty(Filas(New Tmp.CNotaCabeceraData))
        Assert.Empty(System.IO.Directory.GetFiles(Tmp.CNotaLineaData.Directorio, "NLT*"))
        Assert.Empty(Filas(New Exp.CNotaCabeceraData))
        Assert.Equal(New String() {"C1|1|VUELVE EL LUNES"}, _
                     (From Dr In Filas(New Exp.CIncidenciaData) _
                      Select Texto(Dr, Exp.CIncidenciaData.CampoIndex.c_COD_CLIENTE, Exp.CIncidenciaData.CampoIndex.c_COD_INCIDENCIA, Exp.CIncidenciaData.CampoIndex.c_OBSERVACIONES)).ToArray)
        Assert.Equal(1, PosicionRuta())
    End Sub
End Class
