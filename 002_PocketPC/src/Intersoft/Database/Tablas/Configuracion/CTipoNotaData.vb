' Defines the fixed-width table of note types, built on CFileTable and stored under the base name
' "CTN" with extension "CFG" in the configuration directory, and answers questions about a note
' type from its record. The constructor lays the columns out back to back, registers a clustered
' index and a search object on the one-character code, and seeds five default rows when the file
' does not exist. Lookups set the search object's Valor to the wanted code and then call
' BusquedaDicotomica on a file that Inicializado filled in code order through InsertarOrdenado.
' The shared helpers either read flags from a row the caller already fetched, or open a private
' instance, search it and dispose it. Most methods report failure through a returned IErrorDesc,
' while the constructor throws.
Imports System.IO
Imports System.Collections.Specialized
Imports PocketPC.Intersoft.Preventa
Imports PocketPC.Intersoft.Preventa.Database
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Preventa.Config
Imports PocketPC.Intersoft.Database

Namespace Intersoft.Database.Tablas.Configuracion
    Public Class CTipoNotaData
        Inherits CFileTable
        ''' <summary>
        ''' One search object, bound to the code column in the constructor, serves every lookup and
        ''' ordered insert of this instance. Its Valor is overwritten each time, so it must be set
        ''' immediately before the search or insert that uses it.
        ''' </summary>
        Protected m_BusquedaCodigo As CBusquedaCampo
        ''' <summary>
        ''' Shared and not ReadOnly, so every instance uses the same extension and base name. Both
        ''' reach the base constructor through the shared properties below.
        ''' </summary>
        Protected Shared m_ExtensionFichero As String = "CFG"
        Protected Shared m_NombreFichero As String = "CTN"


        ''' <summary>
        ''' Each member's value is the index of its column in m_Columnas and in CFileRow.Value. The
        ''' first 67 members run from 0 to 66 without gaps, and the constructor lays the columns out
        ''' in this same order. Inserting or reordering members therefore shifts the file offset of
        ''' every later field, and the layout would no longer match records already written.
        ''' </summary>
        Enum CampoIndex
            c_CODIGO = 0
            c_ORDEN
            c_DESCRIPCION
            c_COD_CONTADOR
            c_Tipo_Linea_Permitida
            c_InicioPantallaVenta
            c_IVA
            c_IMP_ESPECIALES
            c_IMP_ESPECIALES_DETALLE
            c_IMP_ESPECIALES_TOTAL
            c_ENVASES
            c_OFERTAS
            c_PRECIOS_ESPECIALES
            c_STOCK
            c_ESTADISTICAS
            c_PEDIDOS
            c_HISTORICO
            c_CONSUMO
            c_REGALO
            c_EXCLUSIVIDAD
            c_VALORACION_NOTA
            c_ALTERNATIVO
            c_SIN_UNIDADES
            c_REPARTIDOR
            c_SU_PROVEEDOR
            c_SU_PEDIDO
            c_FECHA_ENTREGA
            c_ASK_IMPRIMIR_FORMA_PAGO
            c_C_FORMA_PAGO
            c_FORMA_PAGO_1
            c_FORMA_PAGO_2
            c_FORMA_PAGO_3
            c_FORMA_PAGO_4
            c_FORMA_PAGO_5
            c_FORMA_PAGO_6
            c_MOD_FIN_DESC_1
            c_MOD_FIN_DESC_2
            c_MOD_FIN_DESC_3
            c_MOD_PRECIO
            c_MOD_LINEA_DESC_1
            c_MOD_LINEA_DESC_2
            c_MOD_LINEA_DESC_3
            c_OBSERV_LINEAS
            c_OBSERV_FIN
            c_UNID_VENTA
            c_DEVOL_1
            c_DEVOL_2
            c_DEVOL_3
            c_DEVOL_4
            c_DEVOL_5
            c_DEVOL_6
            c_L_PRECIO
            c_L_DESC_1
            c_L_DESC_2
            c_L_DESC_3
            c_L_UNID_1
            c_L_UNID_2
            c_L_UNID_3
            c_IMPRIMIR
            c_DEJAR_ABIERTA
            c_MODIFICAR
            c_ANULAR
            c_CONFIRMAR
            c_NUM_COPIAS
            c_CALCULOS_PESOS
            c_FIRMA
            c_TARIFA
            ' The same columns under the names CTools reads them by.
            c_UNIDAD_VENTA = c_UNID_VENTA
            c_USA_DESCUENTO_1 = c_MOD_LINEA_DESC_1
            c_USA_DESCUENTO_2 = c_MOD_LINEA_DESC_2
            c_USA_DESCUENTO_3 = c_MOD_LINEA_DESC_3
            c_TEXTO_UNIDAD_1 = c_L_UNID_1
            c_TEXTO_UNIDAD_2 = c_L_UNID_2
            c_TEXTO_UNIDAD_3 = c_L_UNID_3
        End Enum

        ''' <summary>
        ''' Column indexes of the code and the description, under the names the counters screen
        ''' uses.
        ''' </summary>
        Public Const iIdTipoNota As Integer = CampoIndex.c_CODIGO
        Public Const iDescripccion As Integer = CampoIndex.c_DESCRIPCION

        '-------   Tipo de lineas que estan permitidas en los documentos --------- 
        Enum eTipoLineaPermitida
            ''' <summary>
            ''' The members take the values 0 to 5 in this order. TipoLineaPermitido maps the digits
            ''' "0" to "5" of the Tipo_Linea_Permitida column onto them, so each member's numeric
            ''' value equals its digit.
            ''' </summary>
            Permitir_Todo
            Solo_Lineas_Positivas
            Solo_Lineas_Negativas
            Solo_Lineas_Un_Tipo
            Solo_Importe_Nota_Positivo
            Solo_Importe_Nota_Negativo
        End Enum

        ''' <summary>
        ''' Shared because the constructor passes it to MyBase.New, and Visual Basic allows no
        ''' instance members in that call. Its value is read from CTablasConfiguracion.Dir on each
        ''' access.
        ''' </summary>
        Public Shared ReadOnly Property Directorio() As String
            Get
                Return CTablasConfiguracion.Dir
            End Get
        End Property

        ''' <summary>
        ''' Built on each read from the base name "CTN" by CConfigDir.NombreFichero. It is shared
        ''' for the same MyBase.New reason as Directorio.
        ''' </summary>
        Public Shared ReadOnly Property NombreFichero() As String
            Get
                Return CConfigDir.NombreFichero(m_NombreFichero, False)
            End Get
        End Property

        ''' <summary>
        ''' Hands out the instance's own search object, so shared helpers such as NombreTipoNota can
        ''' set its Valor and pass it to BusquedaDicotomica directly.
        ''' </summary>
        Public ReadOnly Property ObjetoBusquedaDicotomica() As PocketPC.Intersoft.Database.Busqueda.CBusquedaCampo
            Get
                Return m_BusquedaCodigo
            End Get
        End Property

        ''' <summary>
        ''' Reads the code from a row the caller already fetched and compares it as a string: codes
        ''' "4" and "8" are indirect and any other code is not. Of the rows Inicializado seeds, only
        ''' "4" qualifies. Nothing here catches an exception, so a Nothing row fails in the caller.
        ''' </summary>
        Public Shared ReadOnly Property EsIndirecto(ByVal drTipoNota As CFileRow) As Boolean
            Get
                Dim Cod As String = drTipoNota.Value(CampoIndex.c_CODIGO)
                If Cod = "4" Or Cod = "8" Then Return True Else Return False

            End Get
        End Property
        ''' <summary>
        ''' Codes "5", "6", "7" and "8" count as orders, so "8" is both an order and indirect. None
        ''' of the seeded codes 1, 2, 3, 4 and 9 falls in this set, so the seeded "9" row returns
        ''' False.
        ''' </summary>
        Public Shared ReadOnly Property EsPedido(ByVal drTipoNota As CFileRow) As Boolean
            Get
                Dim Cod As String = drTipoNota.Value(CampoIndex.c_CODIGO)
                If Cod = "5" Or Cod = "6" Or Cod = "7" Or Cod = "8" Then Return True Else Return False

            End Get
        End Property
        ''' <summary>
        ''' The steps run in a fixed order: the base table gets its location, then the columns,
        ''' record size, index and search object are set up, and only then is a missing file seeded,
        ''' because Inicializado needs the columns and the search object. A seeding failure is
        ''' rethrown as a System.Exception carrying the error text, since a constructor cannot
        ''' return an IErrorDesc.
        ''' </summary>
        Public Sub New()
            MyBase.New(Directorio, NombreFichero, m_ExtensionFichero, False)
            Dim objError As New CErrorDesc

            ' Each column starts where the previous one ends (Posicion + Ancho of the column
            ' before), so offsets add up. CODIGO is at 0 (1 char), ORDEN at 1 (4), DESCRIPCION at
            ' 5 (20) and COD_CONTADOR at 25 (2). Single-character fields follow at 27 to 48, then
            ' FECHA_ENTREGA at 49 (2), single characters at 51 to 74, and seven 10-character
            ' labels from 75 to 135. After them come flags at 145 to 149, NUM_COPIAS at 150 (4),
            ' CALCULOS_PESOS at 154 (2), FIRMA at 156 and TARIFA at 157. Widening any column moves
            ' every later one.
            ReDim m_Columnas(67)
            ' Un carácter --------------------------------------------------------------------------->
            m_Columnas(CampoIndex.c_CODIGO) = New CFileColumn( _
                CampoIndex.c_CODIGO, 0, 1, DbType.String, True, , CFileColumn.eAlineacion.Derecha)
            ' Numerico (4 Enteros) ------------------------------------------------------------------>
            m_Columnas(CampoIndex.c_ORDEN) = New CFileColumn( _
                CampoIndex.c_ORDEN, m_Columnas(CampoIndex.c_CODIGO).Posicion + m_Columnas(CampoIndex.c_CODIGO).Ancho, 4, DbType.Int32, True)
            ' 20 Alfabéticos ------------------------------------------------------------------------> 
            m_Columnas(CampoIndex.c_DESCRIPCION) = New CFileColumn( _
                CampoIndex.c_DESCRIPCION, m_Columnas(CampoIndex.c_ORDEN).Posicion + m_Columnas(CampoIndex.c_ORDEN).Ancho, 20, DbType.String, True)
            ' 2 Alfabéticos ------------------------------------------------------------------------->
            m_Columnas(CampoIndex.c_COD_CONTADOR) = New CFileColumn( _
                CampoIndex.c_COD_CONTADOR, m_Columnas(CampoIndex.c_DESCRIPCION).Posicion + m_Columnas(CampoIndex.c_DESCRIPCION).Ancho, 2, DbType.String, True, , CFileColumn.eAlineacion.Derecha)
            ' 1 Alfabético -------------------------------------------------------------------------->
            m_Columnas(CampoIndex.c_Tipo_Linea_Permitida) = New CFileColumn( _
                CampoIndex.c_Tipo_Linea_Permitida, m_Columnas(CampoIndex.c_COD_CONTADOR).Posicion + m_Columnas(CampoIndex.c_COD_CONTADOR).Ancho, 1, DbType.String, True)
            ' 1 Alfabético -------------------------------------------------------------------------->
            m_Columnas(CampoIndex.c_InicioPantallaVenta) = New CFileColumn( _
                CampoIndex.c_InicioPantallaVenta, m_Columnas(CampoIndex.c_Tipo_Linea_Permitida).Posicion + m_Columnas(CampoIndex.c_Tipo_Linea_Permitida).Ancho, 1, DbType.String, True)
            ' 1 Alfabético -------------------------------------------------------------------------->
            m_Columnas(CampoIndex.c_IVA) = New CFileColumn( _
                CampoIndex.c_IVA, m_Columnas(CampoIndex.c_InicioPantallaVenta).Posicion + m_Columnas(CampoIndex.c_InicioPantallaVenta).Ancho, 1, DbType.String, True, "S")
            ' 1 Alfabético -------------------------------------------------------------------------->
            m_Columnas(CampoIndex.c_IMP_ESPECIALES) = New CFileColumn( _
                CampoIndex.c_IMP_ESPECIALES, m_Columnas(CampoIndex.c_IVA).Posicion + m_Columnas(CampoIndex.c_IVA).Ancho, 1, DbType.String, True, "0")

            ' 1 Alfabético -------------------------------------------------------------------------->
            m_Columnas(CampoIndex.c_IMP_ESPECIALES_DETALLE) = New CFileColumn( _
                CampoIndex.c_IMP_ESPECIALES_DETALLE, m_Columnas(CampoIndex.c_IMP_ESPECIALES).Posicion + m_Columnas(CampoIndex.c_IMP_ESPECIALES).Ancho, 1, DbType.String, True, "S")
            ' 1 Alfabético -------------------------------------------------------------------------->
            m_Columnas(CampoIndex.c_IMP_ESPECIALES_TOTAL) = New CFileColumn( _
                CampoIndex.c_IMP_ESPECIALES_TOTAL, m_Columnas(CampoIndex.c_IMP_ESPECIALES_DETALLE).Posicion + m_Columnas(CampoIndex.c_IMP_ESPECIALES_DETALLE).Ancho, 1, DbType.String, True, "S")
            ' 1 Alfabético -------------------------------------------------------------------------->
            m_Columnas(CampoIndex.c_ENVASES) = New CFileColumn( _
                CampoIndex.c_ENVASES, m_Columnas(CampoIndex.c_IMP_ESPECIALES_TOTAL).Posicion + m_Columnas(CampoIndex.c_IMP_ESPECIALES_TOTAL).Ancho, 1, DbType.String, True, "N")
            ' 1 Alfabético -------------------------------------------------------------------------->
            m_Columnas(CampoIndex.c_OFERTAS) = New CFileColumn( _
                CampoIndex.c_OFERTAS, m_Columnas(CampoIndex.c_ENVASES).Posicion + m_Columnas(CampoIndex.c_ENVASES).Ancho, 1, DbType.String, True, "S")
            ' 1 Alfabético -------------------------------------------------------------------------->
            m_Columnas(CampoIndex.c_PRECIOS_ESPECIALES) = New CFileColumn( _
                CampoIndex.c_PRECIOS_ESPECIALES, m_Columnas(CampoIndex.c_OFERTAS).Posicion + m_Columnas(CampoIndex.c_OFERTAS).Ancho, 1, DbType.String, True, "S")
            ' 1 Alfabético -------------------------------------------------------------------------->
            m_Columnas(CampoIndex.c_STOCK) = New CFileColumn( _
                CampoIndex.c_STOCK, m_Columnas(CampoIndex.c_PRECIOS_ESPECIALES).Posicion + m_Columnas(CampoIndex.c_PRECIOS_ESPECIALES).Ancho, 1, DbType.String, True, "S")
            ' 1 Alfabético -------------------------------------------------------------------------->
            m_Columnas(CampoIndex.c_ESTADISTICAS) = New CFileColumn( _
                CampoIndex.c_ESTADISTICAS, m_Columnas(CampoIndex.c_STOCK).Posicion + m_Columnas(CampoIndex.c_STOCK).Ancho, 1, DbType.String, True, "S")
            ' 1 Alfabético -------------------------------------------------------------------------->
            m_Columnas(CampoIndex.c_PEDIDOS) = New CFileColumn( _
                CampoIndex.c_PEDIDOS, m_Columnas(CampoIndex.c_ESTADISTICAS).Posicion + m_Columnas(CampoIndex.c_ESTADISTICAS).Ancho, 1, DbType.String, True, "S")
            ' 1 Alfabético -------------------------------------------------------------------------->
            m_Columnas(CampoIndex.c_HISTORICO) = New CFileColumn( _
                CampoIndex.c_HISTORICO, m_Columnas(CampoIndex.c_PEDIDOS).Posicion + m_Columnas(CampoIndex.c_PEDIDOS).Ancho, 1, DbType.String, True, "S")
            ' 1 Alfabético -------------------------------------------------------------------------->
            m_Columnas(CampoIndex.c_CONSUMO) = New CFileColumn( _
                CampoIndex.c_CONSUMO, m_Columnas(CampoIndex.c_HISTORICO).Posicion + m_Columnas(CampoIndex.c_HISTORICO).Ancho, 1, DbType.String, True, "S")
            ' 1 Alfabético -------------------------------------------------------------------------->
            m_Columnas(CampoIndex.c_REGALO) = New CFileColumn( _
                CampoIndex.c_REGALO, m_Columnas(CampoIndex.c_CONSUMO).Posicion + m_Columnas(CampoIndex.c_CONSUMO).Ancho, 1, DbType.String, True, "S")
            ' 1 Alfabético -------------------------------------------------------------------------->
            m_Columnas(CampoIndex.c_EXCLUSIVIDAD) = New CFileColumn( _
                CampoIndex.c_EXCLUSIVIDAD, m_Columnas(CampoIndex.c_REGALO).Posicion + m_Columnas(CampoIndex.c_REGALO).Ancho, 1, DbType.String, True, "0")
            ' 1 Alfabético -------------------------------------------------------------------------->
            m_Columnas(CampoIndex.c_VALORACION_NOTA) = New CFileColumn( _
                CampoIndex.c_VALORACION_NOTA, m_Columnas(CampoIndex.c_EXCLUSIVIDAD).Posicion + m_Columnas(CampoIndex.c_EXCLUSIVIDAD).Ancho, 1, DbType.String, True, "S")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_ALTERNATIVO) = New CFileColumn( _
               CampoIndex.c_ALTERNATIVO, m_Columnas(CampoIndex.c_VALORACION_NOTA).Posicion + m_Columnas(CampoIndex.c_VALORACION_NOTA).Ancho, 1, DbType.String, True, "S")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_SIN_UNIDADES) = New CFileColumn( _
                CampoIndex.c_SIN_UNIDADES, m_Columnas(CampoIndex.c_ALTERNATIVO).Posicion + m_Columnas(CampoIndex.c_ALTERNATIVO).Ancho, 1, DbType.String, True, "N")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_REPARTIDOR) = New CFileColumn( _
                CampoIndex.c_REPARTIDOR, m_Columnas(CampoIndex.c_SIN_UNIDADES).Posicion + m_Columnas(CampoIndex.c_SIN_UNIDADES).Ancho, 1, DbType.String, True, "S")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_SU_PROVEEDOR) = New CFileColumn( _
                CampoIndex.c_SU_PROVEEDOR, m_Columnas(CampoIndex.c_REPARTIDOR).Posicion + m_Columnas(CampoIndex.c_REPARTIDOR).Ancho, 1, DbType.String, True, "S")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_SU_PEDIDO) = New CFileColumn( _
               CampoIndex.c_SU_PEDIDO, m_Columnas(CampoIndex.c_SU_PROVEEDOR).Posicion + m_Columnas(CampoIndex.c_SU_PROVEEDOR).Ancho, 1, DbType.String, True, "S")
            ' Numerico (2 Enteros) ------------------------------------------------------------------>

            m_Columnas(CampoIndex.c_FECHA_ENTREGA) = New CFileColumn( _
               CampoIndex.c_FECHA_ENTREGA, m_Columnas(CampoIndex.c_SU_PEDIDO).Posicion + m_Columnas(CampoIndex.c_SU_PEDIDO).Ancho, 2, DbType.Int32, True, "1")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_ASK_IMPRIMIR_FORMA_PAGO) = New CFileColumn( _
               CampoIndex.c_ASK_IMPRIMIR_FORMA_PAGO, m_Columnas(CampoIndex.c_FECHA_ENTREGA).Posicion + m_Columnas(CampoIndex.c_FECHA_ENTREGA).Ancho, 1, DbType.String, True, "2")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_C_FORMA_PAGO) = New CFileColumn( _
               CampoIndex.c_C_FORMA_PAGO, m_Columnas(CampoIndex.c_ASK_IMPRIMIR_FORMA_PAGO).Posicion + m_Columnas(CampoIndex.c_ASK_IMPRIMIR_FORMA_PAGO).Ancho, 1, DbType.String, True, "0")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_FORMA_PAGO_1) = New CFileColumn( _
               CampoIndex.c_FORMA_PAGO_1, m_Columnas(CampoIndex.c_C_FORMA_PAGO).Posicion + m_Columnas(CampoIndex.c_C_FORMA_PAGO).Ancho, 1, DbType.String, True, "1")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_FORMA_PAGO_2) = New CFileColumn( _
               CampoIndex.c_FORMA_PAGO_2, m_Columnas(CampoIndex.c_FORMA_PAGO_1).Posicion + m_Columnas(CampoIndex.c_FORMA_PAGO_1).Ancho, 1, DbType.String, True, "2")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_FORMA_PAGO_3) = New CFileColumn( _
              CampoIndex.c_FORMA_PAGO_3, m_Columnas(CampoIndex.c_FORMA_PAGO_2).Posicion + m_Columnas(CampoIndex.c_FORMA_PAGO_2).Ancho, 1, DbType.String, True, "3")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_FORMA_PAGO_4) = New CFileColumn( _
              CampoIndex.c_FORMA_PAGO_4, m_Columnas(CampoIndex.c_FORMA_PAGO_3).Posicion + m_Columnas(CampoIndex.c_FORMA_PAGO_3).Ancho, 1, DbType.String, True, "4")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_FORMA_PAGO_5) = New CFileColumn( _
              CampoIndex.c_FORMA_PAGO_5, m_Columnas(CampoIndex.c_FORMA_PAGO_4).Posicion + m_Columnas(CampoIndex.c_FORMA_PAGO_4).Ancho, 1, DbType.String, True, "")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_FORMA_PAGO_6) = New CFileColumn( _
              CampoIndex.c_FORMA_PAGO_6, m_Columnas(CampoIndex.c_FORMA_PAGO_5).Posicion + m_Columnas(CampoIndex.c_FORMA_PAGO_5).Ancho, 1, DbType.String, True, "")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_MOD_FIN_DESC_1) = New CFileColumn( _
              CampoIndex.c_MOD_FIN_DESC_1, m_Columnas(CampoIndex.c_FORMA_PAGO_6).Posicion + m_Columnas(CampoIndex.c_FORMA_PAGO_6).Ancho, 1, DbType.String, True, "M")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_MOD_FIN_DESC_2) = New CFileColumn( _
              CampoIndex.c_MOD_FIN_DESC_2, m_Columnas(CampoIndex.c_MOD_FIN_DESC_1).Posicion + m_Columnas(CampoIndex.c_MOD_FIN_DESC_1).Ancho, 1, DbType.String, True, "M")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_MOD_FIN_DESC_3) = New CFileColumn( _
              CampoIndex.c_MOD_FIN_DESC_3, m_Columnas(CampoIndex.c_MOD_FIN_DESC_2).Posicion + m_Columnas(CampoIndex.c_MOD_FIN_DESC_2).Ancho, 1, DbType.String, True, "M")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_MOD_PRECIO) = New CFileColumn( _
              CampoIndex.c_MOD_PRECIO, m_Columnas(CampoIndex.c_MOD_FIN_DESC_3).Posicion + m_Columnas(CampoIndex.c_MOD_FIN_DESC_3).Ancho, 1, DbType.String, True, "M")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_MOD_LINEA_DESC_1) = New CFileColumn( _
              CampoIndex.c_MOD_LINEA_DESC_1, m_Columnas(CampoIndex.c_MOD_PRECIO).Posicion + m_Columnas(CampoIndex.c_MOD_PRECIO).Ancho, 1, DbType.String, True, "M")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_MOD_LINEA_DESC_2) = New CFileColumn( _
              CampoIndex.c_MOD_LINEA_DESC_2, m_Columnas(CampoIndex.c_MOD_LINEA_DESC_1).Posicion + m_Columnas(CampoIndex.c_MOD_LINEA_DESC_1).Ancho, 1, DbType.String, True, "M")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_MOD_LINEA_DESC_3) = New CFileColumn( _
              CampoIndex.c_MOD_LINEA_DESC_3, m_Columnas(CampoIndex.c_MOD_LINEA_DESC_2).Posicion + m_Columnas(CampoIndex.c_MOD_LINEA_DESC_2).Ancho, 1, DbType.String, True, "M")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_OBSERV_LINEAS) = New CFileColumn( _
              CampoIndex.c_OBSERV_LINEAS, m_Columnas(CampoIndex.c_MOD_LINEA_DESC_3).Posicion + m_Columnas(CampoIndex.c_MOD_LINEA_DESC_3).Ancho, 1, DbType.String, True, "M")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_OBSERV_FIN) = New CFileColumn( _
              CampoIndex.c_OBSERV_FIN, m_Columnas(CampoIndex.c_OBSERV_LINEAS).Posicion + m_Columnas(CampoIndex.c_OBSERV_LINEAS).Ancho, 1, DbType.String, True, "M")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_UNID_VENTA) = New CFileColumn( _
              CampoIndex.c_UNID_VENTA, m_Columnas(CampoIndex.c_OBSERV_FIN).Posicion + m_Columnas(CampoIndex.c_OBSERV_FIN).Ancho, 1, DbType.String, True, "2")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_DEVOL_1) = New CFileColumn( _
              CampoIndex.c_DEVOL_1, m_Columnas(CampoIndex.c_UNID_VENTA).Posicion + m_Columnas(CampoIndex.c_UNID_VENTA).Ancho, 1, DbType.String, True, "1")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_DEVOL_2) = New CFileColumn( _
              CampoIndex.c_DEVOL_2, m_Columnas(CampoIndex.c_DEVOL_1).Posicion + m_Columnas(CampoIndex.c_DEVOL_1).Ancho, 1, DbType.String, True, "2")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_DEVOL_3) = New CFileColumn( _
              CampoIndex.c_DEVOL_3, m_Columnas(CampoIndex.c_DEVOL_2).Posicion + m_Columnas(CampoIndex.c_DEVOL_2).Ancho, 1, DbType.String, True, "3")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_DEVOL_4) = New CFileColumn( _
              CampoIndex.c_DEVOL_4, m_Columnas(CampoIndex.c_DEVOL_3).Posicion + m_Columnas(CampoIndex.c_DEVOL_3).Ancho, 1, DbType.String, True, "4")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_DEVOL_5) = New CFileColumn( _
             CampoIndex.c_DEVOL_5, m_Columnas(CampoIndex.c_DEVOL_4).Posicion + m_Columnas(CampoIndex.c_DEVOL_4).Ancho, 1, DbType.String, True, "")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_DEVOL_6) = New CFileColumn( _
             CampoIndex.c_DEVOL_6, m_Columnas(CampoIndex.c_DEVOL_5).Posicion + m_Columnas(CampoIndex.c_DEVOL_5).Ancho, 1, DbType.String, True, "")
            ' 10 Alfabéticos ------------------------------------------------------------------------>

            m_Columnas(CampoIndex.c_L_PRECIO) = New CFileColumn( _
             CampoIndex.c_L_PRECIO, m_Columnas(CampoIndex.c_DEVOL_6).Posicion + m_Columnas(CampoIndex.c_DEVOL_6).Ancho, 10, DbType.String, True, "Precio")
            ' 10 Alfabéticos ------------------------------------------------------------------------>

            m_Columnas(CampoIndex.c_L_DESC_1) = New CFileColumn( _
             CampoIndex.c_L_DESC_1, m_Columnas(CampoIndex.c_L_PRECIO).Posicion + m_Columnas(CampoIndex.c_L_PRECIO).Ancho, 10, DbType.String, True, "D")
            ' 10 Alfabéticos ------------------------------------------------------------------------>

            m_Columnas(CampoIndex.c_L_DESC_2) = New CFileColumn( _
             CampoIndex.c_L_DESC_2, m_Columnas(CampoIndex.c_L_DESC_1).Posicion + m_Columnas(CampoIndex.c_L_DESC_1).Ancho, 10, DbType.String, True, "D%")
            ' 10 Alfabéticos ------------------------------------------------------------------------>

            m_Columnas(CampoIndex.c_L_DESC_3) = New CFileColumn( _
             CampoIndex.c_L_DESC_3, m_Columnas(CampoIndex.c_L_DESC_2).Posicion + m_Columnas(CampoIndex.c_L_DESC_2).Ancho, 10, DbType.String, True, "D%")
            ' 10 Alfabéticos ------------------------------------------------------------------------>

            m_Columnas(CampoIndex.c_L_UNID_1) = New CFileColumn( _
             CampoIndex.c_L_UNID_1, m_Columnas(CampoIndex.c_L_DESC_3).Posicion + m_Columnas(CampoIndex.c_L_DESC_3).Ancho, 10, DbType.String, True, "Cajas")
            ' 10 Alfabéticos ------------------------------------------------------------------------>

            m_Columnas(CampoIndex.c_L_UNID_2) = New CFileColumn( _
             CampoIndex.c_L_UNID_2, m_Columnas(CampoIndex.c_L_UNID_1).Posicion + m_Columnas(CampoIndex.c_L_UNID_1).Ancho, 10, DbType.String, True, "Unidades")
            ' 10 Alfabéticos ------------------------------------------------------------------------>

            m_Columnas(CampoIndex.c_L_UNID_3) = New CFileColumn( _
             CampoIndex.c_L_UNID_3, m_Columnas(CampoIndex.c_L_UNID_2).Posicion + m_Columnas(CampoIndex.c_L_UNID_2).Ancho, 10, DbType.String, True, "Peso")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_IMPRIMIR) = New CFileColumn( _
             CampoIndex.c_IMPRIMIR, m_Columnas(CampoIndex.c_L_UNID_3).Posicion + m_Columnas(CampoIndex.c_L_UNID_3).Ancho, 1, DbType.String, True, "3")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_DEJAR_ABIERTA) = New CFileColumn( _
             CampoIndex.c_DEJAR_ABIERTA, m_Columnas(CampoIndex.c_IMPRIMIR).Posicion + m_Columnas(CampoIndex.c_IMPRIMIR).Ancho, 1, DbType.String, True, "3")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_MODIFICAR) = New CFileColumn( _
             CampoIndex.c_MODIFICAR, m_Columnas(CampoIndex.c_DEJAR_ABIERTA).Posicion + m_Columnas(CampoIndex.c_DEJAR_ABIERTA).Ancho, 1, DbType.String, True, "3")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_ANULAR) = New CFileColumn( _
             CampoIndex.c_ANULAR, m_Columnas(CampoIndex.c_MODIFICAR).Posicion + m_Columnas(CampoIndex.c_MODIFICAR).Ancho, 1, DbType.String, True, "3")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_CONFIRMAR) = New CFileColumn( _
             CampoIndex.c_CONFIRMAR, m_Columnas(CampoIndex.c_ANULAR).Posicion + m_Columnas(CampoIndex.c_ANULAR).Ancho, 1, DbType.String, True, "3")
            ' Numerico (4 Enteros) ------------------------------------------------------------------>

            m_Columnas(CampoIndex.c_NUM_COPIAS) = New CFileColumn( _
             CampoIndex.c_NUM_COPIAS, m_Columnas(CampoIndex.c_CONFIRMAR).Posicion + m_Columnas(CampoIndex.c_CONFIRMAR).Ancho, 4, DbType.Int32, True, "1")
            ' 2 Alfabéticos ------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_CALCULOS_PESOS) = New CFileColumn( _
             CampoIndex.c_CALCULOS_PESOS, m_Columnas(CampoIndex.c_NUM_COPIAS).Posicion + m_Columnas(CampoIndex.c_NUM_COPIAS).Ancho, 2, DbType.String, True)
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_FIRMA) = New CFileColumn( _
            CampoIndex.c_FIRMA, m_Columnas(CampoIndex.c_CALCULOS_PESOS).Posicion + m_Columnas(CampoIndex.c_CALCULOS_PESOS).Ancho, 1, DbType.String, True, "3")
            ' 1 Alfabético -------------------------------------------------------------------------->

            m_Columnas(CampoIndex.c_TARIFA) = New CFileColumn( _
            CampoIndex.c_TARIFA, m_Columnas(CampoIndex.c_FIRMA).Posicion + m_Columnas(CampoIndex.c_FIRMA).Ancho, 1, DbType.String, True, "N")

            ' Called only after every column exists. With the layout above, the last column,
            ' TARIFA, ends at character 158.
            TamanoRegistro(m_TamanoReg)

            ' Slot 0 holds a single clustered index over this table.
            ReDim m_DBIndex(1)
            m_DBIndex(0) = New CClusteredIndex(Me)

            ' Binds the search to the code column, which is the key Inicializado inserts by and
            ' the key BuscarPorCodigo and NombreTipoNota search on.
            m_BusquedaCodigo = New CBusquedaCampo(m_Columnas(CampoIndex.c_CODIGO))

            ' Any New CTipoNotaData may therefore create and seed the file on first use, and it
            ' throws if seeding fails. An existing file is opened as it is, without checking its
            ' rows.
            If Not File.Exists(Ruta) Then
                objError = Inicializado()
                If (objError.IsError) Then Throw New System.Exception(objError.ToString)
            End If

        End Sub

#Region "Creación del fichero en disco"
        ''' <summary>
        ''' Opens the file, creating it if needed, and inserts five default note types with codes 1,
        ''' 2, 3, 4 and 9. Each gets the same number as its order and counter codes "01", "02",
        ''' "03", "04" and "09", and each is placed by code through InsertarOrdenado. At the first
        ''' failing step it closes the file and returns that error, and exceptions are published
        ''' into the returned error. The constructor calls it only when the file is missing.
        ''' </summary>
        Public Function Inicializado() As IErrorDesc
            Dim Registro As CFileRow
            Dim objError As New CErrorDesc
            Dim Method As String = GetType(CContadorData).Name & "::Inicializado()"

            Try
                ' OpenOrCreate creates the file when it is absent, which is the situation whenever
                ' the constructor calls this method.
                objError = AbrirFichero(True, FileMode.OpenOrCreate)
                If objError.IsError Then Return objError
                ' One row object is created here and refilled for each default row. Fields that
                ' are set for one row and not set again are not cleared before the next insert.
                objError = CrearFileRow(Registro)
                If objError.IsError Then
                    CerrarFichero()
                    Return objError
                End If

                ' In the Factura row, HISTORICO and CONSUMO are assigned "C". The later rows never
                ' assign these two fields, and nothing in this method resets Registro between
                ' inserts.
                Registro.Value(CampoIndex.c_CODIGO) = "1" : Registro.Value(CampoIndex.c_ORDEN) = 1 : Registro.Value(CampoIndex.c_DESCRIPCION) = CIdiomaData.TRANS("Factura") : Registro.Value(CampoIndex.c_COD_CONTADOR) = "01" : Registro.Value(CampoIndex.c_HISTORICO) = "C" : Registro.Value(CampoIndex.c_CONSUMO) = "C"
                ' Valor must hold the new row's code before InsertarOrdenado receives the search
                ' object, so that the row is inserted by this code. BusquedaDicotomica later
                ' relies on the file being in code order.
                m_BusquedaCodigo.Valor = Registro.Value(CampoIndex.c_CODIGO)
                objError = InsertarOrdenado(Registro, m_BusquedaCodigo, False)
                If objError.IsError Then
                    CerrarFichero()
                    Return objError
                End If

                ' Albaran row: code and order 2, counter "02". It follows the same
                ' insert-then-check pattern as the first row.
                Registro.Value(CampoIndex.c_CODIGO) = "2" : Registro.Value(CampoIndex.c_ORDEN) = 2 : Registro.Value(CampoIndex.c_DESCRIPCION) = CIdiomaData.TRANS("Albaran") : Registro.Value(CampoIndex.c_COD_CONTADOR) = "02"
                m_BusquedaCodigo.Valor = Registro.Value(CampoIndex.c_CODIGO)
                objError = InsertarOrdenado(Registro, m_BusquedaCodigo, False)
                If objError.IsError Then
                    CerrarFichero()
                    Return objError
                End If

                ' Adicional row: code and order 3, counter "03".
                Registro.Value(CampoIndex.c_CODIGO) = "3" : Registro.Value(CampoIndex.c_ORDEN) = 3 : Registro.Value(CampoIndex.c_DESCRIPCION) = CIdiomaData.TRANS("Adicional") : Registro.Value(CampoIndex.c_COD_CONTADOR) = "03"
                m_BusquedaCodigo.Valor = Registro.Value(CampoIndex.c_CODIGO)
                objError = InsertarOrdenado(Registro, m_BusquedaCodigo, False)
                If objError.IsError Then
                    CerrarFichero()
                    Return objError
                End If

                ' Indirecto row, code 4. It is the only seeded code for which EsIndirecto returns
                ' True.
                Registro.Value(CampoIndex.c_CODIGO) = "4" : Registro.Value(CampoIndex.c_ORDEN) = 4 : Registro.Value(CampoIndex.c_DESCRIPCION) = CIdiomaData.TRANS("Indirecto") : Registro.Value(CampoIndex.c_COD_CONTADOR) = "04"
                m_BusquedaCodigo.Valor = Registro.Value(CampoIndex.c_CODIGO)
                objError = InsertarOrdenado(Registro, m_BusquedaCodigo, False)
                If objError.IsError Then
                    CerrarFichero()
                    Return objError
                End If

                ' Code 9 skips 5 to 8, the codes EsPedido tests for, so no seeded row counts as an
                ' order. The 15-character description fits the 20-character column.
                Registro.Value(CampoIndex.c_CODIGO) = "9" : Registro.Value(CampoIndex.c_ORDEN) = 9 : Registro.Value(CampoIndex.c_DESCRIPCION) = CIdiomaData.TRANS("Pedidos General") : Registro.Value(CampoIndex.c_COD_CONTADOR) = "09"
                m_BusquedaCodigo.Valor = Registro.Value(CampoIndex.c_CODIGO)
                objError = InsertarOrdenado(Registro, m_BusquedaCodigo, False)
                If objError.IsError Then
                    CerrarFichero()
                    Return objError
                End If

            Catch ex As Exception
                ' Exceptions are recorded in objError instead of propagating. When the constructor
                ' is the caller, it turns that error into a thrown exception.
                objError.Publish(ex, Method)

            Finally
                ' Runs on every exit, including the early returns that already called
                ' CerrarFichero.
                CerrarFichero()
            End Try
            Return objError
        End Function
#End Region

#Region "Consultas"
        ''' <summary>
        ''' Looks up one code by setting the shared search object and calling BusquedaDicotomica,
        ''' and returns the row through dr. With bAbrirFichero False, the default, the caller must
        ''' already have the file open and it stays open. With True, this call opens and closes the
        ''' file around the search. Callers in this class treat a dr still Nothing as a code that
        ''' was not found.
        ''' </summary>
        Public Function BuscarPorCodigo(ByVal Codigo As String, ByRef dr As CFileRow, Optional ByVal bAbrirFichero As Boolean = False) As IErrorDesc
            Dim objError As New CErrorDesc
            Dim Method As String = "CFormaPagoData::BuscarPorCodigo('" & Codigo & "')"

            Try
                If bAbrirFichero Then
                    objError = AbrirFichero(True, FileMode.OpenOrCreate)
                    If objError.IsError Then Return objError
                End If
                ' Overwrites any earlier Valor, including one set by a caller through
                ' ObjetoBusquedaDicotomica.
                m_BusquedaCodigo.Valor = Codigo
                objError = BusquedaDicotomica(m_BusquedaCodigo, dr)
            Catch ex As Exception
                objError.Publish(ex, Method)
            Finally
                ' Closes only what this call opened, so a file the caller opened stays open for
                ' further lookups.
                If bAbrirFichero Then CerrarFichero()
            End Try
            Return objError
        End Function
        ''' <summary>
        ''' Creates a private instance, which may create and seed the file, searches for the code
        ''' and returns its description in Nombre. Nombre is reset before anything else, so a
        ''' missing code or an early error leaves it blank. The description column is 20 characters
        ''' wide, and Trim drops any padding around the stored text.
        ''' </summary>
        Public Shared Function NombreTipoNota(ByVal CodTipoNota As String, ByRef Nombre As String) As IErrorDesc
            Dim Method As String = "CFormaPagoData::BuscarPorCodigo('" & CodTipoNota & "')"
            Dim FT As CTipoNotaData = Nothing
            Dim dr As CFileRow = Nothing
            Dim objError As New CErrorDesc

            Try

                Nombre = ""
                ' Abre el fichero
                FT = New CTipoNotaData
                ' A constructor exception or an open failure ends the call here with Nombre still
                ' blank.
                objError = FT.AbrirFichero(True, FileMode.OpenOrCreate)
                If objError.IsError Then
                    Return objError
                End If
                ' buscan el objeto
                FT.ObjetoBusquedaDicotomica.Valor = CodTipoNota
                ' Performs the same search as BuscarPorCodigo, done directly on the exposed search
                ' object because the file is already open.
                objError = FT.BusquedaDicotomica(FT.ObjetoBusquedaDicotomica, dr)
                If objError.IsError Then Return objError
                ' si se encuentra devuelve el nombre
                If Not dr Is Nothing Then
                    ' Only a found row changes Nombre. A missing code is not reported as an error.
                    Nombre = CType(dr.Value(CampoIndex.c_DESCRIPCION), String).Trim()
                End If
            Catch ex As Exception
                objError.Publish(ex, Method)
            Finally
                ' Runs even after the early returns above, so the temporary instance is disposed
                ' on every path.
                If Not FT Is Nothing Then
                    FT.Dispose()
                    FT = Nothing
                End If
            End Try

            Return (objError)
        End Function

        ''' <summary>
        ''' Decides whether a note of type CodTipoNota is valued for a client, using the upper-cased
        ''' text in column 11 of the client row. "D" or "0" defer to the note type's VALORACION_NOTA
        ''' flag, "S" forces True and "N" forces False. Any other value is read as a number whose
        ''' bits switch valuation off for note types 2, 3 and 4. Valorado is ByRef and keeps the
        ''' caller's value when an error comes first.
        ''' </summary>
        Public Shared Function EsNotaValorada(ByVal CodTipoNota As String, ByVal drCliente As CFileRow, ByRef Valorado As Boolean) As IErrorDesc
            Dim Method As String = "CFormaPagoData::EsNotaValorada('" & CodTipoNota & "')"
            Dim FT As CTipoNotaData = Nothing
            Dim dr As CFileRow = Nothing
            Dim objError As New CErrorDesc
            Dim Cod As String

            Try
                ' A Nothing client row or field raises an exception here, which is caught and
                ' published, leaving Valorado as the caller passed it.
                Cod = CType(drCliente.Value(11), String).ToUpper()
                If Cod = "D" Or Cod = "0" Then

                    FT = New CTipoNotaData
                    ' Opens and closes the file around this single lookup. A lookup error returns
                    ' at once without setting Valorado.
                    objError = FT.BuscarPorCodigo(CodTipoNota, dr, True)
                    If objError.IsError Then
                        Return objError
                    End If

                    ' Only an explicit "N", in either case, in VALORACION_NOTA turns valuation
                    ' off. Any other flag value, and a code with no row, count as valued.
                    If Not dr Is Nothing Then
                        If CType(dr.Value(CampoIndex.c_VALORACION_NOTA), String).ToUpper() = "N" Then
                            Valorado = False
                        Else
                            Valorado = True
                        End If
                    Else
                        Valorado = True
                    End If


                ElseIf Cod = "S" Then
                    Valorado = True
                ElseIf Cod = "N" Then
                    Valorado = False
                Else
                    ' Each note type has its own bit: 1 for type "2", 2 for type "3" and 4 for
                    ' type "4", and a set bit means the note is not valued. For example, Cod "5"
                    ' (binary 101) gives False for type 2 (5 And 1 = 1), True for type 3 (5 And 2
                    ' = 0) and False for type 4 (5 And 4 = 4). Other note types are valued
                    ' whatever Cod holds. A non-numeric Cod makes Convert.ToInt32 throw, which is
                    ' published and leaves Valorado unset.
                    Dim flag As Long

                    If CodTipoNota = "2" Then
                        flag = Convert.ToInt32(Cod)
                        Valorado = Not ((flag And 1) = 1)
                    ElseIf CodTipoNota = "3" Then
                        flag = Convert.ToInt32(Cod)
                        Valorado = Not ((flag And 2) = 2)
                    ElseIf CodTipoNota = "4" Then
                        flag = Convert.ToInt32(Cod)
                        Valorado = Not ((flag And 4) = 4)
                    Else
                        Valorado = True
                    End If
                End If


            Catch ex As Exception
                ' The error is published into the returned value, so callers must check it before
                ' relying on Valorado.
                objError.Publish(ex, Method)
            Finally
                ' FT is created only on the "D"/"0" branch; the other branches never open the
                ' file.
                If Not FT Is Nothing Then
                    FT.Dispose()
                    FT = Nothing
                End If
            End Try

            Return (objError)
        End Function

        ''' <summary>
        ''' Maps the one-character Tipo_Linea_Permitida field of an already fetched note-type row to
        ''' eTipoLineaPermitida. A space or "0" allows everything, and "1" to "5" select the
        ''' matching restriction. Any other character is thrown and caught inside, so the caller
        ''' sees it only as an error in the returned IErrorDesc, and TLPermitido keeps its previous
        ''' value.
        ''' </summary>
        Public Shared Function TipoLineaPermitido(ByVal objTipoNota As CFileRow, _
          ByRef TLPermitido As eTipoLineaPermitida) As IErrorDesc

            Dim objError As New CErrorDesc

            Dim Method As String = "CFormaPagoData::TipoLineaPermitido('...')"

            Try

                Dim Cod As String

                Cod = CType(objTipoNota.Value(CampoIndex.c_Tipo_Linea_Permitida), String)

                ' ToUpper changes nothing for the accepted digits and space. A Nothing field value
                ' throws here and is published the same way as an unknown value.
                Select Case Cod.ToUpper()
                    ' A single space is accepted as well as "0", so a record whose flag is blank
                    ' allows every line type.
                    Case " ", "0"
                        TLPermitido = eTipoLineaPermitida.Permitir_Todo
                    Case "1"
                        TLPermitido = eTipoLineaPermitida.Solo_Lineas_Positivas
                    Case "2"
                        TLPermitido = eTipoLineaPermitida.Solo_Lineas_Negativas
                    Case "3"
                        TLPermitido = eTipoLineaPermitida.Solo_Lineas_Un_Tipo
                    Case "4"
                        TLPermitido = eTipoLineaPermitida.Solo_Importe_Nota_Positivo
                    Case "5"
                        TLPermitido = eTipoLineaPermitida.Solo_Importe_Nota_Negativo
                    Case Else
                        ' The message names the field and echoes the rejected character.
                        Throw New System.Exception(String.Format("CTipoNotaData::TipoLineaPermitido - Valor del campo: TipoLineaPermitido incorrecto ({0})", Cod))
                End Select
            Catch ex As Exception
                ' Published with no extra data. For an unknown code, the message built above
                ' already carries the field name and the rejected value.
                objError.Publish(ex, CType(Nothing, NameValueCollection))
            End Try

            Return objError
        End Function

#End Region


    End Class
End Namespace
