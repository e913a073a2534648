''' <summary>
''' Records an incident against one customer. Inicializar keeps the customer row, fills the list
''' with incident types read from the configuration file and shows the customer's details. The user
''' then picks a type, writes observations and accepts, which saves the customer code, type code and
''' observation text through GuardarIncidencia. Both menu paths close with DialogResult.OK, so the
''' caller must read ExitSeleccion to learn whether an incident was saved.
''' </summary>
Public Class frmIncidencia

#Region "Member Variables"

    ''' <summary>
    ''' Changes to c_ES_OK only after GuardarIncidencia succeeds in mnuAceptar.
    ''' </summary>
    Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL
    ''' <summary>
    ''' Stays True if loading the list stops early on an error.
    ''' </summary>
    Private m_bLoading As Boolean = True
    ' Cliente sobre el que se trabaja
    Private m_drCliente As Intersoft.Database.CFileRow

#End Region

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        InicializarDisposicionControles()
        Traducir(lblLabel2, "Tipo de Incidencia:")
        Traducir(lblLabel1, "Observaciones")

        Traducir(mnuAceptar, "Aceptar")
        Traducir(mnuCancelar, "Cancelar")
        Traducir(Me, "Incidencia")

    End Sub

#End Region

#Region "Actions"

    Public ReadOnly Property ExitSeleccion() As eExitSeleccion
        Get
            Return m_ExitSeleccion
        End Get
    End Property

    Public Function Inicializar(ByVal drCliente As Intersoft.Database.CFileRow) As Boolean
        Dim err As New Intersoft.Errors.CErrorDesc

        ' Guardamos una referencia al cliente
        m_drCliente = drCliente

        ' If the list cannot be filled, the error is shown and False is returned with txtInfo left
        ' empty.
        err = Me.LlenarListaIncidencias
        If Not err.MsgBoxError Then
            ' Customer fields 1 and 2, trimmed, are shown on two lines, so the row needs at least
            ' three fields.
            Me.txtInfo.Text = CStr(m_drCliente.Value(1)).Trim & vbCrLf & CStr(m_drCliente.Value(2)).Trim
            Return True
        Else
            Return False
        End If

    End Function

    Private Function LlenarListaIncidencias() As Intersoft.Errors.CErrorDesc

        Dim oFT As Intersoft.Database.Tablas.Configuracion.CTipoIncidenciasData
        Dim err As New Intersoft.Errors.CErrorDesc

        Dim drTipo As Intersoft.Database.CFileRow
        Dim sCodIncidencia As String
        Dim sDescIncidencia As String

        Dim cFTN As String = "frmIncidencia::LlenarListaIncidencias"
        Dim itm As Intersoft.Controls.CListItem

        Try

            oFT = New Intersoft.Database.Tablas.Configuracion.CTipoIncidenciasData
            err = oFT.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)

            ' An error from opening is returned before the list is cleared, so any earlier items
            ' remain.
            If err.IsError Then
                Return err
            End If


            ' Records are read by position from 0 upward until a Nothing row marks the end; an
            ' empty file ends the loop after one read.
            Dim ind As Integer = 0

            m_bLoading = True
            Me.listIncidencias.Items.Clear()

            Do
                err = oFT.LeerAleatorio(ind, drTipo)

                If err.IsError Then
                    Return err
                End If

                If Not drTipo Is Nothing Then

                    sCodIncidencia = CStr(drTipo.Value(0))
                    sDescIncidencia = CStr(drTipo.Value(1))

                    ' The description is the shown text and the code goes into the item data,
                    ' which mnuAceptar reads back as the incident type code.
                    itm = New Intersoft.Controls.CListItem(sDescIncidencia.Trim, sCodIncidencia.Trim)

                    Me.listIncidencias.Items.Add(itm)

                End If

                ind = ind + 1
            Loop Until drTipo Is Nothing

            m_bLoading = False

        Catch e As Exception
            err.Publish(e, cFTN)
        Finally

            ' Runs on every exit, including the early error returns inside the Try.
            If Not oFT Is Nothing Then
                oFT.Dispose()
                oFT = Nothing
            End If
        End Try

        Return err
    End Function

#End Region

#Region "Handlers"

    Private Sub mnuAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
        Dim err As New Intersoft.Errors.CErrorDesc
        Dim itm As Intersoft.Controls.CListItem

        itm = CType(listIncidencias.SelectedItem, Intersoft.Controls.CListItem)

        ' With no type selected, nothing is saved and the form stays open.
        If itm Is Nothing Then
            MsgBox(Traducir("Debe seleccionar el tipo de incidencia de la lista"))
            Exit Sub
        End If

        'Codigo Cliente a guardar con la incidencia
        Dim sCodCliente As String = CType(Me.m_drCliente.Value(0), String)

        ' Customer field 0 is the code stored with the incident; the observation text is passed
        ' untrimmed.
        err = Intersoft.Database.Tablas.Exportacion.CIncidenciaData.GuardarIncidencia(sCodCliente.Trim, CType(itm.m_ItemData, String), txtObservacion.Text)

        ' On a save error the message is shown and the form stays open with ExitSeleccion
        ' unchanged.
        If err.MsgBoxError Then Exit Sub

        m_ExitSeleccion = eExitSeleccion.c_ES_OK

        CerrarForm(DialogResult.OK)
    End Sub

    Private Sub mnuCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click
        m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
        CerrarForm(DialogResult.OK)
    End Sub

    Private Sub frmIncidencia_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.txtObservacion.Focus()
    End Sub

    Private Sub txtObservacion_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtObservacion.LostFocus
        Intersoft.Tools.PocketPC.InputPanel.ShowInputPanel(False)
    End Sub

    Private Sub txtObservacion_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtObservacion.GotFocus
        ' The on-screen keyboard is shown only while the observation box has focus, and the Load
        ' handler gives that box focus.
        Intersoft.Tools.PocketPC.InputPanel.ShowInputPanel(True)
    End Sub

#End Region

#Region "Enumerated"
    Public Enum eExitSeleccion
        c_ES_CANCEL = 0
        c_ES_OK = 1
    End Enum

#End Region

End Class
