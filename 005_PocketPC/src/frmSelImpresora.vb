' Shows the configured printers in a list and lets the user pick one or edit the connection
' settings of the highlighted entry. Inicializado must be called before the form is shown: it
' loads the printer table into a ListViewTable wrapper and sets up the menu depending on whether a
' selection is mandatory. Highlighting a row raises OnFilaSeleccionada, which enables Configurar
' only for ports starting with COM, IRDA, BSP or TCPR. Configurar sends the row, by port prefix,
' to a serial, IrDA or raw TCP editing dialog. Each of these writes accepted values back into the
' row and saves it through a fresh table instance. The caller reads ExitSeleccion and
' ImpresoraSeleccionada after the form closes.
Imports PocketPC.Intersoft.Xml
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Controls
Imports PocketPC.Intersoft.Tools.PocketPC
Imports PocketPC.Intersoft.IO
Imports PocketPC.Intersoft.IO.CRs232
Imports PocketPC.Intersoft.Database.Tablas
Imports PocketPC.Intersoft.Tools.PocketPC.PocketPCElements
Public Class frmSelImpresora

    ''' <summary>
    ''' Builds the designer controls, applies the layout helper and translates the menu captions and
    ''' the title; Inicializado later overwrites the Aceptar caption according to the mode.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()
        'Agregue cualquier inicialización después de la llamada a InitializeComponent()
        InicializarDisposicionControles()
        Traducir(Me.mnuConfigurar, "Configurar")
        Traducir(Me.mnuAceptar, "Aceptar")
        Traducir(Me.mnuCancelar, "Cancelar")
        Traducir(Me, "Lista Impresoras")
    End Sub

    ''' <summary>
    ''' Outcome the caller checks after closing; both menu handlers close with DialogResult.OK, so
    ''' this value, not the dialog result, separates acceptance from cancellation.
    ''' </summary>
    Public Enum eExitSeleccion
        c_ES_CANCEL = 0
        c_ES_OK
    End Enum

    ''' <summary>
    ''' Starts as cancel, so closing the form without using either menu item reports cancellation.
    ''' </summary>
    Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL
    ''' <summary>
    ''' Stays Nothing unless a selection is required and the user accepts with a row selected.
    ''' </summary>
    Private m_drImpresora As CFileRow
    ''' <summary>
    ''' Set by Inicializado; decides whether Aceptar demands a selected row and whether Cancelar is
    ''' visible.
    ''' </summary>
    Private m_bRequerirImpresora As Boolean
    Public ReadOnly Property ExitSeleccion() As eExitSeleccion
        Get
            Return Me.m_ExitSeleccion
        End Get
    End Property
    Public ReadOnly Property ImpresoraSeleccionada() As CFileRow
        Get
            Return Me.m_drImpresora
        End Get
    End Property
    ''' <summary>
    ''' Wrapper that fills lvwImpresora from the printer table; declared WithEvents so
    ''' OnFilaSeleccionada reaches the handler below.
    ''' </summary>
    Protected WithEvents m_lvwImpresora As ListViewTable

    ''' <summary>
    ''' Returns False after showing the error if the table cannot be opened or any step throws, and
    ''' the caller should show the form only on True. Example: with bRequerirImpresora False only a
    ''' Cerrar item appears, and pressing it closes with c_ES_OK but no printer row.
    ''' </summary>
    Public Function Inicializado(ByVal bRequerirImpresora As Boolean) As Boolean
        Dim oError As New CErrorDesc
        Dim tblImpresora As New Tablas.Configuracion.CImpresoraData

        Try
            Me.m_bRequerirImpresora = bRequerirImpresora

            ' Both items are hidden first, so the branch below decides from a known state which
            ' ones appear.
            Call MostrarMenu(Me.mnuMain, Me.mnuAceptar, False)
            Call MostrarMenu(Me.mnuMain, Me.mnuCancelar, False)

            If Me.m_bRequerirImpresora Then
                Call MostrarMenu(Me.mnuMain, Me.mnuAceptar, True)
                Call MostrarMenu(Me.mnuMain, Me.mnuCancelar, True)
                Me.mnuAceptar.Text = Traducir("Aceptar")

            Else
                Call MostrarMenu(Me.mnuMain, Me.mnuAceptar, True)
                Me.mnuAceptar.Text = Traducir("Cerrar")
            End If

            ' OpenOrCreate makes a missing printer file be created empty instead of being
            ' reported, which gives an empty list.
            oError = tblImpresora.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If oError.MsgBoxError() Then Return False

            'Establecemos las caraterísticas del listview
            With Me.lvwImpresora
                .View = View.Details
                .FullRowSelect = True
            End With
            Me.m_lvwImpresora = New ListViewTable(Me.lvwImpresora)

            'Limpiamos las columnas existentes
            Me.m_lvwImpresora.ListaMostrarColumnas.Clear()
            ' Three columns show field 0 (code), field 1 (description) and field 2 (port), with
            ' widths 36, 126 and 59.
            Me.m_lvwImpresora.ListaMostrarColumnas.Agregar( _
                0, Traducir("Cod"), _
                36, _
                "")
            Me.m_lvwImpresora.ListaMostrarColumnas.Agregar( _
                1, Traducir("Desc"), _
                126, _
                "")
            Me.m_lvwImpresora.ListaMostrarColumnas.Agregar( _
                2, Traducir("Puerto:"), _
                59, _
                "")

            'Activamos la tabla de impresoras
            Me.m_lvwImpresora.FileTable = tblImpresora
            ' Por defecto inhabilitado
            mnuConfigurar.Enabled = False
        Catch ex As Exception
            ' Any exception is recorded and shown here, and False then tells the caller not to
            ' show the form.
            oError.Publish(ex)
            oError.MsgBoxError()
            Return False
        Finally
            ' Runs on every exit, including the early Return False after a failed open.
            If Not tblImpresora Is Nothing Then
                tblImpresora.Dispose()
                tblImpresora = Nothing
            End If
        End Try
        Return True
    End Function

    Private Sub mnuAceptar_Click( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles mnuAceptar.Click

        ' A row is demanded and stored only in required mode; in Cerrar mode acceptance leaves
        ' ImpresoraSeleccionada as it was.
        If Me.m_bRequerirImpresora Then
            If Me.lvwImpresora.SelectedIndices.Count = 0 Then
                MsgBox(Traducir("Debe seleccionar una impresora"))
                Exit Sub
            End If

            Dim lvi As ListViewItemData
            ' Takes the first selected index; each item is a ListViewItemData that carries the
            ' CFileRow it was built from.
            lvi = Me.lvwImpresora.Items(Me.lvwImpresora.SelectedIndices(0))
            Me.m_drImpresora = lvi.FileRow
        End If
        Me.m_ExitSeleccion = eExitSeleccion.c_ES_OK
        Me.CerrarForm(DialogResult.OK)
    End Sub

    Private Sub mnuCancelar_Click( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles mnuCancelar.Click

        Me.m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
        ' Also closes with DialogResult.OK, so callers tell the outcome apart through
        ' ExitSeleccion.
        Me.CerrarForm(DialogResult.OK)
    End Sub

    ''' <summary>
    ''' Field 2 is trimmed and matched by prefix without regard to case. Example: ' irda1: ' becomes
    ''' 'irda1:', whose first four letters upper-cased are 'IRDA', so Configurar is enabled; 'LPT1:'
    ''' matches no prefix and disables it.
    ''' </summary>
    Private Sub m_lvwImpresora_OnFilaSeleccionada(ByVal Row As Intersoft.Database.CFileRow) Handles m_lvwImpresora.OnFilaSeleccionada
        Dim strPuerto As String = CType(Row.Value(2), String).Trim
        If strPuerto.Substring(0, 3).ToUpper = "COM" _
        Or strPuerto.Substring(0, 4).ToUpper = "IRDA" _
        Or strPuerto.Substring(0, 3).ToUpper = "BSP" _
        Or strPuerto.Substring(0, 4).ToUpper = "TCPR" _
        Then
            mnuConfigurar.Enabled = True
        Else
            mnuConfigurar.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Edits only block size (field 4) and block time (field 5) for an IrDA printer. When the
    ''' dialog returns c_ES_OK, the row is updated and saved through a newly opened table. An open
    ''' or save failure is returned, not shown, and exceptions are recorded with the procedure name.
    ''' </summary>
    Private Function OnConfigurarIrDA(ByVal drImpresora As CFileRow) As IErrorDesc
        Dim tblImpresora As Tablas.Configuracion.CImpresoraData
        Dim frm As frmMantIrDA
        Dim oError As New CErrorDesc
        Dim strProc As String

        strProc = "frmSelImpresora::OnConfigurarIrDA"
        Try
            ' Valores predeterminados
            Dim intTamanoBloque As Integer = CType(drImpresora.Value(4), Integer)
            Dim intTiempoBloque As Integer = CType(drImpresora.Value(5), Integer)

            frm = New frmMantIrDA
            ' Example: code ' 01 ' and description 'Ticket ' give the title '01 - Ticket'.
            Dim strNombreImpresora As String = CType(drImpresora.Value(0), String).Trim + " - " + CType(drImpresora.Value(1), String).Trim
            If frm.Inicializado(strNombreImpresora, intTamanoBloque, intTiempoBloque) Then
                frm.MostrarForm(Me, True)
                If frm.ExitSeleccion = frmMantIrDA.eExitSeleccion.c_ES_OK Then
                    ' The row is updated before the table is opened, so Modificar receives the
                    ' edited values.
                    drImpresora.Value(4) = frm.TamanoBloque
                    drImpresora.Value(5) = frm.TiempoBloque

                    tblImpresora = New Tablas.Configuracion.CImpresoraData
                    oError = tblImpresora.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                    If oError.IsError() Then
                        Return oError
                    End If
                    oError = tblImpresora.Modificar(drImpresora)
                    If oError.IsError() Then
                        Return oError
                    End If
                End If
            End If
        Catch ex As Exception
            oError.Publish(ex, strProc)
        Finally
            ' Both objects are disposed on every exit, including the early returns inside the Try.
            If Not frm Is Nothing Then
                frm.Dispose()
                frm = Nothing
            End If
            If Not tblImpresora Is Nothing Then
                tblImpresora.Dispose()
                tblImpresora = Nothing
            End If
        End Try
        Return oError
    End Function
    ''' <summary>
    ''' Handles COM and BSP ports. The port field is parsed into a type and a number, and field 3
    ''' holds the parameter text; all three are handed to CRs232Params for the dialog. On
    ''' acceptance, fields 2 to 5 are rewritten from the dialog and the row is saved. The list
    ''' wrapper is then pointed at the table, and Configurar is disabled until another row is
    ''' highlighted.
    ''' </summary>
    Private Function OnConfigurarSerial(ByVal drImpresora As CFileRow) As IErrorDesc
        Dim tblImpresora As Tablas.Configuracion.CImpresoraData
        Dim frm As frmMantSerialPort
        Dim oError As New CErrorDesc

        Try
            ' Valores predeterminados
            Dim intTamanoBloque As Integer = CType(drImpresora.Value(4), Integer)
            Dim intTiempoBloque As Integer = CType(drImpresora.Value(5), Integer)

            Dim strPuerto As String
            Dim intPuerto As Integer
            strPuerto = CType(drImpresora.Value(2), String).Trim
            ' A trailing colon is dropped before parsing. Example: 'COM3:' becomes 'COM3', with
            ' type 'COM' and number 3; 'BSP12' gives type 'BSP' and number 12.
            If strPuerto.Substring(strPuerto.Length - 1, 1) = ":" Then
                strPuerto = strPuerto.Substring(0, strPuerto.Length - 1)
            End If
            ' Everything after the three-letter prefix must be digits; otherwise the conversion
            ' throws and the Catch block records the exception.
            intPuerto = Convert.ToInt32(strPuerto.Substring(3))

            Dim tipoPuerto As String = strPuerto.Substring(0, 3)
            Dim strParams As String = CType(drImpresora.Value(3), String).Trim
            ' The number is passed back as text, so leading zeros are lost: 'COM03' reaches
            ' CRs232Params as '3'.
            Dim configuracion As New CRs232Params(tipoPuerto, CStr(intPuerto), strParams)

            strParams = CType(drImpresora.Value(0), String).Trim
            Dim strNombreImpresora As String = strParams + " - "
            strParams = CType(drImpresora.Value(1), String).Trim
            strNombreImpresora += strParams

            frm = New frmMantSerialPort
            If frm.Inicializado(strNombreImpresora, configuracion, intTamanoBloque, intTiempoBloque) Then
                frm.MostrarForm(Me, True)
                If frm.ExitSeleccion = frmMantSerialPort.eExitSeleccion.c_ES_OK Then
                    ' Port and parameters are regenerated from the dialog's CRs232Params, so the
                    ' stored text follows its formatting rather than what was typed originally.
                    drImpresora.Value(3) = frm.SerialParams.GetParmametrosString
                    drImpresora.Value(2) = frm.SerialParams.GetPuertoString
                    drImpresora.Value(4) = frm.TamanoBloque
                    drImpresora.Value(5) = frm.TiempoBloque

                    tblImpresora = New Tablas.Configuracion.CImpresoraData
                    oError = tblImpresora.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                    If oError.IsError() Then
                        Return oError
                    End If
                    oError = tblImpresora.Modificar(drImpresora)
                    If oError.IsError() Then
                        Return oError
                    End If
                    Me.m_lvwImpresora.FileTable = tblImpresora

                    ' Por defecto inhabilitado
                    mnuConfigurar.Enabled = False
                End If
            End If
        Catch ex As Exception
            oError.Publish(ex)
        Finally
            If Not frm Is Nothing Then
                frm.Dispose()
                frm = Nothing
            End If
            If Not tblImpresora Is Nothing Then
                tblImpresora.Dispose()
                tblImpresora = Nothing
            End If
        End Try
        Return oError
    End Function
    '
    Private Function OnConfigurarTCPRaw(ByVal drImpresora As CFileRow) As IErrorDesc
        ' Handles TCPR ports, where field 3 holds 'address:port' rather than serial parameters. On
        ' acceptance, field 3 is rebuilt, fields 4 and 5 are updated and the row is saved, and the
        ' list wrapper is then pointed at the table.
        Dim tblImpresora As Tablas.Configuracion.CImpresoraData
        Dim frm As frmMantTCPRaw
        Dim oError As New CErrorDesc

        Try
            ' Valores predeterminados
            Dim intTamanoBloque As Integer = CType(drImpresora.Value(4), Integer)
            Dim intTiempoBloque As Integer = CType(drImpresora.Value(5), Integer)

            Dim strPuerto As String = CType(drImpresora.Value(3), String).Trim
            ' Example: 'printer1:9100' splits into IP(0) 'printer1' and IP(1) '9100', which are
            ' passed as the address and the integer port. Without a colon IP(1) does not exist,
            ' and the resulting exception is recorded by the Catch block.
            Dim IP() As String = strPuerto.Split(":"c)

            strPuerto = CType(drImpresora.Value(0), String).Trim
            Dim strNombreImpresora As String = strPuerto + " - "
            strPuerto = CType(drImpresora.Value(1), String).Trim
            strNombreImpresora += strPuerto

            frm = New frmMantTCPRaw
            If frm.Inicializado(strNombreImpresora, IP(0), CInt(IP(1)), intTamanoBloque, intTiempoBloque) Then
                frm.MostrarForm(Me, True)
                If frm.ExitSeleccion = frmMantTCPRaw.eExitSeleccion.c_ES_OK Then
                    ' The address and port are rejoined with a colon, the same form parsed above;
                    ' field 2 is left untouched, so the row keeps its TCPR prefix.
                    drImpresora.Value(3) = String.Format("{0}:{1}", frm.strIP, frm.Puerto)
                    drImpresora.Value(4) = frm.TamanoBloque
                    drImpresora.Value(5) = frm.TiempoBloque

                    tblImpresora = New Tablas.Configuracion.CImpresoraData
                    oError = tblImpresora.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                    If oError.IsError() Then
                        Return oError
                    End If
                    oError = tblImpresora.Modificar(drImpresora)
                    If oError.IsError() Then
                        Return oError
                    End If
                    Me.m_lvwImpresora.FileTable = tblImpresora

                    ' Por defecto inhabilitado
                    mnuConfigurar.Enabled = False
                End If
            End If
        Catch ex As Exception
            oError.Publish(ex)
        Finally
            If Not frm Is Nothing Then
                frm.Dispose()
                frm = Nothing
            End If
            If Not tblImpresora Is Nothing Then
                tblImpresora.Dispose()
                tblImpresora = Nothing
            End If
        End Try
        Return oError
    End Function
    ''' <summary>
    ''' Requires exactly one selected row, then dispatches by port prefix: COM or BSP to the serial
    ''' editor, IRDA to the IrDA editor and TCPR to the raw TCP editor. The editor that ran returns
    ''' its error, which is shown once at the end.
    ''' </summary>
    Private Sub mnuConfigurar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuConfigurar.Click
        Dim oError As New CErrorDesc
        Dim drImpresora As CFileRow
        If lvwImpresora.SelectedIndices.Count <> 1 Then
            MsgBox(Traducir("Debe seleccionar una impresora"))
        Else
            Dim lvi As ListViewItemData
            lvi = lvwImpresora.Items(lvwImpresora.SelectedIndices(0))
            drImpresora = lvi.FileRow

            ' These prefix tests mirror the ones in the selection handler, so Configurar is
            ' enabled only for ports that one of these branches handles.
            Dim strPuerto As String = CStr(drImpresora.Value(2)).Trim
            If strPuerto.Substring(0, 3).ToUpper = "COM" _
            Or strPuerto.Substring(0, 3).ToUpper = "BSP" _
            Then
                oError = OnConfigurarSerial(drImpresora)
            End If

            If strPuerto.Substring(0, 4).ToUpper = "IRDA" Then
                oError = OnConfigurarIrDA(drImpresora)
            End If

            If strPuerto.Substring(0, 4).ToUpper = "TCPR" Then
                oError = OnConfigurarTCPRaw(drImpresora)
            End If
            ' Mostramos el error en el caso de que se haya levantado
            oError.MsgBoxError()
        End If
    End Sub


End Class
