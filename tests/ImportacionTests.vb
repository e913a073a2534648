Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Preventa
Imports Exp = PocketPC.Intersoft.Database.Tablas.Exportacion
Imports Tmp = PocketPC.Intersoft.Database.Tablas.Temporales

''' <summary>
''' The data tables as the jobs use them: the office's tables looked up by the keys and padded codes
''' the callers pass, the sales tables in the company's folders, and the configuration that seeds itself.
''' </summary>
Public Class ImportacionTests
    Inherits CarpetaPrograma

    ''' <summary>
    ''' Rows given as column, value, column, value..., inserted in the order of their first
    ''' AnchoClave characters, as the office sends its files.
    ''' </summary>
    Private Shared Sub Escribir(ByVal Tabla As CFileTable, ByVal AnchoClave As Integer, ByVal ParamArray Filas As Object()())
        Using Tabla
            Tabla.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            For Each Fila As Object() In Filas
                Dim Dr As CFileRow = Nothing
                Tabla.CrearFileRow(Dr)
                For i As Integer = 0 To Fila.Length - 1 Step 2
                    Dr(CInt(Fila(i))) = Fila(i + 1)
                Next
                Assert.False(Tabla.InsertarOrdenado(Dr, New CBusquedaTexto(0, AnchoClave) With {.TextoABuscar = Dr.ToString.Substring(0, AnchoClave)}, True).IsError)
            Next
        End Using
    End Sub

    ''' <summary>Clients 7, 70 (both in MADRID) and 123 (BILBAO); articles A1 and B2 of family F1.</summary>
    Private Sub Maestros()
        Empresa01()
        Escribir(New CClienteData, 10, _
                 New Object() {CClienteData.CampoIndex.c_CODIGO, "7", CClienteData.CampoIndex.c_NOMBRE, "BAR PEPE", CClienteData.CampoIndex.c_POBLACION, "MADRID"}, _
                 New Object() {CClienteData.CampoIndex.c_CODIGO, "70", CClienteData.CampoIndex.c_NOMBRE, "BAR LUIS", CClienteData.CampoIndex.c_POBLACION, "MADRID"}, _
                 New Object() {CClienteData.CampoIndex.c_CODIGO, "123", CClienteData.CampoIndex.c_NOMBRE, "BAR SOL", CClienteData.CampoIndex.c_POBLACION, "BILBAO"})
        Escribir(New CArticuloData, 18, _
                 New Object() {CArticuloData.CampoIndex.c_CODIGO, "B2", CArticuloData.CampoIndex.c_FAMILIA, "F1", CArticuloData.CampoIndex.c_NOMBRE, "TUERCAS"}, _
                 New Object() {CArticuloData.CampoIndex.c_CODIGO, "A1", CArticuloData.CampoIndex.c_FAMILIA, "F1", CArticuloData.CampoIndex.c_NOMBRE, "TORNILLOS"})
    End Sub

    ''' <summary>
    ''' The price calculation of a sale line for a client and an article, both looked up with their
    ''' codes padded as another table hands them over; the note type allows offers and special prices.
    ''' </summary>
    Private Shared Function Calculo(ByVal Cliente As String, ByVal Articulo As String) As CCalculoPrecio
        Dim drCliente As CFileRow = Nothing, drArticulo As CFileRow = Nothing, drTipo As CFileRow = Nothing
        Using Clientes As New CClienteData
            Assert.False(Clientes.BuscarPorCodigo(Cliente.PadLeft(10), drCliente, True).IsError)
        End Using
        Using Articulos As New CArticuloData
            Assert.False(Articulos.BuscarPorCodigo(Articulo.PadLeft(18), drArticulo, True).IsError)
        End Using
        Using Tipos As New CTipoNotaData
            Tipos.CrearFileRow(drTipo)
        End Using
        drTipo(CTipoNotaData.CampoIndex.c_OFERTAS) = "S"
        drTipo(CTipoNotaData.CampoIndex.c_PRECIOS_ESPECIALES) = "S"
        Return New CCalculoPrecio(drTipo, drArticulo, drCliente)
    End Function

    <Fact>
    Public Sub ElPrecioEspecialSeBuscaConLasClavesDeCCalculoPrecioEntreVarios()
        Maestros()
        Dim Ceros10 As String = New String("0"c, 10), Ceros18 As String = New String("0"c, 18)
        Escribir(New CPrecioEspecialData, 49, _
                 New Object() {CPrecioEspecialData.CampoIndex.c_ORDEN, "1", CPrecioEspecialData.CampoIndex.c_CODIGO, "70", CPrecioEspecialData.CampoIndex.c_ARTICULO, "A1", CPrecioEspecialData.CampoIndex.c_PRECIO, 70.0R}, _
                 New Object() {CPrecioEspecialData.CampoIndex.c_ORDEN, "1", CPrecioEspecialData.CampoIndex.c_CODIGO, "7", CPrecioEspecialData.CampoIndex.c_ARTICULO, "B2", CPrecioEspecialData.CampoIndex.c_PRECIO, 1.0R}, _
                 New Object() {CPrecioEspecialData.CampoIndex.c_ORDEN, "3", CPrecioEspecialData.CampoIndex.c_CODIGO, "MADRID", CPrecioEspecialData.CampoIndex.c_ARTICULO, "A1", CPrecioEspecialData.CampoIndex.c_PRECIO, 3.5R, CPrecioEspecialData.CampoIndex.c_DTO1, 10.0R}, _
                 New Object() {CPrecioEspecialData.CampoIndex.c_ORDEN, "2", CPrecioEspecialData.CampoIndex.c_CODIGO, "123", CPrecioEspecialData.CampoIndex.c_ARTICULO, "F1", CPrecioEspecialData.CampoIndex.c_PRECIO, 2.0R}, _
                 New Object() {CPrecioEspecialData.CampoIndex.c_ORDEN, "1", CPrecioEspecialData.CampoIndex.c_CODIGO, Ceros10, CPrecioEspecialData.CampoIndex.c_ARTICULO, Ceros18, CPrecioEspecialData.CampoIndex.c_PRECIO, 9.0R})
        Assert.True(System.IO.File.Exists(Carpeta & "01/datos/PRE01.DAT"))

        ' A padded code finds its record and not its neighbours; an unknown one finds nothing.
        Dim Dr As CFileRow = Nothing
        Using Clientes As New CClienteData
            Clientes.BuscarPorCodigo("         7", Dr, True)
            Assert.Equal("BAR PEPE", CStr(Dr(CClienteData.CampoIndex.c_NOMBRE)).Trim)
            Clientes.BuscarPorCodigo("99", Dr, True)
            Assert.Null(Dr)
        End Using

        Dim Precio, Dto1, Dto2, Dto3 As Decimal
        ' Client 7, A1: no client price, so its town's price for the article, with its discount.
        Assert.False(Calculo("7", "A1").PrecioEspecial(Precio, Dto1, Dto2, Dto3).IsError)
        Assert.Equal(New Decimal() {3.5D, 10D, -1D, -1D}, New Decimal() {Precio, Dto1, Dto2, Dto3})
        ' Client 123, A1: the client's price for the article's family.
        Calculo("123", "A1").PrecioEspecial(Precio, Dto1, Dto2, Dto3)
        Assert.Equal(2D, Precio)
        ' Client 70, B2: nothing of its own, so the price for any client and article.
        Calculo("70", "B2").PrecioEspecial(Precio, Dto1, Dto2, Dto3)
        Assert.Equal(9D, Precio)
    End Sub

    <Fact>
    Public Sub LasOfertasVigentesDeLaPrimeraClaveQueTieneOfertasSonLasQueSeOfrecen()
        Maestros()
        Dim Hoy As Date = Date.Today
        Dim Oferta = Function(Codigo As String, Inicio As Integer, Fin As Integer, Precio As Double) _
                         New Object() {COfertaData.CampoIndex.c_SECCION, "1", COfertaData.CampoIndex.c_CODIGO, Codigo, COfertaData.CampoIndex.c_ARTICULO, "A1", _
                                       COfertaData.CampoIndex.c_FECHA_INICIO, Hoy.AddDays(Inicio), COfertaData.CampoIndex.c_FECHA_FINAL, Hoy.AddDays(Fin), _
                                       COfertaData.CampoIndex.c_PRECIO, Precio}
        Escribir(New COfertaData, 49, _
                 Oferta("7", -10, 10, 2.0R), Oferta("7", -400, -300, 1.0R), Oferta("70", -10, 10, 6.0R), _
                 Oferta(New String("0"c, 10), -10, 10, 5.0R), Oferta("7", -1, 1, 4.0R))

        ' Client 7: its two offers in force for A1, not the expired one nor the ones for others.
        Dim Calculo7 As CCalculoPrecio = Calculo("7", "A1")
        Assert.False(Calculo7.RecalcularOfertas().IsError)
        Dim Precios As New List(Of Decimal)
        For i As Integer = 0 To Calculo7.OfertaInfoList.Count - 1
            Precios.Add(Calculo7.OfertaInfoList.Item(i).Precio)
        Next
        Precios.Sort()
        Assert.Equal(New Decimal() {2D, 4D}, Precios.ToArray)

        ' Client 123 has none: the offer for any client.
        Dim Calculo123 As CCalculoPrecio = Calculo("123", "A1")
        Calculo123.RecalcularOfertas()
        Assert.Equal(1, Calculo123.OfertaInfoList.Count)
        Assert.Equal(5D, Calculo123.OfertaInfoList.Item(0).Precio)
    End Sub

    <Fact>
    Public Sub LasTablasDeUnaEmpresaVanASusCarpetasConSuCodigo()
        ' A second company with its own root folder; both folders are there, as on the device's card.
        System.IO.Directory.CreateDirectory(Carpeta & "01")
        System.IO.Directory.CreateDirectory(Carpeta & "02")
        Dim Empresas(1) As CFileRow
        Using Tabla As New CEmpresaData
            Tabla.AbrirFichero(True, System.IO.FileMode.Open)
            Tabla.CrearFileRow(Empresas(1))
            Empresas(1)(CEmpresaData.CampoIndex.c_CODIGO) = "02"
            Empresas(1)(CEmpresaData.CampoIndex.c_NOMBRE) = "EMPRESA 02"
            Empresas(1)(CEmpresaData.CampoIndex.c_DATOS_PATH) = Carpeta & "02\"
            Tabla.ObjetoBusquedaDicotomica.Valor = "02"
            Tabla.InsertarOrdenado(Empresas(1), Tabla.ObjetoBusquedaDicotomica)
            Tabla.BuscarPorCodigo("01", Empresas(0))
        End Using

        ' A collection in each company, and a note header with the lines of two notes in the second.
        Dim Dr As CFileRow = Nothing
        For Each Empresa As CFileRow In Empresas
            CEmpresaData.Empresa = Empresa
            Using Cobros As New Exp.CCobroData
                Cobros.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                Cobros.CrearFileRow(Dr)
                Dr(Exp.eCobroDataColumn.c_CodCliente) = "7"
                Dr(Exp.eCobroDataColumn.c_Serie) = "A-12"
                Dr(Exp.eCobroDataColumn.c_TipoNota) = "1"
                Dr(Exp.eCobroDataColumn.c_FechaNota) = New Date(2024, 3, 5)
                Dr(Exp.eCobroDataColumn.c_idRecibo) = "R" & CEmpresaData.CodigoEmpresa
                Dr(Exp.eCobroDataColumn.c_Importe) = 12.5R
                Dr(Exp.eCobroDataColumn.c_Fecha) = New Date(2024, 3, 6, 10, 30, 0)
                Dr(Exp.eCobroDataColumn.c_FormaPago) = "2"
                Cobros.AgregarAlFinal(Dr)
            End Using
        Next
        Using Notas As New Exp.CNotaCabeceraData
            Notas.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            Notas.CrearFileRow(Dr)
            Dr(Exp.CNotaCabeceraData.CampoIndex.c_COD_CLIENTE) = "7"
            Dr(Exp.CNotaCabeceraData.CampoIndex.c_NUM_NOTA) = "A-12"
            Dr(Exp.CNotaCabeceraData.CampoIndex.c_COD_TIPO_NOTA) = "1"
            Dr(Exp.CNotaCabeceraData.CampoIndex.c_IMPORTE) = 12.5R
            Dr(Exp.CNotaCabeceraData.CampoIndex.c_FECHA) = New Date(2024, 3, 5, 9, 15, 0)
            Notas.AgregarAlFinal(Dr)
        End Using
        For Each Nota As Object() In New Object()() {New Object() {7, "A1", "B2"}, New Object() {8, "C3"}}
            Using Lineas As New Tmp.CNotaLineaData(CInt(Nota(0)))
                Lineas.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                For i As Integer = 1 To Nota.Length - 1
                    Lineas.CrearFileRow(Dr)
                    Dr(Tmp.CNotaLineaData.CampoIndex.c_IDNOTA) = CInt(Nota(0))
                    Dr(Tmp.CNotaLineaData.CampoIndex.c_NUM_LINEA) = i
                    Dr(Tmp.CNotaLineaData.CampoIndex.c_COD_ARTICULO) = Nota(i)
                    Dr(Tmp.CNotaLineaData.CampoIndex.c_UNIDADES2) = 2.5D
                    Lineas.AgregarAlFinal(Dr)
                Next
            End Using
        Next

        ' The export sends the sales folder's "???" & company files: each company has its own.
        For Each Esperado As String() In New String()() {New String() {"01", "COB01.DES"}, New String() {"02", "COB02.DES", "NOC02.DES"}}
            Dim Ventas As New List(Of String)
            For Each Fichero As String In System.IO.Directory.GetFiles(Carpeta & Esperado(0) & "/venta", "???" & Esperado(0) & ".*")
                Ventas.Add(System.IO.Path.GetFileName(Fichero))
            Next
            Ventas.Sort()
            Assert.Equal(String.Join(" ", Esperado, 1, Esperado.Length - 1), String.Join(" ", Ventas.ToArray))
        Next
        Using Cobros As New Exp.CCobroData
            Cobros.AbrirFichero(True, System.IO.FileMode.Open)
            Assert.Equal(1, Cobros.NumRegs)
            Cobros.LeerAleatorio(0, Dr)
        End Using
        Assert.Equal("R02", CStr(Dr(Exp.eCobroDataColumn.c_idRecibo)).Trim)
        Assert.Equal("7", CStr(Dr(Exp.eCobroDataColumn.c_CodCliente)).Trim)
        Assert.Equal(12.5D, Dr(Exp.eCobroDataColumn.c_Importe))
        Assert.Equal(New Date(2024, 3, 5), Dr(Exp.eCobroDataColumn.c_FechaNota))
        Assert.Equal(New Date(2024, 3, 6, 10, 30, 0), Dr(Exp.eCobroDataColumn.c_Fecha))

        ' The lines of each working note are in a file of their own in the company's temporary folder.
        Assert.True(System.IO.File.Exists(Carpeta & "02/temp/NLT027.TMP"))
        Assert.True(System.IO.File.Exists(Carpeta & "02/temp/NLT028.TMP"))
        Using Lineas As New Tmp.CNotaLineaData(7)
            Lineas.AbrirFichero(True, System.IO.FileMode.Open)
            Assert.Equal(2, Lineas.NumRegs)
            Lineas.LeerAleatorio(1, Dr)
        End Using
        Assert.Equal("B2", CStr(Dr(Tmp.CNotaLineaData.CampoIndex.c_COD_ARTICULO)).Trim)
        Assert.Equal(2.5D, Dr(Tmp.CNotaLineaData.CampoIndex.c_UNIDADES2))
        Assert.False(System.IO.Directory.Exists(Carpeta & "01/temp"))
    End Sub

    <Fact>
    Public Sub LaConfiguracionQueSeSiembraLoHaceUnaSolaVez()
        Empresa01()
        ' The transfers: the company's sales zip from its sales folder, its data zip into its temp folder.
        Dim Drs As CFileRows = Nothing
        Using Transferencias As New CFileTransferData
            Transferencias.BuscarPorCodigo("02", CFileTransferData.eDireccion.e_Exportacion, Drs, True)
            Assert.Equal(1, Drs.Count)
            Assert.Equal("ven01.zip", CStr(Drs.Item(0)(CFileTransferData.CampoIndex.c_FICHERO_ORIGEN)).Trim)
            Assert.Equal(Carpeta & "01\venta\", CStr(Drs.Item(0)(CFileTransferData.CampoIndex.c_DIRECTORIO)).Trim)
            Transferencias.BuscarPorCodigo("02", CFileTransferData.eDireccion.e_Importacion, Drs, True)
            Assert.Equal("dat01.zip", CStr(Drs.Item(0)(CFileTransferData.CampoIndex.c_FICHERO_DESTINO)).Trim)
            ' The user removes the export; opening the table again does not bring it back.
            Transferencias.BuscarPorCodigo("02", CFileTransferData.eDireccion.e_Exportacion, Drs, True)
            Transferencias.AbrirFichero(True, System.IO.FileMode.Open)
            Transferencias.Borrar(Drs.Item(0))
        End Using
        Using Transferencias As New CFileTransferData
            Transferencias.BuscarPorCodigo("02", CFileTransferData.eDireccion.e_Exportacion, Drs, True)
            Assert.Equal(0, Drs.Count)
        End Using
        Assert.True(System.IO.File.Exists(Carpeta & "01/config/FTX01.CFG"))

        ' A document with no report yet gets its blank entry once, however often it is asked for.
        Dim bOk As Boolean = True
        Assert.False(CDocImprimirData.HayInforme(CDocImprimirData.eTipoDocumento.c_Nota_Carga, bOk).IsError)
        Assert.False(bOk)
        CDocImprimirData.HayInforme(CDocImprimirData.eTipoDocumento.c_Nota_Carga, bOk)
        Using Documentos As New CDocImprimirData
            Documentos.BuscarPorCodigo("21", Drs, True)
        End Using
        Assert.Equal(1, Drs.Count)
        Assert.Equal("Nota Carga", CStr(Drs.Item(0)(CDocImprimirData.CampoIndex.c_DESCRIPCION)).Trim)
    End Sub
End Class
