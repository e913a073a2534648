Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Controls
Imports PocketPC.Intersoft.Preventa

''' <summary>
''' Lets the user choose one of the offers that apply to an article (CCalculoPrecio.SeleccionarOferta).
''' Callers read ExitSeleccion and OfertaSeleccionada after it closes.
''' </summary>
Partial Public Class frmOfertas

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()
        InicializarDisposicionControles()
        Traducir(mnuAceptar, "Aceptar")
        Traducir(mnuCancelar, "Cancelar")
        Traducir(Me, "Ofertas")

    End Sub

#End Region

#Region " Declaraciones "

    Public Enum eExitSeleccion
        c_ES_CANCEL = 0
        c_ES_OK = 1
    End Enum

    ''' <summary>
    ''' Starts as cancel, so any close that does not pass through Aceptar reports a cancel.
    ''' </summary>
    Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL
    Private m_objOfertaSel As CCalculoPrecio.COfertaInfo
    Private m_drArticulo As CFileRow
    Private m_objTipoNota As CFileRow

#End Region

#Region " Propiedades "

    Public ReadOnly Property ExitSeleccion() As eExitSeleccion
        Get
            Return m_ExitSeleccion
        End Get
    End Property

    ''' <summary>
    ''' The offer chosen from the list passed to Inicializar; only meaningful when ExitSeleccion is
    ''' c_ES_OK.
    ''' </summary>
    Public ReadOnly Property OfertaSeleccionada() As CCalculoPrecio.COfertaInfo
        Get
            Return m_objOfertaSel
        End Get
    End Property

#End Region

#Region " Metodos "

    ''' <summary>
    ''' Lists the offers of ListaOfertas for the article, with the quantity being sold, and selects
    ''' the offer whose ID is OfertaID_Sel (-1: none). Returns False after showing the error if the
    ''' list cannot be filled.
    ''' </summary>
    Public Function Inicializar(ByVal drArticulo As CFileRow, _
                                ByVal objTipoNota As CFileRow, _
                                ByVal ListaOfertas As CCalculoPrecio.COfertaInfoList, _
                                ByVal Cantidad As Decimal, _
                                ByVal OfertaID_Sel As Long) As Boolean
        Dim err As New CErrorDesc
        Dim objOferta As CCalculoPrecio.COfertaInfo
        Dim lvi As CListViewItem
        Dim i As Integer

        Try
            m_drArticulo = drArticulo
            m_objTipoNota = objTipoNota

            lblArticulo.Text = CStr(drArticulo.Value(CArticuloData.CampoIndex.c_CODIGO)).Trim & " - " & _
                               CStr(drArticulo.Value(CArticuloData.CampoIndex.c_NOMBRE)).Trim
            lblCantidad.Text = Traducir("Cantidad:") & " " & Cantidad.ToString()

            lvwOfertas.Columns.Clear()
            lvwOfertas.Items.Clear()
            lvwOfertas.FullRowSelect = True
            lvwOfertas.View = View.Details
            lvwOfertas.Columns.Add(Traducir("Precio"), 50, HorizontalAlignment.Right)
            lvwOfertas.Columns.Add(Traducir("Desc1"), 40, HorizontalAlignment.Right)
            lvwOfertas.Columns.Add(Traducir("Desc2"), 40, HorizontalAlignment.Right)
            lvwOfertas.Columns.Add(Traducir("Desc3"), 40, HorizontalAlignment.Right)
            lvwOfertas.Columns.Add(Traducir("Min."), 40, HorizontalAlignment.Right)
            lvwOfertas.Columns.Add(Traducir("Max."), 40, HorizontalAlignment.Right)
            lvwOfertas.Columns.Add(Traducir("Acum."), 40, HorizontalAlignment.Right)
            lvwOfertas.Columns.Add(Traducir("Regalo1"), 50, HorizontalAlignment.Right)
            lvwOfertas.Columns.Add(Traducir("Regalo2"), 50, HorizontalAlignment.Right)
            lvwOfertas.Columns.Add(Traducir("Art. Regalo"), 80, HorizontalAlignment.Left)

            For i = 0 To ListaOfertas.Count - 1
                objOferta = ListaOfertas.Item(i)

                ' Each item carries its offer, which Aceptar hands back.
                lvi = New CListViewItem(TextoValor(objOferta.Precio), objOferta)
                lvi.SubItems.Add(TextoValor(objOferta.Desc1))
                lvi.SubItems.Add(TextoValor(objOferta.Desc2))
                lvi.SubItems.Add(TextoValor(objOferta.Desc3))
                lvi.SubItems.Add(TextoValor(objOferta.UnidadesMin))
                lvi.SubItems.Add(TextoValor(objOferta.UnidadesMax))
                lvi.SubItems.Add(TextoValor(objOferta.Acumulado))
                lvi.SubItems.Add(TextoValor(objOferta.Regalo1))
                lvi.SubItems.Add(TextoValor(objOferta.Regalo2))
                lvi.SubItems.Add(CStr(objOferta.CodArticuloRegalo).Trim)
                lvwOfertas.Items.Add(lvi)

                If objOferta.ID = OfertaID_Sel Then
                    lvi.Selected = True
                    lvi.EnsureVisible()
                End If
            Next

            Return True

        Catch ex As Exception
            err.Publish(ex, "frmOfertas::Inicializar()")
            err.MsgBoxError()
        End Try

        Return False
    End Function

    ''' <summary>
    ''' -1 marks a value the offer does not set (the special price or the tariff fills it in), so it
    ''' is shown empty.
    ''' </summary>
    Private Function TextoValor(ByVal Valor As Decimal) As String
        If Valor = -1 Then Return ""
        Return Valor.ToString()
    End Function

    Private Sub mnuAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
        Aceptar()
    End Sub

    Private Sub Aceptar()
        Dim lvi As CListViewItem

        ' With no selection the form stays open.
        If lvwOfertas.SelectedIndices.Count = 0 Then
            MsgBox(Traducir("Debe seleccionar un elemento de la lista"))
            Exit Sub
        End If

        lvi = CType(lvwOfertas.Items(lvwOfertas.SelectedIndices(0)), CListViewItem)
        m_objOfertaSel = CType(lvi.ItemData, CCalculoPrecio.COfertaInfo)
        m_ExitSeleccion = eExitSeleccion.c_ES_OK

        ' The result is set first because closing releases the caller.
        CerrarForm(DialogResult.OK)
    End Sub

    Private Sub mnuCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click
        Cancelar()
    End Sub

    Private Sub Cancelar()
        m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
        ' Cancel also closes with DialogResult.OK, so the result has to be read from
        ' ExitSeleccion.
        CerrarForm(DialogResult.OK)
    End Sub

    Private Sub lvwOfertas_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lvwOfertas.KeyPress
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Return) Then
            Aceptar()
        ElseIf e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Escape) Then
            Cancelar()
        End If
    End Sub

    Public Overrides Function MostrarForm(ByVal frmParent As System.Windows.Forms.Form, Optional ByVal bWaitLoop As Boolean = True) As System.Windows.Forms.DialogResult
        ' Focus is set before the form is shown so the keys work straight away.
        Me.lvwOfertas.Focus()
        Return MyBase.MostrarForm(frmParent, bWaitLoop)
    End Function

#End Region

End Class
