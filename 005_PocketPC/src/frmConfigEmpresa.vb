' Loads company-level configuration (stock units, sizes and colours, series display, traceability
' and stock options) from CDatosConfigData into the controls, lets the user edit them and writes
' them back. The constructor only sets up and translates captions. Inicializar must run next,
' because it fills the controls through LeerDatos and creates m_ControlFocus, which Enter-key
' navigation depends on. Accepting calls GrabarDatos, which packs the control states into short
' character strings, one per configuration key, and saves them. The form closes only when that
' call returns Nothing. Pressing Enter on a registered control moves focus through
' SiguienteControl, which also switches the visible tab page.
Partial Public Class frmConfigEmpresa

    ''' <summary>
    ''' Holds the Enter-key focus sequence. It stays Nothing until Inicializar creates it, so
    ''' SiguienteControl throws, and reports the error through its Catch, if Enter is pressed before
    ''' then.
    ''' </summary>
    Private m_ControlFocus As Intersoft.Controls.cControlFocus

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        
        InicializarDisposicionControles()

        ' Each caption is given as Spanish source text and replaced with its translation. The
        ' form's own title is translated last.
        Traducir(Me.mnuAceptar, "Aceptar")
        Traducir(Me.mnuCancelar, "Cancelar")
        Traducir(chkStockUnid1, "Stock Unid. 1")
        Traducir(chkStockUnid2, "Stock Unid. 2")
        Traducir(chkStockUnid3, "Stock Unid. 3")
        Traducir(chkVerNombre1, "Ver Nombre 1")
        Traducir(chkVerNombre2, "Ver Nombre 2")
        Traducir(chkVerNombre3, "Ver Nombre 3")
        Traducir(chkVerSiempreGrid, "Ver Siempre Grid")
        Traducir(chkTallaColores, "Tallas/Colores")
        Traducir(chkMostrarOtrosDatosArti, "Mostrar Otros Datos Articulo")
        Traducir(lblNumBorrados, "Numero de Borrados Guardados")
        Traducir(chkStockNoActualizar, "No Actualizar")
        Traducir(lblPorDefecto, "Por Defecto")
        Traducir(chkStockVaciar, "Vaciar el Camion Completo")
        Traducir(chkStockMantenerMalos, "Mantener Stock. Mantener Malos")
        Traducir(chkStockVaciarMalos, "Vaciar Solo Malos")
        Traducir(chkStockMantener, "Mantener Stock. Vaciar Malos")
        Traducir(chkStockInventario, "Actualizar con el Inventario")
        Traducir(Me, "Configuracion")
    End Sub

#Region " Funciones Menu "

    Private Sub mnuAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click

        ' The form stays open when the save reports an error; otherwise it closes with OK.
        If Not GrabarDatos() Is Nothing Then Exit Sub
        ' This message is reached only when GrabarDatos returned Nothing, which happens when no
        ' exception occurred while saving.
        MsgBox(Traducir("Salga de la aplicacion para que todos los") & " " & Traducir("cambios surtan efecto"), MsgBoxStyle.Information, "Informacion")
        CerrarForm(DialogResult.OK)

    End Sub

    Private Sub mnuCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click

        ' Nothing is saved on cancel, so any edits made to the controls are discarded.
        CerrarForm(DialogResult.Cancel)

    End Sub

#End Region

    ''' <summary>
    ''' Always returns True; the error object returned by LeerDatos is not checked here. The first
    ''' twelve Agregar calls register the general and traceability controls and the last six
    ''' register the stock options, in the order that cControlFocus receives them.
    ''' </summary>
    Public Function Inicializar() As Boolean

        Dim erro As New Intersoft.Errors.CErrorDesc

        LeerDatos()

        chkStockUnid1.Focus()

        m_ControlFocus = New Intersoft.Controls.cControlFocus
        m_ControlFocus.Agregar(chkStockUnid1)
        m_ControlFocus.Agregar(chkStockUnid2)
        m_ControlFocus.Agregar(chkStockUnid3)
        m_ControlFocus.Agregar(chkTallaColores)
        m_ControlFocus.Agregar(chkVerSiempreGrid)
        m_ControlFocus.Agregar(chkVerNombre1)
        m_ControlFocus.Agregar(chkVerNombre2)
        m_ControlFocus.Agregar(chkVerNombre3)
        m_ControlFocus.Agregar(chkMostrarOtrosDatosArti)
        m_ControlFocus.Agregar(numBorrados)
        m_ControlFocus.Agregar(cbTrazabilidad)
        m_ControlFocus.Agregar(chkTrazabilidadXLinea)
        m_ControlFocus.Agregar(chkStockMantener)
        m_ControlFocus.Agregar(chkStockMantenerMalos)
        m_ControlFocus.Agregar(chkStockVaciar)
        m_ControlFocus.Agregar(chkStockVaciarMalos)
        m_ControlFocus.Agregar(chkStockInventario)
        m_ControlFocus.Agregar(chkStockNoActualizar)

        Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)

        ' The warning appears after the values are loaded and the wait cursor is hidden, so it
        ' shows over a ready form.
        MsgBox(Traducir("La modificacion de estos parametros puede") & " " & Traducir("ocasionar el mal funcionamiento de la aplicacion"), MsgBoxStyle.Critical, Traducir("ADVERTENCIA"))

        Inicializar = True

    End Function

    ''' <summary>
    ''' Copies each stored setting into its control, reading values through ByRef outputs into bTemp
    ''' or numTemp. Returns Nothing on success, because the function ends without assigning a
    ''' result. On any exception it publishes and shows the error, then returns it, leaving the
    ''' controls loaded so far as they are.
    ''' </summary>
    Private Function LeerDatos() As Intersoft.Errors.CErrorDesc

        Dim error_tmp As New Intersoft.Errors.CErrorDesc
        Dim bTemp As Boolean
        Dim numTemp As Integer

        Try
            Intersoft.Database.Tablas.Configuracion.CDatosConfigData.MostrarUnidadStock(1, bTemp)
            chkStockUnid1.Checked = bTemp
            Intersoft.Database.Tablas.Configuracion.CDatosConfigData.MostrarUnidadStock(2, bTemp)
            chkStockUnid2.Checked = bTemp
            Intersoft.Database.Tablas.Configuracion.CDatosConfigData.MostrarUnidadStock(3, bTemp)
            chkStockUnid3.Checked = bTemp

            Intersoft.Database.Tablas.Configuracion.CDatosConfigData.GetTallasColores(bTemp)
            chkTallaColores.Checked = bTemp
            Intersoft.Database.Tablas.Configuracion.CDatosConfigData.GetMostrarSeries(bTemp)
            chkVerSiempreGrid.Checked = bTemp

            Intersoft.Database.Tablas.Configuracion.CDatosConfigData.GetDescripcionSerie(1, bTemp)
            chkVerNombre1.Checked = bTemp
            Intersoft.Database.Tablas.Configuracion.CDatosConfigData.GetDescripcionSerie(2, bTemp)
            chkVerNombre2.Checked = bTemp
            Intersoft.Database.Tablas.Configuracion.CDatosConfigData.GetDescripcionSerie(3, bTemp)
            chkVerNombre3.Checked = bTemp

            Intersoft.Database.Tablas.Configuracion.CDatosConfigData.GetMostrarDAR(bTemp)
            chkMostrarOtrosDatosArti.Checked = bTemp

            Intersoft.Database.Tablas.Configuracion.CDatosConfigData.GetNumBorrados(numTemp)
            numBorrados.Value = numTemp

            Dim valor As String

            error_tmp = Intersoft.Database.Tablas.Configuracion.CDatosConfigData.BuscarValor(Intersoft.Database.Tablas.Configuracion.CDatosConfigData.AmbitoTabla.eDatosEmpresa, "LOTE", "NN", valor, True)

            ' Only the first character of the LOTE value is used here: "P" selects item 2, "S"
            ' selects item 1, and anything else selects item 0. This mirrors the letters that
            ' GrabarDatos writes.
            If valor.Substring(0, 1) = "P" Then
                cbTrazabilidad.SelectedIndex = 2
            ElseIf valor.Substring(0, 1) = "S" Then
                cbTrazabilidad.SelectedIndex = 1
            Else
                cbTrazabilidad.SelectedIndex = 0
            End If
            Intersoft.Database.Tablas.Configuracion.CDatosConfigData.GetLote(2, bTemp, "1")
            chkTrazabilidadXLinea.Checked = bTemp


            error_tmp = Intersoft.Database.Tablas.Configuracion.CDatosConfigData.BuscarValor(Intersoft.Database.Tablas.Configuracion.CDatosConfigData.AmbitoTabla.eDatosEmpresa, "STOCK", "1SSSSSS", valor, True)

            ' The STOCK value must be at least seven characters long, or Substring throws into the
            ' Catch. Positions 1 to 6 are flags, where "N" means unchecked and any other character
            ' means checked. For example, "1SNSSNN" checks Mantener, Vaciar and VaciarMalos and
            ' sets the default to 1.
            If valor.Substring(1, 1) = "N" Then
                chkStockMantener.Checked = False
            Else
                chkStockMantener.Checked = True
            End If

            If valor.Substring(2, 1) = "N" Then
                chkStockMantenerMalos.Checked = False
            Else
                chkStockMantenerMalos.Checked = True
            End If

            If valor.Substring(3, 1) = "N" Then
                chkStockVaciar.Checked = False
            Else
                chkStockVaciar.Checked = True
            End If

            If valor.Substring(4, 1) = "N" Then
                chkStockVaciarMalos.Checked = False
            Else
                chkStockVaciarMalos.Checked = True
            End If

            If valor.Substring(5, 1) = "N" Then
                chkStockInventario.Checked = False
            Else
                chkStockInventario.Checked = True
            End If

            If valor.Substring(6, 1) = "N" Then
                chkStockNoActualizar.Checked = False
            Else
                chkStockNoActualizar.Checked = True
            End If

            ' Position 0 is converted with CDec, so a non-numeric first character raises an
            ' exception that is reported through the Catch.
            nudStockDefault.Value = CDec(valor.Substring(0, 1))

        Catch ex As Exception
            error_tmp.Publish(ex)
            error_tmp.MsgBoxError()
            Return error_tmp
        End Try

    End Function

    ''' <summary>
    ''' Each save result overwrites error_tmp and none of them is inspected. A non-Nothing return
    ''' therefore comes only from the Catch branch, and the caller uses that to keep the form open.
    ''' </summary>
    Private Function GrabarDatos() As Intersoft.Errors.CErrorDesc

        Dim error_tmp As New Intersoft.Errors.CErrorDesc

        Try
            Dim valor As String
            ' UnidCarga is three characters long, one per unit checkbox, in the order 1, 2, 3.
            valor = Intersoft.Tools.CConversion.FromBoolToChar(chkStockUnid1.Checked)
            valor = valor + Intersoft.Tools.CConversion.FromBoolToChar(chkStockUnid2.Checked)
            valor = valor + Intersoft.Tools.CConversion.FromBoolToChar(chkStockUnid3.Checked)

            error_tmp = Intersoft.Database.Tablas.Configuracion.CDatosConfigData.GuardarValor(Intersoft.Database.Tablas.Configuracion.CDatosConfigData.AmbitoTabla.eDatosEmpresa, "UnidCarga", valor)

            ' TC is five characters long, in this order: sizes/colours, always-show grid, then
            ' names 1 to 3.
            valor = Intersoft.Tools.CConversion.FromBoolToChar(chkTallaColores.Checked)
            valor = valor + Intersoft.Tools.CConversion.FromBoolToChar(chkVerSiempreGrid.Checked)
            valor = valor + Intersoft.Tools.CConversion.FromBoolToChar(chkVerNombre1.Checked)
            valor = valor + Intersoft.Tools.CConversion.FromBoolToChar(chkVerNombre2.Checked)
            valor = valor + Intersoft.Tools.CConversion.FromBoolToChar(chkVerNombre3.Checked)

            error_tmp = Intersoft.Database.Tablas.Configuracion.CDatosConfigData.GuardarValor(Intersoft.Database.Tablas.Configuracion.CDatosConfigData.AmbitoTabla.eDatosEmpresa, "TC", valor)

            error_tmp = Intersoft.Database.Tablas.Configuracion.CDatosConfigData.SetMostrarDAR(chkMostrarOtrosDatosArti.Checked)

            error_tmp = Intersoft.Database.Tablas.Configuracion.CDatosConfigData.SetNumBorrados(CInt(numBorrados.Value))

            If cbTrazabilidad.SelectedIndex = 2 Then
                valor = "P"
            ElseIf cbTrazabilidad.SelectedIndex = 1 Then
                valor = "S"
            Else
                valor = "N"
            End If
            ' When per-line traceability is checked, the letter is doubled ("P" becomes "PP");
            ' otherwise "N" is appended ("P" becomes "PN"). LeerDatos reads back only the first
            ' character.
            If chkTrazabilidadXLinea.Checked Then
                valor += valor
            Else
                valor += "N"
            End If

            error_tmp = Intersoft.Database.Tablas.Configuracion.CDatosConfigData.GuardarValor(Intersoft.Database.Tablas.Configuracion.CDatosConfigData.AmbitoTabla.eDatosEmpresa, "LOTE", valor)


            ' The stock default text is followed by six S/N flags in the same order LeerDatos
            ' reads them. For example, default 2 with only Mantener checked gives "2SNNNNN".
            ' LeerDatos treats only position 0 as the default, so the layout lines up only when
            ' this text is a single character.
            valor = nudStockDefault.Value.ToString
            If chkStockMantener.Checked = False Then
                valor += "N"
            Else
                valor += "S"
            End If
            If chkStockMantenerMalos.Checked = False Then
                valor += "N"
            Else
                valor += "S"
            End If
            If chkStockVaciar.Checked = False Then
                valor += "N"
            Else
                valor += "S"
            End If
            If chkStockVaciarMalos.Checked = False Then
                valor += "N"
            Else
                valor += "S"
            End If
            If chkStockInventario.Checked = False Then
                valor += "N"
            Else
                valor += "S"
            End If
            If chkStockNoActualizar.Checked = False Then
                valor += "N"
            Else
                valor += "S"
            End If

            error_tmp = Intersoft.Database.Tablas.Configuracion.CDatosConfigData.GuardarValor(Intersoft.Database.Tablas.Configuracion.CDatosConfigData.AmbitoTabla.eDatosEmpresa, "STOCK", valor)

        Catch ex As Exception
            error_tmp.Publish(ex)
            error_tmp.MsgBoxError()
            Return error_tmp
        End Try

    End Function

    ''' <summary>
    ''' Asks m_ControlFocus for the step after obj. A returned value below 12 shows tab page 0, and
    ''' any other value shows page 1. MsgBoxError is called after the Try on every path, not only
    ''' after an exception.
    ''' </summary>
    Private Sub SiguienteControl(ByVal obj As Windows.Forms.Control)

        Dim error_tmp As New Intersoft.Errors.CErrorDesc
        Const Nombre_Funcion As String = "frmMantArticulo::SiguienteControl"
        Try
            Dim nKeyCode As Integer
            nKeyCode = m_ControlFocus.Siguiente(obj)
            If nKeyCode < 12 Then
                TabControl1.SelectedIndex = 0
            Else
                TabControl1.SelectedIndex = 1
            End If
        Catch ex As Exception
            error_tmp.Publish(ex, Nombre_Funcion)
        End Try
        error_tmp.MsgBoxError()

    End Sub

    ''' <summary>
    ''' Only the controls listed in Handles take part in Enter-key navigation.
    ''' </summary>
    Private Sub Control_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles nudStockDefault.KeyPress, chkVerSiempreGrid.KeyPress, chkVerNombre3.KeyPress, chkVerNombre2.KeyPress, chkVerNombre1.KeyPress, chkTallaColores.KeyPress, chkStockVaciarMalos.KeyPress, chkStockVaciar.KeyPress, chkStockUnid3.KeyPress, chkStockUnid2.KeyPress, chkStockUnid1.KeyPress, chkStockNoActualizar.KeyPress, chkStockMantenerMalos.KeyPress, chkStockMantener.KeyPress, chkStockInventario.KeyPress, chkTrazabilidadXLinea.KeyPress, chkMostrarOtrosDatosArti.KeyPress, numBorrados.KeyPress

        'fes el cambio de control?
        If e.KeyChar = ControlChars.Cr Then
            ' Marking the key as handled keeps the Enter character from being processed further by
            ' the control before focus moves.
            e.Handled = True
            SiguienteControl(CType(sender, System.Windows.Forms.Control))
        End If

    End Sub

End Class
