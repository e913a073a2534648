' Keeps one fixed-width configuration record per printable document type in a file in the
' configuration directory. Each record holds a two-character code, a description, a printer, a
' file and a reserved field. The constructor lays out the columns, builds a clustered index and a
' search object on the code column, and creates the file with one blank row when it does not
' exist. BuscarPorCodigo finds the rows for a code and, when there are none and the code is
' supported, inserts a default row. HayInforme and GrabarDocumento build their own instance to
' read or write a row. The shared functions translate between document types, codes, descriptions
' and note or load kinds.
#Region " Imports "

Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Columnas
Imports PocketPC.Intersoft.Preventa.Config
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Errors

#End Region

Namespace Database.Tablas.Configuracion


    Public Class CDocImprimirData
        Inherits CFileTable

#Region " Miembros "

        ''' <summary>
        ''' Single search key on the code column, shared by every search and insert in the instance.
        ''' Each operation sets its Valor just before use, so between calls it holds whatever the
        ''' last operation left.
        ''' </summary>
        Protected m_BusquedaCodigo As CBusquedaCampo

        ''' <summary>
        ''' Positions of the fields in m_Columnas and in each row. Row.Value(CInt(...)) depends on
        ''' these numbers matching the column layout in the constructor, so reordering either one
        ''' breaks every read and write.
        ''' </summary>
        Enum CampoIndex
            c_CODIGO = 0
            c_DESCRIPCION
            c_IMPRESORA
            c_FICHERO
            c_RESERVADO
        End Enum

#End Region

#Region " Directorios "

        ''' <summary>
        ''' Asked of CConfigDir on every read, so the path follows whatever configuration directory
        ''' CConfigDir currently reports.
        ''' </summary>
        Public Shared ReadOnly Property Directorio() As String
            Get
                'Asignamos el directorio
                Directorio = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_CONFIG)

            End Get
        End Property

        ''' <summary>
        ''' Base name and extension handed to the base constructor; the name goes through
        ''' CConfigDir.NombreFichero first.
        ''' </summary>
        Protected Shared m_ExtensionFichero As String = "CFG"
        Protected Shared m_NombreFichero As String = "DOC"

        ''' <summary>
        ''' Hands out the instance's own search object rather than a new one, so a Valor set through
        ''' it is overwritten by the next internal search or insert.
        ''' </summary>
        Public ReadOnly Property ObjetoBusquedaDicotomica() As CBusquedaCampo
            Get
                Return m_BusquedaCodigo
            End Get
        End Property

        Public Shared ReadOnly Property NombreFichero() As String
            Get
                Return CConfigDir.NombreFichero(m_NombreFichero, False)
            End Get
        End Property

#End Region

#Region " Constructor "


        ''' <summary>
        ''' Builds the file definition and, on first use, the file itself; a failure to create it
        ''' aborts construction with an exception.
        ''' </summary>
        Public Sub New()

            MyBase.New(Directorio, NombreFichero, m_ExtensionFichero, False)

            Dim errL As New CErrorDesc

            'estructura del fichero

            ReDim m_Columnas(5)
            ' Columns are contiguous: each offset is the previous offset plus its length (0+2=2,
            ' 2+30=32, 32+5=37, 37+30=67, 67+10=77). Any width change must shift every later
            ' offset. Only the reserved column has a non-empty default ("0").
            m_Columnas(0) = New CFileColumn(0, 0, 2, DbType.String, True, "", CFileColumn.eAlineacion.Derecha)
            m_Columnas(1) = New CFileColumn(1, 2, 30, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)
            m_Columnas(2) = New CFileColumn(2, 32, 5, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)
            m_Columnas(3) = New CFileColumn(3, 37, 30, DbType.String, True, "", CFileColumn.eAlineacion.Izquierda)
            m_Columnas(4) = New CFileColumn(4, 67, 10, DbType.String, True, "0", CFileColumn.eAlineacion.Derecha)

            TamanoRegistro(m_TamanoReg)

            ReDim m_DBIndex(1)
            ' Only slot 0 is filled; BuscarPorCodigo searches through this clustered index.
            m_DBIndex(0) = New CClusteredIndex(Me)

            ' Bound to column 0, so every lookup and ordered insert is keyed on the two-character
            ' document code.
            m_BusquedaCodigo = New CBusquedaCampo(m_Columnas(0))

            'Miramos si el fichero existe
            If System.IO.File.Exists(Ruta) = False Then

                'Creamos el fichero
                errL = Inicializado()
                ' Turns the error object from Inicializado into an exception, since a constructor
                ' cannot return one.
                If errL.IsError() Then Throw New Exception(errL.ToString)

            End If

        End Sub

        ''' <summary>
        ''' Opens the file with OpenOrCreate and writes one freshly created row, keyed on that row's
        ''' own code value. The Finally block closes the file on every path, including the early
        ''' returns.
        ''' </summary>
        Function Inicializado() As IErrorDesc

            Dim err As New CErrorDesc, Row As CFileRow, Desc As String

            Desc = GetType(CDocImprimirData).Name + "::" + "Inicializado()"

            Try

                err = AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                If err.IsError Then Return err

                'columnas
                err = CrearFileRow(Row)
                If err.IsError Then CerrarFichero() : Return err

                ' Makes the search key equal the code the new row already holds, so the ordered
                ' insert places the row by its own key.
                m_BusquedaCodigo.Valor = Row.Value(CInt(CampoIndex.c_CODIGO))

                err = InsertarOrdenado(Row, m_BusquedaCodigo, False)

            Catch objEx As Exception

                'Error inesperado
                err.Publish(objEx, Desc)

            Finally

                CerrarFichero()

            End Try

            Return err

        End Function

#End Region

#Region " Operaciones generales"

        ''' <summary>
        ''' Fills drs with every row whose code equals Codigo. When bAbrirFichero is False, the
        ''' caller must already have the file open and is responsible for closing it. When nothing
        ''' is found, a supported code gets a default row inserted into the file and appended to
        ''' drs. For example, "12" maps to c_Factura and gets the translated "Factura" with blank
        ''' printer and file. "99" maps to c_Unknown, whose empty description raises an exception
        ''' that the Catch publishes into the returned error.
        ''' </summary>
        Function BuscarPorCodigo(ByVal Codigo As String, ByRef drs As CFileRows, Optional ByVal bAbrirFichero As Boolean = False) As IErrorDesc

            Dim err As New CErrorDesc, Row As CFileRow

            Dim Desc As String = "CDocImprimirData::BuscarPorCodigo(" + "'" + Codigo + "'" + ")"

            Try
                If bAbrirFichero Then
                    err = AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                    If err.IsError Then Return err
                End If

                ' Sets the key before the search, because the shared search object may still hold
                ' a code from an earlier call.
                m_BusquedaCodigo.Valor = Codigo

                m_DBIndex(0).BuscarTodos(m_BusquedaCodigo, drs)

                If err.IsError Then Return err

                If drs Is Nothing OrElse drs.Count = 0 Then

                    err = CrearFileRow(Row)
                    If err.IsError Then Return err

                    ' A code counts as supported only if it maps to a type whose description is
                    ' non-empty. Every code outside "01" to "27" fails this check through
                    ' c_Unknown.
                    If GetDescDocPorTipo(GetTipoDocPorCodigo(Codigo)).Length = 0 Then
                        Throw New Exception("CDocImprimirData:BuscarPorCodigo - Codigo de documento no soportado: " + "'" + Codigo + "'")
                    Else
                        'Seteamos el Codigo introducido por teclado y la descripcion autogenerada
                        Row.Value(CInt(CampoIndex.c_CODIGO)) = Codigo
                        Row.Value(CInt(CampoIndex.c_DESCRIPCION)) = GetDescDocPorTipo(GetTipoDocPorCodigo(Codigo))
                        Row.Value(CInt(CampoIndex.c_IMPRESORA)) = ""
                        Row.Value(CInt(CampoIndex.c_FICHERO)) = ""
                        Row.Value(CInt(CampoIndex.c_RESERVADO)) = ""
                        ' Resets the key to the requested code right before the ordered insert, so
                        ' the row is placed by the same code it stores.
                        m_BusquedaCodigo.Valor = Codigo
                        err = InsertarOrdenado(Row, m_BusquedaCodigo, True)
                    End If
                    If err.IsError Then Return err

                    ' Appends the new row so the caller sees it exactly as if the search had found
                    ' it.
                    drs.Agregar(Row)

                End If

            Catch objEx As Exception

                'Error inesperado
                err.Publish(objEx, Desc)

            Finally
                ' Closes the file only when this call opened it, leaving a caller-managed file
                ' open.
                If bAbrirFichero Then CerrarFichero()
            End Try

            Return err

        End Function

        'Vemos si hay informe o no para un documento

        Shared Function HayInforme(ByVal TipoDoc As eTipoDocumento, ByRef bOk As Boolean) As IErrorDesc
            ' Sets bOk True only when some stored row for the document type has both a non-blank
            ' file and a non-blank printer after trimming. The lookup opens and closes the file
            ' itself. It can also insert a default row, and that row's blank printer and file
            ' leave bOk False.
            Dim err As New CErrorDesc
            Dim Desc As String = "CDocImprimirData:HayInforme"
            Dim drsNotas As CFileRows
            Dim Fichero As String, Impresora As String

            Try
                ' Cleared first, so every error path and early exit reports False.
                bOk = False

                Dim oDoc As New CDocImprimirData
                oDoc = New CDocImprimirData

                err = oDoc.BuscarPorCodigo(CDocImprimirData.GetCodigoDocPorTipo(TipoDoc), drsNotas, True)

                If err.IsError Then
                    Return err
                End If
                ' Leaving the Try skips the loop and falls through to the final Return with bOk
                ' still False.
                If Not drsNotas.Count > 0 Then Exit Try

                Dim drData As CFileRow
                For Each drData In drsNotas
                    Fichero = CStr(drData.Value(CInt(CDocImprimirData.CampoIndex.c_FICHERO))).Trim
                    Impresora = CStr(drData.Value(CInt(CDocImprimirData.CampoIndex.c_IMPRESORA))).Trim
                    If Fichero.Length > 0 And Impresora.Length > 0 Then
                        bOk = True
                        Return err
                    End If
                Next

            Catch objEx As Exception
                'Error inesperado
                err.Publish(objEx, Desc)
            End Try

            Return err
        End Function

        ''' <summary>
        ''' Builds a row for the given type with its code, description, printer and file, then
        ''' inserts it in code order using the same insert mode BuscarPorCodigo uses for its default
        ''' rows. The instance is disposed in the Finally block; this method never calls
        ''' CerrarFichero itself.
        ''' </summary>
        Shared Function GrabarDocumento(ByVal Tipo As eTipoDocumento, ByVal Descripcion As String, _
                                 ByVal Impresora As String, ByVal Fichero As String) As IErrorDesc
            Dim err As New CErrorDesc
            Dim Desc As String = "CDocImprimirData::GrabarDocumento"
            Dim [oF] As CDocImprimirData
            Dim drNota As CFileRow

            Try 'alta de la fila
                [oF] = New CDocImprimirData
                err = [oF].AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                If err.IsError Then Return err

                err = [oF].CrearFileRow(drNota)
                If err.IsError Then Return err

                ' The stored code comes from the type, so c_Albaran is written as "13";
                ' GetTipoDocPorCodigo turns it back into the same type.
                drNota.Value(CInt(CampoIndex.c_CODIGO)) = GetCodigoDocPorTipo(Tipo)
                drNota.Value(CInt(CampoIndex.c_DESCRIPCION)) = Descripcion
                drNota.Value(CInt(CampoIndex.c_IMPRESORA)) = Impresora
                drNota.Value(CInt(CampoIndex.c_FICHERO)) = Fichero
                drNota.Value(CInt(CampoIndex.c_RESERVADO)) = ""

                ' The key must carry the same code as the row, or the ordered insert would place
                ' the row by a different value.
                [oF].m_BusquedaCodigo.Valor = GetCodigoDocPorTipo(Tipo)
                err = [oF].InsertarOrdenado(drNota, [oF].m_BusquedaCodigo, True)
                If err.IsError Then Return err

            Catch objEx As Exception

                'Error inesperado
                err.Publish(objEx, Desc)

            Finally
                ' oF is still Nothing if the constructor threw, so Dispose is guarded.
                If [oF] IsNot Nothing Then
                    [oF].Dispose()
                    [oF] = Nothing
                End If
            End Try

            Return err
        End Function

#End Region

#Region " Tipos de informes "


        'Definicion de los distintos tipos de informes
        Enum eTipoDocumento
            ''' <summary>
            ''' c_Unknown is what GetTipoDocPorCodigo returns for unrecognised codes. The other
            ''' members take values 1 to 27 in declaration order, matching the codes "01" to "27",
            ''' so c_Factura is 12 and "12". Stored codes come from the Select tables below, not
            ''' from these numbers, so inserting a member shifts the numbers but not the file
            ''' contents.
            ''' </summary>
            c_Unknown = 0

            'Conjuntos
            c_Recibo_Cobros
            c_Listado_Cobros_pendientes
            c_Listado_Clientes
            c_Listado_Articulos
            c_Listado_Proveedores
            c_Listado_Familias
            c_Listado_Stock
            c_Listado_Carga
            c_Listado_Devoluciones
            c_Liquidacion_Detallada
            c_Liquidacion_Resumen

            'Documentos de Facturar
            c_Factura
            c_Albaran
            c_Adicional
            c_Indirecto

            'Pedidos de Facturar
            c_Pedidos_Factura
            c_Pedidos_Albaran
            c_Pedidos_Adicional
            c_Pedidos_Indirecto
            c_Pedidos_General

            'Notas
            c_Nota_Carga
            c_Nota_Descarga
            c_Nota_Pedido_Almacen
            c_Nota_Inventario
            c_Listado_Inventario
            c_Listado_Diferencias
            c_Listado_Stock2
        End Enum

        ''' <summary>
        ''' Two-digit codes fill the two-character code column exactly. c_Unknown and any other
        ''' unlisted value fall to Case Else.
        ''' </summary>
        Shared Function GetCodigoDocPorTipo(ByVal Tipo As eTipoDocumento) As String
            Select Case Tipo
                Case eTipoDocumento.c_Recibo_Cobros : Return "01"
                Case eTipoDocumento.c_Listado_Cobros_pendientes : Return "02"
                Case eTipoDocumento.c_Listado_Clientes : Return "03"
                Case eTipoDocumento.c_Listado_Articulos : Return "04"
                Case eTipoDocumento.c_Listado_Proveedores : Return "05"
                Case eTipoDocumento.c_Listado_Familias : Return "06"
                Case eTipoDocumento.c_Listado_Stock : Return "07"
                Case eTipoDocumento.c_Listado_Carga : Return "08"
                Case eTipoDocumento.c_Listado_Devoluciones : Return "09"
                Case eTipoDocumento.c_Liquidacion_Detallada : Return "10"
                Case eTipoDocumento.c_Liquidacion_Resumen : Return "11"
                Case eTipoDocumento.c_Factura : Return "12"
                Case eTipoDocumento.c_Albaran : Return "13"
                Case eTipoDocumento.c_Adicional : Return "14"
                Case eTipoDocumento.c_Indirecto : Return "15"
                Case eTipoDocumento.c_Pedidos_Factura : Return "16"
                Case eTipoDocumento.c_Pedidos_Albaran : Return "17"
                Case eTipoDocumento.c_Pedidos_Adicional : Return "18"
                Case eTipoDocumento.c_Pedidos_Indirecto : Return "19"
                Case eTipoDocumento.c_Pedidos_General : Return "20"
                Case eTipoDocumento.c_Nota_Carga : Return "21"
                Case eTipoDocumento.c_Nota_Descarga : Return "22"
                Case eTipoDocumento.c_Nota_Pedido_Almacen : Return "23"
                Case eTipoDocumento.c_Nota_Inventario : Return "24"
                Case eTipoDocumento.c_Listado_Inventario : Return "25"
                Case eTipoDocumento.c_Listado_Diferencias : Return "26"
                Case eTipoDocumento.c_Listado_Stock2 : Return "27"
                Case Else
                    Return ""
            End Select
        End Function

        ''' <summary>
        ''' Each description passes through CIdiomaData.TRANS. BuscarPorCodigo treats an empty
        ''' result as an unsupported code, which is why Case Else must keep returning an empty
        ''' string.
        ''' </summary>
        Shared Function GetDescDocPorTipo(ByVal Tipo As eTipoDocumento) As String

            Select Case Tipo
                Case eTipoDocumento.c_Recibo_Cobros : Return CIdiomaData.TRANS("Recibo de Cobros")
                Case eTipoDocumento.c_Listado_Cobros_pendientes : Return CIdiomaData.TRANS("Listado Cobros pendientes")
                Case eTipoDocumento.c_Listado_Clientes : Return CIdiomaData.TRANS("Listado de Clientes")
                Case eTipoDocumento.c_Listado_Articulos : Return CIdiomaData.TRANS("Listado de Articulos")
                Case eTipoDocumento.c_Listado_Proveedores : Return CIdiomaData.TRANS("Listado de Proveedores")
                Case eTipoDocumento.c_Listado_Familias : Return CIdiomaData.TRANS("Listado de Familias")
                Case eTipoDocumento.c_Listado_Stock : Return CIdiomaData.TRANS("Listado de Stock")
                Case eTipoDocumento.c_Listado_Carga : Return CIdiomaData.TRANS("Listado de Carga")
                Case eTipoDocumento.c_Listado_Devoluciones : Return CIdiomaData.TRANS("Listado de Devoluciones")
                Case eTipoDocumento.c_Liquidacion_Detallada : Return CIdiomaData.TRANS("Liquidacion Detallada")
                Case eTipoDocumento.c_Liquidacion_Resumen : Return CIdiomaData.TRANS("Liquidacion Resumen")
                Case eTipoDocumento.c_Factura : Return CIdiomaData.TRANS("Factura")
                Case eTipoDocumento.c_Albaran : Return CIdiomaData.TRANS("Albaran")
                Case eTipoDocumento.c_Adicional : Return CIdiomaData.TRANS("Adicional")
                Case eTipoDocumento.c_Indirecto : Return CIdiomaData.TRANS("Indirecto")
                Case eTipoDocumento.c_Pedidos_Factura : Return CIdiomaData.TRANS("Pedidos Factura")
                Case eTipoDocumento.c_Pedidos_Albaran : Return CIdiomaData.TRANS("Pedidos Albaran")
                Case eTipoDocumento.c_Pedidos_Adicional : Return CIdiomaData.TRANS("Pedidos Adicional")
                Case eTipoDocumento.c_Pedidos_Indirecto : Return CIdiomaData.TRANS("Pedidos Indirecto")
                Case eTipoDocumento.c_Pedidos_General : Return CIdiomaData.TRANS("Pedido General")
                Case eTipoDocumento.c_Nota_Carga : Return CIdiomaData.TRANS("Nota Carga")
                Case eTipoDocumento.c_Nota_Descarga : Return CIdiomaData.TRANS("Nota Descarga")
                Case eTipoDocumento.c_Nota_Pedido_Almacen : Return CIdiomaData.TRANS("Nota Pedido Almacen")
                Case eTipoDocumento.c_Nota_Inventario : Return CIdiomaData.TRANS("Nota Inventario")
                Case eTipoDocumento.c_Listado_Inventario : Return CIdiomaData.TRANS("Listado Inventario")
                Case eTipoDocumento.c_Listado_Diferencias : Return CIdiomaData.TRANS("Listado Stock Diferencias")
                Case eTipoDocumento.c_Listado_Stock2 : Return CIdiomaData.TRANS("Listado de Stock2")
                Case Else
                    Return ""
            End Select
        End Function

        ''' <summary>
        ''' Exact string match, so "1" or " 1" fall through to c_Unknown; a code needs its leading
        ''' zero, as in "01".
        ''' </summary>
        Shared Function GetTipoDocPorCodigo(ByVal Codigo As String) As eTipoDocumento
            Select Case Codigo
                Case "01" : Return eTipoDocumento.c_Recibo_Cobros
                Case "02" : Return eTipoDocumento.c_Listado_Cobros_pendientes
                Case "03" : Return eTipoDocumento.c_Listado_Clientes
                Case "04" : Return eTipoDocumento.c_Listado_Articulos
                Case "05" : Return eTipoDocumento.c_Listado_Proveedores
                Case "06" : Return eTipoDocumento.c_Listado_Familias
                Case "07" : Return eTipoDocumento.c_Listado_Stock
                Case "08" : Return eTipoDocumento.c_Listado_Carga
                Case "09" : Return eTipoDocumento.c_Listado_Devoluciones
                Case "10" : Return eTipoDocumento.c_Liquidacion_Detallada
                Case "11" : Return eTipoDocumento.c_Liquidacion_Resumen
                Case "12" : Return eTipoDocumento.c_Factura
                Case "13" : Return eTipoDocumento.c_Albaran
                Case "14" : Return eTipoDocumento.c_Adicional
                Case "15" : Return eTipoDocumento.c_Indirecto
                Case "16" : Return eTipoDocumento.c_Pedidos_Factura
                Case "17" : Return eTipoDocumento.c_Pedidos_Albaran
                Case "18" : Return eTipoDocumento.c_Pedidos_Adicional
                Case "19" : Return eTipoDocumento.c_Pedidos_Indirecto
                Case "20" : Return eTipoDocumento.c_Pedidos_General
                Case "21" : Return eTipoDocumento.c_Nota_Carga
                Case "22" : Return eTipoDocumento.c_Nota_Descarga
                Case "23" : Return eTipoDocumento.c_Nota_Pedido_Almacen
                Case "24" : Return eTipoDocumento.c_Nota_Inventario
                Case "25" : Return eTipoDocumento.c_Listado_Inventario
                Case "26" : Return eTipoDocumento.c_Listado_Diferencias
                Case "27" : Return eTipoDocumento.c_Listado_Stock2
                Case Else
                    Return eTipoDocumento.c_Unknown
            End Select
        End Function

        ''' <summary>
        ''' Note kinds "1" to "9" map, in order, to the billing documents and then the order
        ''' documents. Anything else throws instead of returning c_Unknown, so callers must expect
        ''' an exception.
        ''' </summary>
        Shared Function GetTipoDocPorTipoNota(ByVal TipoNota As String) As eTipoDocumento
            Select Case TipoNota
                Case "1" : Return eTipoDocumento.c_Factura
                Case "2" : Return eTipoDocumento.c_Albaran
                Case "3" : Return eTipoDocumento.c_Adicional
                Case "4" : Return eTipoDocumento.c_Indirecto
                Case "5" : Return eTipoDocumento.c_Pedidos_Factura
                Case "6" : Return eTipoDocumento.c_Pedidos_Albaran
                Case "7" : Return eTipoDocumento.c_Pedidos_Adicional
                Case "8" : Return eTipoDocumento.c_Pedidos_Indirecto
                Case "9" : Return eTipoDocumento.c_Pedidos_General
                Case Else
                    Throw New Exception("El tipo de nota " + "('" + TipoNota + "') No tiene documento asociado")
            End Select
        End Function

        ''' <summary>
        ''' Load kinds "1" to "4" map to the note documents, but "3" and "4" give c_Nota_Inventario
        ''' and c_Nota_Pedido_Almacen, the reverse of their enum order. Unlisted kinds throw.
        ''' </summary>
        Shared Function GetTipoDocPorTipoCarga(ByVal TipoNota As String) As eTipoDocumento
            Select Case TipoNota
                Case "1" : Return eTipoDocumento.c_Nota_Carga
                Case "2" : Return eTipoDocumento.c_Nota_Descarga
                Case "3" : Return eTipoDocumento.c_Nota_Inventario
                Case "4" : Return eTipoDocumento.c_Nota_Pedido_Almacen
                Case Else
                    Throw New Exception("El tipo de Carga" + "('" + TipoNota + "') No tiene documento asociado")
            End Select
        End Function

        ''' <summary>
        ''' Lists all 27 types except c_Unknown as boxed enum values in a 1-based Visual Basic
        ''' Collection. The order differs from the enum: c_Listado_Stock2 is placed right after
        ''' c_Listado_Stock instead of last.
        ''' </summary>
        Shared Function GetColeccionDocumentos() As Collection
            Dim Col As New Collection

            'Conjuntos
            Col.Add(eTipoDocumento.c_Recibo_Cobros)
            Col.Add(eTipoDocumento.c_Listado_Cobros_pendientes)
            Col.Add(eTipoDocumento.c_Listado_Clientes)
            Col.Add(eTipoDocumento.c_Listado_Articulos)
            Col.Add(eTipoDocumento.c_Listado_Proveedores)
            Col.Add(eTipoDocumento.c_Listado_Familias)
            Col.Add(eTipoDocumento.c_Listado_Stock)
            Col.Add(eTipoDocumento.c_Listado_Stock2)
            Col.Add(eTipoDocumento.c_Listado_Carga)
            Col.Add(eTipoDocumento.c_Listado_Devoluciones)
            Col.Add(eTipoDocumento.c_Liquidacion_Detallada)
            Col.Add(eTipoDocumento.c_Liquidacion_Resumen)

            'Documentos de Facturar
            Col.Add(eTipoDocumento.c_Factura)
            Col.Add(eTipoDocumento.c_Albaran)
            Col.Add(eTipoDocumento.c_Adicional)
            Col.Add(eTipoDocumento.c_Indirecto)

            'Pedidos de Facturar
            Col.Add(eTipoDocumento.c_Pedidos_Factura)
            Col.Add(eTipoDocumento.c_Pedidos_Albaran)
            Col.Add(eTipoDocumento.c_Pedidos_Adicional)
            Col.Add(eTipoDocumento.c_Pedidos_Indirecto)
            Col.Add(eTipoDocumento.c_Pedidos_General)

            'Notas
            Col.Add(eTipoDocumento.c_Nota_Carga)
            Col.Add(eTipoDocumento.c_Nota_Descarga)
            Col.Add(eTipoDocumento.c_Nota_Pedido_Almacen)
            Col.Add(eTipoDocumento.c_Nota_Inventario)
            Col.Add(eTipoDocumento.c_Listado_Inventario)
            Col.Add(eTipoDocumento.c_Listado_Diferencias)
            GetColeccionDocumentos = Col

        End Function

#End Region

    End Class

End Namespace
