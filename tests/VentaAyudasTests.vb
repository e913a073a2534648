Imports System.Windows.Forms
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Preventa.Config
Imports Tmp = PocketPC.Intersoft.Database.Tablas.Temporales

''' <summary>
''' The helpers of the sale screen, opened as CmdNotas opens it (frmVenta.Inicializar for a client
''' and a note type, then MostrarForm): the article searches and lists, the client's history and
''' consumption, the helper the note type opens first, return and gift lines, and the Varios menu
''' (totals, photo, client data, offers).
''' </summary>
Public Class VentaAyudasTests
    Inherits CarpetaPrograma

#Region "Datos y pantalla"

    ''' <summary>Client C1; ART1 of family F1 at 10 % VAT, ART2 and ART3 of family F2 at 21 %.</summary>
    Private Sub Maestros()
        Empresa01()
        ImpresionTests.Alta(New CClienteData, CClienteData.CampoIndex.c_CODIGO, "C1", CClienteData.CampoIndex.c_NOMBRE, "BAR PEPE", _
                            CClienteData.CampoIndex.c_RAZON_SOCIAL, "PEPE SL", CClienteData.CampoIndex.c_DIRECCION, "CALLE 1", _
                            CClienteData.CampoIndex.c_POBLACION, "SEVILLA", CClienteData.CampoIndex.c_CIF, "B123", CClienteData.CampoIndex.c_TARIFA, 1)
        ImpresionTests.Alta(New CFamiliaData, 0, "F1", 1, "TORNILLERIA")
        ImpresionTests.Alta(New CFamiliaData, 0, "F2", 1, "BEBIDAS")
        Articulo("ART1", "F1", "TORNILLO GRANDE", 2.5R, "2")
        Articulo("ART2", "F2", "AGUA", 1.25R, "1")
        Articulo("ART3", "F2", "ZUMO", 1.75R, "1")
        ImpresionTests.Alta(New CIVAData, 0, "1", 1, 21D)
        ImpresionTests.Alta(New CIVAData, 0, "2", 1, 10D)
    End Sub

    Private Shared Sub Articulo(ByVal Codigo As String, ByVal Familia As String, ByVal Nombre As String, ByVal Precio As Double, ByVal IVA As String)
        ImpresionTests.Alta(New CArticuloData, CArticuloData.CampoIndex.c_CODIGO, Codigo, CArticuloData.CampoIndex.c_FAMILIA, Familia, _
                            CArticuloData.CampoIndex.c_NOMBRE, Nombre, CArticuloData.CampoIndex.c_TARIFA_1, Precio, CArticuloData.CampoIndex.c_TIPO_IVA, IVA)
    End Sub

    ''' <summary>
    ''' Opens the sale screen for client C1 with note type 1 (changed by Tipo), runs Accion once it
    ''' shows and closes it. Any message box is answered No and fails the test.
    ''' </summary>
    Private Shared Sub Vender(ByVal Accion As Action(Of frmVenta), Optional ByVal Tipo As Action(Of CFileRow) = Nothing)
        Dim drTipo As CFileRow = Nothing, drCliente As CFileRow = Nothing
        Using Tabla As New CTipoNotaData
            Assert.False(Tabla.BuscarPorCodigo("1", drTipo, True).IsError)
        End Using
        If Tipo IsNot Nothing Then Tipo(drTipo)
        Using Tabla As New CClienteData
            Assert.False(Tabla.BuscarPorCodigo("C1", drCliente, True).IsError)
        End Using
        Using frm As New frmVenta
            Assert.True(frm.Inicializar(drTipo, drCliente, 0))
            Pantallas.AlAbrirse(Of frmVenta)(Sub(v)
                                                 Try
                                                     Accion(v)
                                                 Finally
                                                     v.CerrarForm()
                                                 End Try
                                             End Sub)
            Assert.Empty(ImpresionTests.Avisos(Sub() frm.MostrarForm(Nothing, True)))
        End Using
    End Sub

    ''' <summary>A press and release of the mouse on a picture button.</summary>
    Friend Shared Sub Pulsar(ByVal Control As Control)
        Pantallas.Pulsar(Control, 2, 2)
        GetType(Control).GetMethod("OnMouseUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance). _
            Invoke(Control, New Object() {New MouseEventArgs(MouseButtons.Left, 1, 2, 2, 0)})
    End Sub

    ''' <summary>A click on a button of the screen's toolbar.</summary>
    Private Shared Sub Boton(ByVal v As frmVenta, ByVal b As ToolBarButton)
        GetType(ToolBar).GetMethod("OnButtonClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance). _
            Invoke(v.tbMain, New Object() {New ToolBarButtonClickEventArgs(b)})
    End Sub

    ''' <summary>The code typed and looked up with the toolbar's search button.</summary>
    Private Shared Sub Teclear(ByVal v As frmVenta, ByVal Codigo As String)
        v.txtCodArticulo.Text = Codigo
        Boton(v, v.tbBuscar)
    End Sub

    ''' <summary>The line on screen saved with these units (the toolbar's add button).</summary>
    Private Shared Sub Grabar(ByVal v As frmVenta, ByVal Unidades As String)
        v.txtUnidad2.Text = Unidades
        Boton(v, v.tbAgregar)
    End Sub

    ''' <summary>The lines saved in the note: article, price and line type.</summary>
    Private Shared Function LineasGrabadas() As String()
        Dim Lineas As New List(Of String)
        Dim Dr As CFileRow = Nothing
        Using Cabeceras As New Tmp.CNotaCabeceraData
            Cabeceras.AbrirFichero(True, System.IO.FileMode.Open)
            Cabeceras.LeerAleatorio(0, Dr)
        End Using
        Using Tabla As New Tmp.CNotaLineaData(CInt(Dr(0)))
            Tabla.AbrirFichero(True, System.IO.FileMode.Open)
            For i As Integer = 0 To Tabla.NumRegs - 1
                Tabla.LeerAleatorio(i, Dr)
                Lineas.Add(CStr(Dr(Tmp.CNotaLineaData.CampoIndex.c_COD_ARTICULO)).Trim & " " & CDec(Dr(Tmp.CNotaLineaData.CampoIndex.c_PRECIO)).ToString("0.##") & _
                           " " & CStr(Dr(Tmp.CNotaLineaData.CampoIndex.c_TIPO_LINEA)))
            Next
        End Using
        Return Lineas.ToArray
    End Function

#End Region

#Region "Busquedas"

    ''' <summary>
    ''' Each search menu opens frmBusca on the articles, on its field (the exact code, the
    ''' description containing the text in any case, the family), or frmArticuloBuscarFamilia (on
    ''' the first family, or on every article), and the article chosen is loaded with its price.
    ''' </summary>
    <Fact>
    Public Sub CadaBusquedaCargaElArticuloElegido()
        Maestros()
        Dim Vistos As New List(Of String)
        Vender(Sub(v)
                   Dim Buscar = Sub(Menu As MenuItem, Texto As String)
                                    Pantallas.AlAbrirse(Of frmBusca)(
                                        Sub(b)
                                            b.txtBuscarPor.Text = Texto
                                            b.mnuBuscar.PerformClick()
                                            b.lvwDatos.Items(0).Selected = False
                                            b.lvwDatos.Items(b.lvwDatos.Items.Count - 1).Selected = True
                                            b.mnuAceptar.PerformClick()
                                        End Sub)
                                    Menu.PerformClick()
                                    Vistos.Add(v.txtCodArticulo.Text & " " & v.txtPrecio.Text)
                                End Sub
                   Buscar(v.mnuBuscarCodArticulo, "ART2")
                   Buscar(v.mnuBuscarDescripcion, "torn")
                   Buscar(v.mnuBuscarCodFamilia, "F2")

                   Pantallas.AlAbrirse(Of frmArticuloBuscarFamilia)(
                       Sub(f)
                           Vistos.Add(f.cmbFamilias.Text & ":" & f.lvwArticulos.Items.Count)
                           f.cmbFamilias.SelectedIndex = 2
                           Vistos.Add(f.cmbFamilias.Text & ":" & f.lvwArticulos.Items.Count)
                           f.lvwArticulos.Items(0).Selected = True
                           f.mnuAceptar.PerformClick()
                       End Sub)
                   v.mnuBuscarListaFamilias.PerformClick()
                   Vistos.Add(v.txtCodArticulo.Text)

                   Pantallas.AlAbrirse(Of frmArticuloBuscarFamilia)(
                       Sub(f)
                           Vistos.Add(f.cmbFamilias.Text & ":" & f.lvwArticulos.Items.Count)
                           f.lvwArticulos.Items(0).Selected = True
                           f.mnuAceptar.PerformClick()
                       End Sub)
                   v.mnuBuscarListaArticulos.PerformClick()
                   Vistos.Add(v.txtCodArticulo.Text)
               End Sub)
        Assert.Equal(New String() {"ART2 1.25", "ART1 2.5", "ART3 1.75", "TORNILLERIA:1", "BEBIDAS:2", "ART2", "< TODOS >:3", "ART1"}, Vistos.ToArray)
    End Sub

#End Region

#Region "Historico y consumos"

    ''' <summary>
    ''' The history lists the client's past notes, then the lines of the one chosen; the line chosen
    ''' loads its article with the line's price and discount (note type field 16 "C"). Opened again
    ''' it starts from the notes, and a cancel leaves the line as it was.
    ''' </summary>
    <Fact>
    Public Sub ElHistoricoCargaElArticuloConElPrecioDeLaLinea()
        Maestros()
        ImpresionTests.Alta(New CHistoricoCabeceraData, 0, "1", 1, "A7", 2, "C1", 3, New Date(2024, 3, 5), 4, 30.5R)
        ImpresionTests.Alta(New CHistoricoCabeceraData, 0, "1", 1, "A8", 2, "C9", 3, New Date(2024, 3, 6), 4, 1.0R)
        ImpresionTests.Alta(New CHistoricoLineasData, 0, "A7", 1, "C1", 2, "ART1", 3, "TORNILLO GRANDE", 4, 2.1R, 5, 5.0R, 9, 3D)
        Dim Vistos As New List(Of String)
        Vender(Sub(v)
                   Pantallas.AlAbrirse(Of frmHistorico)(
                       Sub(h)
                           Vistos.Add(h.lvwCabecera.Items.Count & " " & h.lvwCabecera.Items(0).Text)
                           h.lvwCabecera.Items(0).Selected = True
                           h.mnuAceptar.PerformClick()
                           Vistos.Add(h.lvwLineas.Items.Count & " " & h.lvwLineas.Items(0).Text)
                           h.lvwLineas.Items(0).Selected = True
                           h.mnuAceptar.PerformClick()
                       End Sub)
                   Pulsar(v.picHistorico)
                   Vistos.Add(v.txtCodArticulo.Text & " " & v.txtPrecio.Text & " " & v.txtDesc1.Text)

                   Pantallas.AlAbrirse(Of frmHistorico)(
                       Sub(h)
                           Vistos.Add(h.lvwCabecera.Visible & " " & h.lvwCabecera.Items.Count)
                           h.mnuCancelar.PerformClick()
                       End Sub)
                   Pulsar(v.picHistorico)
                   Vistos.Add(v.txtCodArticulo.Text & " " & v.txtPrecio.Text)
               End Sub)
        Assert.Equal(New String() {"1 A7", "1 ART1", "ART1 2.1 5", "True 1", "ART1 2.1"}, Vistos.ToArray)
    End Sub

    ''' <summary>
    ''' The consumption screen lists what the client has bought; the row chosen loads its article
    ''' with the price it was bought at (note type field 17 "C").
    ''' </summary>
    <Fact>
    Public Sub ElConsumoCargaElArticuloConElPrecioConsumido()
        Maestros()
        ImpresionTests.Alta(New CGrupoConsumoData, 0, "G1", 1, "REFRESCOS")
        ImpresionTests.Alta(New CConsumoData, 0, "C1", 1, "G1", 3, "ART3", 4, "ZUMO", 5, 1.6R, 6, 4D, 7, New Date(2024, 1, 2))
        ImpresionTests.Alta(New CConsumoData, 0, "C2", 1, "G1", 3, "ART2", 4, "AGUA", 5, 1.0R, 6, 9D, 7, New Date(2024, 1, 2))
        Dim Vistos As New List(Of String)
        Vender(Sub(v)
                   Pantallas.AlAbrirse(Of frmConsumo)(
                       Sub(c)
                           Vistos.Add(CStr(c.lvwConsumo.Items.Count))
                           c.lvwConsumo.Items(0).Selected = True
                           c.mnuAceptar.PerformClick()
                       End Sub)
                   Pulsar(v.picConsumos)
                   Vistos.Add(v.txtCodArticulo.Text & " " & v.txtPrecio.Text)
               End Sub)
        Assert.Equal(New String() {"1", "ART3 1.6"}, Vistos.ToArray)
    End Sub

    ''' <summary>
    ''' Note type field 5 opens a helper over the screen as it starts: 1 the consumption, 2 the
    ''' history, 3 the family list, 4 the article list.
    ''' </summary>
    <Fact>
    Public Sub ElTipoDeNotaAbreAlEmpezarLaAyudaQueDice()
        Maestros()
        Dim Abiertas As New List(Of String)
        For Each Valor As String In New String() {"1", "2", "3", "4"}
            Pantallas.AlAbrirse(Of frmBase)(Sub(f)
                                                Abiertas.Add(f.GetType.Name & If(TypeOf f Is frmArticuloBuscarFamilia, " " & CType(f, frmArticuloBuscarFamilia).cmbFamilias.Text, ""))
                                                If Not TypeOf f Is frmVenta Then f.CerrarForm()
                                            End Sub)
            Vender(Sub(v) Exit Sub, Sub(t) t(CTipoNotaData.CampoIndex.c_InicioPantallaVenta) = Valor)
        Next
        Assert.Equal(New String() {"frmConsumo", "frmHistorico", "frmArticuloBuscarFamilia TORNILLERIA", "frmArticuloBuscarFamilia < TODOS >"}, Abiertas.ToArray)
    End Sub

#End Region

#Region "Regalo y devoluciones"

    ''' <summary>
    ''' The gift picture makes the line a return of the type chosen in frmSelTipoDevolucion, which
    ''' the line is saved with; pressed again, the line is a sale again. With no return types in
    ''' the note type it makes the line a gift: price 0, back to its price when pressed again.
    ''' </summary>
    <Fact>
    Public Sub ElRegaloHaceLaLineaDevolucionORegalo()
        Maestros()
        Dim Tipos As New List(Of String)
        Dim Devolucion = Sub(Indice As Integer)
                             Pantallas.AlAbrirse(Of frmSelTipoDevolucion)(
                                 Sub(d)
                                     Tipos.Add(CStr(d.listDevolucion.Items.Count))
                                     d.listDevolucion.SelectedIndex = Indice
                                     d.mnuAceptar.PerformClick()
                                 End Sub)
                         End Sub
        Vender(Sub(v)
                   Teclear(v, "ART2")
                   Devolucion(1)
                   Pulsar(v.picRegalo)
                   Grabar(v, "4")
                   Teclear(v, "ART3")
                   Devolucion(0)
                   Pulsar(v.picRegalo)
                   Pulsar(v.picRegalo)
                   Grabar(v, "1")
               End Sub)
        Assert.Equal(New String() {"4", "4"}, Tipos.ToArray)
        Assert.Equal(New String() {"ART2 1.25 2", "ART3 1.75 0"}, LineasGrabadas)

        Dim Precios As New List(Of String)
        Vender(Sub(v)
                   Teclear(v, "ART2")
                   Pulsar(v.picRegalo)
                   Precios.Add(v.txtPrecio.Text)
                   Pulsar(v.picRegalo)
                   Precios.Add(v.txtPrecio.Text)
               End Sub,
               Sub(t)
                   For i As Integer = CTipoNotaData.CampoIndex.c_DEVOL_1 To CTipoNotaData.CampoIndex.c_DEVOL_6
                       t(i) = "0"
                   Next
               End Sub)
        Assert.Equal(New String() {"0", "1.25"}, Precios.ToArray)
    End Sub

#End Region

#Region "Varios"

    ''' <summary>Totales shows the note's totals after its saved lines, with a row for each VAT rate.</summary>
    <Fact>
    Public Sub LosTotalesSumanLasLineasGrabadasPorTipoDeIVA()
        Maestros()
        Dim Totales As String = Nothing
        Vender(Sub(v)
                   Teclear(v, "ART2")
                   Grabar(v, "4")
                   Teclear(v, "ART1")
                   Grabar(v, "2")
                   Pantallas.AlAbrirse(Of frmVerTotales)(
                       Sub(t)
                           For Each Item As ListViewItem In t.lvwDetalles.Items
                               Totales &= Item.Text & " "
                           Next
                           Totales &= t.txtBaseImponible.Text & " " & t.txtImpuestos.Text & " " & t.txtTotal.Text
                           t.mnuAceptar.PerformClick()
                       End Sub)
                   v.mnuTotales.PerformClick()
               End Sub)
        Assert.Equal("21% 10% 10.00 1.55 11.55", Totales)
    End Sub

    ''' <summary>Ver Foto is offered for an article with a photo (company + code .JPG in the images folder) and shows it.</summary>
    <Fact>
    Public Sub VerFotoMuestraLaFotoDelArticulo()
        Maestros()
        Using Foto As New Drawing.Bitmap(4, 3)
            Foto.Save(CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_IMAGES).Replace("\", "/") & "01ART2.JPG", Drawing.Imaging.ImageFormat.Jpeg)
        End Using
        Dim Vistos As New List(Of String)
        Vender(Sub(v)
                   Teclear(v, "ART1")
                   Vistos.Add(CStr(v.mnuVerFoto.Enabled))
                   Teclear(v, "ART2")
                   Vistos.Add(CStr(v.mnuVerFoto.Enabled))
                   Pantallas.AlAbrirse(Of frmImagen)(
                       Sub(i)
                           Vistos.Add(i.PictureBox1.Image.Width & "x" & i.PictureBox1.Image.Height)
                           i.mnuCancelar.PerformClick()
                       End Sub)
                   v.mnuVerFoto.PerformClick()
               End Sub)
        Assert.Equal(New String() {"False", "True", "4x3"}, Vistos.ToArray)
    End Sub

    ''' <summary>Datos Cliente shows the client's code and name, company name, address, town and CIF.</summary>
    <Fact>
    Public Sub DatosClienteMuestraLosDelCliente()
        Maestros()
        Dim Datos As String = Nothing
        Vender(Sub(v)
                   Pantallas.AlAbrirse(Of frmVerDatosExtra)(
                       Sub(x)
                           Datos = x.Label1.Text.Replace(vbCrLf, "|")
                           For Each Linea As Object In x.lstDatos.Items
                               Datos &= "|" & CStr(Linea)
                           Next
                           x.mnuAceptar.PerformClick()
                       End Sub)
                   v.mnuDatosClientes.PerformClick()
               End Sub)
        Assert.Equal("Cliente: C1|BAR PEPE|PEPE SL|CALLE 1|SEVILLA|B123", Datos)
    End Sub

    ''' <summary>
    ''' An article with two offers for the client asks which one applies as it loads; Cambiar
    ''' Oferta picks another, and the line takes its price.
    ''' </summary>
    <Fact>
    Public Sub CambiarOfertaAplicaLaOfertaElegida()
        Maestros()
        For Each Precio As Double In New Double() {1.0R, 0.9R}
            ImpresionTests.Alta(New COfertaData, 0, "1", 1, "C1", 2, "ART2", 3, Date.Today.AddDays(-1), 4, Date.Today.AddDays(5), 5, Precio)
        Next
        Dim Vistos As New List(Of String)
        Dim Oferta = Sub(Indice As Integer)
                         Pantallas.AlAbrirse(Of frmOfertas)(
                             Sub(o)
                                 Vistos.Add(CStr(o.lvwOfertas.Items.Count))
                                 o.lvwOfertas.Items(0).Selected = False
                                 o.lvwOfertas.Items(Indice).Selected = True
                                 o.mnuAceptar.PerformClick()
                             End Sub)
                     End Sub
        Vender(Sub(v)
                   Oferta(0)
                   Teclear(v, "ART2")
                   Vistos.Add(v.txtPrecio.Text)
                   Oferta(1)
                   v.mnuCambiarOferta.PerformClick()
                   Vistos.Add(v.txtPrecio.Text)
               End Sub)
        Assert.Equal(New String() {"2", "1", "2", "0.9"}, Vistos.ToArray)
    End Sub

#End Region

End Class
