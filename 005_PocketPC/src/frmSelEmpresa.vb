' Chooses the active company from the company data file, stores it in the shared
' CEmpresaData.Empresa, then runs CTallasColores.CargarTallasColores. SeleccionarEmpresa is the
' entry point. With more than one record it shows this form, whose Inicializado fills the list and
' preselects the current company. With fewer it reads record 0 directly. The shared company is
' cleared on cancel or a failed read. Accept, Enter and Cancel all close with DialogResult.OK, so
' the outcome is read from ExitSeleccion.
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Controls
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Preventa

Public Class frmSelEmpresa

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        InicializarDisposicionControles()
        Traducir(Me.Label1, "Por Favor , Seleccione Una Empresa")
        Traducir(Me.mnuAceptar, "Aceptar")
        Traducir(Me.mnuCancelar, "Cancelar")
        Traducir(Me, "Seleccion de Empresa")
    End Sub

    Public Enum eExitSeleccion
        c_ES_CANCEL
        c_ES_OK
    End Enum

    Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL
    Private m_drEmpresa As CFileRow
    Public ReadOnly Property ExitSeleccion() As eExitSeleccion
        Get
            Return m_ExitSeleccion
        End Get
    End Property
    Public ReadOnly Property EmpresaSeleccionada() As CFileRow
        Get
            Return m_drEmpresa
        End Get
    End Property
    ''' <summary>
    ''' Reads records by index from 0 upward. Each one becomes a list item that shows trimmed field
    ''' 1 and carries the whole row. If drPrevEmpresa is given, the row whose trimmed field 0 equals
    ''' its field 0 is selected. A read error or exception is shown to the user and returns False.
    ''' The file object is disposed on every path.
    ''' </summary>
    Public Function Inicializado(ByVal drPrevEmpresa As CFileRow) As Boolean
        Dim Empresa As CEmpresaData
        Dim dr As CFileRow
        Dim Cod As String
        Dim prevCod As String
        Dim nIndex As Integer
        Dim Err As New CErrorDesc
        Try
            Empresa = New CEmpresaData
            Err = Empresa.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If Err.MsgBoxError Then
                Return False
            End If
            Dim cItem As CListItem
            Dim Descripcion As String
            Dim i As Integer = 0
            Do
                Err = Empresa.LeerAleatorio(i, dr)
                If (Err.MsgBoxError) Then Return False
                If Not dr Is Nothing Then
                    Cod = CStr(dr.Value(0)).Trim()
                    Descripcion = CStr(dr.Value(1)).Trim()
                    cItem = New CListItem(Descripcion, dr)
                    nIndex = Me.lstEmpresa.Items.Add(cItem)
                    If Not drPrevEmpresa Is Nothing Then
                        prevCod = CStr(drPrevEmpresa.Value(0)).Trim()
                        If prevCod = Cod Then
                            Me.lstEmpresa.SelectedIndex = nIndex
                        End If
                    End If
                End If
                ' The first index for which LeerAleatorio yields no row ends the loop.
                i += 1
            Loop Until dr Is Nothing
            Return True
        Catch ex As Exception
            Err.Publish(ex)
            Err.MsgBoxError()
            Return False
        Finally
            If Not Empresa Is Nothing Then
                Empresa.Dispose()
                Empresa = Nothing
            End If
        End Try
    End Function
    Private Sub mnuAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
        Salir()
    End Sub
    Private Sub lstEmpresa_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstEmpresa.KeyUp
        If e.KeyCode = Windows.Forms.Keys.Enter Then
            Salir()
        End If
    End Sub
    ''' <summary>
    ''' Shared by the Accept menu and the Enter key. With nothing selected it only shows a message,
    ''' and the form stays open.
    ''' </summary>
    Private Sub Salir()
        Dim cEmpresaSeleccionada As CListItem = CType(lstEmpresa.SelectedItem, CListItem)
        If cEmpresaSeleccionada Is Nothing Then
            MsgBox(Traducir("Debe seleccionar una empresa"))
            Exit Sub
        End If
        m_drEmpresa = CType(cEmpresaSeleccionada.m_ItemData, CFileRow)
        m_ExitSeleccion = eExitSeleccion.c_ES_OK
        CerrarForm(System.Windows.Forms.DialogResult.OK)
    End Sub
    Private Sub mnuCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click
        m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
        CerrarForm(System.Windows.Forms.DialogResult.OK)
    End Sub
    Public Shared Function SeleccionarEmpresa(ByVal frmParent As Form, ByRef bOk As Boolean) As IErrorDesc

        Dim Empresa As CEmpresaData
        Dim frmSelEmpresa As frmSelEmpresa
        Dim Err As New CErrorDesc
        Const cProcName As String = "CEmpresaData::SeleccionarEmpresa()"
        Try
            ' bOk becomes True only after CargarTallasColores succeeds.
            bOk = False
            Empresa = New CEmpresaData
            Err = Empresa.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If Err.IsError Then Return Err
            ' The picker appears only with more than one record. This handle is closed before
            ' Inicializado opens its own CEmpresaData on the same file.
            If Empresa.NumRegistros > 1 Then
                Err = Empresa.CerrarFichero
                frmSelEmpresa = New frmSelEmpresa
                ' Passing the current shared company preselects it. If the list cannot be built,
                ' the shared company is cleared.
                If frmSelEmpresa.Inicializado(CEmpresaData.Empresa) Then
                    frmSelEmpresa.MostrarForm(frmParent, True)
                    If frmSelEmpresa.ExitSeleccion = eExitSeleccion.c_ES_CANCEL Then
                        CEmpresaData.Empresa = Nothing
                        bOk = False
                        Return Err
                    End If
                    If frmSelEmpresa.ExitSeleccion = eExitSeleccion.c_ES_OK Then
                        ' The shared company is set before CargarTallasColores runs. If that load
                        ' fails, the company stays set while bOk stays False.
                        CEmpresaData.Empresa = CType(frmSelEmpresa.EmpresaSeleccionada, CFileRow)
                        Err = CTallasColores.CargarTallasColores()
                        If Err.IsError Then Return Err
                        bOk = True
                        Return Err
                    End If
                Else
                    CEmpresaData.Empresa = Nothing
                    bOk = False
                    Return Err
                End If
            Else
                ' With one record, that row becomes the company directly. If no row comes back,
                ' the shared company is cleared.
                Err = Empresa.LeerAleatorio(0, CEmpresaData.Empresa)
                If Err.IsError OrElse CEmpresaData.Empresa Is Nothing Then
                    CEmpresaData.Empresa = Nothing
                    bOk = False
                    Return Err
                End If
                Err = CTallasColores.CargarTallasColores
                If Err.IsError Then Return Err
                bOk = True
            End If
        Catch ex As Exception
            ' The exception is recorded in Err under cProcName and returned below. The finally
            ' block still disposes the data object and the form.
            Err.Publish(ex, cProcName)
        Finally
            If Not Empresa Is Nothing Then
                Empresa.Dispose()
                Empresa = Nothing
            End If
            If Not frmSelEmpresa Is Nothing Then
                frmSelEmpresa.Dispose()
                frmSelEmpresa = Nothing
            End If
        End Try
        Return Err
    End Function


End Class
