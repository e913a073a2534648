Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database.Tablas.Temporales
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Tools.PocketPC

''' <summary>
''' The van's stock (CStockData, STK&lt;emp&gt;.TMP), one line per article: its code, its name
''' from the article table, and for each unit shown in loads (MostrarUnidadStock) the stock as
''' the stock report of plug-in 002 counts it (STOCK1 to STOCK3): opening plus loads minus sales.
''' </summary>
Public Class frmStock
    Inherits frmBase

    Dim WithEvents m_lvwContStock As PocketPC.Intersoft.Controls.ListViewTable
    ''' <summary>
    ''' Open only while the list is filled, for the names of the unbound column.
    ''' </summary>
    Private m_Articulos As CArticuloData

    Public Sub New()
        MyBase.New()

        InitializeComponent()
        InicializarDisposicionControles()

        Traducir(mnuCancelar, "Salir")
        Traducir(Me, "Stock")
    End Sub

    ''' <summary>
    ''' Fills the list from the stock file. Returns False when it cannot be read.
    ''' </summary>
    Public Function Inicializar() As Boolean
        Dim Err As New CErrorDesc
        Dim StockData As CStockData
        Dim bMostrar As Boolean
        Dim i As Integer

        Try
            CWaitCursor.ShowWaitCursor(True)

            m_lvwContStock = New PocketPC.Intersoft.Controls.ListViewTable(lvwStock)
            lvwStock.FullRowSelect = True
            lvwStock.View = System.Windows.Forms.View.Details

            ' Numeric keys bind a field of the stock row; string keys are filled in
            ' m_lvwContStock_OnUnboundColumn.
            m_lvwContStock.ListaMostrarColumnas.Clear()
            m_lvwContStock.ListaMostrarColumnas.Agregar(CInt(CStockData.CampoIndex.c_COD_ARTICULO), Traducir("Cod."), 60, "")
            m_lvwContStock.ListaMostrarColumnas.Agregar("Nombre", Traducir("Nombre"), 100, "")
            For i = 1 To 3
                CDatosConfigData.MostrarUnidadStock(i, bMostrar)
                If bMostrar Then
                    m_lvwContStock.ListaMostrarColumnas.Agregar("Stock" & i, Traducir("Unidad") & " " & i, 50, "")
                End If
            Next

            m_Articulos = New CArticuloData
            Err = m_Articulos.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If Err.MsgBoxError() Then Return False

            StockData = New CStockData
            Err = StockData.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If Err.MsgBoxError() Then Return False

            m_lvwContStock.FileTable = StockData

            ' The code and name stay left aligned; the stock columns are right aligned.
            For i = 2 To lvwStock.Columns.Count - 1
                lvwStock.Columns.Item(i).TextAlign = HorizontalAlignment.Right
            Next
        Catch ex As Exception
            Err.Publish(ex, "frmStock::Inicializar()")
            Err.MsgBoxError()
            Return False
        Finally
            If Not StockData Is Nothing Then
                StockData.Dispose()
                StockData = Nothing
            End If
            If Not m_Articulos Is Nothing Then
                m_Articulos.Dispose()
                m_Articulos = Nothing
            End If
            CWaitCursor.ShowWaitCursor(False)
        End Try

        Return True
    End Function

    Private Sub m_lvwContStock_OnUnboundColumn(ByVal Row As CFileRow, ByVal KeyColumna As String, ByRef Texto As String) Handles m_lvwContStock.OnUnboundColumn
        Dim drArticulo As CFileRow
        Dim Unidad As Integer

        Select Case KeyColumna
            Case "Nombre"
                ' An article missing from the article table keeps the name stored in the stock row.
                m_Articulos.BuscarPorCodigo(CStr(Row.Value(CStockData.CampoIndex.c_COD_ARTICULO)), drArticulo)
                If drArticulo Is Nothing Then
                    Texto = CStr(Row.Value(CStockData.CampoIndex.c_NOMBRE)).Trim
                Else
                    Texto = CStr(drArticulo.Value(CArticuloData.CampoIndex.c_NOMBRE)).Trim
                End If

            Case "Stock1", "Stock2", "Stock3"
                ' Units 2 and 3 follow unit 1 in each group of the stock row.
                Unidad = CInt(KeyColumna.Substring(5)) - 1
                Texto = (CDec(Row.Value(CStockData.CampoIndex.c_INICIAL1 + Unidad)) _
                       + CDec(Row.Value(CStockData.CampoIndex.c_CARGA1 + Unidad)) _
                       - CDec(Row.Value(CStockData.CampoIndex.c_VENTA1 + Unidad))).ToString
        End Select
    End Sub

    Private Sub mnuCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click
        CerrarForm(System.Windows.Forms.DialogResult.OK)
    End Sub

    ''' <summary>
    ''' Entry of cmdStock (CMain.ControlStock): the company, then the list until Salir.
    ''' </summary>
    Public Shared Function MostrarStock(ByVal frmParent As Form) As IErrorDesc
        Dim Err As New CErrorDesc
        Dim frm As frmStock = Nothing
        Dim bOk As Boolean

        Try
            Err = frmSelEmpresa.SeleccionarEmpresa(frmParent, bOk)
            If Err.IsError() Or Not bOk Then Return Err

            frm = New frmStock
            If frm.Inicializar() Then frm.MostrarForm(frmParent, True)
        Catch ex As Exception
            Err.Publish(ex, "frmStock::MostrarStock()")
        Finally
            If Not frm Is Nothing Then frm.Dispose()
        End Try

        Return Err
    End Function

End Class
