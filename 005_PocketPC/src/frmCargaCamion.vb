Imports PocketPC.Intersoft
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Controls
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Preventa.Config
Imports PocketPC.Intersoft.Print
Imports PocketPC.Intersoft.Tools.PocketPC

''' <summary>
''' A load, unload, inventory or warehouse-order note: article code and units, one line per grid
''' row. The open note is the working load file of its type (Temporales.CCargaLineaData, CAR&lt;emp&gt;&lt;type&gt;.tmp),
''' which may already hold lines (a warehouse order passed to a load in frmVerNotasCarga). Aceptar
''' numbers the note, rewrites the working file with every line, copies the note to the files sent
''' to the office (Exportacion.CCargaCabeceraData and CCargaLineaData), prints it through the report
''' plug-in (codes 21 to 24, which read the working file), leaving the printed file where
''' frmVerNotasCarga reprints it, and empties the working file.
''' </summary>
Public Class frmCargaCamion
    Inherits frmBase

    Public Enum eExitSeleccion
        c_ES_CANCEL = 0
        c_ES_OK = 1
    End Enum
    Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL

    ''' <summary>
    ''' c_ES_OK once the note has been saved; Aceptar and Cancelar both close with DialogResult.OK.
    ''' </summary>
    Public ReadOnly Property ExitSeleccion() As eExitSeleccion
        Get
            Return m_ExitSeleccion
        End Get
    End Property

    ''' <summary>
    ''' Empty rows offered below the lines already in the note; Nueva Linea adds more.
    ''' </summary>
    Private Const c_FILAS_LIBRES As Integer = 10
    Private Const c_COL_CODIGO As Integer = 0

    Private m_Tipo As Database.Tablas.Temporales.CCargaLineaData.eTipoCarga
    ''' <summary>
    ''' The number the working file already carries (a note sent by the office), or "" until Aceptar
    ''' gives one.
    ''' </summary>
    Private m_NumNota As String = ""
    ''' <summary>
    ''' Grid column of units 1 to 3, or -1 for a unit not used in loads (MostrarUnidadStock).
    ''' </summary>
    Private m_ColUnidad(2) As Integer
    ''' <summary>
    ''' The lines of the working file when the screen opened, in grid order.
    ''' </summary>
    Private m_LineasTemporal As New CFileRows

    ''' <summary>
    ''' One checked line ready to be saved.
    ''' </summary>
    Private Class CLinea
        Public Codigo As String
        Public Nombre As String
        Public Unidades(2) As Decimal
    End Class

    Public Sub New()
        MyBase.New()

        InitializeComponent()
        InicializarDisposicionControles()

        Traducir(mnuAceptar, "Aceptar")
        Traducir(mnuNuevaLinea, "Nueva Linea")
        Traducir(mnuCancelar, "Cancelar")
        Traducir(lblObservaciones, "Observaciones:")
    End Sub

    ''' <summary>
    ''' Builds the grid (code and the units used in loads) and fills it with the lines of the working
    ''' file of this type. Returns False when that file cannot be read.
    ''' </summary>
    Public Function Inicializar(ByVal Tipo As Database.Tablas.Temporales.CCargaLineaData.eTipoCarga) As Boolean
        Dim Err As New CErrorDesc
        Dim dbTemporal As Database.Tablas.Temporales.CCargaLineaData
        Dim dr As CFileRow
        Dim bMostrar As Boolean
        Dim i, k As Integer

        Try
            CWaitCursor.ShowWaitCursor(True)

            m_Tipo = Tipo
            ' The title is the name of the note's document, as the report configuration shows it.
            Me.Text = CDocImprimirData.GetDescDocPorTipo(CDocImprimirData.GetTipoDocPorTipoCarga(Database.Tablas.Temporales.CCargaLineaData.TipoNotaCarga(m_Tipo)))

            grdLineas.DefineColumns.Clear()
            grdLineas.DefineColumns.Add(New ControlGridColumn(Traducir("Codigo"), 18, True, TextBoxController.tbFormats.NoSpacedAlphaNumeric, 0, 0, 0, ""))
            For k = 0 To 2
                CDatosConfigData.MostrarUnidadStock(k + 1, bMostrar)
                If bMostrar Then
                    m_ColUnidad(k) = grdLineas.DefineColumns.Count
                    grdLineas.DefineColumns.Add(New ControlGridColumn(Traducir("Unidad") & " " & (k + 1), 7, True, TextBoxController.tbFormats.UnsignedFixedPointNumber, 2))
                Else
                    m_ColUnidad(k) = -1
                End If
            Next

            dbTemporal = New Database.Tablas.Temporales.CCargaLineaData(m_Tipo)
            Err = dbTemporal.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If Err.MsgBoxError() Then Return False
            i = 0
            Do
                Err = dbTemporal.LeerAleatorio(i, dr)
                If Err.MsgBoxError() Then Return False
                If dr Is Nothing Then Exit Do
                m_LineasTemporal.Agregar(dr)
                i += 1
            Loop

            grdLineas.CrearGrid(m_LineasTemporal.Count + c_FILAS_LIBRES)
            grdLineas.ActualizarGrid()
            For i = 0 To m_LineasTemporal.Count - 1
                dr = m_LineasTemporal.Item(i)
                grdLineas(i, c_COL_CODIGO) = CStr(dr.Value(Database.Tablas.Temporales.CCargaLineaData.CampoIndex.c_COD_ARTICULO)).Trim
                For k = 0 To 2
                    If m_ColUnidad(k) >= 0 Then
                        grdLineas(i, m_ColUnidad(k)) = CDec(dr.Value(Database.Tablas.Temporales.CCargaLineaData.CampoIndex.c_UNIDADES_1 + k)).ToString
                    End If
                Next
            Next
            ' The header fields are repeated on every line; the first line gives them.
            If m_LineasTemporal.Count > 0 Then
                dr = m_LineasTemporal.Item(0)
                m_NumNota = CStr(dr.Value(Database.Tablas.Temporales.CCargaLineaData.CampoIndex.c_NUM_CARGA)).Trim
                txtObservaciones.Text = CStr(dr.Value(Database.Tablas.Temporales.CCargaLineaData.CampoIndex.c_OBSERVACIONES)).Trim
            End If
        Catch ex As Exception
            Err.Publish(ex, "frmCargaCamion::Inicializar()")
            Err.MsgBoxError()
            Return False
        Finally
            If Not dbTemporal Is Nothing Then
                dbTemporal.Dispose()
                dbTemporal = Nothing
            End If
            CWaitCursor.ShowWaitCursor(False)
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Checks the lines and saves the note. bGrabada is True once the note is in the export files;
    ''' a print error after that comes back with bGrabada True.
    ''' </summary>
    Private Function Grabar(ByRef bGrabada As Boolean) As IErrorDesc
        Dim Err As New CErrorDesc
        Dim ErrBorrar As IErrorDesc
        Dim Articulos As CArticuloData
        Dim dbTemporal As Database.Tablas.Temporales.CCargaLineaData
        Dim drArticulo As CFileRow
        Dim Lineas As New ArrayList
        Dim Linea As CLinea
        Dim sCodigo, sUnidad, TipoNota As String
        Dim Fecha As Date
        Dim i, k As Integer

        bGrabada = False
        Try
            grdLineas.StopEdit(False)
            ' A cell typed in the grid's own editor (the desktop grid has one, unlike the device's)
            ' is committed too.
            grdLineas.EndEdit(grdLineas.TableStyle.GridColumnStyles(grdLineas.CurrentCell.ColumnNumber), grdLineas.CurrentCell.RowNumber, False)

            ' Rows without a code are left out; every code given must be an article.
            Articulos = New CArticuloData
            Err = Articulos.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If Err.IsError Then Return Err
            For i = 0 To grdLineas.NumeroFilas - 1
                sCodigo = Convert.ToString(grdLineas(i, c_COL_CODIGO)).Trim
                If sCodigo.Length > 0 Then
                    Err = Articulos.BuscarPorCodigo(sCodigo, drArticulo)
                    If Err.IsError Then Return Err
                    If drArticulo Is Nothing Then
                        MsgBox(Traducir("No existe el articulo") & ": " & sCodigo)
                        grdLineas.SeleccionarCelda(c_COL_CODIGO, i)
                        Return Err
                    End If

                    Linea = New CLinea
                    Linea.Codigo = CStr(drArticulo.Value(CArticuloData.CampoIndex.c_CODIGO)).Trim
                    Linea.Nombre = CStr(drArticulo.Value(CArticuloData.CampoIndex.c_NOMBRE)).Trim
                    For k = 0 To 2
                        If m_ColUnidad(k) >= 0 Then
                            sUnidad = Convert.ToString(grdLineas(i, m_ColUnidad(k))).Trim
                            If sUnidad.Length > 0 Then Linea.Unidades(k) = CDec(sUnidad)
                        ElseIf i < m_LineasTemporal.Count Then
                            ' A unit not shown keeps what the line already had.
                            Linea.Unidades(k) = CDec(m_LineasTemporal.Item(i).Value(Database.Tablas.Temporales.CCargaLineaData.CampoIndex.c_UNIDADES_1 + k))
                        End If
                    Next
                    Lineas.Add(Linea)
                End If
            Next
            Articulos.Dispose()
            Articulos = Nothing

            If Lineas.Count = 0 Then
                MsgBox(Traducir("La nota no tiene lineas"))
                Return Err
            End If

            ' A note typed here is numbered by its date and time, as the load-line table suggests.
            If m_NumNota.Length = 0 Then m_NumNota = Date.Now.ToString("MMddHHmmss")
            TipoNota = Database.Tablas.Temporales.CCargaLineaData.TipoNotaCarga(m_Tipo)
            Fecha = Date.Now

            CWaitCursor.ShowWaitCursor(True)
            Err = GrabarTemporal(Lineas, TipoNota, Fecha)
            If Err.IsError Then Return Err

            Err = Exportar(Lineas, TipoNota, Fecha)
            If Err.IsError Then Return Err
            bGrabada = True

            Err = Imprimir(TipoNota)

            ' Once exported, the working load is emptied, printed or not, so it is not sent twice.
            dbTemporal = New Database.Tablas.Temporales.CCargaLineaData(m_Tipo)
            ErrBorrar = dbTemporal.BorrarFichero()
            If Not Err.IsError Then Err = ErrBorrar
        Catch ex As Exception
            Err.Publish(ex, "frmCargaCamion::Grabar()")
        Finally
            If Not Articulos Is Nothing Then
                Articulos.Dispose()
                Articulos = Nothing
            End If
            If Not dbTemporal Is Nothing Then
                dbTemporal.Dispose()
                dbTemporal = Nothing
            End If
            CWaitCursor.ShowWaitCursor(False)
        End Try

        Return Err
    End Function

    ''' <summary>
    ''' Rewrites the working file of this type with the lines, each carrying the note's header fields.
    ''' The report plug-in prints from this file.
    ''' </summary>
    Private Function GrabarTemporal(ByVal Lineas As ArrayList, ByVal TipoNota As String, ByVal Fecha As Date) As IErrorDesc
        Dim Err As New CErrorDesc
        Dim dbTemporal As Database.Tablas.Temporales.CCargaLineaData
        Dim dr As CFileRow
        Dim k As Integer

        Try
            dbTemporal = New Database.Tablas.Temporales.CCargaLineaData(m_Tipo)
            Err = dbTemporal.BorrarFichero()
            If Err.IsError Then Return Err
            Err = dbTemporal.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If Err.IsError Then Return Err

            For Each Linea As CLinea In Lineas
                Err = dbTemporal.CrearFileRow(dr)
                If Err.IsError Then Return Err
                dr.Value(Database.Tablas.Temporales.CCargaLineaData.CampoIndex.c_NUM_CARGA) = m_NumNota
                dr.Value(Database.Tablas.Temporales.CCargaLineaData.CampoIndex.c_COD_TIPO_CARGA) = TipoNota
                dr.Value(Database.Tablas.Temporales.CCargaLineaData.CampoIndex.c_COD_AGENTE) = CAgenteData.CodigoAgente
                dr.Value(Database.Tablas.Temporales.CCargaLineaData.CampoIndex.c_FECHA) = Fecha
                dr.Value(Database.Tablas.Temporales.CCargaLineaData.CampoIndex.c_OBSERVACIONES) = txtObservaciones.Text
                dr.Value(Database.Tablas.Temporales.CCargaLineaData.CampoIndex.c_COD_ARTICULO) = Linea.Codigo
                dr.Value(Database.Tablas.Temporales.CCargaLineaData.CampoIndex.c_NOMBRE) = Linea.Nombre
                For k = 0 To 2
                    dr.Value(Database.Tablas.Temporales.CCargaLineaData.CampoIndex.c_UNIDADES_1 + k) = Linea.Unidades(k)
                Next
                Err = dbTemporal.AgregarAlFinal(dr)
                If Err.IsError Then Return Err
            Next

            Err = dbTemporal.CerrarFichero()
        Catch ex As Exception
            Err.Publish(ex, "frmCargaCamion::GrabarTemporal()")
        Finally
            If Not dbTemporal Is Nothing Then
                dbTemporal.Dispose()
                dbTemporal = Nothing
            End If
        End Try

        Return Err
    End Function

    ''' <summary>
    ''' Appends the header and, right after each other, the lines of the note to the export files
    ''' that frmVerNotasCarga lists.
    ''' </summary>
    Private Function Exportar(ByVal Lineas As ArrayList, ByVal TipoNota As String, ByVal Fecha As Date) As IErrorDesc
        Dim Err As New CErrorDesc
        Dim dbCabecera As Database.Tablas.Exportacion.CCargaCabeceraData
        Dim dbLineas As Database.Tablas.Exportacion.CCargaLineaData
        Dim dr As CFileRow
        Dim k As Integer

        Try
            dbCabecera = New Database.Tablas.Exportacion.CCargaCabeceraData
            Err = dbCabecera.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If Err.IsError Then Return Err
            Err = dbCabecera.CrearFileRow(dr)
            If Err.IsError Then Return Err
            dr.Value(Database.Tablas.Exportacion.CCargaCabeceraData.CampoIndex.c_NUM_CARGA) = m_NumNota
            dr.Value(Database.Tablas.Exportacion.CCargaCabeceraData.CampoIndex.c_COD_TIPO_CARGA) = TipoNota
            dr.Value(Database.Tablas.Exportacion.CCargaCabeceraData.CampoIndex.c_COD_AGENTE) = CAgenteData.CodigoAgente
            dr.Value(Database.Tablas.Exportacion.CCargaCabeceraData.CampoIndex.c_FECHA) = Fecha
            dr.Value(Database.Tablas.Exportacion.CCargaCabeceraData.CampoIndex.c_OBSERVACIONES) = txtObservaciones.Text
            Err = dbCabecera.AgregarAlFinal(dr)
            If Err.IsError Then Return Err

            dbLineas = New Database.Tablas.Exportacion.CCargaLineaData
            Err = dbLineas.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If Err.IsError Then Return Err
            For Each Linea As CLinea In Lineas
                Err = dbLineas.CrearFileRow(dr)
                If Err.IsError Then Return Err
                dr.Value(Database.Tablas.Exportacion.CCargaLineaData.CampoIndex.c_NUM_CARGA) = m_NumNota
                dr.Value(Database.Tablas.Exportacion.CCargaLineaData.CampoIndex.c_COD_TIPO_CARGA) = TipoNota
                dr.Value(Database.Tablas.Exportacion.CCargaLineaData.CampoIndex.c_COD_ARTICULO) = Linea.Codigo
                For k = 0 To 2
                    dr.Value(Database.Tablas.Exportacion.CCargaLineaData.CampoIndex.c_UNIDADES_1 + k) = Linea.Unidades(k)
                Next
                Err = dbLineas.AgregarAlFinal(dr)
                If Err.IsError Then Return Err
            Next
        Catch ex As Exception
            Err.Publish(ex, "frmCargaCamion::Exportar()")
        Finally
            If Not dbCabecera Is Nothing Then
                dbCabecera.Dispose()
                dbCabecera = Nothing
            End If
            If Not dbLineas Is Nothing Then
                dbLineas.Dispose()
                dbLineas = Nothing
            End If
        End Try

        Return Err
    End Function

    ''' <summary>
    ''' Prints the note with the report the user picks for its document (Nota Carga, Descarga,
    ''' Inventario or Pedido Almacen). The file is generated as frmVerNotasCarga looks for it, in the
    ''' temporary folder: "NC", the company, the digits of the number and the type, with the report
    ''' extension; it stays there for the reprint.
    ''' </summary>
    Private Function Imprimir(ByVal TipoNota As String) As IErrorDesc
        Dim Err As New CErrorDesc
        Dim TipoDoc As CDocImprimirData.eTipoDocumento
        Dim drImpresion As CFileRow
        Dim bOk As Boolean
        Dim sInforme, sImpresora, NomFichero As String
        Dim Numero As New System.Text.StringBuilder(20)
        Dim aTags() As Object

        Try
            TipoDoc = CDocImprimirData.GetTipoDocPorTipoCarga(TipoNota)
            Err = frmSelInforme.SelInforme(Me, TipoDoc, drImpresion, bOk)
            If Err.IsError Or Not bOk Then Return Err

            sInforme = CStr(drImpresion.Value(CDocImprimirData.CampoIndex.c_FICHERO)).Trim
            sImpresora = CStr(drImpresion.Value(CDocImprimirData.CampoIndex.c_IMPRESORA)).Trim
            ' A blank report file or printer prints nothing and is no error.
            If sInforme.Length = 0 Or sImpresora.Length = 0 Then Return Err

            For Each c As Char In m_NumNota
                If Char.IsDigit(c) Then Numero.Append(c)
            Next
            NomFichero = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_TEMP) _
                       & "NC" & CEmpresaData.CodigoEmpresa & Numero.ToString & TipoNota _
                       & "." & CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_INFORME)

            ' Plug-in 002: path, output file, company, report code (21 to 24) and the note number
            ' it prints as NUM_NOTA.
            aTags = New Object() {CConfigDir.AppPath, NomFichero, CEmpresaData.CodigoEmpresa, _
                                  CDocImprimirData.GetCodigoDocPorTipo(TipoDoc), m_NumNota}
            Err = CImpresoraEngine.GenerarDocumento(CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_INFORME) & sInforme, NomFichero, New Object() {aTags})
            If Err.IsError Then Return Err

            Err = CImpresoraEngine.ImprimirDocumento(sImpresora, NomFichero, 1, False, False)
        Catch ex As Exception
            Err.Publish(ex, "frmCargaCamion::Imprimir()")
        End Try

        Return Err
    End Function

    Private Sub mnuAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
        Dim Err As IErrorDesc
        Dim bGrabada As Boolean

        Err = Grabar(bGrabada)
        Err.MsgBoxError()
        If bGrabada Then
            m_ExitSeleccion = eExitSeleccion.c_ES_OK
            CerrarForm(System.Windows.Forms.DialogResult.OK)
        End If
    End Sub

    Private Sub mnuNuevaLinea_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNuevaLinea.Click
        grdLineas.StopEdit(False)
        grdLineas.AddRow(Nothing, 1)
        grdLineas.ActualizarGrid()
        grdLineas.SeleccionarCelda(c_COL_CODIGO, grdLineas.NumeroFilas - 1)
    End Sub

    ''' <summary>
    ''' Leaves the working file as it was.
    ''' </summary>
    Private Sub mnuCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click
        m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
        CerrarForm(System.Windows.Forms.DialogResult.OK)
    End Sub

    ''' <summary>
    ''' Entry of cmdCarga, cmdDescarga, cmdInventario and cmdPedidoAlmacen (CMain.CargaCamion): the
    ''' company, then the note of that type until Aceptar or Cancelar.
    ''' </summary>
    Public Shared Function Cargar(ByVal frmParent As Form, ByVal Tipo As Database.Tablas.Temporales.CCargaLineaData.eTipoCarga) As IErrorDesc
        Dim Err As New CErrorDesc
        Dim frm As frmCargaCamion = Nothing
        Dim bOk As Boolean

        Try
            Err = frmSelEmpresa.SeleccionarEmpresa(frmParent, bOk)
            If Err.IsError() Or Not bOk Then Return Err

            frm = New frmCargaCamion
            If frm.Inicializar(Tipo) Then frm.MostrarForm(frmParent, True)
        Catch ex As Exception
            Err.Publish(ex, "frmCargaCamion::Cargar()")
        Finally
            If Not frm Is Nothing Then frm.Dispose()
        End Try

        Return Err
    End Function

End Class
