' Shows a modal picker for a customer's note type and, when the picked type counts as indirect
' under CTipoNotaData.EsIndirecto, also requires a supplier from a second list. The shared
' SeleccionarTipoNota is the entry point: it reads the customer's row and either returns a type
' without showing the form or builds the form, calls an Inicializar overload, shows it and reads
' back ExitSeleccion, TipoNota and Proveedor. Inicializar fills the type list, either from the
' type file or from given rows. Selection changes then run OnSelTipoNota, which loads suppliers on
' first need and shows or hides their list. The m_bLoading flag keeps that handler idle while
' lists are being filled.
Option Explicit On

Imports PocketPC.Intersoft.Collections
Imports PocketPC.Intersoft.Controls
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Translation
Imports System.Windows.Forms.Form

Public Class frmSelTipoNota

    ''' <summary>
    ''' Result of the dialog; c_ES_CANCEL is 0, so a form closed without Aceptar reports cancel.
    ''' </summary>
    Public Enum eExitSeleccion As Integer
        c_ES_CANCEL = 0
        c_ES_OK
    End Enum


    Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL
    ''' <summary>
    ''' Set by Aceptar from the selected type item; it can be set even when acceptance then stops
    ''' for a missing supplier, so callers should read TipoNota only after c_ES_OK.
    ''' </summary>
    Private m_objTipoNota As CFileRow
    ''' <summary>
    ''' Stays Nothing unless the accepted type is indirect.
    ''' </summary>
    Private m_drProveedor As CFileRow
    ''' <summary>
    ''' Starts True so SelectedIndexChanged events raised while the form is built or the list is
    ''' filled are ignored by OnSelTipoNota until loading ends.
    ''' </summary>
    Private m_bLoading As Boolean = True
    ''' <summary>
    ''' Makes supplier loading happen once per form instance, so picking indirect types again does
    ''' not add duplicate supplier items.
    ''' </summary>
    Private m_bProveedoresLoaded As Boolean = False
    Private m_drCliente As CFileRow
#Region " Windows Form Designer generated code "
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        InicializarDisposicionControles()
        ' Menu captions and the title are passed through Traducir so they show in the active
        ' language.
        Traducir(mnuAceptar, "Aceptar")
        Traducir(mnuCancelar, "Cancelar")
        Traducir(Me, "Seleccion Tipo de Nota")
    End Sub

#End Region

    Public ReadOnly Property ExitSeleccion() As frmSelTipoNota.eExitSeleccion
        Get
            Return m_ExitSeleccion
        End Get
    End Property

    Public ReadOnly Property TipoNota() As CFileRow
        Get
            Return m_objTipoNota
        End Get
    End Property


    Public ReadOnly Property Proveedor() As CFileRow
        Get
            Return m_drProveedor
        End Get
    End Property

    ''' <summary>
    ''' Fills the type list from the type file. A failure shows a message and returns False so the
    ''' caller does not show the form. A preselected indirect type gets its supplier list filled and
    ''' shown before the form appears.
    ''' </summary>
    Public Function Inicializar(ByVal drCliente As CFileRow, Optional ByVal CodTipoNotaSel As String = "") As Boolean
        Dim Error_ As CErrorDesc = New CErrorDesc

        m_drCliente = drCliente
        Error_ = LlenarListaTiposNota(CodTipoNotaSel)
        If Error_.MsgBoxError Then Return False
        ' The supplier list starts hidden and is only shown by OnSelTipoNota for an indirect type.
        Me.lstProveedor.Visible = False
        ' Setting SelectedItem during the fill raised no useful event (m_bLoading was True), so
        ' the preselected item is handled explicitly here.
        If Me.listTipoNota.SelectedIndex > -1 Then
            Error_ = OnSelTipoNota()
            Error_.MsgBoxError()
        End If
        m_bLoading = False
        Return True
    End Function

    ''' <summary>
    ''' Same as the other overload but lists only the given rows, which lets the caller restrict the
    ''' choice, e.g. to the single type found for the customer.
    ''' </summary>
    Public Function Inicializar(ByVal drCliente As CFileRow, ByVal drTiposNotas As CFileRows, Optional ByVal CodTipoNotaSel As String = "") As Boolean
        Dim Error_ As CErrorDesc = New CErrorDesc

        m_drCliente = drCliente
        Error_ = LlenarListaTiposNota(drTiposNotas, CodTipoNotaSel)
        If Error_.MsgBoxError Then Return False
        Me.lstProveedor.Visible = False
        If Me.listTipoNota.SelectedIndex > -1 Then
            Error_ = OnSelTipoNota()
            Error_.MsgBoxError()
        End If
        m_bLoading = False
        Return True
    End Function

    Private Sub listTipoNota_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles listTipoNota.SelectedIndexChanged
        Dim Error_ As CErrorDesc = New CErrorDesc

        Error_ = OnSelTipoNota()
        Error_.MsgBoxError()
    End Sub

    ''' <summary>
    ''' Reacts to the current type choice. An indirect type loads suppliers if needed and shows
    ''' their list; any other type hides it and keeps focus on the type list. Exceptions are
    ''' published under this module name and returned in the error object.
    ''' </summary>
    Private Function OnSelTipoNota() As IErrorDesc
        Dim Errors_ As CErrorDesc = New CErrorDesc
        Dim cMODULE As String = "frmSelTipoNota" & "::" & "OnSelTipoNota"
        Dim itListItem As CListItem
        Dim TipoNota As CFileRow

        Try
            If m_bLoading Then Return Errors_
            If Me.listTipoNota.SelectedIndex < 0 Then Return Errors_

            itListItem = Me.listTipoNota.SelectedItem
            TipoNota = itListItem.m_ItemData

            'Si es de ventas inditecta mostrar la lista de proveedores
            If CTipoNotaData.EsIndirecto(TipoNota) Then
                Errors_ = LlenarListaProveedores()
                If Errors_.MsgBoxError Then Return Errors_
                Me.lstProveedor.Visible = True
            Else
                Me.lstProveedor.Visible = False
                Me.listTipoNota.Focus()

            End If

        Catch exc As Exception
            Errors_.Publish(exc, cMODULE)
        End Try

        Return Errors_
    End Function

    ''' <summary>
    ''' Reads the type file record by record from index 0 upward until a read returns no row. Each
    ''' row becomes an item showing column 2. Column 0 is the code compared with CodTipoNotaSel.
    ''' </summary>
    Private Function LlenarListaTiposNota(ByVal CodTipoNotaSel As String) As CErrorDesc
        Dim Error_ As New CErrorDesc
        Dim strNombre As String
        Dim strCodigo As String
        Dim itListItem As CListItem
        Dim dr As CFileRow
        Dim cMODULE As String = "frmSelTipoNota" & "::" & "LlenarListaTiposNota"
        Dim drTipoNota As CTipoNotaData

        Try
            m_bLoading = True
            listTipoNota.Items.Clear()
            Dim index As Integer = 0
            m_bLoading = True

            drTipoNota = New CTipoNotaData()
            ' OpenOrCreate means a missing type file is created, which simply gives an empty list.
            Error_ = drTipoNota.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)

            If Error_.IsError Then Return Error_
            Do

                Error_ = drTipoNota.LeerAleatorio(index, dr)

                If Error_.IsError Then Return Error_

                If dr Is Nothing = False Then

                    strNombre = CStr(dr.Value(2)).Trim()
                    strCodigo = CStr(dr.Value(0)).Trim()

                    itListItem = New CListItem(strNombre, dr)

                    listTipoNota.Items.Add(itListItem)


                    ' Each matching code replaces the selection, so with duplicate codes the last
                    ' match stays selected; an empty CodTipoNotaSel selects a row whose trimmed
                    ' code is also empty.
                    If CodTipoNotaSel.Trim() = strCodigo.Trim() Then
                        listTipoNota.SelectedItem = itListItem

                    End If
                End If

                index += 1

            Loop While (dr Is Nothing = False)

            ' Cleared only on success; after an early error return the flag stays True, and
            ' Inicializar then returns False anyway.
            m_bLoading = False


        Catch exc As Exception
            Error_.Publish(exc, cMODULE)
        Finally
            If (drTipoNota Is Nothing = False) Then
                drTipoNota.Dispose()
                drTipoNota = Nothing
            End If
        End Try
        Return Error_
    End Function

    ''' <summary>
    ''' Uses the supplied rows as they are, with the same display column 2 and code column 0 as the
    ''' file-based overload, without opening the type file.
    ''' </summary>
    Private Function LlenarListaTiposNota(ByVal TiposNotas As CFileRows, ByVal CodTipoNotaSel As String) As CErrorDesc
        Dim Error_ As CErrorDesc = New CErrorDesc
        Dim strNombre As String
        Dim strCodigo As String
        Dim itListItem As CListItem
        Dim TipoNota As CFileRow
        Dim cMODULE As String = "frmSelTipoNota" & "::" & "LlenarListaTiposNota"
        Dim drTipoNota As CTipoNotaData

        Try
            m_bLoading = True
            listTipoNota.Items.Clear()
            Dim index As Integer = 0
            m_bLoading = True

            For Each TipoNota In TiposNotas

                strNombre = CStr(TipoNota.Value(2)).Trim()
                strCodigo = CStr(TipoNota.Value(0)).Trim()

                itListItem = New CListItem(strNombre, TipoNota)

                listTipoNota.Items.Add(itListItem)

                If CodTipoNotaSel.Trim() = strCodigo.Trim() Then
                    listTipoNota.SelectedItem = itListItem
                End If
            Next

            m_bLoading = False

        Catch exc As Exception
            Error_.Publish(exc, cMODULE)
        Finally
            If (drTipoNota Is Nothing = False) Then
                drTipoNota.Dispose()
                drTipoNota = Nothing
            End If
        End Try
        Return Error_

    End Function

    ''' <summary>
    ''' Fills the supplier list from the supplier file, showing column 1 of each row. It returns at
    ''' once when already loaded, so the list is built at most once.
    ''' </summary>
    Private Function LlenarListaProveedores() As CErrorDesc
        Dim dr As CFileRow
        Dim Error_ As CErrorDesc = New CErrorDesc

        ' Variables de trabajo
        Dim cMODULE As String = "frmSelTipoNota" & "::" & "LlenarListaProveedores"

        ' variables
        Dim drProveedor As Tablas.Importacion.CProveedorData
        Dim itListItem As CListItem

        Try
            If m_bProveedoresLoaded Then Return Error_

            ' Leer Proveedores
            drProveedor = New Tablas.Importacion.CProveedorData
            Error_ = drProveedor.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If Error_.IsError Then Return Error_

            Dim i As Integer = 0
            Do
                Error_ = drProveedor.LeerAleatorio(i, dr)
                If Error_.IsError Then
                    ' The file is closed here on a read error because this method has no Finally
                    ' block for it.
                    drProveedor.CerrarFichero()
                    Return Error_
                End If

                If dr Is Nothing = False Then
                    Dim strNombre As String
                    strNombre = CStr(dr.Value(1))
                    itListItem = New CListItem(strNombre.Trim(), dr)
                    Me.lstProveedor.Items.Add(itListItem)

                    ' The next read starts after the position of the row just returned, not after
                    ' a loop counter; e.g. a row with Posicion 3 makes the next read use index 4.
                    i = dr.Posicion + 1
                End If
            Loop Until dr Is Nothing

            ' Marked loaded only after the loop ends normally, so an error leaves the flag False
            ' and a later indirect selection tries again.
            m_bProveedoresLoaded = True
            drProveedor.CerrarFichero()

        Catch exc As Exception
            Error_.Publish(exc, cMODULE)
        End Try

        Return Error_
    End Function
    Private Sub mnuAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
        Aceptar()
    End Sub

    ''' <summary>
    ''' Validates before closing. A type must be selected, and for an indirect type a supplier too;
    ''' otherwise a translated message is shown and the form stays open with ExitSeleccion
    ''' unchanged.
    ''' </summary>
    Private Sub Aceptar()
        Dim Error_ As New CErrorDesc
        Dim itListItem As CListItem

        itListItem = CType(Me.listTipoNota.SelectedItem, CListItem)

        If itListItem Is Nothing Then
            MsgBox(Traducir("Debe seleccionar un elemento de la lista"))
            Exit Sub
        End If

        m_objTipoNota = CType(itListItem.m_ItemData, CFileRow)

        If (CTipoNotaData.EsIndirecto(m_objTipoNota)) Then
            itListItem = CType(Me.lstProveedor.SelectedItem, CListItem)

            If itListItem Is Nothing Then
                MsgBox(Traducir("Debe seleccionar un proveedor"))
                Exit Sub
            End If

            m_drProveedor = CType(itListItem.m_ItemData, CFileRow)
        Else
            m_drProveedor = Nothing

        End If

        ' Set before closing so the caller, which reads ExitSeleccion after MostrarForm returns,
        ' sees the acceptance.
        m_ExitSeleccion = eExitSeleccion.c_ES_OK
        CerrarForm(DialogResult.OK)

    End Sub

    Private Sub mnuCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click
        Cancelar()
    End Sub

    ''' <summary>
    ''' Cancellation is reported through ExitSeleccion, which is what SeleccionarTipoNota checks;
    ''' the DialogResult passed to CerrarForm is not what it reads.
    ''' </summary>
    Private Sub Cancelar()
        m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
        CerrarForm(DialogResult.OK)
    End Sub

    ''' <summary>
    ''' Returns the chosen type and supplier through drTipoNota and drProveedor, with bOk telling
    ''' whether a usable choice was made. Customer column 19 decides the mode: "0" always goes to
    ''' the general path, "1" first tries the customer's own type code from column 18, and any other
    ''' value is raised as an exception and published.
    ''' </summary>
    Public Shared Function SeleccionarTipoNota(ByVal frmParent As Form, ByVal drCliente As CFileRow, ByRef drTipoNota As CFileRow, ByRef drProveedor As CFileRow, ByRef bOk As Boolean) As IErrorDesc
        Dim Error_ As CErrorDesc = New CErrorDesc
        Dim cMODULE As String = "frmVenta" & "::" & "OnBuscarArticulo"
        Dim objTipoNotaData As CTipoNotaData
        Dim frmSeleccionTipoNota As frmSelTipoNota
        Dim CodCliente As String
        Dim TipoNota As String
        Dim drRows As CFileRows

        Try
            objTipoNotaData = New CTipoNotaData
            Error_ = objTipoNotaData.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If Error_.IsError Then
                bOk = False
                Return Error_
            End If
            CodCliente = CStr(drCliente.Value(18)).Trim()

            'Comprobar si es Obligatoria la seleccion de TipoNota del cliente
            TipoNota = CStr(drCliente.Value(19)).Trim()

            ' Cleared up front so paths that never show the form return no supplier.
            drProveedor = Nothing

            Select Case TipoNota

                Case "0"

                    'No Es obligatoria la seleccion de NotaCliente
                Case "1"

                    ' Example: column 19 "1" and column 18 "5" look up type code 5. A non-indirect
                    ' match returns at once with bOk True and no form. An indirect match opens the
                    ' form with only that row, preselected, so just the supplier has to be chosen.
                    ' Code "0" or no match falls through to the general path.
                    If CodCliente.Length = 0 Then
                        Throw New Exception("Valor de I_Cliente.CTipoNota no valido: 'vacio'")
                    Else
                        If CodCliente <> "0" Then
                            Error_ = objTipoNotaData.BuscarPorCodigo(CodCliente, drTipoNota, False)
                            If Error_.IsError Then
                                bOk = False
                                Return Error_
                            End If

                            ' If Tipo nota is not nothing
                            If (drTipoNota Is Nothing = False) Then
                                ' If Tipo Nota is not Indirecto
                                If (CTipoNotaData.EsIndirecto(drTipoNota) = False) Then
                                    bOk = True
                                    Return Error_
                                End If

                                ' If Tipo Nota is Indirecto
                                drRows = New CFileRows
                                drRows.Agregar(drTipoNota)

                                frmSeleccionTipoNota = New frmSelTipoNota
                                ' CodCliente is passed as the code to preselect, so the single row
                                ' is selected and its supplier list shown on opening.
                                If frmSeleccionTipoNota.Inicializar(drCliente, drRows, CodCliente) Then
                                    frmSeleccionTipoNota.MostrarForm(frmParent, True)
                                    Select Case frmSeleccionTipoNota.ExitSeleccion
                                        Case frmSelTipoNota.eExitSeleccion.c_ES_OK
                                            drTipoNota = frmSeleccionTipoNota.TipoNota
                                            drProveedor = frmSeleccionTipoNota.Proveedor
                                            bOk = True
                                        Case frmSelTipoNota.eExitSeleccion.c_ES_CANCEL
                                            bOk = False
                                    End Select
                                Else
                                    bOk = False
                                End If

                                Return Error_
                            End If

                        End If
                    End If
                Case Else
                    Throw New Exception("Valor de I_Cliente.CTipoNota no valido: '" & TipoNota & "'")
            End Select


            ' With at most one type record there is nothing to choose, so record 0 is returned
            ' directly; if no row comes back, bOk is False.
            If objTipoNotaData.NumRegistros <= 1 Then
                Error_ = objTipoNotaData.LeerAleatorio(0, drTipoNota)
                If Error_.IsError Or drTipoNota Is Nothing Then
                    bOk = False
                Else
                    bOk = True
                End If
                Return Error_
            End If

            ' Closed before the form opens because the form's Inicializar opens the type file
            ' itself.
            objTipoNotaData.CerrarFichero()

            frmSeleccionTipoNota = New frmSelTipoNota

            If frmSeleccionTipoNota.Inicializar(drCliente, CodCliente) Then
                frmSeleccionTipoNota.MostrarForm(frmParent, True)

                Select Case frmSeleccionTipoNota.ExitSeleccion

                    Case frmSelTipoNota.eExitSeleccion.c_ES_OK
                        drTipoNota = frmSeleccionTipoNota.TipoNota
                        drProveedor = frmSeleccionTipoNota.Proveedor
                        bOk = True

                    Case frmSelTipoNota.eExitSeleccion.c_ES_CANCEL
                        bOk = False

                End Select

            Else
                bOk = False

            End If

        Catch exc As Exception
            Error_.Publish(exc, cMODULE)
        Finally
            ' Runs on every return path, including the early returns above, so the data object and
            ' the form are always disposed.
            If (objTipoNotaData Is Nothing = False) Then
                objTipoNotaData.Dispose()
                objTipoNotaData = Nothing
            End If
            If (frmSeleccionTipoNota Is Nothing = False) Then
                frmSeleccionTipoNota.Dispose()
                frmSeleccionTipoNota = Nothing
            End If
        End Try

        Return Error_

    End Function

    ''' <summary>
    ''' Enter accepts directly when no supplier is needed; otherwise it moves focus to the supplier
    ''' list so one can be picked. Escape cancels the whole dialog.
    ''' </summary>
    Private Sub listTipoNota_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles listTipoNota.KeyPress
        If e.KeyChar = Chr(Keys.Return) Then
            If Me.lstProveedor.Visible = False Then
                Aceptar()
            Else
                Me.lstProveedor.Focus()
            End If
        ElseIf e.KeyChar = Chr(Keys.Escape) Then
            Cancelar()
        End If
    End Sub

    ''' <summary>
    ''' Escape here goes back to the type list rather than cancelling, so a wrong type can be
    ''' changed without closing the form.
    ''' </summary>
    Private Sub lstProveedor_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lstProveedor.KeyPress
        If e.KeyChar = Chr(Keys.Return) Then
            Aceptar()
        ElseIf e.KeyChar = Chr(Keys.Escape) Then

            Me.listTipoNota.Focus()

        End If
    End Sub

    Public Overrides Function MostrarForm(ByVal frmParent As System.Windows.Forms.Form, Optional ByVal bWaitLoop As Boolean = True) As System.Windows.Forms.DialogResult
        ' Focus is placed on the type list before the base shows the form, so keyboard input
        ' reaches its KeyPress handler from the start.
        Me.listTipoNota.Focus()
        Return MyBase.MostrarForm(frmParent, bWaitLoop)
    End Function

End Class
