Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Controls
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database.Tablas.Temporales
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Tools.PocketPC

''' <summary>
''' Stock count, one article at a time. Grabar adds the units typed to the inventory columns of
''' the article's stock row (CStockData c_INVENTARIO1 to 3, through IncrementarUnidades, which
''' creates the row of an article not yet in the stock). frmCierre takes those columns as the new
''' opening stock (ActualizarStock(ActualizaConInventario)) and plug-in 002 prints them (codes 25
''' Inventario and 26 Diferencias). Counting the same article twice adds both counts.
''' </summary>
Public Class frmInventario
    Inherits frmBase

    Private m_ControlFocus As cControlFocus
    Private m_Controladores(2) As TextBoxController

    Public Sub New()
        MyBase.New()

        InitializeComponent()
        InicializarDisposicionControles()

        Traducir(lblArticulo, "Articulo:")
        Traducir(lblUnidad1, "Unidad 1")
        Traducir(lblUnidad2, "Unidad 2")
        Traducir(lblUnidad3, "Unidad 3")
        Traducir(mnuAceptar, "Grabar")
        Traducir(mnuCancelar, "Salir")
        Traducir(Me, "Inventario")
    End Sub

    ''' <summary>
    ''' Shows only the units used in loads (MostrarUnidadStock) and sets the Enter order.
    ''' </summary>
    Public Function Inicializar() As Boolean
        Dim Err As New CErrorDesc
        Dim bMostrar As Boolean

        Try
            CDatosConfigData.MostrarUnidadStock(1, bMostrar)
            lblUnidad1.Visible = bMostrar
            txtUnidad1.Visible = bMostrar
            CDatosConfigData.MostrarUnidadStock(2, bMostrar)
            lblUnidad2.Visible = bMostrar
            txtUnidad2.Visible = bMostrar
            CDatosConfigData.MostrarUnidadStock(3, bMostrar)
            lblUnidad3.Visible = bMostrar
            txtUnidad3.Visible = bMostrar

            m_Controladores(0) = New TextBoxController(Me.txtUnidad1, Nothing, TextBoxController.tbFormats.SignedFixedPointNumber, 2, "", 0, 0)
            m_Controladores(1) = New TextBoxController(Me.txtUnidad2, Nothing, TextBoxController.tbFormats.SignedFixedPointNumber, 2, "", 0, 0)
            m_Controladores(2) = New TextBoxController(Me.txtUnidad3, Nothing, TextBoxController.tbFormats.SignedFixedPointNumber, 2, "", 0, 0)

            m_ControlFocus = New cControlFocus
            m_ControlFocus.Agregar(Me.txtCodigo)
            m_ControlFocus.Agregar(Me.txtUnidad1)
            m_ControlFocus.Agregar(Me.txtUnidad2)
            m_ControlFocus.Agregar(Me.txtUnidad3)
        Catch ex As Exception
            Err.Publish(ex, "frmInventario::Inicializar()")
            Err.MsgBoxError()
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Looks up the typed code in the article table and shows its name. False, after a message,
    ''' when the code is empty or unknown.
    ''' </summary>
    Private Function ComprobarArticulo(ByRef drArticulo As CFileRow) As Boolean
        Dim Err As New CErrorDesc
        Dim Articulos As CArticuloData

        lblNombre.Text = ""
        drArticulo = Nothing
        Try
            If txtCodigo.Text.Trim.Length = 0 Then
                MsgBox(Traducir("Debe introducir un articulo"))
                txtCodigo.Focus()
                Return False
            End If

            Articulos = New CArticuloData
            Err = Articulos.BuscarPorCodigo(txtCodigo.Text.Trim, drArticulo, True)
            If Err.MsgBoxError() Then Return False

            If drArticulo Is Nothing Then
                MsgBox(Traducir("No existe el articulo") & ": " & txtCodigo.Text.Trim)
                txtCodigo.Focus()
                txtCodigo.SelectAll()
                Return False
            End If

            lblNombre.Text = CStr(drArticulo.Value(CArticuloData.CampoIndex.c_NOMBRE)).Trim
        Finally
            If Not Articulos Is Nothing Then
                Articulos.Dispose()
                Articulos = Nothing
            End If
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Adds the count to the stock and clears the screen for the next article. Empty boxes count 0.
    ''' </summary>
    Private Sub Grabar()
        Dim Err As New CErrorDesc
        Dim drArticulo As CFileRow
        Dim StockData As CStockData
        Dim Cajas() As TextBox = New TextBox() {txtUnidad1, txtUnidad2, txtUnidad3}
        Dim Unidades(2) As Decimal
        Dim i As Integer

        Try
            If Not ComprobarArticulo(drArticulo) Then Exit Sub

            For i = 0 To 2
                If Cajas(i).Text.Trim.Length > 0 Then Unidades(i) = CDec(Cajas(i).Text.Trim)
            Next

            CWaitCursor.ShowWaitCursor(True)
            StockData = New CStockData
            Err = StockData.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            ' The code is taken from the article table, so the stock row carries its spelling.
            If Not Err.IsError Then
                Err = StockData.IncrementarUnidades(CStr(drArticulo.Value(CArticuloData.CampoIndex.c_CODIGO)).Trim, _
                        CStockData.eTipoStock.c_Inventario, Unidades(0), Unidades(1), Unidades(2))
            End If
            CWaitCursor.ShowWaitCursor(False)
            If Err.MsgBoxError() Then Exit Sub

            txtCodigo.Text = ""
            lblNombre.Text = ""
            For i = 0 To 2
                Cajas(i).Text = ""
            Next
            txtCodigo.Focus()
        Catch ex As Exception
            CWaitCursor.ShowWaitCursor(False)
            Err.Publish(ex, "frmInventario::Grabar()")
            Err.MsgBoxError()
        Finally
            If Not StockData Is Nothing Then
                StockData.Dispose()
                StockData = Nothing
            End If
        End Try
    End Sub

    Private Sub mnuAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
        Grabar()
    End Sub

    Private Sub mnuCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click
        CerrarForm(System.Windows.Forms.DialogResult.OK)
    End Sub

    ''' <summary>
    ''' Enter on the code shows the article, Enter on a unit moves on, and Enter on the last box saves.
    ''' </summary>
    Private Sub txtCodigo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCodigo.KeyPress, txtUnidad1.KeyPress, txtUnidad2.KeyPress, txtUnidad3.KeyPress
        Dim drArticulo As CFileRow

        If e.KeyChar = System.Convert.ToChar(System.Windows.Forms.Keys.Enter) Then
            e.Handled = True
            If sender Is txtCodigo AndAlso Not ComprobarArticulo(drArticulo) Then Exit Sub
            If m_ControlFocus.Siguiente(CType(sender, System.Windows.Forms.Control)) = -1 Then Grabar()
        End If
    End Sub

    ''' <summary>
    ''' Entry of cmdMantInventario (CMain.Inventario): the company, then the count until Salir.
    ''' </summary>
    Public Shared Function Inventariar(ByVal frmParent As Form) As IErrorDesc
        Dim Err As New CErrorDesc
        Dim frm As frmInventario = Nothing
        Dim bOk As Boolean

        Try
            Err = frmSelEmpresa.SeleccionarEmpresa(frmParent, bOk)
            If Err.IsError() Or Not bOk Then Return Err

            frm = New frmInventario
            If frm.Inicializar() Then frm.MostrarForm(frmParent, True)
        Catch ex As Exception
            Err.Publish(ex, "frmInventario::Inventariar()")
        Finally
            If Not frm Is Nothing Then frm.Dispose()
        End Try

        Return Err
    End Function

End Class
