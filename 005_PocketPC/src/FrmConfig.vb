' Loads the application's configuration through CDatosConfigData into a combo box and a set of
' check boxes, and writes them back when the user accepts. After constructing the form, the caller
' must call Inicializar: it fills the controls through LeerDatos, builds the focus list in
' m_ControlFocus and shows a warning. Accept saves through GrabarDatos and closes with OK, while
' cancel closes without saving. Pressing Enter on a listed control moves focus through
' SiguienteControl, which relies on the focus list that Inicializar creates.
Option Strict Off
Public Class frmConfig
    ''' <summary>The five hardware buttons, numbered as CDatosConfigData.GetTeclaActiva counts them.</summary>
    Public Enum InTeclas
        eBoton1 = 1
        eBoton2 = 2
        eBoton3 = 3
        eBoton4 = 4
        eBoton5 = 5
    End Enum

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregue cualquier inicialización después de la llamada a InitializeComponent()
        InicializarDisposicionControles()

        ' Traducir formulario
        Traducir(mnuAceptar, "Aceptar")
        Traducir(mnuCancelar, "Cancelar")
        Traducir(lblCompilacion, "Compilacion:")
        Traducir(chkActivarBoton1, "Activar Boton1")
        Traducir(chkActivarBoton2, "Activar Boton2")
        Traducir(chkActivarBoton3, "Activar Boton3")
        Traducir(chkActivarBoton4, "Activar Boton4")
        Traducir(chkActivarBoton5, "Activar Boton5")
        Traducir(chkExclusivo, "Aplicacion en Exclusiva")
        Traducir(chkActivarMonocromo, "Activar Monocromo")
        Traducir(chkNuevoClienteFTP, "Utilizar Nuevo Cliente FTP")
        Traducir(Me, "Configuracion")
    End Sub

    Private Sub mnuAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
        ' Saving comes before the message and the close. GrabarDatos shows its own error box on
        ' failure, and its result is not inspected here, so the form still closes with OK.
        GrabarDatos()
        MsgBox(Traducir("Salga de la aplicacion para que todos los") & " " & _
        Traducir("cambios surtan efecto"), MsgBoxStyle.Information + MsgBoxStyle.OKOnly, "Informacion")
        CerrarForm(Windows.Forms.DialogResult.OK)
    End Sub
    Private Sub mnuCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click
        ' Nothing is written, so any changes made in the controls are dropped.
        CerrarForm(Windows.Forms.DialogResult.Cancel)
    End Sub
    ''' <summary>
    ''' Reaches True on every path that gets to the end. A loading error is reported by LeerDatos
    ''' itself and does not change the result.
    ''' </summary>
    Public Function Inicializar() As Boolean
        Dim objError As Intersoft.Errors.CErrorDesc
        objError = New Intersoft.Errors.CErrorDesc

        LeerDatos()
        cbCompilacion.Focus()

        'Creamos y añadimos los controles al objeto de foco
        m_ControlFocus = New Intersoft.Controls.cControlFocus
        m_ControlFocus.Agregar(cbCompilacion)
        m_ControlFocus.Agregar(chkExclusivo)
        m_ControlFocus.Agregar(chkActivarBoton1)
        m_ControlFocus.Agregar(chkActivarBoton2)
        m_ControlFocus.Agregar(chkActivarBoton3)
        m_ControlFocus.Agregar(chkActivarBoton4)
        m_ControlFocus.Agregar(chkActivarBoton5)
        m_ControlFocus.Agregar(chkActivarMonocromo)

        ' The wait cursor is hidden before the modal warning, so the message is not shown under a
        ' busy cursor.
        Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)
        ' Advertencia
        MsgBox(Traducir("La modificacion de estos parametros puede") & " " & _
        Traducir("ocasionar el mal funcionamiento de la aplicacion"), _
        MsgBoxStyle.Critical, Traducir("ADVERTENCIA"))

        Inicializar = True
    End Function
    ''' <summary>
    ''' Copies each stored setting into its control. On an exception it publishes and shows the
    ''' error and returns the error object; otherwise no Return is reached and the function yields
    ''' Nothing.
    ''' </summary>
    Private Function LeerDatos() As Intersoft.Errors.CErrorDesc
        ' Lee los datos de configuracion
        Dim bTeclaBoton As Boolean
        Dim objError As Intersoft.Errors.CErrorDesc
        objError = New Intersoft.Errors.CErrorDesc

        Dim iComp As Integer
        Dim strMono As String

        Try
            ' iComp is filled by reference and used directly as the combo index. A stored value
            ' outside the combo's item range makes SelectedIndex throw, and the Catch then skips
            ' every setting after it.
            Intersoft.Database.Tablas.Configuracion.CDatosConfigData.GetCompilacion(iComp, "1")
            cbCompilacion.SelectedIndex = iComp
            Intersoft.Database.Tablas.Configuracion.CDatosConfigData.GetExclusivo(bTeclaBoton)
            chkExclusivo.Checked = bTeclaBoton

            ' bTeclaBoton is reused: each call overwrites it before it is copied into the matching
            ' check box.
            Intersoft.Database.Tablas.Configuracion.CDatosConfigData.GetTeclaActiva(InTeclas.eBoton1, bTeclaBoton)
            chkActivarBoton1.Checked = bTeclaBoton
            Intersoft.Database.Tablas.Configuracion.CDatosConfigData.GetTeclaActiva(InTeclas.eBoton2, bTeclaBoton)
            chkActivarBoton2.Checked = bTeclaBoton
            Intersoft.Database.Tablas.Configuracion.CDatosConfigData.GetTeclaActiva(InTeclas.eBoton3, bTeclaBoton)
            chkActivarBoton3.Checked = bTeclaBoton
            Intersoft.Database.Tablas.Configuracion.CDatosConfigData.GetTeclaActiva(InTeclas.eBoton4, bTeclaBoton)
            chkActivarBoton4.Checked = bTeclaBoton
            Intersoft.Database.Tablas.Configuracion.CDatosConfigData.GetTeclaActiva(InTeclas.eBoton5, bTeclaBoton)
            chkActivarBoton5.Checked = bTeclaBoton

            Intersoft.Database.Tablas.Configuracion.CDatosConfigData.GetEsMonocromo(strMono)
            ' Only an exact "S" checks the box; any other stored value leaves it unchecked.
            If strMono = "S" Then
                chkActivarMonocromo.Checked = True
            Else
                chkActivarMonocromo.Checked = False
            End If
            chkNuevoClienteFTP.Checked = Intersoft.Database.Tablas.Configuracion.CDatosConfigData.GetFTPRebex()

        Catch ex As Exception
            objError.Publish(ex, Nothing)
            objError.MsgBoxError()
            Return objError
        End Try
    End Function
    ''' <summary>
    ''' Writes the settings in this order: exclusive mode, compilation index, hot keys, monochrome,
    ''' FTP client. objError is replaced by each setter that returns one, so only the latest result
    ''' is kept. Success yields Nothing.
    ''' </summary>
    Private Function GrabarDatos() As Intersoft.Errors.CErrorDesc
        Dim objError As Intersoft.Errors.CErrorDesc
        objError = New Intersoft.Errors.CErrorDesc

        Dim strHotKeys As String

        Dim strMono As String

        Try
            Intersoft.Database.Tablas.Configuracion.CDatosConfigData.SetExclusivo(chkExclusivo.Checked)

            With cbCompilacion
                ' Stores the combo's SelectedIndex, the same number LeerDatos puts back as the
                ' index.
                objError = Intersoft.Database.Tablas.Configuracion.CDatosConfigData.SetCompilacion(.SelectedIndex)
            End With

            ' Builds one character per button, in button order 1 to 5, so the nth character of the
            ' value saved under "HotKeys" reflects button n.
            strHotKeys = Intersoft.Tools.CConversion.FromBoolToChar(chkActivarBoton1.Checked)
            strHotKeys = strHotKeys + Intersoft.Tools.CConversion.FromBoolToChar(chkActivarBoton2.Checked)
            strHotKeys = strHotKeys + Intersoft.Tools.CConversion.FromBoolToChar(chkActivarBoton3.Checked)
            strHotKeys = strHotKeys + Intersoft.Tools.CConversion.FromBoolToChar(chkActivarBoton4.Checked)
            strHotKeys = strHotKeys + Intersoft.Tools.CConversion.FromBoolToChar(chkActivarBoton5.Checked)

            ' guarda
            objError = Intersoft.Database.Tablas.Configuracion.CDatosConfigData.GuardarValor( _
            Intersoft.Database.Tablas.Configuracion.CDatosConfigData.AmbitoTabla.eDatosGlobales, "HotKeys", strHotKeys)

            ' Stores "S" or "N", and "S" is the value LeerDatos checks for.
            If chkActivarMonocromo.Checked = True Then
                strMono = "S"
                objError = Intersoft.Database.Tablas.Configuracion.CDatosConfigData.SetEsMonocromo(strMono)
            Else
                strMono = "N"
                objError = Intersoft.Database.Tablas.Configuracion.CDatosConfigData.SetEsMonocromo(strMono)
            End If

            Intersoft.Database.Tablas.Configuracion.CDatosConfigData.SetFTPRebex(chkNuevoClienteFTP.Checked)

        Catch ex As Exception
            objError.Publish(ex, Nothing)
            objError.MsgBoxError()
            Return objError
        End Try
    End Function
    ''' <summary>
    ''' Nothing until Inicializar creates it, so Enter handling depends on Inicializar having run.
    ''' </summary>
    Private m_ControlFocus As Intersoft.Controls.cControlFocus
    ''' <summary>
    ''' Moves focus from obj to the next control in the list built by Inicializar; the returned
    ''' value is not used. MsgBoxError is called whether or not an exception was published.
    ''' </summary>
    Private Sub SiguienteControl(ByVal obj As System.Windows.Forms.Control)
        Dim errHandler As Intersoft.Errors.CErrorDesc
        errHandler = New Intersoft.Errors.CErrorDesc

        Dim strCodProc As String
        strCodProc = "frmMantArticulo::SiguienteControl"

        Try
            Dim bUltimo As Integer
            bUltimo = m_ControlFocus.Siguiente(obj)
        Catch ex As System.Exception
            errHandler.Publish(ex, strCodProc)
        End Try
        errHandler.MsgBoxError()
    End Sub
    ''' <summary>
    ''' Shared by every control that was added to the focus list. chkNuevoClienteFTP is not in this
    ''' handler, so Enter on it gets no special handling.
    ''' </summary>
    Private Sub Control_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cbCompilacion.KeyPress, chkActivarBoton1.KeyPress, chkActivarBoton4.KeyPress, chkActivarBoton3.KeyPress, chkActivarBoton2.KeyPress, chkActivarBoton5.KeyPress, chkExclusivo.KeyPress, chkActivarMonocromo.KeyPress
        If e.KeyChar = ChrW(Windows.Forms.Keys.Enter) Then
            ' Marking the key handled stops the control from processing Enter itself before focus
            ' moves.
            e.Handled = True
            SiguienteControl(sender)
        End If
    End Sub
End Class
