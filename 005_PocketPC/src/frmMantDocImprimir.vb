Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Controls
Imports PocketPC.Intersoft.Preventa.Config
Imports PocketPC.Intersoft.Print

''' <summary>
''' The documents' reports and printers of the selected company (DOC.CFG): one row per document
''' layout, with its printer (a PTR.CFG code) and its report plug-in (a file of the informe
''' folder). Grabar changes the selected row when it is of the chosen document, and otherwise adds
''' a row; Borrar deletes the selected row.
''' </summary>
Public Class frmMantDocImprimir
    Inherits frmBase

    ''' <summary>
    ''' Declared WithEvents so that m_lvwDocumentos_OnFilaSeleccionada receives the list's row
    ''' selection. It wraps lvwDocumentos and shows the DOC.CFG rows.
    ''' </summary>
    Protected WithEvents m_lvwDocumentos As ListViewTable

    ''' <summary>
    ''' The report plug-ins of the informe folder, each as {file name, title, document codes}.
    ''' </summary>
    Private m_colInformes As New Collection

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        InicializarDisposicionControles()
        Traducir(mnuGrabar, "Grabar")
        Traducir(mnuBorrar, "Borrar")
        Traducir(mnuCerrar, "Cerrar")
        Traducir(lblDocumento, "Documento:")
        Traducir(lblImpresora, "Impresora:")
        Traducir(lblInforme, "Informe:")
        Traducir(Me, "Documentos")
    End Sub

    ''' <summary>
    ''' Selects the company, then shows the screen until it is closed.
    ''' </summary>
    Public Shared Function Mantener(ByVal frmParent As Form) As IErrorDesc
        ' The company is chosen before the form is built. If the choice is cancelled, nothing is
        ' shown and the error object, possibly empty, is returned. The form is disposed in Finally
        ' whether or not Inicializar succeeded.
        Dim Err As New CErrorDesc
        Dim frm As frmMantDocImprimir = Nothing
        Try
            Dim bOk As Boolean
            Err = frmSelEmpresa.SeleccionarEmpresa(frmParent, bOk)
            If Err.IsError() Or Not bOk Then Return Err

            frm = New frmMantDocImprimir
            If frm.Inicializar() Then frm.MostrarForm(frmParent, True)
        Catch e As Exception
            Err.Publish(e, "frmMantDocImprimir::Mantener")
        Finally
            If Not frm Is Nothing Then frm.Dispose()
        End Try
        Return Err
    End Function

    ''' <summary>
    ''' Fills the document list, reads each plug-in's title and codes and loads the DOC.CFG rows.
    ''' Returns False after showing the error.
    ''' </summary>
    Public Function Inicializar() As Boolean
        Dim Err As New CErrorDesc
        Try
            ' Each combo item shows the document's description and keeps its eTipoDocumento as
            ' item data. The other handlers read the type back from that item data.
            For Each Tipo As CDocImprimirData.eTipoDocumento In CDocImprimirData.GetColeccionDocumentos()
                cmbDocumento.Items.Add(New CListItem(CDocImprimirData.GetDescDocPorTipo(Tipo), Tipo))
            Next

            Dim strDir As String = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_INFORME)
            ' Every file in the informe folder with the report extension is read. Element 2 of
            ' each stored array is the plug-in's comma-separated document code list, which
            ' cmbDocumento_SelectedIndexChanged filters on.
            For Each strFichero As String In System.IO.Directory.GetFiles(strDir, "*." & CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_INFORME))
                Dim objDesc As New CImpresoraEngine.CInformeDescripcion(strFichero)
                m_colInformes.Add(New String() {System.IO.Path.GetFileName(strFichero), _
                    objDesc.Descripcion(CImpresoraEngine.CInformeDescripcion.eTipoDescripcion.c_GENERAL), _
                    objDesc.Descripcion(CImpresoraEngine.CInformeDescripcion.eTipoDescripcion.c_LISTA_DOCUMENTOS)})
            Next

            With lvwDocumentos
                .View = View.Details
                .FullRowSelect = True
            End With
            ' The list shows three DOC.CFG columns: description, printer code and plug-in file
            ' name, at widths 100, 36 and 84.
            m_lvwDocumentos = New ListViewTable(lvwDocumentos)
            m_lvwDocumentos.ListaMostrarColumnas.Clear()
            m_lvwDocumentos.ListaMostrarColumnas.Agregar(CDocImprimirData.CampoIndex.c_DESCRIPCION, Traducir("Doc:"), 100, "")
            m_lvwDocumentos.ListaMostrarColumnas.Agregar(CDocImprimirData.CampoIndex.c_IMPRESORA, Traducir("Imp:"), 36, "")
            m_lvwDocumentos.ListaMostrarColumnas.Agregar(CDocImprimirData.CampoIndex.c_FICHERO, Traducir("Inf:"), 84, "")
            ' The rows are loaded before the first document is selected. A failure here is shown
            ' and makes Inicializar return False, so Mantener never displays the form.
            Err = ActualizarLista()
            If Err.MsgBoxError() Then Return False

            ' Setting the index raises cmbDocumento_SelectedIndexChanged, which fills cmbInforme
            ' for the first document.
            If cmbDocumento.Items.Count > 0 Then cmbDocumento.SelectedIndex = 0
        Catch ex As Exception
            Err.Publish(ex, "frmMantDocImprimir::Inicializar")
            Err.MsgBoxError()
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Opens DOC.CFG with OpenOrCreate, so a missing file is created empty. The table is handed to
    ''' the list view. Grabar and Borrar call this again to show their changes.
    ''' </summary>
    Private Function ActualizarLista() As IErrorDesc
        Dim Err As New CErrorDesc
        Dim tbl As CDocImprimirData = Nothing
        Try
            tbl = New CDocImprimirData
            Err = tbl.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If Err.IsError() Then Return Err
            m_lvwDocumentos.FileTable = tbl
        Catch ex As Exception
            Err.Publish(ex, "frmMantDocImprimir::ActualizarLista")
        Finally
            If Not tbl Is Nothing Then tbl.Dispose()
        End Try
        Return Err
    End Function

    ''' <summary>
    ''' The plug-ins whose code list holds the chosen document's code.
    ''' </summary>
    Private Sub cmbDocumento_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDocumento.SelectedIndexChanged
        cmbInforme.Items.Clear()
        If cmbDocumento.SelectedIndex < 0 Then Exit Sub

        ' The selected document type becomes its code, which is matched exactly against each split
        ' entry. For example, the list "X,Y" splits into {"X","Y"}. Spaces are not trimmed, so "X,
        ' Y" would not match "Y". Each item shows "file (title)" and keeps the bare file name as
        ' item data.
        Dim strCodigo As String = CDocImprimirData.GetCodigoDocPorTipo(CType(cmbDocumento.SelectedItem, CListItem).m_ItemData)
        For Each Informe As String() In m_colInformes
            If Array.IndexOf(Informe(2).Split(","c), strCodigo) >= 0 Then
                cmbInforme.Items.Add(New CListItem(Informe(0) & " (" & Informe(1) & ")", Informe(0)))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Shows the selected row in the fields.
    ''' </summary>
    Private Sub m_lvwDocumentos_OnFilaSeleccionada(ByVal Row As CFileRow) Handles m_lvwDocumentos.OnFilaSeleccionada
        ' Selecting the matching document raises SelectedIndexChanged, which rebuilds cmbInforme.
        ' That rebuild must happen before the plug-in search below runs, or the search would look
        ' through the previous document's plug-ins.
        Dim Tipo As CDocImprimirData.eTipoDocumento = CDocImprimirData.GetTipoDocPorCodigo(CStr(Row.Value(CDocImprimirData.CampoIndex.c_CODIGO)).Trim)
        Dim i As Integer
        For i = 0 To cmbDocumento.Items.Count - 1
            If CType(cmbDocumento.Items(i), CListItem).m_ItemData = Tipo Then cmbDocumento.SelectedIndex = i
        Next

        txtImpresora.Text = CStr(Row.Value(CDocImprimirData.CampoIndex.c_IMPRESORA)).Trim

        ' The index is reset first, so a row whose plug-in file is not among the listed ones shows
        ' no report.
        cmbInforme.SelectedIndex = -1
        For i = 0 To cmbInforme.Items.Count - 1
            If CType(cmbInforme.Items(i), CListItem).m_ItemData = CStr(Row.Value(CDocImprimirData.CampoIndex.c_FICHERO)).Trim Then cmbInforme.SelectedIndex = i
        Next
    End Sub

    ''' <summary>
    ''' The printer picker is shown modally. Only an OK exit changes the text box.
    ''' </summary>
    Private Sub btnImpresora_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnImpresora.Click
        Dim frm As New frmSelImpresora
        Try
            If frm.Inicializado(True) Then
                frm.MostrarForm(Me, True)
                If frm.ExitSeleccion = frmSelImpresora.eExitSeleccion.c_ES_OK Then
                    ' Column 0 of the chosen printer row is its PTR.CFG code. That code is what
                    ' Grabar stores.
                    txtImpresora.Text = CStr(frm.ImpresoraSeleccionada.Value(0)).Trim
                End If
            End If
        Finally
            frm.Dispose()
        End Try
    End Sub

    Private Sub mnuGrabar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuGrabar.Click
        Dim Err As New CErrorDesc
        Dim tbl As CDocImprimirData = Nothing

        ' All three fields are checked before any file is opened. The first one missing stops the
        ' save with a message.
        If cmbDocumento.SelectedIndex < 0 Then
            MsgBox(Traducir("Debe seleccionar un documento"))
            Exit Sub
        End If
        If txtImpresora.Text.Length = 0 Then
            MsgBox(Traducir("Debe seleccionar una impresora"))
            Exit Sub
        End If
        If cmbInforme.SelectedIndex < 0 Then
            MsgBox(Traducir("Debe seleccionar un informe"))
            Exit Sub
        End If

        Dim Tipo As CDocImprimirData.eTipoDocumento = CType(cmbDocumento.SelectedItem, CListItem).m_ItemData
        Dim strInforme As String = CType(cmbInforme.SelectedItem, CListItem).m_ItemData

        Try
            Dim dr As CFileRow = Nothing
            ' Only the first selected row is considered.
            If lvwDocumentos.SelectedIndices.Count > 0 Then dr = m_lvwDocumentos.Item(lvwDocumentos.SelectedIndices(0))

            ' The selected row is updated in place only when its document code equals the chosen
            ' document's code. Otherwise GrabarDocumento is called with the type's description,
            ' even if another row for that document already exists.
            If Not dr Is Nothing AndAlso CStr(dr.Value(CDocImprimirData.CampoIndex.c_CODIGO)).Trim = CDocImprimirData.GetCodigoDocPorTipo(Tipo) Then
                dr.Value(CDocImprimirData.CampoIndex.c_IMPRESORA) = txtImpresora.Text
                dr.Value(CDocImprimirData.CampoIndex.c_FICHERO) = strInforme
                tbl = New CDocImprimirData
                Err = tbl.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
                If Not Err.IsError() Then Err = tbl.Modificar(dr)
            Else
                Err = CDocImprimirData.GrabarDocumento(Tipo, CDocImprimirData.GetDescDocPorTipo(Tipo), txtImpresora.Text, strInforme)
            End If
        Catch ex As Exception
            Err.Publish(ex, "frmMantDocImprimir::mnuGrabar_Click")
        Finally
            If Not tbl Is Nothing Then tbl.Dispose()
        End Try
        ' The list is refreshed only after a successful save. On error the message is shown and
        ' the list is left as it was.
        If Err.MsgBoxError() Then Exit Sub

        ActualizarLista().MsgBoxError()
    End Sub

    ''' <summary>
    ''' Deletes the first selected row without asking for confirmation. The list is reloaded
    ''' afterwards, so the selection is lost.
    ''' </summary>
    Private Sub mnuBorrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBorrar.Click
        Dim Err As New CErrorDesc
        Dim tbl As CDocImprimirData = Nothing

        If lvwDocumentos.SelectedIndices.Count = 0 Then
            MsgBox(Traducir("Debe seleccionar un elemento de la lista"))
            Exit Sub
        End If

        Try
            tbl = New CDocImprimirData
            Err = tbl.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            ' The row to delete is the list view's row at the first selected index.
            If Not Err.IsError() Then Err = tbl.Borrar(m_lvwDocumentos.Item(lvwDocumentos.SelectedIndices(0)))
        Catch ex As Exception
            Err.Publish(ex, "frmMantDocImprimir::mnuBorrar_Click")
        Finally
            If Not tbl Is Nothing Then tbl.Dispose()
        End Try
        If Err.MsgBoxError() Then Exit Sub

        ActualizarLista().MsgBoxError()
    End Sub

    Private Sub mnuCerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCerrar.Click
        ' Closing always reports OK. Changes were already written by Grabar and Borrar, so there
        ' is nothing to confirm on exit.
        CerrarForm(DialogResult.OK)
    End Sub

End Class
