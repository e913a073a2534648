' A form for editing document counters. It loads counter rows from the counters file into a list,
' shows the selected row's number and series in two text boxes, and writes edits back to that same
' row. Inicializar must run first: it fills the list through CargaCombo while m_bLoadingCombo is
' set, then selects the first item so that DatosContador fills the boxes. m_drContador is shared
' by selection, display and saving. Pressing Enter steps focus through cControlFocus and saves
' when no next control is returned; the Grabar menu saves directly.
Imports PocketPC.Intersoft.Business
Imports PocketPC.Intersoft.Business.Entities
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Busqueda
Imports PocketPC.Intersoft.Database.Formatos
Imports PocketPC.Intersoft.Database.Tablas
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database.CBaseDatos
Imports PocketPC.Intersoft.Controls
Imports PocketPC.Intersoft.Database.Tablas.Clientes
Imports PocketPC.Intersoft.Library.Scanner
Imports PocketPC.Intersoft.Errors
Imports System.Data.SqlTypes


Partial Public Class frmContadores

    ''' <summary>
    ''' Row behind the selected list item, set by DatosContador and written by GrabarLinea; Nothing
    ''' means there is nothing to save.
    ''' </summary>
    Protected m_drContador As CFileRow
    ''' <summary>
    ''' While True, DatosContador returns at once, so filling the list does not touch the text
    ''' boxes.
    ''' </summary>
    Protected m_bLoadingCombo As Boolean
    Dim teclado As Intersoft.Controls.NumberPanel
    Private controller1 As TextBoxController
    Private controller2 As TextBoxController
    Private m_ControlFocus As cControlFocus

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()
        InicializarDisposicionControles()
        Traducir(mnuAceptar, "Grabar")
        Traducir(mnuSalir, "Salir")
        Traducir(lblCodigo, "Documento:")
        Traducir(lblContador, "Contador:")
        Traducir(lblSerie, "Serie:")
        Traducir(Me, "Contadores")
        'Agregue cualquier inicialización después de la llamada

    End Sub

    ''' <summary>
    ''' Enables or disables the three editors and the save menu together; disabling puts focus on
    ''' the list, enabling puts it on the counter box.
    ''' </summary>
    Private Sub ActivarControles(ByVal Activar As Boolean)
        lstTipoContador.Enabled = Activar
        txtContador.Enabled = Activar
        txtSerie.Enabled = Activar
        Me.mnuAceptar.Enabled = Activar

        If Not Activar Then
            lstTipoContador.Focus()
        Else
            txtContador.Focus()
        End If
    End Sub
    Private Sub LimpiarControles()
        lstTipoContador.Text = ""
        txtContador.Text = ""
        txtSerie.Text = ""

        m_bLoadingCombo = True
        m_bLoadingCombo = False

    End Sub
    ''' <summary>
    ''' Copies the two boxes into the held row and rewrites it with Modificar; with no row selected
    ''' it does nothing.
    ''' </summary>
    Private Sub GrabarLinea()
        Dim Tabla As CContadorData
        Dim cmp1 As CBusquedaCampo

        Dim ErrDesc As New CErrorDesc

        If m_drContador Is Nothing Then Exit Sub

        Try
            Tabla = New CContadorData
            cmp1 = New CBusquedaCampo(Tabla.Columnas(CContadorData.iIdContador))

            ' A blank counter is stored as 0; text that does not convert to Integer throws, and
            ' the Catch reports it.
            If (txtContador.Text = "") Then txtContador.Text = "0"
            m_drContador.Value(CContadorData.iNumero) = CType(txtContador.Text, Integer)
            ' The series is stored trimmed, so "A1 " is saved as "A1".
            m_drContador.Value(CContadorData.iSerie) = txtSerie.Text.Trim
            ' The row goes back to its own place in the counters file.
            ErrDesc = Tabla.AbrirFichero(True, System.IO.FileMode.Open)
            ' Modificar runs only if the file opened; either error ends up in ErrDesc and is shown
            ' just below.
            If Not ErrDesc.IsError Then ErrDesc = Tabla.Modificar(m_drContador)
            Tabla.Dispose()
            ErrDesc.MsgBoxError()

            ' Focus goes back to the list, ready to pick the next counter.
            lstTipoContador.Focus()

        Catch ex As Exception
            ErrDesc.Publish(ex)
            ErrDesc.MsgBoxError()
        End Try
    End Sub

    Private Sub mnuSalir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSalir.Click
        CerrarForm(DialogResult.OK)
    End Sub

    Private Sub mnuCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Function QuitarEspacios(ByVal value As String) As String
        Dim str As String
        str = value.Trim()
        Return str
    End Function

    ''' <summary>
    ''' Returns False when MsgBoxError reports a load error from CargaCombo; otherwise it selects
    ''' the first counter and builds the Enter order.
    ''' </summary>
    Public Function Inicializar() As Boolean
        Dim ErrDesc As New CErrorDesc

        m_bLoadingCombo = False
        ErrDesc = CType(CargaCombo(), CErrorDesc)

        If ErrDesc.MsgBoxError Then
            Inicializar = False
        Else
            m_drContador = Nothing
            ' Selecting index 0 with the flag already cleared raises SelectedIndexChanged, which
            ' fills the text boxes from the first row. An empty list selects nothing.
            If lstTipoContador.Items.Count > 0 Then lstTipoContador.SelectedIndex = 0

            ' Enter order is counter box, then series box; leaving the series box with Enter saves
            ' the row.
            m_ControlFocus = New cControlFocus
            m_ControlFocus.Agregar(txtContador)
            m_ControlFocus.Agregar(txtSerie)

            Inicializar = True
        End If
    End Function

    ''' <summary>
    ''' Reads rows by position from 0 upward until LeerAleatorio gives Nothing; OpenOrCreate means a
    ''' missing file yields an empty list rather than an error.
    ''' </summary>
    Private Function CargaCombo() As IErrorDesc
        Dim ErrDesc As New CErrorDesc
        Dim Codigo As String
        Dim Tabla As CContadorData = Nothing

        Try
            ' The Finally block clears this flag and disposes the table even when the method
            ' returns early or throws.
            m_bLoadingCombo = True
            Tabla = New CContadorData
            Dim dr As CFileRow
            Dim item As CListItem

            ErrDesc = Tabla.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If ErrDesc.IsError Then Return ErrDesc

            Dim Id As String
            Dim desc As String
            Dim i As Integer = 0

            Do
                Tabla.LeerAleatorio(i, dr)
                If dr Is Nothing Then Exit Do

                Id = CType(dr.Value(CContadorData.iIdContador), String).Trim
                desc = CType(dr.Value(CContadorData.iDescripcion), String).Trim

                ' Counters with Id below 11 are listed only if a matching note type exists, for
                ' example Id "03" needs note type "3", while Id "12" is always listed. An Id that
                ' does not convert to Double throws and is published.
                If CType(Id, Double) < 11 Then
                    Dim bExiste As Boolean
                    ErrDesc = ExisteTipoNota(Id, bExiste)
                    ' On this early return, items already added stay in the list.
                    If ErrDesc.IsError Then Return ErrDesc

                    If bExiste Then
                        item = New CListItem(desc, dr)
                        lstTipoContador.Items.Add(item)
                    End If
                Else
                    item = New CListItem(desc, dr)
                    lstTipoContador.Items.Add(item)
                End If

                i += 1
            Loop
            Tabla.CerrarFichero()

        Catch ex As Exception
            ErrDesc.Publish(ex, Codigo)
        Finally
            If Not Tabla Is Nothing Then
                Tabla.Dispose()
                Tabla = Nothing
            End If
            m_bLoadingCombo = False
        End Try

        Return ErrDesc

    End Function

    ''' <summary>
    ''' Sets bExiste to True only when BuscarPorCodigo returns a row; on error it returns before
    ''' disposing the table.
    ''' </summary>
    Private Function ExisteTipoNota(ByVal Codigo As String, ByRef bExiste As Boolean) As IErrorDesc
        Dim ErrDesc As New CErrorDesc
        bExiste = False

        Dim Tabla As New CTipoNotaData
        Dim dr As CFileRow

        ' The counter of note type "1" is "01": the type code is the number without its zeros.
        ErrDesc = Tabla.BuscarPorCodigo(CInt(Codigo).ToString, dr, True)

        If ErrDesc.IsError Then Return ErrDesc
        bExiste = Not dr Is Nothing
        Tabla.Dispose()
        Tabla = Nothing

        Return ErrDesc

    End Function

    Private Sub lstTipoContador_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstTipoContador.SelectedIndexChanged
        DatosContador()
    End Sub

    ''' <summary>
    ''' Shows the selected row's values; it skips during loading, with no selection, or when the
    ''' row's Id is blank.
    ''' </summary>
    Private Sub DatosContador()
        If m_bLoadingCombo Then Exit Sub

        Dim Id As String

        If lstTipoContador.SelectedItem Is Nothing Then Exit Sub

        Dim itm As CListItem
        itm = CType(lstTipoContador.SelectedItem, CListItem)

        ' The row is taken before the blank-Id check, so such a row still becomes the one
        ' GrabarLinea writes while the boxes keep their old text.
        m_drContador = CType(itm.m_ItemData, CFileRow)
        If m_drContador Is Nothing Then Exit Sub

        Id = CType(m_drContador.Value(CContadorData.iIdContador), String)

        If Id.Trim = "" Then Exit Sub

        ' The number is shown as stored; only the series is trimmed.
        txtContador.Text = CType(m_drContador.Value(CContadorData.iNumero), String)
        txtSerie.Text = CType(m_drContador.Value(CContadorData.iSerie), String).Trim
    End Sub

    Private Sub ConfigurarTextBox()
        ' The counter box takes unsigned digits and the series box takes alphanumerics without
        ' spaces, both through the shared teclado panel.
        controller1 = New TextBoxController(txtContador, teclado, TextBoxController.tbFormats.UnsignedNumber, 0, "", 0, 0)
        controller2 = New TextBoxController(txtSerie, teclado, TextBoxController.tbFormats.NoSpacedAlphaNumeric, 0, "", 0, 0)
    End Sub

    Private Sub frmContadores_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ConfigurarTextBox()
        lstTipoContador.Focus()
        ' Brings up the on-screen keyboard for typing in the boxes.
        Intersoft.Tools.PocketPC.InputPanel.ShowInputPanel(True)
    End Sub

    Private Sub SiguienteControl(ByVal obj As Control)

        Dim ErrDesc As New CErrorDesc
        Dim PROCEDURE As String = "frmMantArticulo::SiguienteControl"
        Dim Control As Integer

        Try
            ' -1 means no next control in the focus order, so the row is saved.
            Control = m_ControlFocus.Siguiente(obj)
            If Control = -1 Then
                GrabarLinea()
                Exit Sub
            End If
        Catch ex As Exception
            ErrDesc.Publish(ex, PROCEDURE)
        End Try
        ' Reached after a normal move as well as after a caught exception; it reports whatever was
        ' published.
        ErrDesc.MsgBoxError()
    End Sub

    Private Sub mnuAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
        GrabarLinea()
    End Sub

    ''' <summary>
    ''' Enter is marked handled in the list and in both boxes so the control itself does not act on
    ''' it; every Enter goes through SiguienteControl.
    ''' </summary>
    Private Sub lstTipoContador_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lstTipoContador.KeyPress, txtContador.KeyPress, txtSerie.KeyPress
        If e.KeyChar = Chr(13) Then
            e.Handled = True
            SiguienteControl(CType(sender, Control))
        End If
    End Sub
End Class
