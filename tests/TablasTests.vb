Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Preventa.Config

''' <summary>The record file under every table, through the library's own table classes.</summary>
Public Class TablasTests
    Inherits CarpetaPrograma

    ''' <summary>
    ''' Returns the global value stored under Clave, or "?" when the key is absent; unlike the
    ''' seeding call in the test below, it passes False as the last argument.
    ''' </summary>
    Private Shared Function Leer(ByVal Clave As String) As String
        Dim Valor As String = Nothing
        Assert.False(CDatosConfigData.BuscarValor(CDatosConfigData.AmbitoTabla.eDatosGlobales, Clave, "?", Valor, False).IsError)
        Return Valor
    End Function

    <Fact>
    Public Sub UnValorSeSiembraSeGuardaYSobreviveAlReabrir()
        Dim Valor As String = Nothing
        ' The key is absent, so the default "1" is returned and also written to the file as a
        ' fixed-width record: the key padded, then the value, then CrLf.
        Assert.False(CDatosConfigData.BuscarValor(CDatosConfigData.AmbitoTabla.eDatosGlobales, "Compila", "1", Valor).IsError)
        Assert.Equal("1", Valor)
        Assert.Equal("   Compila                   1" & vbCrLf, System.IO.File.ReadAllText(Carpeta & "DAT.CFG"))

        Assert.False(CDatosConfigData.GuardarValor(CDatosConfigData.AmbitoTabla.eDatosGlobales, "Compila", "0").IsError)
        Assert.Equal("0", Leer("Compila"))
        ' 32 bytes is exactly one record with its CrLf, so the new value overwrote the record in
        ' place instead of adding a second one.
        Assert.Equal(32, New System.IO.FileInfo(Carpeta & "DAT.CFG").Length)
    End Sub

    <Fact>
    Public Sub LaInsercionOrdenadaMantieneElOrdenYRechazaDuplicados()
        ' The keys are written out of order on purpose: reading by position below proves that
        ' GuardarValor keeps the file sorted by key.
        For Each Clave As String In New String() {"CCC", "AAA", "DDD", "BBB"}
            CDatosConfigData.GuardarValor(CDatosConfigData.AmbitoTabla.eDatosGlobales, Clave, "v" & Clave)
        Next
        Using Tabla As New CDatosConfigData(CDatosConfigData.AmbitoTabla.eDatosGlobales)
            Tabla.AbrirFichero(True, System.IO.FileMode.Open)
            Dim Dr As CFileRow = Nothing
            Dim Claves As New System.Text.StringBuilder
            For i As Integer = 0 To 3
                Tabla.LeerAleatorio(i, Dr)
                Claves.Append(CStr(Dr(0)).Trim)
            Next
            Assert.Equal("AAABBBCCCDDD", Claves.ToString)

            ' The binary search matches on the key field; "CCC" is the third sorted record, so its
            ' row reports position 2.
            Tabla.ObjetoBusquedaDicotomica.Valor = "CCC"
            Dr = Nothing
            Assert.False(Tabla.BusquedaDicotomica(Tabla.ObjetoBusquedaDicotomica, Dr).IsError)
            Assert.Equal(2, Dr.Posicion)
            Assert.Equal("vCCC", CStr(Dr(1)).Trim)

            Tabla.ObjetoBusquedaDicotomica.Valor = "BBC"
            ' A key between existing ones ("BBC" falls between BBB and CCC) is not an error; it
            ' just leaves Dr as Nothing.
            Tabla.BusquedaDicotomica(Tabla.ObjetoBusquedaDicotomica, Dr)
            Assert.Null(Dr)

            Tabla.CrearFileRow(Dr)
            Dr(0) = "BBB" : Dr(1) = "otro"
            Tabla.ObjetoBusquedaDicotomica.Valor = "BBB"
            ' Inserting a key that already exists returns no error but adds nothing: the count
            ' stays 4, and BBB keeps its first value "vBBB".
            Assert.False(Tabla.InsertarOrdenado(Dr, Tabla.ObjetoBusquedaDicotomica, False).IsError)
            Assert.Equal(4, Tabla.NumRegs)
        End Using
        Assert.Equal("vBBB", Leer("BBB"))
    End Sub

    <Fact>
    Public Sub BorrarQuitaElRegistroYLeerFueraDelFicheroNoDaFila()
        For Each Clave As String In New String() {"AAA", "BBB", "CCC"}
            CDatosConfigData.GuardarValor(CDatosConfigData.AmbitoTabla.eDatosGlobales, Clave, Clave)
        Next
        Using Tabla As New CDatosConfigData(CDatosConfigData.AmbitoTabla.eDatosGlobales)
            Tabla.AbrirFichero(True, System.IO.FileMode.Open)
            Dim Dr As CFileRow = Nothing
            Tabla.LeerAleatorio(1, Dr)
            ' Deleting position 1 (BBB) moves the later records down, so CCC is read at position 1
            ' afterwards.
            Assert.False(Tabla.Borrar(Dr).IsError)
            Assert.Equal(2, Tabla.NumRegs)
            Tabla.LeerAleatorio(1, Dr)
            Assert.Equal("CCC", CStr(Dr(0)).Trim)

            ' Positions past the end (2 with only two records left) or below zero are not errors;
            ' they return no row.
            Assert.False(Tabla.LeerAleatorio(2, Dr).IsError)
            Assert.Null(Dr)
            Assert.False(Tabla.LeerAleatorio(-1, Dr).IsError)
            Assert.Null(Dr)
        End Using
        ' 64 bytes is two 32-byte records, so the delete shrank the file instead of leaving a gap.
        Assert.Equal(64, New System.IO.FileInfo(Carpeta & "DAT.CFG").Length)
        Assert.Equal("?", Leer("BBB"))
    End Sub

    <Fact>
    Public Sub LaEmpresaYElAgentePorDefectoDanCarpetasYNombresDeFichero()
        Assert.False(CAgenteData.CargarAgente().IsError)
        Assert.Equal("001", CAgenteData.CodigoAgente)
        Dim Nombre As String = "FIN01.DES"
        ' The agent code is inserted before the extension: "FIN01.DES" becomes "FIN01001.DES".
        CAgenteData.AddCodigoToFileName(Nombre)
        Assert.Equal("FIN01001.DES", Nombre)
        Dim bOk As Boolean
        CAgenteData.EsFicheroDeAgente("ART01001.DAT", bOk)
        Assert.True(bOk)
        CAgenteData.EsFicheroDeAgente("ART01002.DAT", bOk)
        Assert.False(bOk)

        Dim Empresa As CFileRow = Nothing
        Using Tabla As New CEmpresaData
            Assert.False(Tabla.BuscarPorCodigo("01", Empresa, True).IsError)
        End Using
        ' Setting the shared company row determines the company code, its folders (which are
        ' created, as checked with forward slashes below) and file names such as "FTX01".
        CEmpresaData.Empresa = Empresa
        Assert.Equal("01", CEmpresaData.CodigoEmpresa)
        Assert.Equal(Carpeta & "01\datos\", CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_DATOS))
        Assert.True(System.IO.Directory.Exists(Carpeta & "01/datos"))
        Assert.Equal("FTX01", CFileTransferData.NombreFichero)
        Assert.Equal("12.50", CEmpresaData.FormatImporte(12.5D))

        Dim Texto As String = Nothing, Numero As Integer
        CContadorData.GetValor(CContadorData.CodContador.c_CONTADOR_STOCK, Texto, Numero)
        Assert.Equal(1, Numero)
        ' Trace: the first read gives 1; after SetValor with 1, the next read gives "2", stored in
        ' the company's CNT01.CFG.
        Assert.False(CContadorData.SetValor(CContadorData.CodContador.c_CONTADOR_STOCK, Numero).IsError)
        CContadorData.GetValor(CContadorData.CodContador.c_CONTADOR_STOCK, Texto, Numero)
        Assert.Equal("2", Texto)
        Assert.True(System.IO.File.Exists(Carpeta & "01/config/CNT01.CFG"))
    End Sub
End Class
