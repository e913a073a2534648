' Lets the user pick one document row from those stored for a given document type. The shared
' SelInforme function looks the rows up with CDocImprimirData.BuscarPorCodigo, using the code for
' TipoDoc. When exactly one row comes back, that row is returned and the form is never built.
' Otherwise the function creates the form and fills its list through Inicializado. It then shows
' the form with MostrarForm and reads ExitSeleccion and DocSeleccionado. Results reach the caller
' through the ByRef drDoc and bOk, and the error descriptor is the return value.
Imports System.Collections.Specialized

Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Controls


Public Class frmSelInforme

    Public Enum eExitSeleccion
        c_ES_CANCEL = 0
        c_ES_OK = 1
    End Enum

    '-----
    ' Propiedades privadas del formulario.
    '-----
    Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL
    ''' <summary>
    ''' Set only by mnuAceptar_Click, so it stays Nothing on cancel; callers must check
    ''' ExitSeleccion before trusting DocSeleccionado.
    ''' </summary>
    Protected m_drDoc As CFileRow

    ''' <summary>
    ''' The Traducir calls need the designer controls to exist, which is why they follow
    ''' InitializeComponent.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        InicializarDisposicionControles()
        traducir(mnuAceptar, "Aceptar")
        traducir(mnuCancelar, "Cancelar")
        Traducir(Me, "Seleccione Informe")
    End Sub

    Public ReadOnly Property ExitSeleccion() As eExitSeleccion
        Get
            Return m_ExitSeleccion
        End Get
    End Property

    Public ReadOnly Property DocSeleccionado() As CFileRow
        Get
            Return m_drDoc
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds the list view from scratch; Clear removes the columns too, so both columns are
    ''' added again before any items. Each item shows Value(1), with Value(3) as its subitem, and
    ''' carries its CFileRow so the accept handler can recover the row. An empty drDocs still
    ''' returns True with an empty list. Any exception is published, shown in a message box and
    ''' turned into False.
    ''' </summary>
    Public Function Inicializado(ByVal drDocs As CFileRows) As Boolean
        Dim ed As New CErrorDesc

        Try
            lvwInforme.View = View.Details
            lvwInforme.FullRowSelect = True
            lvwInforme.Clear()
            lvwInforme.Columns.Add(Traducir("Doc:"), 100, HorizontalAlignment.Left)
            lvwInforme.Columns.Add(Traducir("Inf:"), 100, HorizontalAlignment.Left)

            For Each dr As CFileRow In drDocs
                Dim sDoc As String = CType(dr.Value(1), String)
                sDoc = sDoc.ToString
                Dim sDocName As String = CType(dr.Value(3), String)
                sDocName = sDocName.ToString()

                Dim lvi As New CListViewItem(sDoc, dr)
                lvi.SubItems.Add(sDocName)

                lvwInforme.Items.Add(lvi)
            Next

            Inicializado = True
        Catch ex As Exception
            ed.Publish(ex, CType(Nothing, NameValueCollection))
            ed.MsgBoxError()

            Inicializado = False
        End Try
    End Function

    Private Sub mnuAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click

        ' With no row highlighted, nothing is stored and the form stays open.
        If lvwInforme.SelectedIndices.Count = 0 Then
            MsgBox(Traducir("Debe seleccionar un informe de la lista"))
            Exit Sub
        End If

        ' Only the first selected index is used, and the row comes back from the item's ItemData.
        Dim lvi As CListViewItem = CType(lvwInforme.Items(lvwInforme.SelectedIndices(0)), CListViewItem)
        m_drDoc = CType(lvi.ItemData, CFileRow)

        m_ExitSeleccion = eExitSeleccion.c_ES_OK

        CerrarForm(Windows.Forms.DialogResult.OK)
    End Sub

    Private Sub mnuCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click
        m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
        CerrarForm(Windows.Forms.DialogResult.OK)
    End Sub

    ''' <summary>
    ''' For example, when the lookup yields three rows the form is shown, and bOk is True only if
    ''' the user accepts one of them. With exactly one row the form is skipped and bOk is True at
    ''' once.
    ''' </summary>
    Public Shared Function SelInforme(ByVal frmParent As Form, ByVal TipoDoc As CDocImprimirData.eTipoDocumento, ByRef drDoc As CFileRow, ByRef bOk As Boolean) As IErrorDesc
        Dim drsDocs As CFileRows
        Dim ed As New CErrorDesc
        Dim m_Name As String = "frmSelInforme:SelInforme"

        Dim dataDocs As New CDocImprimirData

        Try
            dataDocs = New CDocImprimirData
            ed = CType(dataDocs.BuscarPorCodigo(CDocImprimirData.GetCodigoDocPorTipo(TipoDoc), drsDocs, True), CErrorDesc)
            ' On a lookup error this returns early, leaving drDoc and bOk as the caller passed
            ' them.
            If ed.IsError Then Return ed

            If drsDocs.Count = 1 Then
                drDoc = drsDocs.Item(0)
                bOk = True
                SelInforme = ed
                Exit Function
            End If

            Dim frm As New frmSelInforme
            If frm.Inicializado(drsDocs) Then
                ' The wait cursor is hidden while the user works with the form and turned back on
                ' once MostrarForm returns.
                Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)
                frm.MostrarForm(frmParent, True)
                Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(True)
            End If

            ' If Inicializado returned False the form was never shown, so ExitSeleccion is still
            ' c_ES_CANCEL and control reaches bOk = False.
            If frm.ExitSeleccion = eExitSeleccion.c_ES_OK Then
                drDoc = frm.DocSeleccionado
                bOk = True
                SelInforme = ed
                Exit Function
            End If

            bOk = False

        Catch ex As Exception
            ' The exception is recorded in ed and returned, and bOk keeps whatever value it had on
            ' entry.
            ed.Publish(ex, m_Name)

        End Try

        Return ed
    End Function

End Class
