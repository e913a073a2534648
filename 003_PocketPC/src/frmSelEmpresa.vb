' Lets the user choose the working company and stores it in the shared CEmpresaData.Empresa.
' SeleccionarEmpresa opens the company file. With more than one record it closes the file and
' shows this form, which Inicializado fills from every record and preselects the current company.
' With zero or one record it reads record 0 directly. After a company is set, CargarTallasColores
' is called. Cancel, an empty file or a failed fill leaves Empresa as Nothing and bOk False.
Imports System.IO
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Controls
Imports PocketPC.Intersoft.Database.Tablas.Configuracion

Public Class frmSelEmpresa

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        InicializarDisposicionControles()
        'Add any initialization after the InitializeComponent() call

        Traducir(Me.Label1, "Por Favor , Seleccione Una Empresa")
        Traducir(Me.mnuAceptar, "Aceptar")
        Traducir(Me.mnuCancelar, "Cancelar")
        Traducir(Me, "Seleccion de Empresa")
    End Sub

    Enum eExitSeleccion
        c_ES_CANCEL
        c_ES_OK
    End Enum
    Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL
    ''' <summary>
    ''' Holds the file row chosen in Salir and stays Nothing unless the user accepts a selection.
    ''' </summary>
    Private m_drEmpresa As CFileRow
    Public ReadOnly Property ExitSeleccion() As eExitSeleccion
        Get
            ExitSeleccion = m_ExitSeleccion
        End Get
    End Property
    Public ReadOnly Property EmpresaSeleccionada() As CFileRow
        Get
            EmpresaSeleccionada = m_drEmpresa
        End Get
    End Property
    ''' <summary>
    ''' Reads records by index from 0 until LeerAleatorio returns no row; a file with three
    ''' companies reads indexes 0, 1 and 2 and stops when index 3 gives Nothing. Column 0 is the
    ''' code and column 1 the description. Returns False after showing a read error, and the Finally
    ''' still disposes the file object on those early exits.
    ''' </summary>
    Public Function Inicializado(ByVal drPrevEmpresa As CFileRow) As Boolean
        Dim cEmpresa As CEmpresaData
        Dim error1 As New CErrorDesc
        Dim drEmpresa As CFileRow
        Dim strCodigo, strDescrip As String
        Dim indice As Integer
        Dim strPrevCodigo As String

        Try
            cEmpresa = New CEmpresaData
            error1 = cEmpresa.AbrirFichero(True, FileMode.OpenOrCreate)
            If error1.MsgBoxError Then Inicializado = False : Exit Function

            Dim i As Integer
            Dim l As CListItem
            Dim strDesc As String
            i = 0
            Do
                error1 = cEmpresa.LeerAleatorio(i, drEmpresa)
                If error1.MsgBoxError Then Inicializado = False : Exit Function

                If Not drEmpresa Is Nothing Then
                    strCodigo = CStr(drEmpresa(0)).Trim()
                    strDesc = CStr(drEmpresa(1)).Trim
                    ' The list shows the description but carries the whole row, which Salir reads
                    ' back from m_ItemData.
                    l = New CListItem(strDesc, drEmpresa)

                    indice = Me.lstEmpresa.Items.Add(l)
                    If Not drPrevEmpresa Is Nothing Then
                        strPrevCodigo = CStr(drPrevEmpresa(0)).Trim
                        ' Both codes are trimmed before comparing, so "01 " and "01" match and the
                        ' previous company is preselected.
                        If strPrevCodigo = strCodigo Then
                            lstEmpresa.SelectedIndex = indice
                        Else
                            ' NO Hacemos nada
                        End If
                    End If
                End If
                i = i + 1
            Loop Until drEmpresa Is Nothing

            Inicializado = True

        Catch exc As Exception
            error1.Publish(exc, Nothing)
            error1.MsgBoxError()
            Inicializado = False
        Finally
            If Not cEmpresa Is Nothing Then
                cEmpresa.Dispose()
                cEmpresa = Nothing
            End If
        End Try


    End Function

    Private Sub mnuAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
        Salir()
    End Sub
    ''' <summary>
    ''' Pressing Enter in the list accepts the selection just like the menu item.
    ''' </summary>
    Private Sub lstEmpresa_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstEmpresa.KeyUp
        If e.KeyCode = Keys.Enter Then
            Salir()
        End If
    End Sub
    Private Sub Salir()
        Dim item As CListItem
        item = lstEmpresa.SelectedItem
        ' Without a selection the form stays open with a message, so OK is only reported with a
        ' row set.
        If item Is Nothing Then
            MsgBox(Traducir("Debe seleccionar una empresa"))
            Exit Sub
        End If
        m_drEmpresa = CType(item.m_ItemData, CFileRow)
        m_ExitSeleccion = eExitSeleccion.c_ES_OK
        CerrarForm()
    End Sub
    Private Sub mnuCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click
        m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
        CerrarForm()
    End Sub

    Public Shared Function SeleccionarEmpresa(ByVal frmParent As Form, ByRef bOk As Boolean) As IErrorDesc
        Dim cData As CEmpresaData
        Dim frmSel As frmSelEmpresa
        Dim m_Error As New CErrorDesc

        Const c_Procedure = "CEmpresaData::SeleccionarEmpresa()"
        Try
            bOk = False
            cData = New CEmpresaData
            '
            m_Error = cData.AbrirFichero(True, FileMode.OpenOrCreate)
            If m_Error.IsError Then Return m_Error
            '
            If cData.NumRegistros > 1 Then
                m_Error = cData.CerrarFichero
                '
                frmSel = New frmSelEmpresa
                If frmSel.Inicializado(CEmpresaData.Empresa) Then
                    frmSel.MostrarForm(frmParent, True)
                    '
                    If frmSel.ExitSeleccion = eExitSeleccion.c_ES_CANCEL Then
                        ' Cancel clears the shared current company, so after a cancelled selection
                        ' callers no longer have the previous one.
                        CEmpresaData.Empresa = Nothing
                        bOk = False
                        Return m_Error
                    ElseIf frmSel.ExitSeleccion = eExitSeleccion.c_ES_OK Then
                        CEmpresaData.Empresa = frmSel.EmpresaSeleccionada
                        '
                        m_Error = PocketPC.Intersoft.Preventa.CTallasColores.CargarTallasColores()
                        If m_Error.IsError Then Return m_Error
                        ''
                        bOk = True
                        Return m_Error
                    End If
                Else
                    ' If the list could not be filled, the current company is cleared just as on
                    ' cancel.
                    CEmpresaData.Empresa = Nothing
                    bOk = False
                    Return m_Error
                End If
            Else
                ' With one record this picks it without asking; with an empty file the row comes
                ' back Nothing and the branch below returns bOk False.
                m_Error = cData.LeerAleatorio(0, CEmpresaData.Empresa)
                If m_Error.IsError OrElse CEmpresaData.Empresa Is Nothing Then
                    CEmpresaData.Empresa = Nothing
                    bOk = False
                    Return m_Error
                Else
                    m_Error = PocketPC.Intersoft.Preventa.CTallasColores.CargarTallasColores()
                    If m_Error.IsError Then Return m_Error
                    bOk = True
                End If

            End If

        Catch exc As Exception
            m_Error.Publish(exc, c_Procedure)

        Finally

            ' Disposes both the data object and the form on every exit, including the Returns
            ' inside the Try.
            If Not cData Is Nothing Then
                cData.Dispose()
                cData = Nothing
            End If
            If Not frmSel Is Nothing Then
                frmSel.Dispose()
                frmSel = Nothing
            End If
        End Try

        Return m_Error

    End Function


End Class
