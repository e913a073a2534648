Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Controls

''' <summary>
''' Maintenance of one master table (clients, suppliers, families, articles, VAT types, agents,
''' companies), one record at a time, built the way frmMantConexion maintains the FTP servers: a
''' code is looked up, its fields are edited and the record is saved (Grabar), deleted (Borrar) or
''' dropped (Cancelar). Column 0 of every table is its code; the other columns are shown as one
''' label and text box each, built from the table's Columnas, and are written back with the type of
''' their column.
''' </summary>
Partial Public Class frmMantTabla

    Public Enum eTablaMant
        Clientes = 0
        Proveedores = 1
        Familias = 2
        Articulos = 3
        IVA = 4
        Agentes = 5
        Empresas = 6
    End Enum

    Private m_Tabla As eTablaMant
    Private db As CFileTable
    Private dr As CFileRow
    ''' <summary>The CampoIndex enum of the table, whose names give the captions.</summary>
    Private m_TipoCampos As Type
    ''' <summary>
    ''' The text box of each column by its index; (0), the code, is txtCodigo and stays Nothing.
    ''' </summary>
    Private m_txtCampos() As TextBox
    Private m_lblCampos() As Label
    Private m_ControlFocus As cControlFocus

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        InicializarDisposicionControles()

        Dim bmp As Bitmap
        Dim str As String

        ' Monochrome screens load a different image. picBusqueda uses the same image in both
        ' cases.
        If Not PocketPC.Intersoft.Tools.PocketPC.CSystemInfo.IsMonocromo Then
            str = CMenuArea.g_NamespaceName & ".btn_search.gif"
        Else
            str = CMenuArea.g_NamespaceName & ".btnbn_search.gif"
        End If
        bmp = New Bitmap(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(str))
        picBuscar.Image = bmp
        bmp = Nothing

        str = CMenuArea.g_NamespaceName & ".btn_bd.gif"
        bmp = New Bitmap(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(str))
        picBusqueda.Image = bmp

        Traducir(Me.mnuAceptar, "Grabar")
        Traducir(Me.mnuCancelar, "Cancelar")
        Traducir(Me.mnuBorrar, "Borrar")
        Traducir(Me.mnuSalir, "Salir")

        Traducir(Me.Label1, "Codigo:")
    End Sub

#Region "Entrada"
    ''' <summary>
    ''' The menu's maintenance commands. The company and agent tables are global; the others belong
    ''' to a company, which is selected first (nothing happens if none is chosen).
    ''' </summary>
    Public Shared Function Mantener(ByVal frmParent As Form, ByVal Tabla As eTablaMant) As IErrorDesc
        Dim Err As New CErrorDesc
        Dim frm As frmMantTabla = Nothing
        Try
            If Tabla <> eTablaMant.Empresas AndAlso Tabla <> eTablaMant.Agentes Then
                Dim bOk As Boolean
                Err = frmSelEmpresa.SeleccionarEmpresa(frmParent, bOk)
                If Err.IsError() Or Not bOk Then Return Err
            End If
            frm = New frmMantTabla
            If frm.Inicializar(Tabla) Then frm.MostrarForm(frmParent, True)
        Catch ex As Exception
            Err.Publish(ex, "frmMantTabla::Mantener()")
        Finally
            If Not frm Is Nothing Then frm.Dispose()
        End Try
        Return Err
    End Function
#End Region

#Region "Propiedades Heredadas"
    ''' <summary>
    ''' Opens the table (after the company is selected for the per-company tables) and builds one
    ''' field per column. Returns False after showing the error.
    ''' </summary>
    Public Function Inicializar(ByVal Tabla As eTablaMant) As Boolean
        Dim ce As New CErrorDesc
        Try
            m_Tabla = Tabla
            Select Case Tabla
                Case eTablaMant.Clientes
                    db = New CClienteData
                    m_TipoCampos = GetType(CClienteData.CampoIndex)
                    Traducir(Me, "Mantenimiento de Clientes")
                Case eTablaMant.Proveedores
                    db = New CProveedorData
                    m_TipoCampos = GetType(CProveedorData.CampoIndex)
                    Traducir(Me, "Mantenimiento de Proveedores")
                Case eTablaMant.Familias
                    db = New CFamiliaData
                    m_TipoCampos = GetType(CFamiliaData.CampoIndex)
                    Traducir(Me, "Mantenimiento de Familias")
                Case eTablaMant.Articulos
                    db = New CArticuloData
                    m_TipoCampos = GetType(CArticuloData.CampoIndex)
                    Traducir(Me, "Mantenimiento de Articulos")
                Case eTablaMant.IVA
                    db = New CIVAData
                    m_TipoCampos = GetType(CIVAData.CampoIndex)
                    Traducir(Me, "Mantenimiento de IVA")
                Case eTablaMant.Agentes
                    db = New CAgenteData
                    m_TipoCampos = GetType(CAgenteData.CampoIndex)
                    Traducir(Me, "Mantenimiento de Agentes")
                Case eTablaMant.Empresas
                    db = New CEmpresaData
                    m_TipoCampos = GetType(CEmpresaData.CampoIndex)
                    Traducir(Me, "Mantenimiento de Empresas")
            End Select

            Me.txtCodigo.MaxLength = db.Columnas(0).Ancho
            CrearCampos()
            LimpiarControles()

            ' Enter moves through the code and then the fields in column order; after the last
            ' field it saves.
            m_ControlFocus = New cControlFocus
            m_ControlFocus.Agregar(Me.txtCodigo)
            For i As Integer = 1 To m_txtCampos.GetUpperBound(0)
                If Not m_txtCampos(i) Is Nothing Then m_ControlFocus.Agregar(m_txtCampos(i))
            Next

            ' The form opens in code-entry mode.
            Me.ActivarControles(False)
            Return True
        Catch ex As Exception
            ce.Publish(ex, "frmMantTabla::Inicializar()")
            ce.MsgBoxError()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' One label and text box per column after the code, one under the other in pnlCampos. The
    ''' last slot of Columnas is the table's spare one and is skipped, like any empty slot. The
    ''' text box holds as many characters as the column is wide.
    ''' </summary>
    Private Sub CrearCampos()
        Dim Columnas() As CFileColumn = db.Columnas
        Dim lbl As Label
        Dim txt As TextBox
        Dim Nombre As String
        Dim y As Integer = 2
        Dim i As Integer

        ReDim m_txtCampos(Columnas.GetUpperBound(0) - 1)
        ReDim m_lblCampos(Columnas.GetUpperBound(0) - 1)

        For i = 1 To Columnas.GetUpperBound(0) - 1
            If Not Columnas(i) Is Nothing Then
                Nombre = NombreColumna(i)

                lbl = New Label
                lbl.Name = "lbl" & Nombre
                lbl.Text = Traducir(Nombre.Replace("_", " ")) & ":"
                ' X and width are scaled like the designer's controls (frmBase.EscalarControles).
                lbl.Bounds = New Rectangle(Escalar(4), y + 2, Escalar(96), 20)
                lbl.Parent = Me.pnlCampos

                txt = New TextBox
                txt.Name = "txt" & Nombre
                txt.MaxLength = Columnas(i).Ancho
                txt.Bounds = New Rectangle(Escalar(100), y, Escalar(120), 20)
                txt.Parent = Me.pnlCampos
                AddHandler txt.KeyPress, AddressOf txtCodigo_KeyPress

                m_lblCampos(i) = lbl
                m_txtCampos(i) = txt
                y += 22
            End If
        Next
    End Sub

    ''' <summary>The column's name in the table's CampoIndex, without "c_": "RAZON_SOCIAL".</summary>
    Private Function NombreColumna(ByVal Index As Integer) As String
        Dim Nombre As String = [Enum].GetName(m_TipoCampos, Index)
        If Nombre Is Nothing Then Return CStr(Index)
        If Nombre.StartsWith("c_") Then Nombre = Nombre.Substring(2)
        Return Nombre
    End Function
#End Region

#Region "Picture Box"
    ''' <summary>
    ''' The picture shifts 1 pixel down and right to look pressed. DoEvents repaints it before
    ''' MouseUp runs.
    ''' </summary>
    Private Sub picBuscar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBuscar.MouseDown
        Dim p As Point = Me.picBuscar.Location
        Me.picBuscar.Location = New Point(p.X + 1, p.Y + 1)
        Me.picBuscar.Refresh()
        Application.DoEvents()
    End Sub

    Private Sub picBuscar_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBuscar.MouseUp
        Dim p As Point
        Dim cError As New CErrorDesc

        Try
            p = Me.picBuscar.Location
            ' Búsqueda rápida
            SiguienteControl(Me.txtCodigo)

        Catch ex As Exception
            cError.Publish(ex, Nothing)
        Finally
            Me.picBuscar.Location = New Point(p.X - 1, p.Y - 1)
            Me.picBuscar.Refresh()
            Application.DoEvents()
        End Try
        cError.MsgBoxError()
    End Sub

    Private Sub picBusqueda_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBusqueda.MouseDown
        Dim p As Point = Me.picBusqueda.Location
        Me.picBusqueda.Location = New Point(p.X + 1, p.Y + 1)
        Me.picBusqueda.Refresh()
        Application.DoEvents()
    End Sub

    Private Sub picBusqueda_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBusqueda.MouseUp
        Dim p As Point
        Dim cError As New CErrorDesc

        Try
            p = Me.picBusqueda.Location
            ' Búsqueda a traves de la ventana de busqueda
            cError = BuscarEnLista()

        Catch ex As Exception
            cError.Publish(ex, Nothing)
        Finally
            Me.picBusqueda.Location = New Point(p.X - 1, p.Y - 1)
            Me.picBusqueda.Refresh()
            Application.DoEvents()
        End Try
        cError.MsgBoxError()
    End Sub
#End Region

#Region "Grid"
    ''' <summary>
    ''' The pick list of frmBuscaTodo, which lists the company table only, so picBusqueda is shown
    ''' only for the companies.
    ''' </summary>
    Private Function BuscarEnLista() As IErrorDesc
        Dim f As frmBuscaTodo
        Dim ce As New CErrorDesc
        Const cFunctionName As String = "frmMantTabla::BuscarEnLista()"
        Try
            Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(True)
            f = New frmBuscaTodo
            If f.Inicializado(frmBuscaTodo.eTablas.c_Empresa) Then
                Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)
                f.MostrarForm(Me, True)
                If f.ExitSeleccion = frmBuscaTodo.eExitSeleccion.c_ES_OK Then
                    Me.txtCodigo.Text = CStr(f.Seleccionado(0)).Trim
                    dr = f.Seleccionado
                Else
                    ' Cancelling the list clears the code, so nothing is loaded.
                    Me.txtCodigo.Text = ""
                End If
            End If
            f.Dispose()
            f = Nothing
            If Me.txtCodigo.Text <> "" AndAlso Not dr Is Nothing Then
                ' The picked row is used as it is, without a search by code.
                ce = OnBuscar(dr.Posicion)
                If Not ce.IsError Then m_ControlFocus.Siguiente(Me.txtCodigo)
            End If
        Catch ex As Exception
            ce.Publish(ex, cFunctionName)
        Finally
            If f IsNot Nothing Then
                f.Dispose()
                f = Nothing
            End If
            Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)
        End Try
        Return ce
    End Function
#End Region

#Region "Cabecera"
    ''' <summary>
    ''' The code as it is stored. Company and agent codes are part of the file names exchanged with
    ''' the office (KKKEE.DAT, KKKEEAAA.DES), so they are filled with zeros to the column's width,
    ''' as the defaults "01" and "001" are.
    ''' </summary>
    Private Function Codigo() As String
        Dim strCodigo As String = Me.txtCodigo.Text.Trim
        If m_Tabla = eTablaMant.Empresas OrElse m_Tabla = eTablaMant.Agentes Then
            strCodigo = strCodigo.PadLeft(db.Columnas(0).Ancho, "0"c)
        End If
        Return strCodigo
    End Function

    ''' <summary>
    ''' -1 means the code was typed and is looked up. Any other value means dr already holds the
    ''' row picked in the search list. A code that is not in the table starts a new record.
    ''' </summary>
    Private Function OnBuscar(ByVal pos As Integer) As IErrorDesc
        Dim ce As New CErrorDesc
        Const cFunctionName As String = "frmMantTabla::OnBuscar()"

        Try
            If pos = -1 Then
                ce = BuscarRegistro(Codigo())
                If ce.IsError Then Return ce
            End If
            If Not (dr Is Nothing) Then
                ' Relleno todos los campos con el resultado de la búsqueda
                MostrarRegistro()
                Me.ActivarControles(True)
            Else
                Me.txtCodigo.Text = Codigo()
                Me.ActivarControles(True)
                Me.mnuBorrar.Enabled = False
            End If
        Catch ex As Exception
            ce.Publish(ex, cFunctionName)
        End Try
        Return ce
    End Function

    ''' <summary>
    ''' The row with this code in column 0, or dr = Nothing. dr is cleared first: a row passed to
    ''' BusquedaDicotomica would be taken as the lower bound of the search.
    ''' </summary>
    Private Function BuscarRegistro(ByVal strCodigo As String) As IErrorDesc
        Dim ce As New CErrorDesc
        Dim bc As New CBusquedaCampo(db.Columnas(0))
        Try
            dr = Nothing
            ce = db.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If Not ce.IsError Then
                bc.Valor = strCodigo
                ce = db.BusquedaDicotomica(bc, dr)
            End If
        Catch ex As Exception
            ce.Publish(ex, "frmMantTabla::BuscarRegistro('" & strCodigo & "')")
        Finally
            db.CerrarFichero()
        End Try
        Return ce
    End Function

    ''' <summary>
    ''' Each field shows its column as the record holds it, trimmed: numbers with "." as the
    ''' decimal mark, dates as yyyy/MM/dd. GrabarLinea reads them back the same way.
    ''' </summary>
    Private Sub MostrarRegistro()
        Dim Registro As String = dr.ToString
        Dim Col As CFileColumn

        Me.txtCodigo.Text = CStr(dr(0)).Trim
        For i As Integer = 1 To m_txtCampos.GetUpperBound(0)
            If Not m_txtCampos(i) Is Nothing Then
                Col = db.Columnas(i)
                m_txtCampos(i).Text = Registro.Substring(Col.Posicion, Col.Ancho).Trim
            End If
        Next
    End Sub

    Private Sub ActivarControles(ByVal Activar As Boolean)
        ' The code field and the search pictures are usable only when no record is being
        ' edited. The edit fields and menu options are usable only while one is.
        Me.txtCodigo.Enabled = Not Activar
        For i As Integer = 1 To m_txtCampos.GetUpperBound(0)
            If Not m_txtCampos(i) Is Nothing Then m_txtCampos(i).Enabled = Activar
        Next

        Me.picBuscar.Visible = Not Activar
        Me.picBusqueda.Visible = (Not Activar) AndAlso m_Tabla = eTablaMant.Empresas

        Me.mnuAceptar.Enabled = Activar
        Me.mnuCancelar.Enabled = Activar
        Me.mnuBorrar.Enabled = Activar

        Intersoft.Tools.PocketPC.InputPanel.ShowInputPanel(True)
        If Not Activar Then
            Me.txtCodigo.Focus()
        End If
    End Sub

    ''' <summary>Empties the code and fills each field with its column's default.</summary>
    Private Sub LimpiarControles()
        Me.dr = Nothing
        Me.txtCodigo.Text = ""
        For i As Integer = 1 To m_txtCampos.GetUpperBound(0)
            If Not m_txtCampos(i) Is Nothing Then m_txtCampos(i).Text = db.Columnas(i).ValorPorDefecto.Trim
        Next
    End Sub
#End Region

#Region "BaseDeDatos"
    ''' <summary>
    ''' The text of a field as the value its column takes (Integer, Decimal, Double, Date or
    ''' String), read the way the record writes it. False when the text does not convert, a
    ''' required column is empty, or the value does not fit the column's width.
    ''' </summary>
    Private Function ConvertirValor(ByVal Col As CFileColumn, ByVal Texto As String, ByRef Valor As Object) As Boolean
        Try
            Texto = Texto.Trim
            If Texto.Length = 0 AndAlso Col.Obligatorio Then Return False
            Select Case Col.Tipo
                Case DbType.Int32
                    Valor = CFileColumn.StringToInt32(Texto)
                Case DbType.Decimal
                    Valor = CFileColumn.StringToDecimal(Texto)
                Case DbType.Double
                    ' A Double column takes a Double; it reads back as a Decimal.
                    Valor = CDbl(CFileColumn.StringToDecimal(Texto))
                Case DbType.Date
                    Valor = CFileColumn.StringToFecha(Texto, False)
                Case DbType.DateTime
                    Valor = CFileColumn.StringToFecha(Texto, Col.Ancho > 10)
                Case Else
                    Valor = Texto
            End Select
            Return Col.FormatToString(Valor).Length <= Col.Ancho
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the record: over the loaded row when the code was found, otherwise inserted in code
    ''' order. Every field is converted first, so a refused value leaves the record unwritten and
    ''' the form in edit mode with that field focused.
    ''' </summary>
    Private Sub GrabarLinea()
        Dim ce As New CErrorDesc
        Dim bc As New CBusquedaCampo(Me.db.Columnas(0))
        Dim Valores() As Object
        Dim bNuevo As Boolean
        Dim i As Integer
        Const cFunctionName As String = "frmMantTabla::GrabarLinea()"

        Try
            If Me.txtCodigo.Text.Trim().Length = 0 Then
                MsgBox(Traducir("Debe introducir un codigo"), MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, Me.Text)
                Return
            End If

            ReDim Valores(m_txtCampos.GetUpperBound(0))
            For i = 1 To m_txtCampos.GetUpperBound(0)
                If Not m_txtCampos(i) Is Nothing Then
                    If Not ConvertirValor(db.Columnas(i), m_txtCampos(i).Text, Valores(i)) Then
                        MsgBox(Traducir("Valor no valido:") & " " & m_lblCampos(i).Text.TrimEnd(":"c), MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, Me.Text)
                        m_txtCampos(i).Focus()
                        m_txtCampos(i).SelectAll()
                        Return
                    End If
                End If
            Next

            ' A row that was never written (or whose insert failed) has no position yet.
            bNuevo = (Me.dr Is Nothing) OrElse Me.dr.Posicion < 0
            If Me.dr Is Nothing Then
                ce = db.CrearFileRow(Me.dr)
                If ce.IsError Then Return
            End If
            Me.dr(0) = Codigo()
            For i = 1 To m_txtCampos.GetUpperBound(0)
                If Not m_txtCampos(i) Is Nothing Then Me.dr(i) = Valores(i)
            Next

            ce = db.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If ce.IsError Then Return
            If bNuevo Then
                ' Column 0, the code, is the key for the ordered insert.
                bc.Valor = Me.dr(bc.Columna.Index)
                ce = db.InsertarOrdenado(Me.dr, bc, False)
            Else
                ce = db.Modificar(Me.dr)
            End If
            db.CerrarFichero()
            If ce.IsError Then Return

            ' The menu shows the first agent of the table.
            If m_Tabla = eTablaMant.Agentes Then ce = CAgenteData.CargarAgente()

            Me.ActivarControles(False)
            Me.LimpiarControles()
        Catch ex As Exception
            ce.Publish(ex, cFunctionName)
        Finally
            db.CerrarFichero()
            ce.MsgBoxError()
        End Try
    End Sub
#End Region

#Region "Botones"
    Private Sub mnuSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSalir.Click
        CerrarForm(DialogResult.OK)
    End Sub

    ''' <summary>
    ''' Deletes the loaded record. The last company and the last agent are kept: the program
    ''' selects the first company and starts with the first agent.
    ''' </summary>
    Private Sub mnuBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBorrar.Click
        Dim ce As New CErrorDesc
        Try
            If Not Me.dr Is Nothing Then
                ce = db.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                If Not ce.IsError Then
                    If (m_Tabla = eTablaMant.Empresas OrElse m_Tabla = eTablaMant.Agentes) AndAlso db.NumRegs <= 1 Then
                        MsgBox(Traducir("No se puede borrar.") + Traducir("Hay que tener creado por lo menos 1 registro"), MsgBoxStyle.OkOnly + MsgBoxStyle.Information, _
                               Traducir("Borrado"))
                    Else
                        ce = db.Borrar(Me.dr)
                    End If
                End If
                db.CerrarFichero()
                If Not ce.IsError AndAlso m_Tabla = eTablaMant.Agentes Then ce = CAgenteData.CargarAgente()
            End If
        Catch ex As Exception
            ce.Publish(ex, "frmMantTabla::mnuBorrar_Click()")
        Finally
            db.CerrarFichero()
            Me.ActivarControles(False)
            Me.LimpiarControles()
        End Try
        ce.MsgBoxError()
    End Sub

    Private Sub mnuCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click
        Me.ActivarControles(False)
        Me.LimpiarControles()
    End Sub

    Private Sub mnuAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
        GrabarLinea()
    End Sub
#End Region

    ''' <summary>Enter in the code or in a field moves on (the fields are hooked in CrearCampos).</summary>
    Private Sub txtCodigo_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCodigo.KeyPress
        If e.KeyChar = Chr(Keys.Enter) Then
            SiguienteControl(CType(sender, Control))
        End If
    End Sub

    Private Sub SiguienteControl(ByVal obj As Control)
        Dim ce As CErrorDesc
        Dim funcname As String = "frmMantTabla::SiguienteControl"
        ce = New CErrorDesc
        Try
            If Me.txtCodigo.Equals(obj) Then
                ' Enter in the code field runs the lookup first. An empty code or an error stops
                ' here.
                If Me.txtCodigo.Text.Trim().Length = 0 Then
                    MsgBox(Traducir("Debe introducir un codigo"), MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, Me.Text)
                    Exit Sub
                End If
                ce = OnBuscar(-1)
                If ce.MsgBoxError Then Exit Sub
            End If
            ' A result of -1 saves the record instead of moving focus.
            Select Case m_ControlFocus.Siguiente(obj)
                Case -1
                    GrabarLinea()
                    Exit Sub
            End Select
        Catch ex As Exception
            ce.Publish(ex, funcname)
        End Try
        ce.MsgBoxError()
    End Sub
End Class
