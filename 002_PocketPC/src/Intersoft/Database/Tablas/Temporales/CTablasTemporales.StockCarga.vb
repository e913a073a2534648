Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Database.Indices
Imports PocketPC.Intersoft.Database.Tablas
Imports PocketPC.Intersoft.Database.Tablas.Definicion
Imports PocketPC.Intersoft.Errors
Imports System.IO
Imports PocketPC.Intersoft.Preventa.Config

Namespace Intersoft.Database.Tablas.Temporales

    '----------------------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------------------
    '	STOCK - Tabla del Stock de cada Vendedor del que hemos descargado la informacion
    '----------------------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------------------
    '-------------------------------------------------
    Public Class CStockData

        Inherits CFileTable

#Region "Definicion de Campos"

        'Definimos las columnas de la tabla
        Public Enum CampoIndex As Integer

            ''' <summary>
            ''' Each stock type owns three consecutive columns, one each for units 1, 2 and 3. Code
            ''' reaches the second and third by adding 1 and 2 to the first, so each group must stay
            ''' contiguous and in this order.
            ''' </summary>
            c_COD_ARTICULO = 0              'Codigo del articulo
            c_NOMBRE = 1                    'Nombre del articulo

            'Stock inicial de mercancia
            c_INICIAL1 = 2                  'Stock inicial en el vihiculo
            c_INICIAL2 = 3                  'Stock inicial en el vihiculo
            c_INICIAL3 = 4                  'Stock inicial en el vihiculo

            'Cargas de mercancia en el vehiculo
            c_CARGA1 = 5                    'Cargas hechas durante el dia
            c_CARGA2 = 6                    'Cargas hechas durante el dia
            c_CARGA3 = 7                    'Cargas hechas durante el dia

            'Ventas de productos que no han sido entregados
            c_VENTA1 = 8                    'Cantidad de mercancia vendida
            c_VENTA2 = 9                    'Cantidad de mercancia vendida
            c_VENTA3 = 10                   'Cantidad de mercancia vendida

            'Devoluciones de mecancia
            c_DEVOLUCION1 = 11
            c_DEVOLUCION2 = 12
            c_DEVOLUCION3 = 13

            'Defectuoso
            c_DEFECTUOSO1 = 14
            c_DEFECTUOSO2 = 15
            c_DEFECTUOSO3 = 16

            'Caducado
            c_CADUCADO1 = 17
            c_CADUCADO2 = 18
            c_CADUCADO3 = 19

            'Abono
            c_ABONO1 = 20
            c_ABONO2 = 21
            c_ABONO3 = 22

            'Inventario
            c_INVENTARIO1 = 23
            c_INVENTARIO2 = 24
            c_INVENTARIO3 = 25

        End Enum

        ''' <summary>
        ''' These values are not column indices. GetIndexPorTipoStock maps each one to the first
        ''' column of its three-column group.
        ''' </summary>
        Public Enum eTipoStock As Integer
            c_Inicial = 0
            c_Carga = 1
            c_Venta = 2
            c_Devolucion = 3
            c_Defectuoso = 4
            c_Caducado = 5
            c_Abono = 6
            c_Inventario = 7
        End Enum

#End Region

#Region "Definiciones para el Fichero"

        Public Shared ReadOnly Property Directorio() As String
            Get
                ' The stock file shares the temporary directory with the load and load header
                ' files.
                Return CTablasTemporales.Dir
            End Get
        End Property
        Public Shared ReadOnly Property NombreFichero() As String
            Get
                Return CConfigDir.NombreFichero(m_NombreFichero, False)
            End Get
        End Property

        Protected Shared m_ExtensionFichero As String = "TMP"
        Protected Shared m_NombreFichero As String = "STK"

#End Region

        ''' <summary>
        ''' One search object is reused by every BuscarPorCodigo call, and each call overwrites its
        ''' Valor before searching.
        ''' </summary>
        Protected m_BusquedaCodigo As CBusquedaCampo

        Public ReadOnly Property ObjetoBusquedaDicotomica() As CBusquedaCampo
            Get
                Return m_BusquedaCodigo
            End Get
        End Property

        Public Sub New()
            ' The base table is built from the temporary directory, the configured file name and
            ' the TMP extension.
            MyBase.New(Directorio, NombreFichero, m_ExtensionFichero, False)

            Dim errLoc As New CErrorDesc

            'Definimos la estructura del fichero

            ReDim m_Columnas(26)
            'Definimos cada columna
            m_Columnas(CampoIndex.c_COD_ARTICULO) = New CFileColumn(CampoIndex.c_COD_ARTICULO, 0, 18, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
            ' Every column starts where the previous one ends, so the code takes bytes 0 to 18,
            ' the name 18 to 48, and the first quantity starts at 48.
            m_Columnas(CampoIndex.c_NOMBRE) = New CFileColumn(CampoIndex.c_NOMBRE, 18, 30, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)
            'Unidades que han entrado en el almacen
            m_Columnas(CampoIndex.c_INICIAL1) = New CFileColumn(CampoIndex.c_INICIAL1, 48, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
            ' Quantity column i (2 to 25) starts at 48 + (i - 2) * 8. For example, c_ABONO1 (20)
            ' starts at 48 + 18 * 8 = 192.
            m_Columnas(CampoIndex.c_INICIAL2) = New CFileColumn(CampoIndex.c_INICIAL2, 56, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
            m_Columnas(CampoIndex.c_INICIAL3) = New CFileColumn(CampoIndex.c_INICIAL3, 64, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
            'Unidades que hemos cargado
            m_Columnas(CampoIndex.c_CARGA1) = New CFileColumn(CampoIndex.c_CARGA1, 72, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
            m_Columnas(CampoIndex.c_CARGA2) = New CFileColumn(CampoIndex.c_CARGA2, 80, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
            m_Columnas(CampoIndex.c_CARGA3) = New CFileColumn(CampoIndex.c_CARGA3, 88, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
            'Unidades que hemos vendido
            m_Columnas(CampoIndex.c_VENTA1) = New CFileColumn(CampoIndex.c_VENTA1, 96, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
            m_Columnas(CampoIndex.c_VENTA2) = New CFileColumn(CampoIndex.c_VENTA2, 104, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
            m_Columnas(CampoIndex.c_VENTA3) = New CFileColumn(CampoIndex.c_VENTA3, 112, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
            'Devoluciones
            m_Columnas(CampoIndex.c_DEVOLUCION1) = New CFileColumn(CampoIndex.c_DEVOLUCION1, 120, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
            ' c_DEVOLUCION1 + 1 and + 2 are the indices of c_DEVOLUCION2 and c_DEVOLUCION3, and
            ' the same holds for the groups below.
            m_Columnas(CampoIndex.c_DEVOLUCION1 + 1) = New CFileColumn(CampoIndex.c_DEVOLUCION1 + 1, 128, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
            m_Columnas(CampoIndex.c_DEVOLUCION1 + 2) = New CFileColumn(CampoIndex.c_DEVOLUCION1 + 2, 136, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)

            'Defectuoso
            m_Columnas(CampoIndex.c_DEFECTUOSO1) = New CFileColumn(CampoIndex.c_DEFECTUOSO1, 144, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
            m_Columnas(CampoIndex.c_DEFECTUOSO1 + 1) = New CFileColumn(CampoIndex.c_DEFECTUOSO1 + 1, 152, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
            m_Columnas(CampoIndex.c_DEFECTUOSO1 + 2) = New CFileColumn(CampoIndex.c_DEFECTUOSO1 + 2, 160, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
            'Caducado
            m_Columnas(CampoIndex.c_CADUCADO1) = New CFileColumn(CampoIndex.c_CADUCADO1, 168, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
            m_Columnas(CampoIndex.c_CADUCADO1 + 1) = New CFileColumn(CampoIndex.c_CADUCADO1 + 1, 176, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
            m_Columnas(CampoIndex.c_CADUCADO1 + 2) = New CFileColumn(CampoIndex.c_CADUCADO1 + 2, 184, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
            'Abono
            m_Columnas(CampoIndex.c_ABONO1) = New CFileColumn(CampoIndex.c_ABONO1, 192, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
            m_Columnas(CampoIndex.c_ABONO1 + 1) = New CFileColumn(CampoIndex.c_ABONO1 + 1, 200, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
            m_Columnas(CampoIndex.c_ABONO1 + 2) = New CFileColumn(CampoIndex.c_ABONO1 + 2, 208, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
            'Inventario
            m_Columnas(CampoIndex.c_INVENTARIO1) = New CFileColumn(CampoIndex.c_INVENTARIO1, 216, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
            m_Columnas(CampoIndex.c_INVENTARIO1 + 1) = New CFileColumn(CampoIndex.c_INVENTARIO1 + 1, 224, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
            ' The last quantity column ends at byte 232 + 8 = 240.
            m_Columnas(CampoIndex.c_INVENTARIO1 + 2) = New CFileColumn(CampoIndex.c_INVENTARIO1 + 2, 232, 8, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)

            'Sacamos el tama¤o de registro
            TamanoRegistro(m_TamanoReg)

            '**********************************************************************
            'Creamos los indices
            ReDim m_DBIndex(1)

            'Creamos el Indice
            m_DBIndex(0) = New CClusteredIndex(Me)

            'Definimos todos los objetos de Busqueda
            m_BusquedaCodigo = New CBusquedaCampo(m_Columnas(CampoIndex.c_COD_ARTICULO))
        End Sub

        ''' <summary>
        ''' Finds the first stock row whose article code equals Codigo. When bAbrirFichero is False,
        ''' the caller must already have the file open.
        ''' </summary>
        Public Function BuscarPorCodigo(ByVal Codigo As String, ByRef dr As CFileRow, Optional ByVal bAbrirFichero As Boolean = False) As IErrorDesc
            Dim errLoc As New CErrorDesc

            If bAbrirFichero Then
                ' OpenOrCreate creates the stock file if it is absent, so a first search on a new
                ' device does not fail on a missing file. If the open fails, the method returns
                ' before searching.
                errLoc = Me.AbrirFichero(True, FileMode.OpenOrCreate)
                If errLoc.IsError Then Return errLoc
            End If

            m_BusquedaCodigo.Valor = Codigo
            ' BuscarPrimero on the clustered index relies on the rows being sorted by article
            ' code, which InsertarOrdenado keeps true.
            errLoc = m_DBIndex(0).BuscarPrimero(m_BusquedaCodigo, dr)

            ' The file is closed only when this call opened it, and the search result is still
            ' returned after closing.
            If bAbrirFichero Then Me.CerrarFichero()

            Return errLoc
        End Function

        ''' <summary>
        ''' Returns the first column of the type's group. Callers reach units 2 and 3 by adding 1
        ''' and 2.
        ''' </summary>
        Public Shared Function GetIndexPorTipoStock(ByVal Tipo As eTipoStock) As CampoIndex

            Dim iIndexRet As CampoIndex

            Select Case Tipo
                Case eTipoStock.c_Abono
                    iIndexRet = CampoIndex.c_ABONO1

                Case eTipoStock.c_Caducado
                    iIndexRet = CampoIndex.c_CADUCADO1

                Case eTipoStock.c_Carga
                    iIndexRet = CampoIndex.c_CARGA1

                Case eTipoStock.c_Defectuoso
                    iIndexRet = CampoIndex.c_DEFECTUOSO1

                Case eTipoStock.c_Devolucion
                    iIndexRet = CampoIndex.c_DEVOLUCION1

                Case eTipoStock.c_Inicial
                    iIndexRet = CampoIndex.c_INICIAL1

                Case eTipoStock.c_Inventario
                    iIndexRet = CampoIndex.c_INVENTARIO1

                Case eTipoStock.c_Venta
                    iIndexRet = CampoIndex.c_VENTA1

            End Select

            ' A value outside eTipoStock matches no Case, so iIndexRet stays 0, which is
            ' c_COD_ARTICULO.
            Return iIndexRet
        End Function

        '*******************************************************************************
        '*******************************************************************************
        'Aqui van las funciones de negocio
        '*******************************************************************************
        '*******************************************************************************
        Public Function IncrementarUnidades(ByVal CodArticulo As String, ByVal Tipo As eTipoStock, ByVal Unidad1 As Decimal, ByVal Unidad2 As Decimal, ByVal Unidad3 As Decimal) As CErrorDesc
            'Vamos a incrementar las Unidades del articulo, o creamos su entrada

            Dim Err As New CErrorDesc
            ' IncrementarUnidades adds the three unit amounts to the chosen type's columns, or
            ' creates the article's stock row when none exists. It calls BuscarPorCodigo without
            ' opening, so the caller must have the stock file open.
            Dim ArticuloData As Importacion.CArticuloData
            Dim drStock, drArticulo As CFileRow
            Dim Busqueda As CBusquedaCampo
            Dim Msg As String

            ' The message identifies the call and its type and units in any error published by the
            ' Catch below.
            Msg = Me.GetType.Name & "::IncrementarUnidades('" & Tipo.ToString & "', '" & Unidad1.ToString & "', '" & Unidad2.ToString & "', '" & Unidad3.ToString & "')"

            Try
                'Buscamos el registro de Stock con ese codigo
                Err = BuscarPorCodigo(CodArticulo, drStock)
                ' A search error ends the method before any row is created or changed.
                If Err.IsError Then Return Err

                'Si no existe el registro de stock, entonces debemos crear uno nuevo
                If drStock Is Nothing Then

                    'Ahora buscamos el nombre del articulo
                    ArticuloData = New Importacion.CArticuloData
                    ' Passing True makes the article table open and close its own file inside this
                    ' call.
                    Err = ArticuloData.BuscarPorCodigo(CodArticulo, drArticulo, True)
                    If Err.IsError Then Return Err

                    'Si el articulo no es valido saltamos
                    If drArticulo Is Nothing Then
                        ' An unknown article code writes no stock row. The Catch below publishes
                        ' this exception into Err, and that Err is returned.
                        Throw New Exception("El Articulo con codigo: '" & CodArticulo & "' no se encuentra en la tabla")
                    End If

                    'Creamos el registro de stock
                    Err = CrearFileRow(drStock)
                    ' If the row cannot be created, nothing is inserted.
                    If Err.IsError Then Return Err

                    'Seteamos la descripcion y el codigo
                    drStock.Value(CampoIndex.c_NOMBRE) = drArticulo.Value(Importacion.CArticuloData.CampoIndex.c_NOMBRE)
                    ' The name is copied from the article table only when the row is created.
                    ' Later increments never refresh it.
                    drStock.Value(CampoIndex.c_COD_ARTICULO) = CodArticulo

                    ' Only the chosen type's three columns are set here. All other columns keep
                    ' whatever CrearFileRow gave them.
                    Select Case Tipo

                        Case eTipoStock.c_Abono
                            'Abono
                            drStock.Value(CampoIndex.c_ABONO1) = Unidad1
                            drStock.Value(CampoIndex.c_ABONO1 + 1) = Unidad2
                            drStock.Value(CampoIndex.c_ABONO1 + 2) = Unidad3

                        Case eTipoStock.c_Caducado
                            'Caducado 1
                            drStock.Value(CampoIndex.c_CADUCADO1) = Unidad1
                            drStock.Value(CampoIndex.c_CADUCADO1 + 1) = Unidad2
                            drStock.Value(CampoIndex.c_CADUCADO1 + 2) = Unidad3

                        Case eTipoStock.c_Carga
                            'Carga 1
                            drStock.Value(CampoIndex.c_CARGA1) = Unidad1
                            drStock.Value(CampoIndex.c_CARGA1 + 1) = Unidad2
                            drStock.Value(CampoIndex.c_CARGA1 + 2) = Unidad3

                        Case eTipoStock.c_Defectuoso
                            'Defectuoso 1
                            drStock.Value(CampoIndex.c_DEFECTUOSO1) = Unidad1
                            drStock.Value(CampoIndex.c_DEFECTUOSO1 + 1) = Unidad2
                            drStock.Value(CampoIndex.c_DEFECTUOSO1 + 2) = Unidad3

                        ' A return is also added to the sales columns, and the existing-row branch
                        ' does the same.
                        Case eTipoStock.c_Devolucion
                            'Devolucion 1
                            drStock.Value(CampoIndex.c_DEVOLUCION1) = Unidad1
                            drStock.Value(CampoIndex.c_DEVOLUCION1 + 1) = Unidad2
                            drStock.Value(CampoIndex.c_DEVOLUCION1 + 2) = Unidad3
                            'Ademas indicamos que sigue formando parte del stock del vendedor
                            drStock.Value(CampoIndex.c_VENTA1) = Unidad1
                            drStock.Value(CampoIndex.c_VENTA1 + 1) = Unidad2
                            drStock.Value(CampoIndex.c_VENTA1 + 2) = Unidad3

                        Case eTipoStock.c_Inicial
                            'Stock Inicial
                            drStock.Value(CampoIndex.c_INICIAL1) = Unidad1
                            drStock.Value(CampoIndex.c_INICIAL1 + 1) = Unidad2
                            drStock.Value(CampoIndex.c_INICIAL1 + 2) = Unidad3

                        Case eTipoStock.c_Inventario
                            'Inventario
                            drStock.Value(CampoIndex.c_INVENTARIO1) = Unidad1
                            drStock.Value(CampoIndex.c_INVENTARIO1 + 1) = Unidad2
                            drStock.Value(CampoIndex.c_INVENTARIO1 + 2) = Unidad3

                        Case eTipoStock.c_Venta
                            'Venta
                            drStock.Value(CampoIndex.c_VENTA1) = Unidad1
                            drStock.Value(CampoIndex.c_VENTA1 + 1) = Unidad2
                            drStock.Value(CampoIndex.c_VENTA1 + 2) = Unidad3
                    End Select

                    'A¤adimos el registro
                    Busqueda = New CBusquedaCampo(Columnas(0))
                    ' The code column is the search key, so the new row is inserted at its sorted
                    ' position and later binary searches still find it.
                    Busqueda.Valor = CodArticulo
                    Err = InsertarOrdenado(drStock, Busqueda, False)
                    ' On an insert error, the row built above is not kept.
                    If Err.IsError Then Return Err

                Else

                    'El registro existe, incrementamos la cantidad de unidades
                    Select Case Tipo

                        ' Each amount is added to the stored value. For example, Abono 2, 0, 1
                        ' plus 3, 0, 0 gives 5, 0, 1.
                        Case eTipoStock.c_Abono
                            'Abono
                            drStock.Value(CampoIndex.c_ABONO1) = drStock.Value(CampoIndex.c_ABONO1) + Unidad1
                            drStock.Value(CampoIndex.c_ABONO1 + 1) = drStock.Value(CampoIndex.c_ABONO1 + 1) + Unidad2
                            drStock.Value(CampoIndex.c_ABONO1 + 2) = drStock.Value(CampoIndex.c_ABONO1 + 2) + Unidad3

                        Case eTipoStock.c_Caducado
                            'Caducado 1
                            drStock.Value(CampoIndex.c_CADUCADO1) = drStock.Value(CampoIndex.c_CADUCADO1) + Unidad1
                            drStock.Value(CampoIndex.c_CADUCADO1 + 1) = drStock.Value(CampoIndex.c_CADUCADO1 + 1) + Unidad2
                            drStock.Value(CampoIndex.c_CADUCADO1 + 2) = drStock.Value(CampoIndex.c_CADUCADO1 + 2) + Unidad3

                        Case eTipoStock.c_Carga
                            'Carga 1
                            drStock.Value(CampoIndex.c_CARGA1) = drStock.Value(CampoIndex.c_CARGA1) + Unidad1
                            drStock.Value(CampoIndex.c_CARGA1 + 1) = drStock.Value(CampoIndex.c_CARGA1 + 1) + Unidad2
                            drStock.Value(CampoIndex.c_CARGA1 + 2) = drStock.Value(CampoIndex.c_CARGA1 + 2) + Unidad3

                        Case eTipoStock.c_Defectuoso
                            'Defectuoso 1
                            drStock.Value(CampoIndex.c_DEFECTUOSO1) = drStock.Value(CampoIndex.c_DEFECTUOSO1) + Unidad1
                            drStock.Value(CampoIndex.c_DEFECTUOSO1 + 1) = drStock.Value(CampoIndex.c_DEFECTUOSO1 + 1) + Unidad2
                            drStock.Value(CampoIndex.c_DEFECTUOSO1 + 2) = drStock.Value(CampoIndex.c_DEFECTUOSO1 + 2) + Unidad3

                        ' Return units come negative: a row with Venta 5, 0, 2 receiving a return
                        ' of -1, 0, 0 gets Devolucion -1 and Venta 4, 0, 2.
                        Case eTipoStock.c_Devolucion
                            'Devolucion 1
                            drStock.Value(CampoIndex.c_DEVOLUCION1) = drStock.Value(CampoIndex.c_DEVOLUCION1) + Unidad1
                            drStock.Value(CampoIndex.c_DEVOLUCION1 + 1) = drStock.Value(CampoIndex.c_DEVOLUCION1 + 1) + Unidad2
                            drStock.Value(CampoIndex.c_DEVOLUCION1 + 2) = drStock.Value(CampoIndex.c_DEVOLUCION1 + 2) + Unidad3
                            'Ademas indicamos que sigue formando parte del stock del vendedor
                            drStock.Value(CampoIndex.c_VENTA1) = drStock.Value(CampoIndex.c_VENTA1) + Unidad1
                            drStock.Value(CampoIndex.c_VENTA1 + 1) = drStock.Value(CampoIndex.c_VENTA1 + 1) + Unidad2
                            drStock.Value(CampoIndex.c_VENTA1 + 2) = drStock.Value(CampoIndex.c_VENTA1 + 2) + Unidad3

                        Case eTipoStock.c_Inicial
                            'Stock Inicial
                            drStock.Value(CampoIndex.c_INICIAL1) = drStock.Value(CampoIndex.c_INICIAL1) + Unidad1
                            drStock.Value(CampoIndex.c_INICIAL1 + 1) = drStock.Value(CampoIndex.c_INICIAL1 + 1) + Unidad2
                            drStock.Value(CampoIndex.c_INICIAL1 + 2) = drStock.Value(CampoIndex.c_INICIAL1 + 2) + Unidad3

                        Case eTipoStock.c_Inventario
                            'Inventario
                            drStock.Value(CampoIndex.c_INVENTARIO1) = drStock.Value(CampoIndex.c_INVENTARIO1) + Unidad1
                            drStock.Value(CampoIndex.c_INVENTARIO1 + 1) = drStock.Value(CampoIndex.c_INVENTARIO1 + 1) + Unidad2
                            drStock.Value(CampoIndex.c_INVENTARIO1 + 2) = drStock.Value(CampoIndex.c_INVENTARIO1 + 2) + Unidad3

                        Case eTipoStock.c_Venta
                            'Venta
                            drStock.Value(CampoIndex.c_VENTA1) = drStock.Value(CampoIndex.c_VENTA1) + Unidad1
                            drStock.Value(CampoIndex.c_VENTA1 + 1) = drStock.Value(CampoIndex.c_VENTA1 + 1) + Unidad2
                            drStock.Value(CampoIndex.c_VENTA1 + 2) = drStock.Value(CampoIndex.c_VENTA1 + 2) + Unidad3

                    End Select

                    'Modificamos el registro
                    Err = Modificar(drStock)
                    ' The changed row is written back only after all three columns of the group
                    ' have been updated.
                    If Err.IsError Then Return Err

                End If

            Catch ex As Exception
                ' Exceptions are published into Err rather than rethrown, so callers must check
                ' the returned IsError.
                Err.Publish(ex, Msg)
            Finally
                ' ArticuloData is created only in the new-row branch. This Finally also runs after
                ' the early Returns inside the Try, so the article table is disposed on every path
                ' that created it.
                If Not ArticuloData Is Nothing Then
                    ArticuloData.Dispose()
                    ArticuloData = Nothing
                End If
            End Try

            Return Err
        End Function


    End Class
    '----------------------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------------------
    '	CARGAS del dia.
    '-
    '	Son ficheros que salvan la carga del dia
    '	Tiene dos tablas, un fichero con las cabeceras de carga de mercancia
    '	y otro fichero con las lineas de la carga, separados por Fechas
    '----------------------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------------------
    Public Class CCargaLineaData : Inherits CFileTable

        ''' <summary>
        ''' These values form part of the file name in the constructor, and TipoNotaCarga turns them
        ''' into the one-character code stored in c_COD_TIPO_CARGA.
        ''' </summary>
        Public Enum eTipoCarga As Integer
            c_Carga = 1
            c_Descarga = 2
            c_Inventario = 3
            c_Pedido_Almacen = 4
            c_Carga_Desde_Camion = 5
            c_Descarga_Desde_Camion = 6
        End Enum

        '-------------------------------------------------

        Public Shared Function TipoNotaCarga(ByVal TipoCarga As eTipoCarga) As String

            ' Each code is the enum's own number as a single character, so it fits the width-1
            ' c_COD_TIPO_CARGA column.
            Select Case TipoCarga
                Case eTipoCarga.c_Carga
                    Return "1"
                Case eTipoCarga.c_Descarga
                    Return "2"
                Case eTipoCarga.c_Inventario
                    Return "3"
                Case eTipoCarga.c_Pedido_Almacen
                    Return "4"
                Case eTipoCarga.c_Carga_Desde_Camion
                    Return "5"
                Case eTipoCarga.c_Descarga_Desde_Camion
                    Return "6"
                Case Else
                    ' A value outside eTipoCarga gives "0".
                    Return "0"
            End Select

        End Function

        ' ------------------------------------------------------------------
        ' Campos de la tabla
        ' ------------------------------------------------------------------
        Public Enum CampoIndex As Integer

            'Detalle de la carga 
            c_NUM_CARGA = 0             'Identificador unico de la carga (se podria usar la fecha y hora)
            ''' <summary>
            ''' The header fields 0 to 4 are stored in every line row, so each row carries its load
            ''' number, type, agent, date and observations.
            ''' </summary>
            c_COD_TIPO_CARGA = 1        'Tipo de carga (Carga - Descarga - etc...)
            c_COD_AGENTE = 2            'Codigo del Vendedor que efectua la carga
            c_FECHA = 3                 'Fecha en formato YYYYMMDD
            ''' <summary>
            ''' The observations column is 60 characters wide, which is where this limit comes from.
            ''' </summary>
            c_OBSERVACIONES = 4         'Observaciones de la carga (¨¨PRECAUCION: El campo no puede tener mas de 60 caracteres¨¨)

            'Datos de cada linea de la carga
            c_COD_ARTICULO = 5          'Codigo del Articulo que se carga
            c_NOMBRE = 6                'Nombre del Articulo para agilizza las busquedas
            c_UNIDADES_1 = 7            'Unidades Formato 1 (Fardo - Caja - Cartoncito)
            c_UNIDADES_2 = 8            'Unidades Formato 2 (Caja - Fardos - Cartones)
            c_UNIDADES_3 = 9            'Unidades Formato 3 (Unidades - Fardos - Cajas)
            c_OBSERVACIONES_LINEA = 10  'Observaciones por Linea
            'Campos de existencias actuales
            c_EXISTENCIAS_1 = 11        'Existencias en la carga de mercancia
            c_EXISTENCIAS_2 = 12        'Existencias en la carga de mercancia
            c_EXISTENCIAS_3 = 13        'Existencias en la carga de mercancia

        End Enum

        ' ------------------------------------------------------------------
        ' Definiciones para el Fichero
        ' ------------------------------------------------------------------
        Public Shared ReadOnly Property Directorio() As String
            Get
                ' Load lines share the temporary directory with the stock and load header files.
                Return CTablasTemporales.Dir
            End Get
        End Property
        Public Shared ReadOnly Property NombreFichero() As String
            Get
                Return CConfigDir.NombreFichero(m_NombreFichero, False)
            End Get
        End Property
        ''' <summary>
        ''' This extension is lowercase, unlike the TMP used by the stock and header files.
        ''' </summary>
        Protected Shared m_ExtensionFichero As String = "tmp"
        Protected Shared m_NombreFichero As String = "CAR"

        Public Sub New(ByVal TipoCarga As eTipoCarga)
            ' The type number is appended to the configured name, so every load type has its own
            ' file. For example, a c_Descarga table uses the configured name followed by "2".
            MyBase.New(Directorio, NombreFichero & CInt(TipoCarga), m_ExtensionFichero, False)

            Dim errLoc As New CErrorDesc


            'Definimos la estructura del fichero

            ReDim m_Columnas(14)
            'Definimos cada columna
            m_Columnas(CampoIndex.c_NUM_CARGA) = New CFileColumn(CampoIndex.c_NUM_CARGA, 0, 10, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)
            ' The type code is one character wide, which holds the codes from TipoNotaCarga.
            m_Columnas(CampoIndex.c_COD_TIPO_CARGA) = New CFileColumn(CampoIndex.c_COD_TIPO_CARGA, 10, 1, DbType.String, False, "", CFileColumn.eAlineacion.Izquierda)
            m_Columnas(CampoIndex.c_COD_AGENTE) = New CFileColumn(CampoIndex.c_COD_AGENTE, 11, 3, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
            ' The date occupies 16 characters, from byte 14 to 30.
            m_Columnas(CampoIndex.c_FECHA) = New CFileColumn(CampoIndex.c_FECHA, 14, 16, DbType.DateTime, True, "", CFileColumn.eAlineacion.Izquierda)
            m_Columnas(CampoIndex.c_OBSERVACIONES) = New CFileColumn(CampoIndex.c_OBSERVACIONES, 30, 60, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)

            ' Line data starts at byte 90, right after the 60-character observations that begin at
            ' 30.
            m_Columnas(CampoIndex.c_COD_ARTICULO) = New CFileColumn(CampoIndex.c_COD_ARTICULO, 90, 18, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
            m_Columnas(CampoIndex.c_NOMBRE) = New CFileColumn(CampoIndex.c_NOMBRE, 108, 30, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
            ' Unit and existence columns here are 7 wide, one less than the stock file's 8.
            m_Columnas(CampoIndex.c_UNIDADES_1) = New CFileColumn(CampoIndex.c_UNIDADES_1, 138, 7, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
            m_Columnas(CampoIndex.c_UNIDADES_2) = New CFileColumn(CampoIndex.c_UNIDADES_2, 145, 7, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
            m_Columnas(CampoIndex.c_UNIDADES_3) = New CFileColumn(CampoIndex.c_UNIDADES_3, 152, 7, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
            m_Columnas(CampoIndex.c_OBSERVACIONES_LINEA) = New CFileColumn(CampoIndex.c_OBSERVACIONES_LINEA, 159, 60, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)
            m_Columnas(CampoIndex.c_EXISTENCIAS_1) = New CFileColumn(CampoIndex.c_EXISTENCIAS_1, 219, 7, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
            m_Columnas(CampoIndex.c_EXISTENCIAS_2) = New CFileColumn(CampoIndex.c_EXISTENCIAS_2, 226, 7, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)
            ' The last column ends at byte 233 + 7 = 240.
            m_Columnas(CampoIndex.c_EXISTENCIAS_3) = New CFileColumn(CampoIndex.c_EXISTENCIAS_3, 233, 7, DbType.Decimal, True, "0", CFileColumn.eAlineacion.Derecha)

            'Sacamos el tama¤o de registro
            TamanoRegistro(m_TamanoReg)
        End Sub
        '-------------------------------------------------
    End Class

    '----------------------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------------------
    '	CABECERAS DE LAS CARGAS
    '
    '	En este fichero esta la cabecera de la carga
    '	Solo tiene la fecha en la que se efectuo (aunque la carga se verifique con
    '	la cabecera, se comprueba tambien que la fecha de la carga sea igual al nombre del
    '	fichero. Tambien sirve de indice.
    '   --NOTA --- Por motivos de tiempos se usa para ganar velocidad en la comprobacion
    '   de VENTAS. Aqui es el unico sitio donde se usa, y se podia quitar, pero 
    '   al quitarlo, se sufria un bajonazo terrorifico en velocidad cuando se hacian
    '   las 3 cargas. Moraleja: Hay que mirar que es lo que se puede quitar del codigo
    '   por necesidades, exceptuando el tiempo de desarrolo.
    '----------------------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------------------
    Public Class CCabeceraCargaData : Inherits CFileTable

        ''' <summary>
        ''' No constructor or method shown in this class sets this search field.
        ''' </summary>
        Protected m_BusquedaCodigo As CBusquedaCampo

        ''' <summary>
        ''' Builds the table on a directory, name and extension given by the caller instead of the
        ''' default CCA.TMP. It uses the same column layout.
        ''' </summary>
        Public Sub New(ByVal strDir As String, ByVal strFichero As String, ByVal strExtension As String)
            MyBase.New(strDir, strFichero, strExtension, False)

            Inicializar()
        End Sub

        ' ------------------------------------------------------------------
        ' Definiciones para el Fichero
        ' ------------------------------------------------------------------
        Public Shared ReadOnly Property Directorio() As String
            Get
                ' Load headers share the temporary directory with the stock and load line files.
                Return CTablasTemporales.Dir
            End Get
        End Property
        Public Shared ReadOnly Property NombreFichero() As String
            Get
                Return CConfigDir.NombreFichero(m_NombreFichero, False)
            End Get
        End Property

        Protected Shared m_ExtensionFichero As String = "TMP"
        Protected Shared m_NombreFichero As String = "CCA"

#Region "Definicion de Campos"

        'Definimos las columnas de la tabla
        Public Enum CampoIndex As Integer

            ''' <summary>
            ''' c_Fecha uses the same 16-character width as the load lines' c_FECHA.
            ''' </summary>
            c_Fecha = 0                     'Fecha de la tabla en formato LongTime
            c_Numero = 1                    'Numero de DB que hemos seleccionado
            c_SinUsar = 2                   'Para soportar muchos Web DB

        End Enum


#End Region

        ''' <summary>
        ''' Builds the table on the default file: the temporary directory, the configured CCA name
        ''' and the TMP extension.
        ''' </summary>
        Public Sub New()
            MyBase.New(Directorio, NombreFichero, m_ExtensionFichero, False)

            Inicializar()
        End Sub

        ''' <summary>
        ''' Both constructors call this method, so every header file has the same 46-byte layout
        ''' whatever its name.
        ''' </summary>
        Private Sub Inicializar()

            Dim errLoc As New CErrorDesc

            'Definimos la estructura del fichero
            ReDim m_Columnas(3)
            'Definimos cada columna
            m_Columnas(CampoIndex.c_Fecha) = New CFileColumn(CampoIndex.c_Fecha, 0, 16, DbType.DateTime, True, "", CFileColumn.eAlineacion.Derecha)
            ' The date takes bytes 0 to 16, the number 16 to 26, and c_SinUsar 26 to 46.
            m_Columnas(CampoIndex.c_Numero) = New CFileColumn(CampoIndex.c_Numero, 16, 10, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)
            m_Columnas(CampoIndex.c_SinUsar) = New CFileColumn(CampoIndex.c_SinUsar, 26, 20, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)
            'Sacamos el tama¤o de registro
            TamanoRegistro(m_TamanoReg)
        End Sub

    End Class


End Namespace
