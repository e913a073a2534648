Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Crypto.Licencia
Imports PocketPC.Intersoft.IO

''' <summary>
''' Licence check run before every command. A licence file (YKE in the application folder) passes
''' while its date has not expired and it belongs to one of this device's volumes (or to the free
''' volume). Otherwise the screen shows the device's codes and asks for the activation code, which
''' CLicenciaEngine validates against them; a valid code is saved as the licence file.
''' </summary>
Public Class frmAskLicencia

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        InicializarDisposicionControles()
        Traducir(Me.lblMaquina, "Codigo de la maquina:")
        Traducir(Me.lblCodigo, "Codigo de activacion:")
        Traducir(Me.cmdAceptar, "Aceptar")
        Traducir(Me.cmdCancelar, "Cancelar")
        Traducir(Me, "Licencia")
    End Sub

    Enum eExitSeleccion
        c_ES_CANCEL
        c_ES_OK
    End Enum

    Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL
    Private m_strCodigos() As String

    Public ReadOnly Property ExitSeleccion() As eExitSeleccion
        Get
            Return m_ExitSeleccion
        End Get
    End Property

    ''' <summary>Shows this device's codes; False when they cannot be read.</summary>
    Public Function Inicializar() As Boolean
        Dim objErr As IErrorDesc = CVolumeInfo.GetVolumeEncryptedCode(m_strCodigos)
        If objErr.MsgBoxError Then Return False
        txtMaquina.Text = String.Join(vbCrLf, m_strCodigos).Trim
        txtCodigo.Focus()
        Return True
    End Function

    Private Sub cmdAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAceptar.Click
        Dim objEngine As New CLicenciaEngine
        Try
            objEngine.CargarLicenciaDesdeCodigo(m_strCodigos, txtCodigo.Text.Trim)
        Catch ex As Exception
            MsgBox(Traducir("Codigo no valido"))
            Exit Sub
        End Try
        If objEngine.FechaLimite < Date.Today Then
            MsgBox(Traducir("Licencia caducada"))
            Exit Sub
        End If
        If CLicencia.GenerarLicencia(CLicencia.LicFilePath, objEngine.NumVolumen, objEngine.CodLicencia, objEngine.CodMaquina, objEngine.FechaLimite, objEngine.NumSerie).MsgBoxError Then Exit Sub
        m_ExitSeleccion = eExitSeleccion.c_ES_OK
        CerrarForm()
    End Sub

    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
        CerrarForm()
    End Sub

    ''' <summary>
    ''' True when the installed licence file has not expired and belongs to this device.
    ''' </summary>
    Private Shared Function LicenciaValida() As Boolean
        Dim NumVol As Integer
        Dim codLic, codEquipo, strSerie As String
        Dim FechaLimite As Date
        Dim objVolumenes As CVolumeInfo.CVolumenDataList

        If Not System.IO.File.Exists(CLicencia.LicFilePath) Then Return False
        If CLicencia.CargarLicencia(CLicencia.LicFilePath, NumVol, codLic, codEquipo, FechaLimite, strSerie).IsError Then Return False
        If FechaLimite < Date.Today Then Return False
        If NumVol = CLicenciaEngine.VolumenLibre Then Return True
        If CVolumeInfo.GetVolumenInfo(objVolumenes).IsError Then Return False
        For Each vd As CVolumeInfo.CVolumenData In objVolumenes
            If vd.Serial = NumVol Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Correcto is True when a valid licence is installed, or, with bMostrar, when the user enters
    ''' a valid activation code on this screen.
    ''' </summary>
    Public Shared Function ComprobarLicencia(ByVal frmParent As Form, ByVal bMostrar As Boolean, ByRef Correcto As Boolean) As IErrorDesc
        Dim cError As New CErrorDesc
        Dim frm As frmAskLicencia = Nothing
        Try
            Correcto = LicenciaValida()
            If Correcto Or Not bMostrar Then Return cError

            frm = New frmAskLicencia
            If frm.Inicializar() Then
                frm.MostrarForm(frmParent, True)
                Correcto = (frm.ExitSeleccion = eExitSeleccion.c_ES_OK)
            End If
        Catch ex As Exception
            cError.Publish(ex, "frmAskLicencia::ComprobarLicencia()")
        Finally
            If Not frm Is Nothing Then frm.Dispose()
        End Try
        Return cError
    End Function

    Private Sub txtCodigo_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCodigo.GotFocus
        PocketPC.Intersoft.Tools.PocketPC.InputPanel.ShowInputPanel(True)
    End Sub

    Private Sub txtCodigo_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCodigo.LostFocus
        PocketPC.Intersoft.Tools.PocketPC.InputPanel.ShowInputPanel(False)
    End Sub
End Class
