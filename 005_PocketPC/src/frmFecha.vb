' Lets the user set the device clock through a native date picker reached by a handle, while a
' timer shows the current time. MostrarFormulario creates the shared form once, calls Inicializar
' to load or reset the picker and start the timer, then shows it modally; Accept applies the
' picker's value as the system time.
Imports PocketPC.Intersoft.Errors

Partial Public Class frmFecha
    Inherits PocketPC.frmBase

    Public Sub New()
        MyBase.New()

        InitializeComponent()
        InicializarDisposicionControles()
        Traducir(Me.mnuAceptar, "Aceptar")
        Traducir(Me.mnuCancelar, "Cancelar")
        Traducir(Me.lbaFecha, "Fecha Actual:")
        Traducir(Me.Label1, "Fecha Nueva:")
        Traducir(Me, "Cambio Fecha y Hora")
        Timer1.Enabled = False

    End Sub

    Public Shared g_frmFecha As PocketPC.frmFecha

    ''' <summary>
    ''' Handle to the native picker; zero until Inicializar loads it, after which the same handle is
    ''' reused on every later call.
    ''' </summary>
    Private m_PtrFecha As IntPtr = IntPtr.Zero
    Private Sub mnuAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
        Dim sDTP_Date As String = PocketPC.Intersoft.Controls.DTPicker.DT_Picker.getDTP_DBTime(m_PtrFecha)
        Dim dFecha As Date
        ' The picker's text is parsed with the current culture's rules, so a string it cannot read
        ' throws here and the clock is left unchanged.
        dFecha = Convert.ToDateTime(sDTP_Date)
        PocketPC.Intersoft.Tools.PocketPC.DateTimeUtility.SetDateTime(dFecha)
        Timer1.Enabled = False

        Me.CerrarForm(DialogResult.OK)
    End Sub


    Public Function Inicializar() As Boolean
        Dim gE As New CErrorDesc

        Try

            Me.PanelFecha.Text = "FechaIni"
            If (m_PtrFecha.Equals(System.IntPtr.Zero)) Then

                m_PtrFecha = PocketPC.Intersoft.Controls.DTPicker.DT_Picker.Load_DTPicker(Me.Text, Me.PanelFecha.Text, Me.PanelFecha.Size.Width, Me.PanelFecha.Size.Height)

            End If
            ' Format and date are reset on every call, so a reshown form starts from the current
            ' time rather than from the last choice.
            PocketPC.Intersoft.Controls.DTPicker.DT_Picker.SetDTP_Format(m_PtrFecha, "dd/MM/yy HH:mm:ss")
            PocketPC.Intersoft.Controls.DTPicker.DT_Picker.DTPicker_SetDate(m_PtrFecha, DateTime.Now)
            Timer1.Enabled = True
        Catch ex As Exception
            gE.Publish(ex, Nothing)
            gE.MsgBoxError()
            Return False

        End Try

        Return True
    End Function

    Private Sub frmFecha_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        PocketPC.Intersoft.Tools.PocketPC.InputPanel.ShowInputPanel(True)
    End Sub


    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        Try

            ' Uses the same pattern as the picker so both show the time alike; a failing tick is
            ' ignored and the timer keeps running.
            Me.txtFecha.Text = Format(DateTime.Now, "dd/MM/yy HH:mm:ss")
        Catch ex As Exception

        End Try
    End Sub

    Private Sub mnuCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click
        Timer1.Enabled = False
        ' Closes with OK like Accept, so the dialog result alone does not tell the caller which
        ' command was chosen.
        CerrarForm(DialogResult.OK)
    End Sub


    'Metodo para LLamarlo desde el Main y que Parentee el Main 
    Public Shared Function MostrarFormulario(ByVal frmParent As System.Windows.Forms.Form) As Intersoft.Errors.IErrorDesc
        Dim gE As New Intersoft.Errors.CErrorDesc

        Const csMethodName As String = "CMain::MostrarFormulario"

        Try
            ' The one screen is created on first use and kept, with its picker, for later calls.
            ' Errors inside Inicializar are shown there and only skip showing the form.
            If g_frmFecha Is Nothing Then g_frmFecha = New frmFecha
            If (g_frmFecha.Inicializar()) Then
                g_frmFecha.MostrarForm(frmParent, True) 'Abrimos el Formulario en Modal

            End If

        Catch ex As Exception
            gE.Publish(ex, csMethodName)
        End Try

        ' Returned even when nothing failed; errors inside Inicializar are shown there and not
        ' recorded in it.
        Return gE
    End Function

End Class
