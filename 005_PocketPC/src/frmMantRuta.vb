' Lets the user edit, for each route code and weekday, the ordered list of client codes kept in
' the CRutaData table, using the CRutaTempData table as an index from each route code to the range
' of CRutaData record numbers holding its rows. The lists are filled by Inicializar, not by the
' constructor; after that, selecting a route or a day reloads lvwClientes from disk through
' CambiarRutaPorDesplegables and LlenarlvwClientes. Clients are added by a direct search or
' through the shared frmBusca form, moved up and down, or removed. All of these changes stay in
' memory until "Grabar Dia" deletes that route and day's records and inserts the list again in its
' current order. A new route code is only added to the route combo, and the temp route table is
' regenerated whenever Grabar Dia or Borrar Ruta is chosen.
Option Explicit On 
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Database.Tablas.Temporales
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Tools.PocketPC
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Controls
Imports System.IO
Imports System.Reflection
Imports PocketPC.Intersoft.Controls.CMenuArea
Public Class frmMantRuta
    Inherits PocketPC.frmBase
    ''' <summary>
    ''' Loads the button images from embedded resources and translates the captions; the combos and
    ''' the client list stay empty until Inicializar runs.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()
        InicializarDisposicionControles()
        ' Only the search button picks a different resource on monochrome screens; the other five
        ' buttons load the same resource name in both branches.
        Dim Resultado As System.Drawing.Bitmap
        Dim Nombre As String

        'Boton buscar
        If Not CSystemInfo.IsMonocromo Then
            Nombre = g_NamespaceName & ".btn_search.gif"
        Else
            Nombre = g_NamespaceName & ".btnbn_search.gif"
        End If
        ' The name must match an embedded resource exactly; GetManifestResourceStream returns
        ' Nothing for an unknown name, and the Bitmap constructor then fails, so a renamed image
        ' makes the constructor throw.
        Resultado = New System.Drawing.Bitmap(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(Nombre))
        picbtnBuscar.Image = Resultado

        'Boton desplegar busqueda
        If Not CSystemInfo.IsMonocromo Then
            Nombre = g_NamespaceName & ".btn_bd.gif"
        Else
            Nombre = g_NamespaceName & ".btn_bd.gif"
        End If
        Resultado = New System.Drawing.Bitmap(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(Nombre))
        picBusqueda.Image = Resultado

        'Boton nueva ruta
        If Not CSystemInfo.IsMonocromo Then
            Nombre = g_NamespaceName & ".btn_add.gif"
        Else
            Nombre = g_NamespaceName & ".btn_add.gif"
        End If
        Resultado = New System.Drawing.Bitmap(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(Nombre))
        picRuta.Image = Resultado

        'Boton borrar cliente
        If Not CSystemInfo.IsMonocromo Then
            Nombre = g_NamespaceName & ".btn_del.gif"
        Else
            Nombre = g_NamespaceName & ".btn_del.gif"
        End If
        Resultado = New System.Drawing.Bitmap(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(Nombre))
        picBorrarCliente.Image = Resultado

        'Boton arriba
        If Not CSystemInfo.IsMonocromo Then
            Nombre = g_NamespaceName & ".btn_up.gif"
        Else
            Nombre = g_NamespaceName & ".btn_up.gif"
        End If
        Resultado = New System.Drawing.Bitmap(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(Nombre))
        picArriba.Image = Resultado

        'Boton abajo
        If Not CSystemInfo.IsMonocromo Then
            Nombre = g_NamespaceName & ".btn_down.gif"
        Else
            Nombre = g_NamespaceName & ".btn_down.gif"
        End If
        Resultado = New System.Drawing.Bitmap(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(Nombre))
        picAbajo.Image = Resultado

        Call Traducir(lblRuta, "Ruta:") 'Ok
        Call Traducir(lblDia, "Dia:") 'Ok

        'Menú
        Call Traducir(mnuAceptar, "Grabar Dia")
        Call Traducir(mnuAceptarRuta, "Aceptar")
        Call Traducir(mnuCancelarRuta, "Cancelar")
        Call Traducir(mnuBorrar, "Borrar Ruta")

        Call Traducir(mnuSalir, "Salir")

        Call Traducir(Me, "Rutas")
    End Sub
    ''' <summary>
    ''' Identifies the client field for a direct search; these values are stored as item data in
    ''' lstCamposCliente and read back in OnRealizarBusqueda. c_FL_UNKNOWN and c_FL_RUTA are never
    ''' offered in that list, and RealizarBusqueda has no case for them.
    ''' </summary>
    Protected Enum FieldList
        c_FL_UNKNOWN = 0
        c_FL_CODIGO = 1
        c_FL_NOMBRE = 2
        c_FL_RAZON_SOCIAL = 3
        c_FL_DIRECCION = 4
        c_FL_POBLACION = 5
        c_FL_CIF = 6
        c_FL_CONTACTO = 7
        c_FL_RUTA = 8
    End Enum
    ''' <summary>
    ''' Criteria of the last direct client search. RealizarBusqueda clears both and then sets just
    ''' one: the exact criterion for a code search, the "contains" criterion for every other field.
    ''' </summary>
    Private m_objBusqCliente As PocketPC.Intersoft.Database.Busqueda.CBusquedaCampo
    Private m_objBusqClienteLike As PocketPC.Intersoft.Database.Busqueda.CBusquedaCampoLike

    ''' <summary>
    ''' Returns False only when an exception escapes. An error from LlenarlstRutas is shown but does
    ''' not stop initialisation, so the form can open with an empty or partial route list.
    ''' </summary>
    Public Function Inicializar() As Boolean
        Dim Err As New CErrorDesc

        Try
            Err = LlenarlstRutas()
            Err.MsgBoxError()

            'Llenar la de dias
            Call LlenarlstDias()


            'Configurar columnas lvwClientes
            lvwClientes.Clear()

            lvwClientes.FullRowSelect = True
            lvwClientes.View = System.Windows.Forms.View.Details
            lvwClientes.HeaderStyle = ColumnHeaderStyle.Nonclickable
            lvwClientes.Columns.Add(Traducir("Cod"), 80, HorizontalAlignment.Left)
            lvwClientes.Columns.Add(Traducir("Nombre"), 300, HorizontalAlignment.Left)

            'Seccionar 1er elto lstRutas
            If lstRuta.Items.Count > 0 Then lstRuta.SelectedIndex = 0

            ' Setting lstRuta's index just above raises its SelectedIndexChanged while lstDia
            ' still has no selection, so CambiarRutaPorDesplegables returns early. This line is
            ' valid because lstDia always holds seven entries, and it raises the event that
            ' actually loads Monday's clients for the first route.
            lstDia.SelectedIndex = 0

            Call LlenarListaCampos()

            lstRuta.Focus()

        Catch ex As Exception
            Err.Publish(ex)
            Err.MsgBoxError()
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Regenerates the temp route table and fills lstRuta with one item per row: the trimmed code
    ''' from column 0 is the display text, and the whole row is the item data. It returns the first
    ''' open or read error; items added before that error stay in the list.
    ''' </summary>
    Public Function LlenarlstRutas()
        Dim Err As New CErrorDesc
        Dim drRuta As CFileRow
        Dim Rt As CListItem
        Dim Pos As Integer


        ' The temp table is opened, read and released inside this block, while the row objects
        ' stored on the list items are kept and used later by the other methods.
        Using TablaRutas As New CRutaTempData    'Tabla de codigosde ruta temporal

            'Rellena la tabla Ruta , para luego leer todos sus registros y 
            Call TablaRutas.Regenerar()

            Err = TablaRutas.AbrirFichero(True, FileMode.Open)
            If Err.IsError Then Return Err

            'Rellenar las rutas
            lstRuta.Items.Clear()

            Pos = 0
            ' Each read starts at Pos, and the next read starts just past the position reported by
            ' the row itself. The loop ends on the first read that yields no row, so an empty
            ' table leaves lstRuta empty and Inicializar selects no route.
            Do
                Err = TablaRutas.LeerAleatorio(Pos, drRuta)
                If Err.IsError Then Return Err

                If Not drRuta Is Nothing Then
                    'Creamos el objeto listitem
                    Rt = New CListItem(CType(drRuta.Value(0), String).Trim, drRuta)
                    'Lo añadimos al listComboBox
                    lstRuta.Items.Add(Rt)

                    Pos = drRuta.Posicion + 1
                End If
            Loop While Not drRuta Is Nothing
        End Using
        Return Err
    End Function
    ''' <summary>
    ''' Day items carry the text "1" (Monday) to "7" (Sunday) as item data.
    ''' CambiarRutaPorDesplegables, BorrarDiaRuta and GrabarDiaRuta convert it with CInt and compare
    ''' or store it as column 1 of CRutaData records.
    ''' </summary>
    Private Sub LlenarlstDias()
        lstDia.Items.Clear()
        lstDia.Items.Add(New CListItem(Traducir("lunes"), "1"))
        lstDia.Items.Add(New CListItem(Traducir("martes"), "2"))
        lstDia.Items.Add(New CListItem(Traducir("miercoles"), "3"))
        lstDia.Items.Add(New CListItem(Traducir("jueves"), "4"))
        lstDia.Items.Add(New CListItem(Traducir("viernes"), "5"))
        lstDia.Items.Add(New CListItem(Traducir("sabado"), "6"))
        lstDia.Items.Add(New CListItem(Traducir("domingo"), "7"))
    End Sub

    ''' <summary>
    ''' Rebuilds lvwClientes from disk for one route and day. The route code is looked up in the
    ''' temp table, whose columns 1 and 2 give the first and last CRutaData record numbers of that
    ''' route. Each record in that inclusive range whose day matches iDia adds the client whose code
    ''' is in its column 2, looked up in CClienteData.
    ''' </summary>
    Private Function LlenarlvwClientes(ByVal strCodRuta As String, ByVal iDia As Integer) As CErrorDesc
        Dim Err As New CErrorDesc
        Dim CodCliente As Integer
        Dim drDia_Cliente As CFileRow
        Dim drCliente As CFileRow
        Dim drRuta As CFileRow


        Try
            'Limpiar el Lvw
            lvwClientes.Items.Clear()

            ' All three tables are opened below and released when this Using block ends, including
            ' on each early Return.
            Using TablaDia_Cliente As New CRutaData, TablaRutas As New CRutaTempData, TablaCliente As New CClienteData
                Err = TablaDia_Cliente.AbrirFichero(True, FileMode.Open)
                'Manejar error
                If Err.IsError Then
                    Return Err
                End If
                'Abrimos la tabla de codigos de ruta(temporal)
                Err = TablaRutas.AbrirFichero(True, FileMode.Open)
                If Err.IsError Then
                    Return Err
                End If
                'Abrimos la tabla de los datos de cliente
                Err = TablaCliente.AbrirFichero(True, FileMode.Open)
                If Err.IsError Then
                    Return Err
                End If
                'Buscar si el cod de ruta existe.
                Dim objbusqRuta As New CBusquedaCampo(TablaRutas.Columnas(0))
                objbusqRuta.Valor = strCodRuta
                Err = TablaRutas.BusquedaDicotomica(objbusqRuta, drRuta)

                If Err.IsError Then
                    Return Err
                End If

                ' A code with no temp row, such as a route just added with AddNuevaRuta, is not an
                ' error: the cleared list simply stays empty.
                If drRuta Is Nothing Then
                    Return Err
                End If
                ' Cogemos los numeros de regs que hay q leer
                ' rellenamos el listview con los datos del cliente.

                CodCliente = CInt(drRuta.Value(1))

                ' Example: a route row whose columns 1 and 2 are 10 and 14 reads records 10, 11,
                ' 12, 13 and 14. With iDia = 3, only the records whose column 1 is 3 are shown, in
                ' record order. That order is the one GrabarDiaRuta writes back.
                Do While CodCliente <= CInt(drRuta.Value(2))
                    Err = TablaDia_Cliente.LeerAleatorio(CodCliente, drDia_Cliente)
                    If Err.IsError Then
                        Return Err
                    End If
                    ' A record number that yields no row is skipped and the scan goes on, whereas
                    ' BorrarDiaRuta stops at the first missing row.
                    If Not drDia_Cliente Is Nothing Then
                        'Revisar si el dia elegido es valido
                        If drDia_Cliente.Value(1) = iDia Then
                            'Buscamos el cliente.
                            TablaCliente.BuscarPorCodigo((CType(drDia_Cliente.Value(2), String)), drCliente, False)
                            ' A client whose code is not found in CClienteData is left out of the
                            ' list, so saving this day afterwards drops that client from the
                            ' route.
                            If Not drCliente Is Nothing Then
                                'cargar lvw
                                lvwClientes_add(drCliente)
                            End If
                        End If
                    End If

                    CodCliente += 1
                Loop
                'Redimensionar
                cUtilidadesListView.ReSizeColumns(lvwClientes, cUtilidadesListView.eTipoAjuste.AnchoCabecera)

            End Using
        Finally
        End Try

        Return Err
    End Function
    ''' <summary>
    ''' The combo is hidden while it is filled, and "Codigo" is selected first, so a search defaults
    ''' to an exact code search. The other entries lead to "contains" searches in RealizarBusqueda.
    ''' </summary>
    Private Sub LlenarListaCampos()
        'Carga la tabla de campos por la que se puede buscar.
        Dim Num As Integer

        lstCamposCliente.Items.Clear()

        lstCamposCliente.Visible = False

        Dim obj As New CListItem(Traducir("Codigo:"), FieldList.c_FL_CODIGO)
        Num = lstCamposCliente.Items.Add(obj)
        lstCamposCliente.SelectedIndex = Num

        obj = New CListItem(Traducir("Nombre:"), FieldList.c_FL_NOMBRE)
        Num = lstCamposCliente.Items.Add(obj)

        obj = New CListItem(Traducir("Razón:"), FieldList.c_FL_RAZON_SOCIAL)
        Num = lstCamposCliente.Items.Add(obj)

        obj = New CListItem(Traducir("Dirección:"), FieldList.c_FL_DIRECCION)
        Num = lstCamposCliente.Items.Add(obj)

        obj = New CListItem(Traducir("Población:"), FieldList.c_FL_POBLACION)
        Num = lstCamposCliente.Items.Add(obj)

        obj = New CListItem(Traducir("Cif/Nif:"), FieldList.c_FL_CIF)
        Num = lstCamposCliente.Items.Add(obj)

        obj = New CListItem(Traducir("P.Contacto:"), FieldList.c_FL_CONTACTO)
        Num = lstCamposCliente.Items.Add(obj)

        lstCamposCliente.Visible = True
    End Sub
    ''' <summary>
    ''' Appends one client at the end of lvwClientes and returns its index. The item is built from
    ''' the client row; its Text is the trimmed client code, which GrabarDiaRuta saves as column 2.
    ''' The second column joins client columns 1 and 2, e.g. "Bar Sol" and "Sol SL" give "Bar Sol
    ''' (Sol SL)".
    ''' </summary>
    Private Function lvwClientes_add(ByVal dr As CFileRow) As Integer
        Dim lvi As ListViewItemData = New ListViewItemData(dr)

        lvi.Text = CType(dr.Value(0), String).Trim()
        lvi.SubItems.Add(CType(dr.Value(1), String).Trim() & "  (" & CType(dr.Value(2), String).Trim() & ")")
        Dim Indice As Integer = lvwClientes.Items.Add(lvi).Index
        Return Indice
    End Function
    ''' <summary>
    ''' Changing either the day or the route reloads lvwClientes from disk, so additions, removals
    ''' and reordering not yet saved with Grabar Dia are discarded without warning.
    ''' </summary>
    Private Sub lstDia_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDia.SelectedIndexChanged
        Dim Err As New CErrorDesc
        Err = CambiarRutaPorDesplegables()
        Err.MsgBoxError()
    End Sub
    Private Sub lstRuta_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstRuta.SelectedIndexChanged
        Dim Err As New CErrorDesc
        Err = CambiarRutaPorDesplegables()
        Err.MsgBoxError()
    End Sub
    ''' <summary>
    ''' Returns an empty CErrorDesc while either combo has no selection, which happens during
    ''' Inicializar. Otherwise it takes the route code from column 0 of the row stored on the route
    ''' item, trimmed, and the day number from the day item's data.
    ''' </summary>
    Private Function CambiarRutaPorDesplegables() As CErrorDesc
        Dim Err As New CErrorDesc
        Dim dr As CFileRow
        Dim Dia As Integer
        Dim Rt As String
        Dim objItemDia As CListItem
        Dim objItemRuta As CListItem

        Try
            'Leer el id de dia.
            objItemDia = CType(lstDia.SelectedItem, CListItem)
            If objItemDia Is Nothing Then Return Err
            objItemRuta = CType(lstRuta.SelectedItem, CListItem)
            If objItemRuta Is Nothing Then Return Err
            dr = CType(objItemRuta.m_ItemData, CFileRow)
            'Leer cod de ruta
            Rt = CType(dr.Value(0), String)
            Rt = Rt.Trim
            Dia = CInt(objItemDia.m_ItemData)

            'Encontrar la situacion de rutas y dia_rutas de Ruta
            Err = LlenarlvwClientes(Rt, Dia)
        Catch ex As Exception
            Err.Publish(ex)
        End Try
        Return Err
    End Function
    ''' <summary>
    ''' Leaves through CerrarForm with OK; nothing in lvwClientes is saved here.
    ''' </summary>
    Private Sub mnuSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSalir.Click
        Call CerrarForm(DialogResult.OK)
    End Sub
    ''' <summary>
    ''' Saves the current route and day in two steps: BorrarDiaRuta removes the existing records for
    ''' them, then GrabarDiaRuta inserts one record per list item. If the delete fails, the insert
    ''' is skipped, but records already deleted stay deleted. Finally regenerates the temp route
    ''' table in every case, because deletes and inserts move CRutaData record numbers, and the
    ''' ranges read by LlenarlvwClientes and BorrarDiaRuta must match them again.
    ''' </summary>
    Private Sub mnuAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
        Dim Err As New CErrorDesc
        Dim TablaRutasTemp As New CRutaTempData   'Generara la tabla de codigos de ruta

        Try

            CWaitCursor.ShowWaitCursor(True)

            'Borrar la ruta
            Err = BorrarDiaRuta()
            If Err.IsError Then
                Call CWaitCursor.ShowWaitCursor(False)
                Err.MsgBoxError()
                Exit Try
            End If

            'Grabar los datos.
            Err = GrabarDiaRuta()

            Call CWaitCursor.ShowWaitCursor(False)
            Err.MsgBoxError()
        Finally
            Call TablaRutasTemp.Regenerar()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes those CRutaData records of the selected route that carry the selected day, scanning
    ''' only the range the temp table gives for that route. It returns with no error and no deletion
    ''' when a combo has no selection or the route has no temp row, so for a new route Grabar Dia
    ''' only inserts.
    ''' </summary>
    Private Function BorrarDiaRuta() As CErrorDesc
        Dim Err As New CErrorDesc
        Dim objbusq As CBusquedaCampo
        Dim objItemRuta As CListItem
        Dim objItemDia As CListItem
        Dim drRuta As CFileRow
        Dim drDia As CFileRow
        Dim CodRuta As String
        Dim Dia As Integer
        Dim Ind As Integer
        Dim j As Integer

        Try
            Using TablaDia_Cliente As New CRutaData, TablaRutas As New CRutaTempData
                'Abrimos la tabla de los datos de cliente
                Err = TablaDia_Cliente.AbrirFichero(True, FileMode.Open)
                If Err.IsError Then Return Err
                Err = TablaRutas.AbrirFichero(True, FileMode.Open)
                If Err.IsError Then Return Err
                objItemDia = CType(lstDia.SelectedItem, CListItem)
                If objItemDia Is Nothing Then
                    Return Err
                End If
                objItemRuta = CType(lstRuta.SelectedItem, CListItem)
                If objItemRuta Is Nothing Then
                    Return Err
                End If
                drRuta = CType(objItemRuta.m_ItemData, CFileRow)
                'Leer cod de ruta
                CodRuta = CType(drRuta.Value(0), String)
                CodRuta = CodRuta.Trim
                Dia = CInt(objItemDia.m_ItemData)
                'Encontrar la situacion de rutas y dia_rutas de Ruta
                objbusq = New CBusquedaCampo(TablaRutas.Columnas(0))
                objbusq.Valor = CodRuta
                Err = TablaRutas.BusquedaDicotomica(objbusq, drRuta)
                If Err.IsError Then
                    Return Err
                End If
                If drRuta Is Nothing Then
                    Return Err
                End If
                ' Cogemos los numeros de regs que hay q leer
                ' y borramos los del dia elegido.

                Ind = CInt(drRuta.Value(1))
                j = CInt(drRuta.Value(2))

                ' Deleting a record moves the following ones down by one, so after a delete Ind
                ' stays put and only the end j shrinks. Example: range 10..13, days 2, 3, 3, 1 and
                ' Dia = 3. Record 10 is kept (Ind 11) and 11 is deleted (j 12). The old 12, now at
                ' 11, is deleted (j 11). The old 13, now at 11, is kept, and Ind 12 ends the loop.
                Do While Ind <= j
                    Err = TablaDia_Cliente.LeerAleatorio(Ind, drDia)
                    If Err.IsError Then
                        Return Err
                    End If
                    ' A missing record ends the scan with no error, and the rest of the range is
                    ' not examined.
                    If drDia Is Nothing Then
                        Return Err
                    End If
                    If CInt(drDia.Value(1)) = Dia Then
                        ' Borrar
                        Err = TablaDia_Cliente.Borrar(drDia)
                        If Err.IsError Then
                            Return Err
                        End If
                        'Actualizar la j por lo que se ha borrado
                        j = j - 1
                    Else
                        Ind = Ind + 1
                    End If
                Loop
                Err = TablaDia_Cliente.CerrarFichero()
                If Err.IsError Then
                    Return Err
                End If
                Err = TablaRutas.CerrarFichero()
                If Err.IsError Then
                    Return Err
                End If
            End Using
        Finally
        End Try
        Return Err
    End Function
    ''' <summary>
    ''' Inserts one CRutaData record per lvwClientes item, top to bottom: column 0 is the trimmed
    ''' route code, column 1 the day as text, column 2 the item Text (the client code). Existing
    ''' records are not removed here, so it must follow BorrarDiaRuta or the day's clients are
    ''' stored twice. An empty list inserts nothing and leaves the day without clients.
    ''' </summary>
    Private Function GrabarDiaRuta() As CErrorDesc
        Dim Err As New CErrorDesc
        Dim drRuta As CFileRow
        Dim objItemRuta As CListItem
        Dim objItemDia As CListItem
        Dim Dia As Integer
        Dim CodRuta As String
        Dim drDia_Rutas As CFileRow

        Try
            ' Abrimos el fichero
            Using TablaDia_Cliente As New CRutaData
                Err = TablaDia_Cliente.AbrirFichero(True, FileMode.Open)
                If Err.IsError Then
                    Return Err
                End If


                objItemDia = CType(lstDia.SelectedItem, CListItem)
                ' Exit Try skips the CerrarFichero call below and returns the empty CErrorDesc, so
                ' a missing selection saves nothing and reports nothing.
                If objItemDia Is Nothing Then Exit Try

                objItemRuta = CType(lstRuta.SelectedItem, CListItem)
                If objItemRuta Is Nothing Then Exit Try

                drRuta = CType(objItemRuta.m_ItemData, CFileRow)
                'Leer cod de ruta
                CodRuta = CType(drRuta.Value(0), String)
                'Hacemos un trim para quitar posibles espacios, y asi poder hacer las busquedas correctamente.
                CodRuta = CodRuta.Trim
                Dia = CInt(objItemDia.m_ItemData)

                'Recorrido por el lvwClientes para ver que hay que dar de alta
                Dim txtbusqTSek As CBusquedaTexto
                ' This criterion is handed to InsertarOrdenado to place each new record; its text
                ' is set again for every row inside the loop.
                txtbusqTSek = New CBusquedaTexto(0, 4)

                Dim i As Integer
                For i = 0 To lvwClientes.Items.Count - 1
                    ' Añadir el Cod de Ruta y el cod de Dia.
                    ' Y el codigod el cliente.

                    Err = TablaDia_Cliente.CrearFileRow(drDia_Rutas)
                    If Err.IsError Then
                        Return Err
                    End If

                    drDia_Rutas.Value(0) = CodRuta
                    drDia_Rutas.Value(1) = Dia.ToString
                    drDia_Rutas.Value(2) = lvwClientes.Items.Item(i).Text

                    ' The key text is the route code followed by the day digit, e.g. code "R1" and
                    ' day 3 give "R13".
                    txtbusqTSek.TextoABuscar = CType(drDia_Rutas.Value(0), String) & CType(drDia_Rutas.Value(1), String)

                    Err = TablaDia_Cliente.InsertarOrdenado(drDia_Rutas, txtbusqTSek, True)
                    If Err.IsError Then
                        Return Err
                    End If
                Next i

                Err = TablaDia_Cliente.CerrarFichero()
                If Err.IsError Then
                    Return Err
                End If
            End Using
        Finally
        End Try
        Return Err
    End Function

    ''' <summary>
    ''' Moves the picture one pixel right and down so it looks pressed, and Refresh plus DoEvents
    ''' repaint it at once. The MouseUp handler moves it back by the same amount in its Finally
    ''' block; the same pair is repeated for each picture button below.
    ''' </summary>
    Private Sub picBusqueda_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBusqueda.MouseDown
        Dim pt As Point = picBusqueda.Location
        picBusqueda.Location = New Point(pt.X + 1, pt.Y + 1)
        picBusqueda.Refresh()
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' pt is the pressed position, so subtracting one in Finally puts the picture back even when no
    ''' route is selected or the search throws. The error is shown only after the picture is
    ''' restored.
    ''' </summary>
    Private Sub picBusqueda_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBusqueda.MouseUp
        Dim Err As New CErrorDesc
        Dim pt As Point

        Try
            pt = picBusqueda.Location

            If lstRuta.SelectedIndex = -1 Then
                MsgBox(Traducir("No hay ninguna ruta seleccionada"))
                Exit Try
            End If

            Err = BuscarCliente()

        Catch ex As Exception
            Err.Publish(ex)
        Finally
            'Restaurar picture position
            picBusqueda.Location = New Point(pt.X - 1, pt.Y - 1)
            picBusqueda.Refresh()
            Application.DoEvents()
        End Try
        Err.MsgBoxError()

    End Sub
    ''' <summary>
    ''' Opens the shared frmBusca on the client table and appends the chosen row to lvwClientes,
    ''' selected and scrolled into view. The wait cursor is on while frmBusca initialises, is turned
    ''' off before MostrarForm, and is turned off again in Finally. If Inicializado returns False,
    ''' the method returns with no error and adds nothing. A client already listed is appended again
    ''' as another row, and that repeat is saved by Grabar Dia.
    ''' </summary>
    Private Function BuscarCliente() As IErrorDesc
        Dim Err As New CErrorDesc
        Const NOMBRE_ESTA_FUNCION As String = "frmMantRuta::BuscarCliente()"
        Dim drCliente As CFileRow

        Try
            CWaitCursor.ShowWaitCursor(True)

            If frmBusca.g_frmBusca Is Nothing Then
                ' The search form is held in a shared field, so it is created on first use and
                ' reused by later searches.
                frmBusca.g_frmBusca = New frmBusca
            End If

            If Not frmBusca.g_frmBusca.Inicializado(frmBusca.FieldList.c_FL_UNKNOWN, frmBusca.eListaTablas.c_LT_Cliente) Then
                Return Err
            End If

            CWaitCursor.ShowWaitCursor(False)

            frmBusca.g_frmBusca.MostrarForm(Me, True)

            ' Any exit other than c_ES_OK adds nothing; the search text is cleared in both cases.
            If frmBusca.g_frmBusca.ExitSeleccion = frmBusca.eExitSeleccion.c_ES_OK Then
                drCliente = frmBusca.g_frmBusca.drItem
                Dim Ind As Integer = lvwClientes_add(drCliente)
                lvwClientes.Items.Item(Ind).Selected = True
                lvwClientes.EnsureVisible(Ind)
                'Hacer los ajustes
                cUtilidadesListView.ReSizeColumns(lvwClientes, cUtilidadesListView.eTipoAjuste.AnchoCabecera)
                txtBuscarPor.Text = ""
                lvwClientes.Focus()
            Else
                txtBuscarPor.Text = ""
            End If

        Catch ex As Exception
            Err.Publish(ex, NOMBRE_ESTA_FUNCION)
        Finally
            CWaitCursor.ShowWaitCursor(False)
        End Try

        Return Err
    End Function

    ''' <summary>
    ''' Same pressed effect as picBusqueda, undone by picbtnBuscar_MouseUp.
    ''' </summary>
    Private Sub picbtnBuscar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picbtnBuscar.MouseDown
        Dim pt As Point = picbtnBuscar.Location
        picbtnBuscar.Location = New Point(pt.X + 1, pt.Y + 1)
        picbtnBuscar.Refresh()
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Like picBusqueda_MouseUp, it refuses to search while no route is selected, and it restores
    ''' the picture in Finally before showing any error.
    ''' </summary>
    Private Sub picbtnBuscar_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picbtnBuscar.MouseUp
        Dim Err As New CErrorDesc
        Dim pt As Point

        Try
            pt = picbtnBuscar.Location

            If lstRuta.SelectedIndex = -1 Then
                MsgBox(Traducir("No hay ninguna ruta seleccionada"))
                Exit Try
            End If

            Err = OnRealizarBusqueda()
        Catch ex As Exception
            Err.Publish(ex)
        Finally
            'Restaurar picture position
            picbtnBuscar.Location = New Point(pt.X - 1, pt.Y - 1)
            picbtnBuscar.Refresh()
            Application.DoEvents()
        End Try
        Err.MsgBoxError()

    End Sub
    ''' <summary>
    ''' Runs a direct search on the field chosen in lstCamposCliente with the text in txtBuscarPor,
    ''' and appends the found client to lvwClientes, selected and scrolled into view. Empty search
    ''' text is rejected before the wait cursor is turned on; every later return passes through
    ''' Finally, which turns it off. When nothing is found, the user is told, and the text is
    ''' cleared and refocused for another try.
    ''' </summary>
    Private Function OnRealizarBusqueda() As IErrorDesc
        Dim Err As New CErrorDesc
        Dim fldcliente As PocketPC.frmMantRuta.FieldList
        Dim dr As CFileRow
        Dim QueryCliente As String
        Dim Indice As Integer

        Try

            If txtBuscarPor.Text.Length = 0 Then
                MsgBox(Traducir("Debe introducir algo en el texto a buscar"))
                txtBuscarPor.Focus()
                Return Err
            End If
            ' Habilita el cursor de espera.
            CWaitCursor.ShowWaitCursor(True)
            Dim itemfldCliente As CListItem

            itemfldCliente = CType(lstCamposCliente.SelectedItem, CListItem)

            If itemfldCliente Is Nothing Then
                Return Err
            End If

            'Buscar Cliente
            fldcliente = CInt(itemfldCliente.m_ItemData)
            QueryCliente = txtBuscarPor.Text

            Err = RealizarBusqueda(fldcliente, QueryCliente, dr)
            If Err.MsgBoxError() Then Return Err

            If Not dr Is Nothing Then
                ' Añade el cliente a la lista.
                Indice = lvwClientes_add(dr)

                lvwClientes.Items.Item(Indice).Selected = True
                lvwClientes.EnsureVisible(Indice)
                'Hacer los ajustes
                cUtilidadesListView.ReSizeColumns(lvwClientes, cUtilidadesListView.eTipoAjuste.AnchoCabecera)
                lvwClientes.Focus()

                txtBuscarPor.Text = ""
            Else
                MsgBox(Traducir("No se ha encontrado ningun cliente"))
                txtBuscarPor.Text = ""
                txtBuscarPor.Focus()
            End If
        Catch ex As Exception
            Err.Publish(ex)
        Finally
            CWaitCursor.ShowWaitCursor(False)
        End Try

        Return Err
    End Function

    ''' <summary>
    ''' Builds the criterion for the chosen field and runs it on CClienteData, returning the match
    ''' in drCliente, or Nothing when there is none. A code search passes the typed text through the
    ''' column's StringToFormat and uses the binary search on column 0, so it matches a whole code
    ''' only. Every other field uses a "contains" criterion and a sequential search. The value is
    ''' read from txtBuscarPor.Text; Query only feeds the name given to Err.Publish.
    ''' </summary>
    Private Function RealizarBusqueda(ByVal field As FieldList, ByVal Query As String, ByRef drCliente As CFileRow) As IErrorDesc
        Dim Err As New CErrorDesc
        Dim Columna As CFileColumn
        Const NOMBRE_ESTA_FUNCION As String = "frmMantRuta::RealizarBusqueda("
        Dim FullName As String = NOMBRE_ESTA_FUNCION + Query + ")"

        Try
            CWaitCursor.ShowWaitCursor(True)

            'Borramos memoria de las busquedas
            If m_objBusqCliente Is Nothing = False Then
                m_objBusqCliente = Nothing
            End If
            If m_objBusqClienteLike Is Nothing = False Then
                m_objBusqClienteLike = Nothing
            End If

            'Rellenamos los objetos de las busquedas
            Using TablaCliente As New CClienteData
                ' The fields map to client columns 0 to 5 in enum order, and the contact field
                ' maps to column 7. A field with no case here leaves both criteria Nothing.
                Select Case field
                    Case FieldList.c_FL_CODIGO
                        Columna = TablaCliente.Columnas(0)
                        m_objBusqCliente = New CBusquedaCampo(Columna)
                        m_objBusqCliente.Valor = Columna.StringToFormat(txtBuscarPor.Text, True)
                    Case FieldList.c_FL_NOMBRE
                        Columna = TablaCliente.Columnas(1)
                        m_objBusqClienteLike = New CBusquedaCampoLike(Columna, CBusquedaCampoLike.TipoBusqueda.Contiene)
                        m_objBusqClienteLike.Valor = txtBuscarPor.Text
                    Case FieldList.c_FL_RAZON_SOCIAL
                        Columna = TablaCliente.Columnas(2)
                        m_objBusqClienteLike = New CBusquedaCampoLike(Columna, CBusquedaCampoLike.TipoBusqueda.Contiene)
                        m_objBusqClienteLike.Valor = txtBuscarPor.Text
                    Case FieldList.c_FL_DIRECCION
                        Columna = TablaCliente.Columnas(3)
                        m_objBusqClienteLike = New CBusquedaCampoLike(Columna, CBusquedaCampoLike.TipoBusqueda.Contiene)
                        m_objBusqClienteLike.Valor = txtBuscarPor.Text
                    Case FieldList.c_FL_POBLACION
                        Columna = TablaCliente.Columnas(4)
                        m_objBusqClienteLike = New CBusquedaCampoLike(Columna, CBusquedaCampoLike.TipoBusqueda.Contiene)
                        m_objBusqClienteLike.Valor = txtBuscarPor.Text
                    Case FieldList.c_FL_CIF
                        Columna = TablaCliente.Columnas(5)
                        m_objBusqClienteLike = New CBusquedaCampoLike(Columna, CBusquedaCampoLike.TipoBusqueda.Contiene)
                        m_objBusqClienteLike.Valor = txtBuscarPor.Text
                    Case FieldList.c_FL_CONTACTO
                        Columna = TablaCliente.Columnas(7)
                        m_objBusqClienteLike = New CBusquedaCampoLike(Columna, CBusquedaCampoLike.TipoBusqueda.Contiene)
                        m_objBusqClienteLike.Valor = txtBuscarPor.Text
                End Select

                ' Cleared before the file is opened, so a failed open returns Nothing rather than
                ' whatever the caller passed in.
                drCliente = Nothing

                Err = TablaCliente.AbrirFichero(True, FileMode.Open) : If Err.IsError Then Return Err

                If field = FieldList.c_FL_CODIGO Then
                    Err = TablaCliente.BusquedaDicotomica(m_objBusqCliente, drCliente)
                Else
                    Err = TablaCliente.BusquedaSecuencial(m_objBusqClienteLike, drCliente, True)
                End If

            End Using

        Catch ex As Exception
            Err.Publish(ex, FullName)
        Finally
            CWaitCursor.ShowWaitCursor(False)
        End Try

        Return Err
    End Function

    ''' <summary>
    ''' Same pressed effect, undone by picArriba_MouseUp.
    ''' </summary>
    Private Sub picArriba_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picArriba.MouseDown
        Dim pt As Point = picArriba.Location
        picArriba.Location = New Point(pt.X + 1, pt.Y + 1)
        picArriba.Refresh()
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Restores the picture in Finally whatever ArribaCliente does, then shows any error.
    ''' </summary>
    Private Sub picArriba_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picArriba.MouseUp
        Dim Err As New CErrorDesc
        Dim pt As Point

        Try
            pt = picArriba.Location
            Err = ArribaCliente()
        Catch ex As Exception
            Err.Publish(ex)
        Finally
            'Restaurar picture position
            picArriba.Location = New Point(pt.X - 1, pt.Y - 1)
            picArriba.Refresh()
            Application.DoEvents()
        End Try
        Err.MsgBoxError()
    End Sub
    ''' <summary>
    ''' Moves the first selected client one place up. It copies the items into an ArrayList, swaps
    ''' the selected item with the one above, clears the list and adds every item back. Example:
    ''' with A, B, C and B selected, the list becomes B, A, C, with B selected at index 0. No
    ''' selection, or the top item, returns unchanged. Order matters because GrabarDiaRuta saves
    ''' clients in list order.
    ''' </summary>
    Private Function ArribaCliente() As CErrorDesc
        Dim Err As New CErrorDesc
        Dim Ind As Integer
        Dim AList As System.Collections.ArrayList
        Dim tmp As ListViewItem
        Dim tmp1 As ListViewItem

        Try
            ' Hay algo seleccionado? 
            If lvwClientes.SelectedIndices.Count = 0 Then Return Err

            'Es el menor que puede ser?
            AList = New System.Collections.ArrayList(lvwClientes.Items)

            Ind = lvwClientes.SelectedIndices(0)

            If Ind = 0 Then Return Err

            'No es el cliente menor;
            tmp = CType(AList.Item(Ind), ListViewItem)
            tmp1 = CType(AList.Item(Ind - 1), ListViewItem)

            AList.Item(Ind) = tmp1
            AList.Item(Ind - 1) = tmp

            ' The ArrayList holds the same ListViewItem objects, so clearing and re-adding them
            ' keeps the client data attached to each item.
            lvwClientes.Items.Clear()

            Dim i As Integer
            For i = 0 To AList.Count - 1
                lvwClientes.Items.Add(CType(AList.Item(i), ListViewItem))
            Next i

            lvwClientes.Items.Item(Ind - 1).Selected = True
            lvwClientes.EnsureVisible(Ind - 1)

            'Hacer los ajustes
            cUtilidadesListView.ReSizeColumns(lvwClientes, cUtilidadesListView.eTipoAjuste.AnchoCabecera)

        Catch ex As Exception
            Err.Publish(ex)
        End Try
        Return Err
    End Function

    ''' <summary>
    ''' Same pressed effect, undone by picAbajo_MouseUp.
    ''' </summary>
    Private Sub picAbajo_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picAbajo.MouseDown
        Dim pt As Point = picAbajo.Location
        picAbajo.Location = New Point(pt.X + 1, pt.Y + 1)
        picAbajo.Refresh()
        Application.DoEvents()
    End Sub
    Private Sub picAbajo_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picAbajo.MouseUp

        Dim Err As New CErrorDesc
        Dim pt As Point

        Try
            pt = picAbajo.Location
            Err = AbajoCliente()
        Catch ex As Exception
            Err.Publish(ex)
        Finally
            'Restaurar picture position
            picAbajo.Location = New Point(pt.X - 1, pt.Y - 1)
            picAbajo.Refresh()
            Application.DoEvents()
        End Try
        Err.MsgBoxError()
    End Sub
    ''' <summary>
    ''' Mirror of ArribaCliente: it swaps the selected client with the one below, e.g. A, B, C with
    ''' B selected becomes A, C, B, with B selected at index 2. The last item does not move.
    ''' </summary>
    Private Function AbajoCliente() As CErrorDesc
        Dim Err As New CErrorDesc
        Dim Ind As Integer
        Dim AList As System.Collections.ArrayList
        Dim tmp As ListViewItem
        Dim tmp1 As ListViewItem

        Try
            ' Hay algo seleccionado? 
            If lvwClientes.SelectedIndices.Count = 0 Then Return Err

            'Es el mayor que puede ser?
            AList = New System.Collections.ArrayList(lvwClientes.Items)

            Ind = lvwClientes.SelectedIndices(0)

            'Es el movimiento mayor?
            If Ind = lvwClientes.Items.Count - 1 Then Return Err

            ' no es el mayor!
            tmp = CType(AList.Item(Ind), ListViewItem)
            tmp1 = CType(AList.Item(Ind + 1), ListViewItem)

            AList.Item(Ind) = tmp1
            AList.Item(Ind + 1) = tmp

            lvwClientes.Items.Clear()

            Dim i As Integer
            For i = 0 To AList.Count - 1
                lvwClientes.Items.Add(CType(AList.Item(i), ListViewItem))
            Next i

            lvwClientes.Items.Item(Ind + 1).Selected = True
            lvwClientes.EnsureVisible(Ind + 1)

            'Hacer los ajustes
            cUtilidadesListView.ReSizeColumns(lvwClientes, cUtilidadesListView.eTipoAjuste.AnchoCabecera)

        Catch ex As Exception
            Err.Publish(ex)
        End Try

        Return Err
    End Function

    ''' <summary>
    ''' Same pressed effect, undone by picBorrarCliente_MouseUp.
    ''' </summary>
    Private Sub picBorrarCliente_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBorrarCliente.MouseDown
        Dim pt As Point = picBorrarCliente.Location
        picBorrarCliente.Location = New Point(pt.X + 1, pt.Y + 1)
        picBorrarCliente.Refresh()
        Application.DoEvents()
    End Sub
    Private Sub picBorrarCliente_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBorrarCliente.MouseUp
        Dim Err As New CErrorDesc
        Dim pt As Point

        Try
            pt = picBorrarCliente.Location
            Err = BorrarCliente()
        Catch ex As Exception
            Err.Publish(ex)
        Finally
            'Restaurar picture position
            picBorrarCliente.Location = New Point(pt.X - 1, pt.Y - 1)
            picBorrarCliente.Refresh()
            Application.DoEvents()
        End Try
        Err.MsgBoxError()
    End Sub
    ''' <summary>
    ''' Removes the selected client from lvwClientes only; CRutaData changes when the day is saved.
    ''' The selection moves to the item now at the same index, or to the new last item when the
    ''' removed one was last. Example with three items: removing index 1 selects the former index 2
    ''' (now 1); removing index 2 selects index 1; removing a single item leaves nothing selected.
    ''' </summary>
    Private Function BorrarCliente() As CErrorDesc
        Dim Err As New CErrorDesc
        Dim Ind As Integer
        Dim NumItems As Integer

        Try
            'Hay algo seleccionado?
            If lvwClientes.SelectedIndices.Count = 0 Then Exit Try

            Ind = lvwClientes.SelectedIndices(0)

            NumItems = lvwClientes.Items.Count

            lvwClientes.Items.RemoveAt(Ind)

            If Ind = NumItems - 1 Then
                'Es el movimiento último
                If Ind <> 0 Then
                    lvwClientes.Items.Item(Ind - 1).Selected = True
                    lvwClientes.EnsureVisible(Ind - 1)
                End If
            Else
                ' no es el último!
                lvwClientes.Items.Item(Ind).Selected = True
                lvwClientes.EnsureVisible(Ind)
            End If

        Catch ex As Exception
            Err.Publish(ex)
        End Try

        Return Err
    End Function

    ''' <summary>
    ''' Same pressed effect, undone by picRuta_MouseUp.
    ''' </summary>
    Private Sub picRuta_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picRuta.MouseDown
        Dim pt As Point = picRuta.Location
        picRuta.Location = New Point(pt.X + 1, pt.Y + 1)
        picRuta.Refresh()
        Application.DoEvents()
    End Sub
    Private Sub picRuta_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picRuta.MouseUp
        Dim Err As New CErrorDesc
        Dim pt As Point

        Try
            pt = picRuta.Location
            Err = NuevaRuta()
        Catch ex As Exception
            Err.Publish(ex)
        Finally
            'Restaurar picture position
            picRuta.Location = New Point(pt.X - 1, pt.Y - 1)
            picRuta.Refresh()
            Application.DoEvents()
        End Try
        Err.MsgBoxError()
    End Sub
    ''' <summary>
    ''' Switches the form into route-entry mode. Every control is disabled and hidden, then only
    ''' lblRuta and txtRuta are shown, and the menu becomes mnuRuta, whose Aceptar and Cancelar
    ''' items bring the normal layout back.
    ''' </summary>
    Private Function NuevaRuta() As CErrorDesc
        Dim Err As New CErrorDesc
        Dim i As Integer

        Try
            For i = 0 To Me.Controls.Count - 1
                Me.Controls(i).Enabled = False
                Me.Controls(i).Visible = False
            Next i
            lblRuta.Enabled = True
            lblRuta.Visible = True
            txtRuta.Enabled = True
            txtRuta.Visible = True
            Menu = mnuRuta
            txtRuta.Text = ""
            txtRuta.Focus()
        Catch ex As Exception
            Err.Publish(ex)
        End Try
        Return Err
    End Function
    ''' <summary>
    ''' Re-enables and shows every control, then hides txtRuta again because it belongs to entry
    ''' mode only, and puts mnuMain back. This also shows any control that was hidden before
    ''' NuevaRuta ran.
    ''' </summary>
    Private Sub mnuCancelarRuta_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCancelarRuta.Click
        Dim Err As New CErrorDesc
        Dim i As Integer

        Try
            For i = 0 To Me.Controls.Count - 1
                Me.Controls(i).Enabled = True
                Me.Controls(i).Visible = True
            Next i
            txtRuta.Enabled = False
            txtRuta.Visible = False
            Menu = mnuMain
            lstRuta.Focus()
        Catch ex As Exception
            Err.Publish(ex)
            Err.MsgBoxError()
        End Try
    End Sub
    ''' <summary>
    ''' Checks the trimmed code (not empty, not already in lstRuta), adds it with AddNuevaRuta, then
    ''' restores the normal layout. On a failed check, an error or an exception, the form stays in
    ''' entry mode so the user can correct the code.
    ''' </summary>
    Private Sub mnuAceptarRuta_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAceptarRuta.Click
        Dim Err As New CErrorDesc
        Dim i As Integer

        Try
            If txtRuta.Text.Trim = "" Then
                MsgBox(Traducir("Debe introducir un codigo de ruta"))
                Exit Try
            End If

            If EstaEnlstRuta(txtRuta.Text.Trim) Then
                MsgBox(Traducir("El codigo de ruta introducido ya existe"))
                Exit Try
            End If

            Err = AddNuevaRuta(txtRuta.Text.Trim)
            If Err.MsgBoxError() Then Exit Try

            For i = 0 To Me.Controls.Count - 1
                Me.Controls(i).Enabled = True
                Me.Controls(i).Visible = True
            Next i
            txtRuta.Enabled = False
            txtRuta.Visible = False
            Menu = mnuMain
            lstRuta.Focus()
        Catch ex As Exception
            Err.Publish(ex)
            Err.MsgBoxError()
        End Try

    End Sub
    ''' <summary>
    ''' Compares with each route item's display name, which LlenarlstRutas and AddNuevaRuta both set
    ''' to the trimmed code. Because the caller trims its input too, codes that differ only in
    ''' surrounding spaces count as the same.
    ''' </summary>
    Private Function EstaEnlstRuta(ByVal strCodRuta As String) As Boolean
        Dim Clt As CListItem
        Dim i As Integer

        For i = 0 To lstRuta.Items.Count - 1
            Clt = CType(lstRuta.Items.Item(i), CListItem)
            If Clt.m_Nombre = strCodRuta Then
                Return True
            End If
        Next i

        Return False
    End Function
    ''' <summary>
    ''' Creates a temp-route row holding only the code and adds it to lstRuta as the selected item.
    ''' No write call is made on the table here, so the route has no records until a day is saved.
    ''' Selecting it raises SelectedIndexChanged, and since the code has no temp row yet,
    ''' lvwClientes ends up empty.
    ''' </summary>
    Private Function AddNuevaRuta(ByVal strCodRuta As String) As CErrorDesc
        Dim Err As New CErrorDesc
        Dim objlstItem As CListItem
        Dim dr As CFileRow

        Try
            ' Abir tabla
            Using TablaRutasTemp As New CRutaTempData
                'Crear fileRow
                Err = TablaRutasTemp.CrearFileRow(dr)
                If Err.IsError Then
                    Return Err
                End If
                'llenar el fileROw
                dr.Value(0) = strCodRuta
                'crear el objItemList
                objlstItem = New CListItem(CStr(dr.Value(0)).Trim, dr)
                'Entrarlo en el listComboBox
                lstRuta.Items.Add(objlstItem)
                ' Situarlo en el listComboBox
                lstRuta.SelectedItem = objlstItem

            End Using
        Catch ex As Exception
            Err.Publish(ex)
        End Try
        Return Err
    End Function

    ''' <summary>
    ''' The soft input panel opens while a text box has focus and is closed again by the LostFocus
    ''' handlers below.
    ''' </summary>
    Private Sub txtBuscarPor_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBuscarPor.GotFocus
        Try
            InputPanel.ShowInputPanel(True)
        Catch ex As Exception
            'El dispositivo no admite el inputpanel
        End Try
    End Sub
    Private Sub txtRuta_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRuta.GotFocus
        Try
            InputPanel.ShowInputPanel(True)
        Catch ex As Exception
            'El dispositivo no admite el inputpanel
        End Try
    End Sub
    Private Sub txtBuscarPor_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBuscarPor.LostFocus
        Try
            InputPanel.ShowInputPanel(False)
        Catch ex As Exception
            'El dispositivo no admite el inputpanel
        End Try
    End Sub
    Private Sub txtRuta_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRuta.LostFocus
        Try
            InputPanel.ShowInputPanel(False)
        Catch ex As Exception
            'El dispositivo no admite el inputpanel
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the selected route, with every day, after a Yes/No confirmation. The temp route
    ''' table is regenerated in Finally even when the user answers No.
    ''' </summary>
    Private Sub mnuBorrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBorrar.Click
        Dim Err As CErrorDesc
        Dim TablaRutasTemp As New CRutaTempData  'Tabla de codigos de ruta

        Try
            ' Mensajes de advertencia
            If MsgBox(Traducir("Esta seguro de que quiere borrar la ruta?"), MsgBoxStyle.YesNo, "Brivilia") = MsgBoxResult.Yes Then
                ' Habilita el cursor de espera.
                CWaitCursor.ShowWaitCursor(True)
                ' Llamamos al borrar.
                Err = BorrarRuta()
                ' Deshabilita el cursor de espera.
                CWaitCursor.ShowWaitCursor(False)
                Err.MsgBoxError()
            End If
        Finally
            Call TablaRutasTemp.Regenerar()
        End Try
    End Sub
    ''' <summary>
    ''' Looks up the selected route's code in the temp table; a code without a temp row is only
    ''' removed from lstRuta. Otherwise it deletes the temp row and every CRutaData record in its
    ''' range, whatever the day, then removes the route from lstRuta and clears lvwClientes.
    ''' </summary>
    Private Function BorrarRuta() As CErrorDesc
        Dim Err As New CErrorDesc
        Dim objItemRuta As PocketPC.Intersoft.Controls.CListItem
        Dim drRuta As CFileRow

        Using TablaDia_Cliente As New CRutaData, TablaRutasTemp As New CRutaTempData
            Try
                'Abrimos la tabla de los datos de cliente
                Err = TablaDia_Cliente.AbrirFichero(True, FileMode.Open)
                If Err.IsError Then Return Err

                'Abrimos la tabla de codigos de ruta(temporal)
                'Buscar si el cod de ruta existe.
                Err = TablaRutasTemp.AbrirFichero(True, FileMode.Open)
                If Err.IsError Then Return Err
                ' The code is matched through the item's display name, which is already trimmed.
                objItemRuta = CType(lstRuta.SelectedItem, CListItem)
                'Comprobar que no sea nulo
                If objItemRuta Is Nothing Then Return Err
                Dim objbusqRuta As PocketPC.Intersoft.Database.Busqueda.CBusquedaCampo
                objbusqRuta = New PocketPC.Intersoft.Database.Busqueda.CBusquedaCampo(TablaRutasTemp.Columnas(0))
                objbusqRuta.Valor = objItemRuta.m_Nombre

                Err = TablaRutasTemp.BusquedaDicotomica(objbusqRuta, drRuta)
                If Err.IsError Then Return Err
                'Comprobar que no sea nulo
                If drRuta Is Nothing Then
                    ' Eliminar de la lista la ruta, porque no tiene datos asociados
                    lstRuta.Items.Remove(objItemRuta)
                    'Borrar los clientes
                    lvwClientes.Items.Clear()
                    Return Err
                End If
                ' Borrar de la tabla el codigo de ruta(temporal)
                Dim numini As Integer = CInt(drRuta.Value(1))
                Dim numfin As Integer = CInt(drRuta.Value(2))
                Err = TablaRutasTemp.Borrar(drRuta)
                If Err.IsError Then Return Err
                ' Cogemos los numeros de regs que hay q borrar
                Do While numini <= numfin
                    Err = TablaDia_Cliente.Borrar(numini)
                    If Err.IsError Then Return Err
                    numfin = numfin - 1
                Loop
                ' Eliminar de la lista la ruta
                lstRuta.Items.Remove(objItemRuta)
                'Borrar los clientes
                lvwClientes.Items.Clear()
                'Cerrar tablas
                Err = TablaDia_Cliente.CerrarFichero()
                If Err.IsError Then Return Err
                Err = TablaRutasTemp.CerrarFichero()
                If Err.IsError Then Return Err
            Finally
            End Try
        End Using
        Return Err
    End Function

End Class
