' Asks for a password before letting an operation go ahead, and reports whether it was entered
' correctly. PreguntarPassword looks up the stored password for a code and skips the prompt if it
' is empty. Otherwise it hands the password to a new form through Inicializar, shows the form and
' then reads ExitSeleccion. Only a matching accept sets OK.
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Tablas.Configuracion

Public Class frmPassword

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        InicializarDisposicionControles()
        'Add any initialization after the InitializeComponent() call
        Traducir(Me.Label1, "Introduzca contraseña")
        Traducir(Me.cmdAceptar, "Aceptar")
        Traducir(Me.cmdCancelar, "Cancelar")
        Traducir(Me, "Contraseña")
    End Sub

    Enum eExitSeleccion
        c_ES_CANCEL
        c_ES_OK
    End Enum
    ''' <summary>
    ''' Starts as CANCEL, so closing the form without a successful accept counts as a refusal.
    ''' </summary>
    Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL
    Private m_strPassword As String
    Public ReadOnly Property ExitSeleccion() As eExitSeleccion
        Get
            ExitSeleccion = m_ExitSeleccion
        End Get
    End Property


    ''' <summary>
    ''' Call before showing the form, because the accept handler compares the typed text with the
    ''' value stored here.
    ''' </summary>
    Public Function Inicializar(ByVal strPassword As String) As Boolean
        Me.txtPassword.Focus()
        m_strPassword = strPassword
        Inicializar = True
    End Function
    Private Sub cmdAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAceptar.Click
        ' On a mismatch the message is shown and the form stays open, so the user can retry.
        If Me.txtPassword.Text <> m_strPassword Then
            MsgBox(Traducir("Contraseña incorrecta"))
            Exit Sub
        End If
        m_ExitSeleccion = eExitSeleccion.c_ES_OK
        CerrarForm()
    End Sub

    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
        Me.CerrarForm()
    End Sub
    Public Shared Function PreguntarPassword(ByVal frmParent As Form, ByVal CodPassword As String, ByRef bOK As Boolean) As IErrorDesc
        Dim frm As frmPassword
        Dim cError As New CErrorDesc
        Const c_Procedure = "frmPassword::PreguntarPassword("
        Try
            bOK = False
            Dim strPassword As String
            strPassword = CAgenteData.Password(CodPassword)
            ' An empty stored password means no protection: bOK is True and the form is never
            ' created.
            If strPassword.Length = 0 Then bOK = True : Return cError

            frm = New frmPassword
            If frm.Inicializar(strPassword) Then
                frm.MostrarForm(frmParent, True)
                If frm.ExitSeleccion = eExitSeleccion.c_ES_OK Then
                    bOK = True
                    Return cError
                End If
            End If
        Catch exc As Exception
            ' On an exception bOK keeps the False set at the start, and the published error is
            ' returned.
            cError.Publish(exc, c_Procedure & CodPassword & ")")
        Finally
            ' Runs on every exit, including the early Returns, so a created form is disposed.
            If Not frm Is Nothing Then
                frm.Dispose()
                frm = Nothing
            End If
        End Try
        Return cError
    End Function

    ''' <summary>
    ''' Shows the on-screen keyboard while the password box has focus; LostFocus hides it.
    ''' </summary>
    Private Sub txtPassword_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPassword.GotFocus
        PocketPC.Intersoft.Tools.PocketPC.InputPanel.ShowInputPanel(True)
    End Sub

    Private Sub txtPassword_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPassword.LostFocus
        PocketPC.Intersoft.Tools.PocketPC.InputPanel.ShowInputPanel(False)
    End Sub
End Class
