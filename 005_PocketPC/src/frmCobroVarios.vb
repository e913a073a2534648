' Collects a payment that is not tied to a pending document. Cobrar asks for the company first,
' then builds the form, runs Inicializar and shows it modally. Enter moves from client to amount
' to payment method through cControlFocus, and Enter on the last control, or Aceptar, runs
' GrabarLinea. GrabarLinea checks the input, saves through frmPendiente.GrabarCobro, prints the
' receipt if Inicializar found a report, and closes the form. Both Aceptar and Cancelar close with
' DialogResult.OK, so only ExitSeleccion tells the two outcomes apart.
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Controls
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Tools.PocketPC

''' <summary>
''' A collection tied to no pending document ("Otros Cobros"): client, amount and payment method,
''' recorded in CCobroData under a new receipt number and printed as a receipt, through the same
''' steps as frmPendiente.
''' </summary>
Public Class frmCobroVarios
    Inherits frmBase

    ''' <summary>
    ''' Passed as the keypad of the amount's TextBoxController in ConfigurarTextBox.
    ''' </summary>
    Private teclado As Intersoft.Controls.NumberPanel
    Private controller1 As TextBoxController
    Private m_ControlFocus As cControlFocus

    Public Enum eExitSeleccion
        c_ES_CANCEL = 0
        c_ES_OK = 1
    End Enum
    ''' <summary>
    ''' Starts as cancel, so any close other than a successful save reports c_ES_CANCEL; only
    ''' GrabarLinea sets c_ES_OK.
    ''' </summary>
    Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL
    ' Hay informe y impresora para el recibo
    Private m_bImprimir As Boolean

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        InicializarDisposicionControles()
        Traducir(Label3, "Cliente:")
        Traducir(Label1, "Importe:")
        Traducir(Label2, "Forma de pago:")
        Traducir(mnuAceptar, "Aceptar")
        Traducir(mnuCancelar, "Cancelar")
        Traducir(Me, "Cobros")
    End Sub

    Public ReadOnly Property ExitSeleccion() As eExitSeleccion
        Get
            Return m_ExitSeleccion
        End Get
    End Property

    ''' <summary>
    ''' Selects the company, then shows the screen until the collection is saved or cancelled.
    ''' </summary>
    Public Shared Function Cobrar(ByVal frmParent As Form) As IErrorDesc
        Dim m_Error As New CErrorDesc
        Dim frm As frmCobroVarios = Nothing
        Dim bOk As Boolean

        Try
            ' The descriptor returned by SeleccionarEmpresa replaces the one created above, so its
            ' error is the one Cobrar returns.
            m_Error = frmSelEmpresa.SeleccionarEmpresa(frmParent, bOk)
            If m_Error.IsError Then Return m_Error
            ' No company chosen: returns with no error and the form is never created.
            If Not bOk Then Return m_Error

            frm = New frmCobroVarios
            If frm.Inicializar() Then
                frm.MostrarForm(frmParent, True)
            End If
        Catch ex As Exception
            m_Error.Publish(ex, "frmCobroVarios::Cobrar()")
        Finally
            If Not frm Is Nothing Then
                frm.Dispose()
                frm = Nothing
            End If
        End Try

        Return m_Error
    End Function

    ''' <summary>
    ''' Call before showing the form: it fills the payment-method list and sets up the Enter order.
    ''' It returns False, after showing the error, if a table can't be read.
    ''' </summary>
    Public Function Inicializar() As Boolean
        Dim m_Error As IErrorDesc = New CErrorDesc

        Try
            ' Sets m_bImprimir, which GrabarLinea reads after saving to decide whether to print a
            ' receipt.
            m_Error = CDocImprimirData.HayInforme(CDocImprimirData.eTipoDocumento.c_Recibo_Cobros, m_bImprimir)
            If m_Error.MsgBoxError Then Return (False)

            m_Error = frmPendiente.LlenarFormasPago(lstFormaPago.Items)
            If m_Error.MsgBoxError Then Return (False)

            ' The order of registration sets the Enter order: client, amount, then payment method.
            m_ControlFocus = New cControlFocus
            m_ControlFocus.Agregar(Me.txtCliente)
            m_ControlFocus.Agregar(Me.txtImporte)
            m_ControlFocus.Agregar(Me.lstFormaPago)
            Return (True)
        Catch ex As Exception
            m_Error.Publish(ex, "frmCobroVarios::Inicializar()")
            m_Error.MsgBoxError()
            Return (False)
        End Try
    End Function

    Private Sub mnuCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click
        m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
        ' Cancel also closes with DialogResult.OK; callers read ExitSeleccion.
        CerrarForm(System.Windows.Forms.DialogResult.OK)
    End Sub

    ''' <summary>
    ''' Checks client, amount and payment method in that order; each failure shows a message and
    ''' returns, so the form stays open for correction.
    ''' </summary>
    Private Sub GrabarLinea()
        Dim m_Error As IErrorDesc = New CErrorDesc
        Dim Clientes As CClienteData = Nothing
        Dim drCliente As CFileRow = Nothing
        Dim importe As Decimal
        Dim m_Item As CListItem
        Dim NumRecibo As String = ""
        Dim PosRegistro As Integer
        Try
            Clientes = New CClienteData
            m_Error = Clientes.BuscarPorCodigo(txtCliente.Text.Trim, drCliente, True)
            If m_Error.MsgBoxError Then Exit Sub
            If drCliente Is Nothing Then
                MsgBox(Me.Traducir("No se ha encontrado ningun cliente"))
                txtCliente.Focus()
                Exit Sub
            End If

            If txtImporte.Text.Trim.Length = 0 Then
                MsgBox(Me.Traducir("Debe introducir un importe"))
                txtImporte.Focus()
                Exit Sub
            End If

            ' The controller allows only unsigned numbers with two decimals, so "0.00" becomes 0
            ' and is rejected below; text that still fails to convert throws and is reported by
            ' the Catch.
            importe = System.Convert.ToDecimal(txtImporte.Text)
            If importe = 0 Then
                MsgBox(Me.Traducir("Debe introducir un importe"))
                txtImporte.Focus()
                Exit Sub
            End If

            m_Item = CType(lstFormaPago.SelectedItem, CListItem)
            If (m_Item Is Nothing) Then
                MsgBox(Me.Traducir("Debe seleccionar una forma de pago"))
                Exit Sub
            End If

            CWaitCursor.ShowWaitCursor(True)
            ' Nothing is passed as the document because this collection has none; the client code
            ' comes from the found row, not from the typed text.
            m_Error = frmPendiente.GrabarCobro(CStr(drCliente.Value(CClienteData.CampoIndex.c_CODIGO)), Nothing, importe, _
                                               CStr(m_Item.m_ItemData), NumRecibo, PosRegistro)
            CWaitCursor.ShowWaitCursor(False)
            If m_Error.MsgBoxError Then Exit Sub

            ' Set before printing, so a failed print still reports the collection as saved.
            m_ExitSeleccion = eExitSeleccion.c_ES_OK

            If m_bImprimir Then
                m_Error = frmPendiente.ImprimirRecibo(Me, NumRecibo, PosRegistro)
                m_Error.MsgBoxError()
            End If

            ' Reached even when printing failed, since the collection is already recorded.
            CerrarForm(System.Windows.Forms.DialogResult.OK)
        Catch ex As Exception
            m_Error.Publish(ex, "frmCobroVarios::GrabarLinea()")
            m_Error.MsgBoxError()
        Finally
            If Clientes IsNot Nothing Then
                Clientes.Dispose()
                Clientes = Nothing
            End If
            ' Hides the cursor again here, so an exception thrown while it is shown does not leave
            ' it on.
            CWaitCursor.ShowWaitCursor(False)
        End Try
    End Sub

    Private Sub ConfigurarTextBox()
        ' Unsigned with 2 decimals: a negative amount can't be typed, e.g. "12.50" is accepted.
        Me.controller1 = _
          New TextBoxController(Me.txtImporte, Me.teclado, TextBoxController.tbFormats.UnsignedFixedPointNumber, 2, "", 0, 0)
    End Sub

    Private Sub frmCobroVarios_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ConfigurarTextBox()

        Me.txtCliente.Focus()

    End Sub

    ''' <summary>
    ''' Shared by all three input controls; any failure to show the input panel is ignored.
    ''' </summary>
    Private Sub txtCliente_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCliente.GotFocus, txtImporte.GotFocus, lstFormaPago.GotFocus
        Try
            InputPanel.ShowInputPanel(True)
        Catch
        End Try
    End Sub

    Private Sub SiguienteControl(ByVal obj As System.Windows.Forms.Control)
        Const c_Met As String = "frmCobroVarios::SiguienteControl"
        Dim m_Error As New CErrorDesc

        Try
            Dim idx As Integer

            idx = m_ControlFocus.Siguiente(obj)
            ' A return of -1 is treated as "no control after obj", so Enter on the last registered
            ' control (lstFormaPago) saves.
            If idx = (-1) Then
                Me.GrabarLinea()
                Exit Sub
            End If
        Catch ex As Exception
            m_Error.Publish(ex, c_Met)
        End Try
        m_Error.MsgBoxError()
    End Sub

    Private Sub mnuAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
        GrabarLinea()
    End Sub

    Private Sub txtCliente_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCliente.KeyPress, txtImporte.KeyPress, lstFormaPago.KeyPress
        If (e.KeyChar = System.Convert.ToChar(System.Windows.Forms.Keys.Enter)) Then
            ' Marking the key handled keeps Enter from reaching the control itself.
            e.Handled = True
            SiguienteControl(CType(sender, System.Windows.Forms.Control))
        End If
    End Sub
End Class
