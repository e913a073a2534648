' Records one expense through a dialog form. The concept list is filled from the expense-type
' table, the amount is typed through a numeric keypad controller, notes are optional, and the line
' is saved with CGastoData.AgregarGasto. Inicializar must run before the form is used, because it
' builds both the concept list and the focus chain that SiguienteControl queries. Pressing Enter
' in any of the three fields asks that chain for the next control; when the chain reports none, or
' when Aceptar is chosen, GrabarLinea validates the input and saves it. Both cancel and a
' successful save close the form with DialogResult.OK, so callers read ExitSeleccion to tell them
' apart.
Option Strict On
Option Explicit On

Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Controls
Imports PocketPC.Intersoft.Tools.PocketPC

Public Class frmGasto
    Inherits frmBase

    Private teclado As Intersoft.Controls.NumberPanel
    Private controller1 As TextBoxController
    Private m_ControlFocus As cControlFocus

    Public Enum eExitSeleccion
        c_ES_CANCEL = 0
        c_ES_OK = 1
    End Enum
    ''' <summary>
    ''' Starts as cancel, so a form closed by any path other than a successful save reports cancel.
    ''' </summary>
    Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        InicializarDisposicionControles()
        Traducir(Label1, "Importe:")
        Traducir(mnuAceptar, "Aceptar")
        Traducir(mnuCancelar, "Cancelar")
        Traducir(Label2, "Observaciones:")
        Traducir(Me, "Gastos")
    End Sub

    Public ReadOnly Property ExitSeleccion() As eExitSeleccion
        Get
            Return m_ExitSeleccion
        End Get
    End Property

    ''' <summary>
    ''' Reads table rows by index from 0 and stops at the first index that returns no row. For
    ''' example, three rows add items at indices 0, 1 and 2, and index 3 ends the loop. Column 1
    ''' becomes the visible text and column 0 the item data (the expense code), both trimmed. It
    ''' returns False on a read error or an exception, and the Finally block disposes the table on
    ''' every path.
    ''' </summary>
    Public Function Inicializar() As Boolean
        Dim m_Error As IErrorDesc = New CErrorDesc
        Dim m_Tabla As Intersoft.Database.Tablas.Configuracion.CTipoGastoData
        Dim rowGasto As Intersoft.Database.CFileRow
        Dim cod_gasto As String
        Dim nom_gasto As String

        Try
            Dim element As CListItem
            Dim idx As Integer = 0

            m_Tabla = New Intersoft.Database.Tablas.Configuracion.CTipoGastoData
            m_Error = m_Tabla.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If m_Error.MsgBoxError Then Return (False)

            ' The only ways out of this loop are a missing row or an error return.
            While (True)
                m_Error = m_Tabla.LeerAleatorio(idx, rowGasto)
                If m_Error.MsgBoxError Then Return (False)
                If (rowGasto IsNot Nothing) Then
                    nom_gasto = CType(rowGasto.Value(1), String)
                    cod_gasto = CType(rowGasto.Value(0), String)
                    element = New CListItem(nom_gasto.Trim, cod_gasto.Trim)
                    lstConcepto.Items.Add(element)
                Else
                    Exit While
                End If
                idx = idx + 1
            End While

            ' The order of the Agregar calls sets the Enter navigation order: amount, then
            ' concept, then notes.
            m_ControlFocus = New cControlFocus
            m_ControlFocus.Agregar(Me.txtImporte)
            m_ControlFocus.Agregar(Me.lstConcepto)
            m_ControlFocus.Agregar(Me.txtObservaciones)
            Return (True)
        Catch ex As Exception
            m_Error.Publish(ex, Nothing)
            Return (False)
        Finally
            If m_Tabla IsNot Nothing Then
                m_Tabla.Dispose()
                m_Tabla = Nothing
            End If
        End Try
    End Function

    Private Sub mnuCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click
        m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
        ' Cancel also closes with OK; only m_ExitSeleccion distinguishes it from a save.
        CerrarForm(System.Windows.Forms.DialogResult.OK)
    End Sub

    ''' <summary>
    ''' Checks run in order: an empty amount shows a message and refocuses the field, then the text
    ''' is converted to Decimal, and any conversion exception is published and shown by the Catch
    ''' block. A missing concept shows a message. Only a save with no reported error sets OK and
    ''' closes the form.
    ''' </summary>
    Private Sub GrabarLinea()
        Dim m_Error As IErrorDesc = New CErrorDesc
        Dim importe As Decimal
        Dim cod_gasto As String
        Dim m_Item As CListItem
        Try
            If txtImporte.Text.Length = 0 Then
                MsgBox(Me.Traducir("Debe introducir un importe"))
                txtImporte.Focus()
            Else
                importe = System.Convert.ToDecimal(txtImporte.Text)
                m_Item = CType(lstConcepto.SelectedItem, CListItem)
                If (m_Item Is Nothing) Then
                    MsgBox(Me.Traducir("Debe seleccionar un concepto"))
                Else
                    cod_gasto = CType(m_Item.m_ItemData, String)
                    CWaitCursor.ShowWaitCursor(True)
                    m_Error = Intersoft.Database.Tablas.Exportacion.CGastoData.AgregarGasto(importe, cod_gasto, txtObservaciones.Text)
                    CWaitCursor.ShowWaitCursor(False)
                    If (m_Error.MsgBoxError = False) Then
                        m_ExitSeleccion = eExitSeleccion.c_ES_OK
                        CerrarForm(System.Windows.Forms.DialogResult.OK)
                    End If
                End If
            End If
        Catch ex As Exception
            m_Error.Publish(ex, Nothing)
            m_Error.MsgBoxError()
        End Try
    End Sub

    Private Sub ConfigurarTextBox()
        ' Restricts the amount to a signed fixed-point number with 2 decimals, typed through the
        ' teclado panel.
        Me.controller1 = _
          New TextBoxController(Me.txtImporte, Me.teclado, TextBoxController.tbFormats.SignedFixedPointNumber, 2, "", 0, 0)
    End Sub

    Private Sub frmGasto_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ConfigurarTextBox()

        Me.txtImporte.Focus()

    End Sub

    ''' <summary>
    ''' One handler serves all three fields, and any exception from showing the input panel is
    ''' swallowed.
    ''' </summary>
    Private Sub txtImporte_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImporte.GotFocus, lstConcepto.GotFocus, txtObservaciones.GotFocus
        Try
            InputPanel.ShowInputPanel(True)
        Catch
        End Try
    End Sub

    Private Sub SiguienteControl(ByVal obj As System.Windows.Forms.Control)
        Const c_Met As String = "frmMantArticulo::SiguienteControl"
        Dim m_Error As New CErrorDesc

        Try
            Dim idx As Integer

            idx = m_ControlFocus.Siguiente(obj)
            ' A result of -1 means the chain has no next control, so the line is saved and Exit
            ' Sub skips the error display below.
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

    Private Sub txtImporte_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtImporte.KeyPress, txtObservaciones.KeyPress, lstConcepto.KeyPress
        If (e.KeyChar = System.Convert.ToChar(System.Windows.Forms.Keys.Enter)) Then
            ' Marks Enter as handled so the control does not process the key itself.
            e.Handled = True
            SiguienteControl(CType(sender, System.Windows.Forms.Control))
        End If
    End Sub
End Class
