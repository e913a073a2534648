' Edits the stored FTP server connections one record at a time, in two modes switched by
' ActivarControles. In code entry, only the code box and the two search images are usable; in
' editing, the code is locked and the data fields and menus are on. A code confirmed with Enter,
' or a row picked in the frmBuscaTodo window, goes through OnBuscar, which loads the row into the
' controls or, when none matches, leaves an empty form for a new record. Saving runs GrabarLinea,
' from the menu or when Siguiente returns -1 after an Enter, and deleting runs mnuBorrar, both
' acting on the row kept in dr. db is created in the Load handler and the focus order in
' Inicializar, and both must exist before any search.
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database.Tablas.Catalogo
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Controls

Partial Public Class frmMantConexion
    ''' <summary>
    ''' Receives the result of CrearFileRow when GrabarLinea makes a new row; the methods that show
    ''' errors use their own local CErrorDesc.
    ''' </summary>
    Private ce As New CErrorDesc
    ''' <summary>
    ''' Access to the connection records; created in the Load handler, and opened and closed around
    ''' each save or delete.
    ''' </summary>
    Private db As CServidorFTPData
    ''' <summary>
    ''' The row being edited. When it is Nothing, GrabarLinea creates and inserts a new row;
    ''' otherwise it modifies this row, and mnuBorrar deletes it.
    ''' </summary>
    Private dr As CFileRow
    Private TxtBox1 As Intersoft.Controls.TextBoxController
    Private TxtBox2 As Intersoft.Controls.TextBoxController
    Private TxtBox3 As Intersoft.Controls.TextBoxController
    ''' <summary>
    ''' Order of controls walked by Enter. It is built in Inicializar, so SiguienteControl and
    ''' BuscarArticulo need that call first.
    ''' </summary>
    Private m_ControlFocus As cControlFocus

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        InicializarDisposicionControles()

        Dim bmp As Bitmap
        Dim str As String

        ' Each image comes from a resource embedded in this assembly, named by the namespace
        ' prefix plus a file name, with a separate variant chosen on monochrome screens.
        If Not PocketPC.Intersoft.Tools.PocketPC.CSystemInfo.IsMonocromo Then
            str = CMenuArea.g_NamespaceName & ".btn_search.gif"
        Else
            str = CMenuArea.g_NamespaceName & ".btnbn_search.gif"
        End If
        bmp = New Bitmap(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(str))
        picBuscar.Image = bmp
        bmp = Nothing

        If Not PocketPC.Intersoft.Tools.PocketPC.CSystemInfo.IsMonocromo Then
            str = CMenuArea.g_NamespaceName & ".btn_srh_ras.gif"
        Else
            str = CMenuArea.g_NamespaceName & ".btnbn_srh_ras.gif"
        End If
        bmp = New Bitmap(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(str))
        picBuscarRas.Image = bmp
        bmp = Nothing

        If Not PocketPC.Intersoft.Tools.PocketPC.CSystemInfo.IsMonocromo Then
            str = CMenuArea.g_NamespaceName & ".btn_bd.gif"
        Else
            str = CMenuArea.g_NamespaceName & ".btn_bd.gif"
        End If
        bmp = New Bitmap(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(str))
        picBusqueda.Image = bmp

        ' Menu texts, labels and the form title are passed through Traducir with their Spanish
        ' text as the key.
        Traducir(Me.mnuAceptar, "Grabar")
        Traducir(Me.mnuCancelar, "Cancelar")
        Traducir(Me.mnuBorrar, "Borrar")
        Traducir(Me.mnuSalir, "Salir")

        Traducir(Me.Label4, "Puerto:")
        Traducir(Me.Label8, "Contraseña:")
        Traducir(Me.Label6, "Tipo:")
        Traducir(Me.Label5, "Usuario:")
        Traducir(Me.Label3, "IP:")
        Traducir(Me.Label2, "Nombre:")
        Traducir(Me.Label1, "Codigo:")
        Traducir(Me.Label9, "Dir Remoto:")
        Traducir(Me.Label10, "Conexion:")
        Traducir(Me, "Mantenimiento de Conexiones")
    End Sub

    ''' <summary>
    ''' On-screen numeric keypad, shared by the code and port boxes through the TextBoxController
    ''' objects made in the Load handler.
    ''' </summary>
    Private WithEvents TecladoNumerico As New Intersoft.Controls.NumberPanel

#Region "Propiedades Heredadas"
    ''' <summary>
    ''' Fills the connection list before clearing, because LimpiarControles selects index 0 of that
    ''' list. Then builds the Enter order: code, name, IP, port, user, password, type, remote
    ''' directory, connection. The timeout and passive check are not in it.
    ''' </summary>
    Public Function Inicializar() As Boolean
        ActualizarListaRas()
        LimpiarControles()
        m_ControlFocus = New cControlFocus
        m_ControlFocus.Agregar(Me.txtCodigo)
        m_ControlFocus.Agregar(Me.txtNombre)
        m_ControlFocus.Agregar(Me.txtIP)
        m_ControlFocus.Agregar(Me.txtPuerto)
        m_ControlFocus.Agregar(Me.txtUsuario)
        m_ControlFocus.Agregar(Me.txtContraseña)
        m_ControlFocus.Agregar(Me.cbTipo)
        m_ControlFocus.Agregar(Me.txtDirRemoto)
        m_ControlFocus.Agregar(Me.cbConexion)
        Return True
    End Function
#End Region

#Region "Picture Box"
    Private Sub picBuscar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBuscar.MouseDown
        ' Shifts the image one pixel down and right so it looks pressed; the MouseUp handler moves
        ' it back.
        Dim p As Point = Me.picBuscar.Location
        Me.picBuscar.Location = New Point(p.X + 1, p.Y + 1)
        Me.picBuscar.Refresh()
        Application.DoEvents()
    End Sub

    Private Sub picBuscar_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBuscar.MouseUp
        Dim p As Point
        Dim cError As New CErrorDesc

        Try
            ' The location is read inside Try, so Finally can undo the one-pixel shift even when
            ' the search fails.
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
        ' Shows any error only after the image is back in place.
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
            cError = BuscarArticulo()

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
    ''' Opens frmBuscaTodo on the server table. On OK, the first column of the chosen row becomes
    ''' the code and the row becomes dr; on any other exit, the code is cleared. With a code
    ''' present, OnBuscar gets the row's position, which is not -1, so it fills the controls from dr
    ''' without a second lookup.
    ''' </summary>
    Private Function BuscarArticulo() As IErrorDesc
        Dim f As frmBuscaTodo
        Dim ce As New CErrorDesc
        Const cFunctionName As String = "frmVenta::BuscarArticulo()"
        Try
            Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(True)
            f = New frmBuscaTodo
            If f.Inicializado(frmBuscaTodo.eTablas.c_Servidores) Then
                ' The wait cursor is dropped before the modal window shows, so it is not left on
                ' while the user chooses.
                Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)
                f.MostrarForm(Me, True)
                If f.ExitSeleccion = frmBuscaTodo.eExitSeleccion.c_ES_OK Then
                    Me.txtCodigo.Text = CStr(f.Seleccionado(0)).Trim
                    dr = f.Seleccionado
                Else
                    Me.txtCodigo.Text = ""
                End If
            End If
            ' Setting f to Nothing after disposing means the Finally block disposes it only when
            ' an exception skipped these lines.
            f.Dispose()
            f = Nothing
            If Me.txtCodigo.Text <> "" Then
                OnBuscar(dr.Posicion)
                m_ControlFocus.Siguiente(Me.txtCodigo)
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
    ''' Fills the controls from dr, and does nothing when the code box is blank. Only a pos of -1
    ''' first searches by the typed code, left-padded with zeros to two characters, so "7" becomes
    ''' "07", matching how GrabarLinea stores codes. Whether or not a row is found, the form ends in
    ''' edit mode.
    ''' </summary>
    Private Function OnBuscar(ByVal pos As Integer) As IErrorDesc
        Dim ce As New CErrorDesc
        Const cFunctionName As String = "frmMantConexiones::OnBuscarArticulo"

        Try
            If Me.txtCodigo.Text.Trim <> "" Then
                If pos = -1 Then
                    ' Busqueda por el texto
                    ce = db.BuscarPorCodigo(Me.txtCodigo.Text.Trim().PadLeft(2, "0"c), dr, True)
                End If
                If Not (dr Is Nothing) Then
                    ' Relleno todos los campos de la conexion con el resultado de la búsqueda
                    Me.txtCodigo.Text = CStr(dr(0)).Trim
                    Me.txtNombre.Text = CStr(dr(1)).Trim
                    ' IP and user are read through CServidorFTPData helpers rather than by column
                    ' index.
                    Me.txtIP.Text = CServidorFTPData.IP_FTP(dr)
                    Me.txtPuerto.Text = CStr(dr(3)).Trim
                    Me.txtUsuario.Text = CServidorFTPData.NombreUsuario(dr)
                    Me.txtContraseña.Text = CStr(dr(5)).Trim
                    Me.cbTipo.Text = CStr(dr(6)).Trim
                    ' The timeout column holds text that must convert to a decimal; a bad value
                    ' throws and is reported through ce.
                    Me.nupTiempo.Value = CDec(CStr(dr(7)).Trim)
                    Me.txtDirRemoto.Text = CStr(dr(13)).Trim

                    Dim Valor As String
                    Valor = CStr(dr(8)).Trim()
                    ' Column 8 holds the connection name. A name with no exact match in the list
                    ' leaves the current selection as it is.
                    If Valor.Length = 0 OrElse Me.cbConexion.Items.Count = 1 Then
                        ' The "<Sin Conexion>" entry. (SelectedItem = 0 looked for an item 0: none,
                        ' and Mono then clears the selection, which GrabarLinea cannot save.)
                        Me.cbConexion.SelectedIndex = 0
                    Else
                        For i As Integer = 0 To Me.cbConexion.Items.Count - 1
                            If cbConexion.Items(i) = Valor Then
                                cbConexion.SelectedIndex = i
                                Exit For
                            End If
                        Next
                    End If
                    ' Passive mode is on for "S" or "1", and for "s" too after ToUpper; anything
                    ' else turns it off.
                    Valor = CStr(dr(9)).ToUpper
                    If (Valor = "S") OrElse (Valor = "1") Then
                        chkPassive.Checked = True
                    Else
                        chkPassive.Checked = False
                    End If
                    Me.ActivarControles(True)
                Else
                    ' No row has this code, so the form stays empty for a new record, and delete
                    ' is off since there is nothing to delete.
                    Me.ActivarControles(True)
                    Me.mnuBorrar.Enabled = False
                End If
            End If
        Catch ex As Exception
            ce.Publish(ex, cFunctionName)
        End Try
        Return ce
    End Function

    ''' <summary>
    ''' True enters edit mode: the code is locked, the search images are hidden, and the data fields
    ''' and menus work. False returns to code entry and focuses the code box. The input panel is
    ''' shown in both cases.
    ''' </summary>
    Private Sub ActivarControles(ByVal Activar As Boolean)
        Me.txtCodigo.Enabled = Not Activar
        Me.txtNombre.Enabled = Activar
        Me.cbTipo.Enabled = Activar
        Me.txtIP.Enabled = Activar
        Me.txtPuerto.Enabled = Activar
        Me.txtUsuario.Enabled = Activar
        Me.txtContraseña.Enabled = Activar
        Me.nupTiempo.Enabled = Activar

        Me.picBuscar.Visible = Not Activar
        Me.picBusqueda.Visible = Not Activar

        Me.mnuAceptar.Enabled = Activar
        Me.mnuCancelar.Enabled = Activar
        Me.mnuBorrar.Enabled = Activar

        Me.txtDirRemoto.Enabled = Activar
        chkPassive.Enabled = Activar
        Me.cbConexion.Enabled = Activar
        Intersoft.Tools.PocketPC.InputPanel.ShowInputPanel(True)
        If Not Activar Then
            Me.txtCodigo.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Defaults for a new record: port 21 (the usual FTP port), type at index 5, timeout 1000,
    ''' passive on and the "&lt;Sin Conexion&gt;" entry. Index 5 must exist in cbTipo or this
    ''' throws.
    ''' </summary>
    Private Sub LimpiarControles()
        Me.txtCodigo.Text = ""
        Me.txtNombre.Text = ""
        Me.txtIP.Text = ""
        Me.txtPuerto.Text = "21"
        Me.txtUsuario.Text = ""
        Me.txtContraseña.Text = ""
        Me.cbTipo.SelectedIndex = 5
        Me.nupTiempo.Value = 1000
        Me.txtDirRemoto.Text = ""
        Me.cbConexion.SelectedIndex = 0
        chkPassive.Checked = True
    End Sub
#End Region

#Region "RAS"
    ''' <summary>
    ''' The translated "&lt;Sin Conexion&gt;" entry is always added first, at index 0, which
    ''' OnBuscar, LimpiarControles and GrabarLinea rely on. The RAS entries follow in the order CRas
    ''' raises them, and the handler is attached only while EnumerarEntries runs.
    ''' </summary>
    Private Sub ActualizarListaRas()
        Dim rr As New Intersoft.NET.CRas
        Me.cbConexion.Items.Clear()
        cbConexion.Items.Add(Traducir("<Sin Conexion>"))
        AddHandler rr.evEnumEntries, AddressOf evEnumEntries
        rr.EnumerarEntries()
        RemoveHandler rr.evEnumEntries, AddressOf evEnumEntries
    End Sub

    Public Sub evEnumEntries(ByVal iEntry As Int32, ByVal iNumEntries As Int32, ByVal strEntry As String)
        Dim cError As New CErrorDesc
        ' With no entries CRas raises this once with an empty name, which adds nothing. Entries
        ' starting with a backtick or a NUL character are skipped.
        If strEntry.Length > 0 AndAlso Not strEntry.Substring(0, 1) = "`" AndAlso Not Asc(strEntry.Substring(0, 1)) = 0 Then Me.cbConexion.Items.Add(strEntry)
    End Sub
#End Region

#Region "BaseDeDatos"
    ''' <summary>
    ''' Does nothing when the code is blank. Exceptions from conversion or file access are not
    ''' caught here; mnuAceptar_Click and SiguienteControl show them.
    ''' </summary>
    Private Sub GrabarLinea()
        Dim bc As New Busqueda.CBusquedaCampo(Me.db.Columnas(0))

        If txtCodigo.Text.Trim().Length = 0 Then
            ' Es una cabecera y me falta el codigo
        Else
            Dim bNuevo As Boolean = Me.dr Is Nothing
            If bNuevo Then
                Me.ce = db.CrearFileRow(Me.dr)
            End If
            Me.dr(0) = Me.txtCodigo.Text.PadLeft(2, "0"c)
            Me.dr(1) = Me.txtNombre.Text
            ' Columns 2 and 4 are cleared; the address goes to column 11 and the user to column
            ' 10.
            Me.dr(2) = ""
            ' The port must be numeric text. Empty text makes CInt throw, and the caller shows the
            ' error.
            Me.dr(3) = CInt(Me.txtPuerto.Text)
            Me.dr(4) = ""
            Me.dr(5) = Me.txtContraseña.Text
            Me.dr(6) = Me.cbTipo.Text
            Me.dr(7) = CInt(Me.nupTiempo.Value)
            Me.dr(13) = Me.txtDirRemoto.Text
            Me.dr(9) = Intersoft.Tools.CConversion.FromBoolToChar(Me.chkPassive.Checked)
            Me.dr(10) = Me.txtUsuario.Text
            ' La direccion, comprobamos que se ha introducido ftp:// por delante, y sino insertamos añadirlo
            If Me.txtIP.Text.StartsWith("ftp://") OrElse (Me.txtIP.Text.Length > 0 AndAlso IsNumeric(Me.txtIP.Text.Substring(0, 1))) Then
                Me.dr(11) = Me.txtIP.Text
            Else
                Me.dr(11) = "ftp://" & Me.txtIP.Text
            End If
            ' The placeholder entry is stored as an empty column 8, which OnBuscar reads back as
            ' index 0.
            If Me.Traducir("<Sin Conexion>").Trim = CStr(Me.cbConexion.SelectedItem).Trim Then
                Me.dr(8) = ""
            Else
                Me.dr(8) = CStr(Me.cbConexion.SelectedItem)
            End If

            db.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            ' Column 0, the padded code, is the key for the ordered insert. A loaded row keeps its
            ' position: the insert would refuse it as a duplicate.
            bc.Valor = Me.dr(bc.Columna.Index)
            If bNuevo Then db.InsertarOrdenado(Me.dr, bc, False) Else db.Modificar(Me.dr)
            db.CerrarFichero()

            ' After a save, the form goes back to code entry with default values.
            Me.ActivarControles(False)
            Me.LimpiarControles()
        End If
    End Sub
#End Region

#Region "Botones"
    Private Sub mnuSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSalir.Click
        CerrarForm(DialogResult.OK)
    End Sub

    Private Sub mnuBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBorrar.Click
        Try
            db.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            ' Deletes only while more than one record exists, so at least one connection remains;
            ' otherwise a message explains why.
            If db.NumRegs > 1 Then
                db.Borrar(Me.dr)
            Else
                MsgBox(Traducir("No se puede borrar.") + Traducir("Hay que tener creada por lo menos 1 conexion"), MsgBoxStyle.OkOnly + MsgBoxStyle.Information, _
                       Traducir("Borrado de Conexiones"))
            End If
            db.CerrarFichero()
        Finally
            ' Returns to code entry even if file access throws, before the exception leaves the
            ' handler.
            Me.ActivarControles(False)
            Me.LimpiarControles()
        End Try
    End Sub

    Private Sub mnuCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click
        Me.ActivarControles(False)
        Me.LimpiarControles()
    End Sub
#End Region

    Private Sub frmMantConexion_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Both boxes take unsigned numbers from the shared keypad; the port controller gets 32000
        ' as its last argument, where the code controller gets 0.
        Dim m_txtCodigo As New Intersoft.Controls.TextBoxController(Me.txtCodigo, Me.TecladoNumerico, Intersoft.Controls.TextBoxController.tbFormats.UnsignedNumber, 0, "", 0, 0)
        Dim m_txtPuerto As New Intersoft.Controls.TextBoxController(Me.txtPuerto, Me.TecladoNumerico, Intersoft.Controls.TextBoxController.tbFormats.UnsignedNumber, 0, "", 0, 32000)

        ' db must exist before any search or save, and the form starts in code-entry mode.
        Me.db = New CServidorFTPData
        Me.ActivarControles(False)
    End Sub

    Private Sub txtCodigo_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCodigo.KeyPress, txtNombre.KeyPress, txtIP.KeyPress, txtPuerto.KeyPress, txtUsuario.KeyPress, txtContraseña.KeyPress, cbTipo.KeyPress, txtDirRemoto.KeyPress, cbConexion.KeyPress
        ' Enter in any listed control moves on like Tab, running the search or save steps in
        ' SiguienteControl.
        If e.KeyChar = Chr(Keys.Enter) Then
            SiguienteControl(CType(sender, Control))
        End If
    End Sub

    Private Sub SiguienteControl(ByVal obj As Control)
        Dim ce As CErrorDesc
        Dim funcname As String = "frmMantArticulo::SiguienteControl"
        ce = New CErrorDesc
        Try
            ' Leaving the code box runs the search first. If the search reported an error,
            ' MsgBoxError shows it and focus stays put.
            If Me.txtCodigo.Equals(obj) Then
                ce = OnBuscar(-1)
                If ce.MsgBoxError Then Exit Sub
            End If
            ' A result of -1 from Siguiente saves the record instead of moving focus.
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

    ''' <summary>
    ''' Same save as the one Enter reaches through SiguienteControl, with any error shown in a
    ''' message box.
    ''' </summary>
    Private Sub mnuAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
        Dim ce As New CErrorDesc
        Try
            GrabarLinea()
        Catch ex As Exception
            ce.Publish(ex, "frmMantConexion::mnuAceptar_Click")
        End Try
        ce.MsgBoxError()
    End Sub
End Class
