Imports System.Windows.Forms
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Database.Tablas.Temporales

''' <summary>
''' Master data, counters, date and settings, through CMain: the record screen frmMantTabla (one
''' screen for the seven tables), the routes, the counters, the date and the two settings screens.
''' </summary>
Public Class MantenimientoTests
    Inherits CarpetaPrograma

#Region "Ayudas"

    ''' <summary>The rows of a table, the columns asked for joined with "|", trimmed.</summary>
    Private Shared Function Filas(ByVal Tabla As CFileTable, ByVal ParamArray Columnas() As Integer) As String()
        Dim Lista As New List(Of String)
        Using Tabla
            Tabla.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            Dim Dr As CFileRow = Nothing
            Do
                Tabla.LeerAleatorio(Lista.Count, Dr)
                If Dr Is Nothing Then Exit Do
                Dim Partes As New List(Of String)
                For Each c As Integer In Columnas
                    Partes.Add(CStr(Dr(c)).Trim)
                Next
                Lista.Add(String.Join("|", Partes.ToArray))
            Loop
        End Using
        Return Lista.ToArray
    End Function

    ''' <summary>The Enter key in a control, as the control receives it.</summary>
    Private Shared Sub Intro(ByVal Control As Control)
        GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
            .Invoke(Control, New Object() {New KeyPressEventArgs(ChrW(13))})
    End Sub

    ''' <summary>A code typed into frmMantTabla and Enter: the record is looked up (or a new one started).</summary>
    Private Shared Sub Codigo(ByVal frm As frmMantTabla, ByVal Texto As String)
        frm.txtCodigo.Text = Texto
        Intro(frm.txtCodigo)
    End Sub

    ''' <summary>The field that frmMantTabla builds for a column ("DESCRIPCION" for c_DESCRIPCION).</summary>
    Private Shared Function Campo(ByVal frm As frmMantTabla, ByVal Nombre As String) As TextBox
        Return CType(frm.pnlCampos.Controls("txt" & Nombre), TextBox)
    End Function

    ''' <summary>A press and release of the mouse on a picture button.</summary>
    Private Shared Sub Boton(ByVal Control As Control)
        For Each Metodo As String In New String() {"OnMouseDown", "OnMouseUp"}
            GetType(Control).GetMethod(Metodo, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
                .Invoke(Control, New Object() {New MouseEventArgs(MouseButtons.Left, 1, 2, 2, 0)})
        Next
    End Sub

#End Region

#Region "frmMantTabla"

    ''' <summary>
    ''' Families: two are added (one saved with Grabar, one with Enter in its last field) in code
    ''' order, an existing one is shown and changed, a new one is deleted.
    ''' </summary>
    <Fact>
    Public Sub UnaFamiliaSeDaDeAltaSeCambiaYSeBorraEnSuTabla()
        Empresa01()
        ImpresionTests.Alta(New CFamiliaData, 0, "F5", 1, "BEBIDAS")
        Dim Mostrado As String = Nothing
        Pantallas.AlAbrirse(Of frmMantTabla)(
            Sub(frm)
                Codigo(frm, "F9")
                Campo(frm, "DESCRIPCION").Text = "LIMPIEZA"
                frm.mnuAceptar.PerformClick()
                Codigo(frm, "F2")
                Campo(frm, "DESCRIPCION").Text = "CONSERVAS"
                Intro(Campo(frm, "DESCRIPCION"))
                Codigo(frm, "F5")
                Mostrado = Campo(frm, "DESCRIPCION").Text
                Campo(frm, "DESCRIPCION").Text = "REFRESCOS"
                frm.mnuAceptar.PerformClick()
                Codigo(frm, "F9")
                frm.mnuBorrar.PerformClick()
                frm.mnuSalir.PerformClick()
            End Sub)

        Assert.Empty(ImpresionTests.Avisos(Sub() Assert.False(CMain.MantenimientoFamilia(Nothing).IsError)))

        Assert.Equal("BEBIDAS", Mostrado)
        Assert.Equal(New String() {"F2|CONSERVAS", "F5|REFRESCOS"}, Filas(New CFamiliaData, 0, 1))
    End Sub

    ''' <summary>
    ''' VAT types: Enter with no code is refused; a percentage that is not a number is refused with
    ''' its field named, the record stays in edit and nothing is written.
    ''' </summary>
    <Fact>
    Public Sub UnCodigoVacioOUnValorQueNoEsNumeroSeRechazan()
        Empresa01()
        Dim SigueEditando As Boolean
        Pantallas.AlAbrirse(Of frmMantTabla)(
            Sub(frm)
                Codigo(frm, "")
                Codigo(frm, "3")
                Campo(frm, "PORCENTAJE").Text = "21,5%"
                frm.mnuAceptar.PerformClick()
                SigueEditando = frm.mnuAceptar.Enabled AndAlso Not frm.txtCodigo.Enabled
                frm.mnuCancelar.PerformClick()
                frm.mnuSalir.PerformClick()
            End Sub)

        Assert.Equal(New String() {"Debe introducir un codigo", "Valor no valido: PORCENTAJE"}, _
                     ImpresionTests.Avisos(Sub() Assert.False(CMain.MantenimientoIVA(Nothing).IsError)).ToArray)

        Assert.True(SigueEditando)
        Assert.Empty(Filas(New CIVAData, 0, 1))
    End Sub

    ''' <summary>
    ''' Agents (global, no company asked): the code typed "1" is agent "001"; its new name is what
    ''' the program shows at once; the only agent cannot be deleted.
    ''' </summary>
    <Fact>
    Public Sub ElAgenteGrabadoSeRecargaYElUltimoNoSeBorra()
        Assert.False(CAgenteData.CargarAgente().IsError)
        Dim Nombre As String = Nothing
        Pantallas.AlAbrirse(Of frmMantTabla)(
            Sub(frm)
                Codigo(frm, "1")
                Campo(frm, "NOMBRE").Text = "ANA GARCIA"
                frm.mnuAceptar.PerformClick()
                Nombre = CAgenteData.NombreAgente
                Codigo(frm, "001")
                frm.mnuBorrar.PerformClick()
                frm.mnuSalir.PerformClick()
            End Sub)

        Assert.Equal(New String() {"No se puede borrar.Hay que tener creado por lo menos 1 registro"}, _
                     ImpresionTests.Avisos(Sub() Assert.False(CMain.MantenimientoAgente(Nothing).IsError)).ToArray)

        Assert.Equal("ANA GARCIA", Nombre)
        Assert.Equal(New String() {"001|ANA GARCIA"}, Filas(New CAgenteData, 0, 1))
        ' The program's agent back to the one a new installation has, for the tests that follow.
        Using Tabla As New CAgenteData
            Tabla.BorrarFichero()
        End Using
        CAgenteData.CargarAgente()
    End Sub

#End Region

    ''' <summary>
    ''' Route 1 on Monday: a client found by its code is added at the end, moved up one place, and
    ''' the day is saved in the order of the list; the route's other day and the other route keep
    ''' theirs.
    ''' </summary>
    <Fact>
    Public Sub UnaRutaGuardaSusClientesEnElOrdenDeLaLista()
        Empresa01()
        For Each c As String In New String() {"C1", "C2", "C3"}
            ImpresionTests.Cliente(c, "BAR " & c)
        Next
        For Each Fila As String() In New String()() {New String() {"1", "1", "C1"}, New String() {"1", "1", "C2"}, _
                                                      New String() {"1", "2", "C3"}, New String() {"2", "1", "C2"}}
            ImpresionTests.Alta(New CRutaData, 0, Fila(0), 1, Fila(1), 2, Fila(2))
        Next
        Dim Rutas As Integer, Antes As New List(Of String), Despues As New List(Of String)
        Pantallas.AlAbrirse(Of frmMantRuta)(
            Sub(frm)
                Rutas = frm.lstRuta.Items.Count
                For Each Item As ListViewItem In frm.lvwClientes.Items
                    Antes.Add(Item.Text & " " & Item.SubItems(1).Text)
                Next
                frm.lstCamposCliente.SelectedIndex = 0
                frm.txtBuscarPor.Text = "C3"
                Boton(frm.picbtnBuscar)
                Boton(frm.picArriba)
                For Each Item As ListViewItem In frm.lvwClientes.Items
                    Despues.Add(Item.Text)
                Next
                frm.mnuAceptar.PerformClick()
                frm.mnuSalir.PerformClick()
            End Sub)

        Assert.Empty(ImpresionTests.Avisos(Sub() Assert.False(CMain.MantenimientoRutas(Nothing).IsError)))

        Assert.Equal(2, Rutas)
        Assert.Equal(New String() {"C1 BAR C1  (BAR C1 SL)", "C2 BAR C2  (BAR C2 SL)"}, Antes.ToArray)
        Assert.Equal(New String() {"C1", "C3", "C2"}, Despues.ToArray)
        Assert.Equal(New String() {"1|1|C1", "1|1|C3", "1|1|C2", "1|2|C3", "2|1|C2"}, Filas(New CRutaData, 0, 1, 2))
    End Sub

    ''' <summary>
    ''' A new route with the code of an existing short one ("1") is refused, and so is a short one
    ''' ("2") typed again after it was added in the same opening; the list keeps one of each.
    ''' </summary>
    <Fact>
    Public Sub UnaRutaNuevaConElCodigoDeOtraSeRechaza()
        Empresa01()
        ImpresionTests.Cliente("C1", "BAR C1")
        ImpresionTests.Alta(New CRutaData, 0, "1", 1, "1", 2, "C1")
        Dim Rutas As Integer
        Pantallas.AlAbrirse(Of frmMantRuta)(
            Sub(frm)
                Boton(frm.picRuta)
                frm.txtRuta.Text = "1"
                frm.mnuAceptarRuta.PerformClick()
                frm.mnuCancelarRuta.PerformClick()
                For Each Codigo As String In New String() {"2", "2"}
                    Boton(frm.picRuta)
                    frm.txtRuta.Text = Codigo
                    frm.mnuAceptarRuta.PerformClick()
                Next
                frm.mnuCancelarRuta.PerformClick()
                Rutas = frm.lstRuta.Items.Count
                frm.mnuSalir.PerformClick()
            End Sub)

        Assert.Equal(New String() {"El codigo de ruta introducido ya existe", "El codigo de ruta introducido ya existe"}, _
                     ImpresionTests.Avisos(Sub() Assert.False(CMain.MantenimientoRutas(Nothing).IsError)).ToArray)
        Assert.Equal(2, Rutas)
    End Sub

    ''' <summary>
    ''' On a fresh folder the counters screen lists the seeded counters: those of the default note
    ''' types and the stock's; the new number and series of the invoices' counter is what the next
    ''' invoice takes (plus one).
    ''' </summary>
    <Fact>
    Public Sub ElNuevoNumeroDeUnContadorEsElQueTomaLaSiguienteNota()
        Empresa01()
        ImpresionTests.Cliente("C1", "UNO")
        Dim Lista As New List(Of String), Mostrado As String = Nothing
        Pantallas.AlAbrirse(Of frmContadores)(
            Sub(frm)
                For Each Item As Object In frm.lstTipoContador.Items
                    Lista.Add(Item.ToString)
                Next
                Mostrado = frm.txtContador.Text & " " & frm.txtSerie.Text
                frm.txtContador.Text = "40"
                frm.txtSerie.Text = "B"
                frm.mnuAceptar.PerformClick()
                frm.mnuSalir.PerformClick()
            End Sub)

        Assert.Empty(ImpresionTests.Avisos(Sub() Assert.False(CMain.MantenimientoContador(Nothing).IsError)))

        Assert.Equal(New String() {"Factura", "Albaran", "Adicional", "Indirecto", "Pedidos General", "Stock"}, Lista.ToArray)
        Assert.Equal("0 ", Mostrado)
        Dim TipoNota As CFileRow = Nothing, Cliente As CFileRow = Nothing
        Using Tabla As New CTipoNotaData
            Tabla.BuscarPorCodigo("1", TipoNota, True)
        End Using
        Using Tabla As New CClienteData
            Tabla.BuscarPorCodigo("C1", Cliente, True)
        End Using
        Dim Nota As New PocketPC.Intersoft.Preventa.CNota(TipoNota, Cliente, Nothing, "", "", "")
        Nota.Dispose()
        Assert.Equal(New String() {"B41"}, Filas(New CNotaCabeceraData, CNotaCabeceraData.CampoIndex.c_NUM_NOTA))
        Assert.Equal(New String() {"01|B|41", "02||0", "03||0", "04||0", "09||0", "99||0"}, Filas(New CContadorData, 0, 2, 3))

        ' An empty counters file opens an empty list.
        Using Tabla As New CContadorData
            System.IO.File.WriteAllBytes(Tabla.Ruta.Replace("\", "/"), New Byte() {})
        End Using
        Dim Vacia As Integer = -1
        Pantallas.AlAbrirse(Of frmContadores)(Sub(frm)
                                                  Vacia = frm.lstTipoContador.Items.Count
                                                  frm.mnuSalir.PerformClick()
                                              End Sub)
        Assert.Empty(ImpresionTests.Avisos(Sub() Assert.False(CMain.MantenimientoContador(Nothing).IsError)))
        Assert.Equal(0, Vacia)
    End Sub

    ''' <summary>The date screen takes the picker's date and time and sets the clock without a word.</summary>
    <Fact>
    Public Sub LaFechaYHoraSeAceptanSinAvisos()
        Dim Titulo As String = Nothing
        Pantallas.AlAbrirse(Of frmFecha)(
            Sub(frm)
                Titulo = frm.Text
                frm.mnuAceptar.PerformClick()
            End Sub)

        Assert.Empty(ImpresionTests.Avisos(Sub() Assert.False(CMain.MantenimientoFechaHora(Nothing).IsError)))

        Assert.Equal("Cambio Fecha y Hora", Titulo)
    End Sub

#Region "Configuracion"

    ''' <summary>
    ''' FrmConfig, after its warning: what is saved is what the parts of the program that use these
    ''' settings read (hardware keys, monochrome images, FTP client, build type, exclusive mode).
    ''' </summary>
    <Fact>
    Public Sub LaConfiguracionGrabadaEsLaQueLeeElPrograma()
        Pantallas.AlAbrirse(Of frmConfig)(
            Sub(frm)
                frm.cbCompilacion.SelectedIndex = 0
                frm.chkExclusivo.Checked = False
                frm.chkActivarBoton2.Checked = True
                frm.chkActivarBoton4.Checked = True
                frm.chkActivarMonocromo.Checked = True
                frm.chkNuevoClienteFTP.Checked = True
                frm.mnuAceptar.PerformClick()
            End Sub)

        Assert.Equal(New String() {"La modificacion de estos parametros puede ocasionar el mal funcionamiento de la aplicacion", _
                                   "Salga de la aplicacion para que todos los cambios surtan efecto"}, _
                     ImpresionTests.Avisos(Sub() Assert.False(CMain.Config(Nothing).IsError)).ToArray)

        Dim Teclas As New List(Of Boolean), Activa As Boolean
        For i As Integer = 1 To 5
            CDatosConfigData.GetTeclaActiva(i, Activa)
            Teclas.Add(Activa)
        Next
        Assert.Equal(New Boolean() {False, True, False, True, False}, Teclas.ToArray)
        Assert.True(PocketPC.Intersoft.Tools.PocketPC.CSystemInfo.IsMonocromo)
        Assert.True(CDatosConfigData.GetFTPRebex())
        Dim Compilacion As Integer = -1, Exclusivo As Boolean = True
        CDatosConfigData.GetCompilacion(Compilacion, "1")
        CDatosConfigData.GetExclusivo(Exclusivo)
        Assert.Equal(0, Compilacion)
        Assert.False(Exclusivo)
    End Sub

    ''' <summary>
    ''' frmConfigEmpresa: the stock units, sizes and colours, batches by line, the number of backups
    ''' kept, and the stock options that the sales deletion (frmCierre) offers and checks first.
    ''' </summary>
    <Fact>
    Public Sub LaConfiguracionDeLaEmpresaEsLaQueLeeElPrograma()
        Empresa01()
        ImpresionTests.Alta(New CArticuloData, CArticuloData.CampoIndex.c_CODIGO, "A1", CArticuloData.CampoIndex.c_NOMBRE, "TORNILLO")
        Using Stock As New CStockData
            Stock.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            Assert.False(Stock.IncrementarUnidades("A1", CStockData.eTipoStock.c_Inicial, 0, 1, 0).IsError)
        End Using
        Pantallas.AlAbrirse(Of frmConfigEmpresa)(
            Sub(frm)
                frm.chkStockUnid1.Checked = True
                frm.chkStockUnid2.Checked = False
                frm.chkTallaColores.Checked = True
                frm.cbTrazabilidad.SelectedIndex = 1
                frm.chkTrazabilidadXLinea.Checked = True
                frm.numBorrados.Value = 7
                frm.nudStockDefault.Value = 3
                frm.chkStockInventario.Checked = False
                frm.mnuAceptar.PerformClick()
            End Sub)

        Assert.Equal(2, ImpresionTests.Avisos(Sub() Assert.False(CMain.ConfigEmpresa(Nothing).IsError)).Count)

        Dim Unidades As New List(Of Boolean), b As Boolean
        For i As Integer = 1 To 3
            CDatosConfigData.MostrarUnidadStock(i, b)
            Unidades.Add(b)
        Next
        Assert.Equal(New Boolean() {True, False, False}, Unidades.ToArray)
        CDatosConfigData.GetTallasColores(b)
        Assert.True(b)
        Dim Lotes As New List(Of Boolean)
        For Each Caso As Object() In New Object()() {New Object() {1, "1"}, New Object() {2, "4"}, New Object() {1, "9"}}
            CDatosConfigData.GetLote(CInt(Caso(0)), b, CStr(Caso(1)))
            Lotes.Add(b)
        Next
        Assert.Equal(New Boolean() {True, True, False}, Lotes.ToArray)
        Dim Borrados As Integer
        CDatosConfigData.GetNumBorrados(Borrados)
        Assert.Equal(7, Borrados)

        Dim Vaciar As Boolean, Mantener As Boolean, Inventario As Boolean = True
        Pantallas.AlAbrirse(Of frmCierre)(
            Sub(frm)
                Vaciar = frm.rbtnVaciar.Checked
                Mantener = frm.rbtnMantener.Visible
                Inventario = frm.rbtnInventario.Visible
                frm.btnSalir.PerformClick()
            End Sub)
        Assert.False(CMain.ComunicacionBorradoVentas(Nothing).IsError)
        Assert.True(Vaciar)
        Assert.True(Mantener)
        Assert.False(Inventario)
    End Sub

#End Region
End Class
