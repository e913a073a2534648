' Lets the user e-mail a set of notes as an XML message to an address they type in or pick from
' earlier ones. MostrarFormulario builds the form and calls Inicializar, which fills the note
' list, the list of dial-up entries and the list of stored addresses. Before the form is shown,
' Inicializar must have stored the note collection in m_objListaNotas, because the send button
' later reads it from there. EnviarNotas checks the address, checks or dials a RAS connection,
' builds the body with strMessageNotas and sends it through SMTPConnection.SendMail. On success it
' saves the address and closes the form.
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Controls
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.NET
Imports PocketPC.Intersoft.NET.SMTP
Imports PocketPC.Intersoft.Tools.PocketPC
Imports PocketPC.Intersoft
Imports System.Text.RegularExpressions

Imports System.Xml

Public Class frmEnvioNotas
    ''' <summary>
    ''' Four 16x16 images for lvwNotas: every note starts with index 0, and strMessageNotas switches
    ''' a note to index 1 once it has been added to the message.
    ''' </summary>
    Friend WithEvents imgTX As System.Windows.Forms.ImageList

    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Dim bmp As Bitmap
        Dim strResource As String

        ' Manifest resource names carry the namespace prefix, so the name is built from
        ' CMenuArea.g_NamespaceName plus the file name.
        strResource = CMenuArea.g_NamespaceName & ".brivilia.gif"

        ' GetManifestResourceStream returns Nothing when no resource has that name, and then the
        ' Bitmap constructor throws out of the form constructor.
        Dim stmResource As System.IO.Stream = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(strResource)
        bmp = New Bitmap(stmResource)
        bmp.Dispose()
        stmResource.Dispose()

        'Add any initialization after the InitializeComponent() call

        InicializarDisposicionControles()
        ' Translates two texts through Traducir: the close menu item and the form itself.
        Me.Traducir(Me.mnuSalir, "Cerrar")
        Me.Traducir(Me, "Acerca de...")
    End Sub

    ''' <summary>
    ''' Holds the names of the active RAS connections found by EnviarNotas, added to by
    ''' evEnumConnection, and is recreated before each enumeration.
    ''' </summary>
    Protected m_objConexiones As Collection
    ''' <summary>
    ''' The note rows passed to Inicializar, which EnviarNotas later hands to strMessageNotas.
    ''' </summary>
    Protected m_objListaNotas As Collection
    ''' <summary>
    ''' The connection total last reported by evEnumConnection. EnviarNotas resets it to 0, so it
    ''' stays 0 when the handler never fires.
    ''' </summary>
    Protected m_iNumConexiones As Integer

    ''' <summary>
    ''' Returns False after showing an error, and then MostrarFormulario does not show the form.
    ''' Each row's Value(1) becomes the list text, and the whole row is kept as item data so
    ''' strMessageNotas can match it later.
    ''' </summary>
    Public Function Inicializar(ByVal objListaNotas As Collection) As Boolean
        Dim objError As New CErrorDesc
        Try
            ' The e-mail box text is passed to GetLastMailAddress. When MsgBoxError reports an
            ' error, the form is not initialised any further.
            objError = CDatosConfigData.GetLastMailAddress(txtEmail.Text)

            If objError.MsgBoxError Then
                Return False
            End If

            ' The images come from the resources of frmTXFiles, not from this form's own
            ' resources.
            Dim clsManager As New System.Resources.ResourceManager(GetType(frmTXFiles))
            imgTX = New System.Windows.Forms.ImageList
            imgTX.Images.Add(CType(clsManager.GetObject("resource"), System.Drawing.Image))
            imgTX.Images.Add(CType(clsManager.GetObject("resource1"), System.Drawing.Image))
            imgTX.Images.Add(CType(clsManager.GetObject("resource2"), System.Drawing.Image))
            imgTX.Images.Add(CType(clsManager.GetObject("resource3"), System.Drawing.Image))
            imgTX.ImageSize = New Size(16, 16)

            lvwNotas.Columns.Clear()
            lvwNotas.Items.Clear()
            lvwNotas.View = View.Details
            lvwNotas.FullRowSelect = True
            lvwNotas.SmallImageList = imgTX
            lvwNotas.Columns.Add("Nota", 150, HorizontalAlignment.Left)

            Dim objNota As CFileRow
            Dim objItem As CListViewItem
            ' Every element of objListaNotas is cast to CFileRow, so a collection holding any
            ' other type throws and is caught below.
            For Each objNota In objListaNotas
                objItem = New CListViewItem(objNota.Value(1), objNota)
                objItem.ImageIndex = 0
                lvwNotas.Items.Add(objItem)
            Next


            ' Kept for EnviarNotas, which needs the same rows when the send button is pressed.
            m_objListaNotas = objListaNotas

            'Buscamos todas las conexiones
            ActualizarListaRas()

            ' Buscamos todas las direcciones de email usadas anteriormente
            objError = ActualizarListaEamils()
            ' Errors from reading the address file also block the form from opening.
            If objError.MsgBoxError Then
                Return False
            End If

            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shows the form only when Inicializar succeeds. The True argument is passed on to MostrarForm
    ''' unchanged.
    ''' </summary>
    Public Shared Sub MostrarFormulario(ByVal frmParent As Form, _
    ByVal objNotas As Collection)
        Dim frm As New frmEnvioNotas
        If frm.Inicializar(objNotas) Then
            frm.MostrarForm(frmParent, True)
        End If
    End Sub

    ''' <summary>
    ''' The first item has empty item data, and EnviarNotas reads empty data as "no connection
    ''' chosen".
    ''' </summary>
    Private Sub ActualizarListaRas()
        Dim rasConn As New CRas()

        Me.cmbConexion.Items.Clear()
        Dim item As New CListItem(Me.Traducir("<Sin Conexion>"), "")
        Me.cmbConexion.Items.Add(item)
        ' The handler is attached only around EnumerarEntries, so entries must arrive during that
        ' call. Anything raised after RemoveHandler is not added.
        AddHandler rasConn.evEnumEntries, AddressOf Me.evEnumEntries
        rasConn.EnumerarEntries()
        RemoveHandler rasConn.evEnumEntries, AddressOf Me.evEnumEntries
    End Sub

    ''' <summary>
    ''' Skips names that begin with a backtick or a NUL character. Each other entry is added with
    ''' its name as both text and data. One hard-coded entry name, compared without regard to case,
    ''' becomes the selected item.
    ''' </summary>
    Sub evEnumEntries(ByVal iEntry As Integer, ByVal iNumEntries As Integer, ByVal strEntry As String)
        Dim objError As New CErrorDesc
        ' CRas reports an empty phone book as one empty entry, which is skipped too.
        If strEntry <> "" AndAlso (strEntry.Substring(0, 1) <> "`" And _
        Asc(strEntry.Substring(0, 1)) <> 0) _
        Then
            Dim item As New CListItem(strEntry, strEntry)
            Me.cmbConexion.Items.Add(item)
            If strEntry.ToUpper = "AMENA GPRS" Then
                Me.cmbConexion.SelectedItem = item
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the stored addresses by position, starting at 0, until LeerAleatorio gives back no
    ''' row. Each value is trimmed before being added. The error returned is the one from the last
    ''' read, or the published exception.
    ''' </summary>
    Private Function ActualizarListaEamils() As IErrorDesc
        Dim objError As New CErrorDesc
        Dim tblEmails As CEmailsData

        Try
            Me.cmbEmails.Items.Clear()
            tblEmails = New CEmailsData
            ' OpenOrCreate means a missing address file is created empty, and the loop then ends
            ' on its first read.
            objError = tblEmails.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If objError.IsError Then
                Return objError
            End If

            Dim rowEmail As CFileRow
            Dim iPos As Integer = 0
            Do
                objError = tblEmails.LeerAleatorio(iPos, rowEmail)

                If Not rowEmail Is Nothing Then
                    Dim objItem As CListItem
                    Dim strValue As String = rowEmail.Value(0)
                    strValue = strValue.Trim
                    objItem = New CListItem(strValue, strValue)
                    Me.cmbEmails.Items.Add(objItem)
                End If

                iPos += 1
            Loop While Not rowEmail Is Nothing

        Catch ex As Exception
            objError.Publish(ex, Nothing)
        Finally
            ' Runs on every path, including the early return after a failed open, so the file
            ' handle is released.
            If Not tblEmails Is Nothing Then
                tblEmails.Dispose()
                tblEmails = Nothing
            End If
        End Try

        Return objError
    End Function

    Private Sub txtEmail_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmail.GotFocus
        ' The soft keyboard is shown only while the address box has focus and is hidden again when
        ' focus leaves it.
        InputPanel.ShowInputPanel(True)
    End Sub

    Private Sub txtEmail_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmail.LostFocus
        InputPanel.ShowInputPanel(False)
    End Sub

    Private Sub mnuSalir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSalir.Click
        Me.CerrarForm(DialogResult.OK)
    End Sub

    Private Sub cmdEnviar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEnviar.Click
        Me.EnviarNotas()
    End Sub

    ''' <summary>
    ''' Checks run in this order: empty address, address format, then the connection. Any failed
    ''' check focuses the box or shows a message and stops.
    ''' </summary>
    Private Sub EnviarNotas()
        Dim objError As New CErrorDesc
        If Me.txtEmail.Text.Length = 0 Then
            txtEmail.Focus()
            MsgBox("Por favor, rellene una direccion de correo electronico de destino")
        Else
            Dim regex As New Regex("^([a-zA-Z0-9_\-])([a-zA-Z0-9_\-\.]*)@(\[((25[0-5]|2[0-4][0-9]|1[0-9][0-9]|[1-9][0-9]|[0-9])\.){3}|((([a-zA-Z0-9\-]+)\.)+))([a-zA-Z]{2,}|(25[0-5]|2[0-4][0-9]|1[0-9][0-9]|[1-9][0-9]|[0-9])\])$")

            If Not regex.IsMatch(txtEmail.Text) Then
                txtEmail.Focus()
                MsgBox("La direccion de correo introducida no es correcta")
            Else
                'Para el envio de mail necesitamos establecer previamente una conexion por ActiveSync.
                'Cuando este conectado, a su vez, a Internet.

                Dim objCol As String
                ' Declared outside Try so the Finally block can dispose it. It stays Nothing when
                ' no connection was chosen.
                Dim rasConn As CRas
                Try
                    Dim cmbItem As CListItem
                    Dim strConnection As String

                    If Me.cmbConexion.SelectedItem IsNot Nothing Then
                        cmbItem = Me.cmbConexion.SelectedItem
                        strConnection = cmbItem.m_ItemData
                    Else
                        strConnection = ""
                    End If

                    'Nos aseguramos de que hay alguna conexion seleccionada.
                    If strConnection.Length = 0 Then
                        MsgBox("Asegurese de que tiene el terminal conectado por ActiveSync" + vbCrLf + "a un ordenador conectado, a su vez, a Internet")
                    Else
                        rasConn = New CRas()
                        Me.m_objConexiones = New Collection
                        Me.m_iNumConexiones = 0
                        AddHandler rasConn.evEnumConnection, AddressOf Me.evEnumConnection
                        rasConn.EnumerarConexiones()
                        RemoveHandler rasConn.evEnumConnection, AddressOf Me.evEnumConnection
                        ' Only the first active connection is ever examined, because both branches
                        ' leave the loop. If its name equals the chosen entry (ignoring case),
                        ' sending goes on. Otherwise the user is told which connection is active
                        ' and nothing is sent.
                        If m_iNumConexiones > 0 Then
                            Dim strText As String
                            Dim strConnexion As String
                            Dim reg As Object
                            For Each reg In m_objConexiones
                                strConnexion = reg
                                If strConnexion.ToUpper = strConnection.ToUpper Then
                                    GoTo Continuar
                                Else
                                    strText = CIdiomaData.TRANS("El dispositivo ya esta conectado") + vbCrLf
                                    strText += String.Format(CIdiomaData.TRANS("Utilizando la siguiente conexion: '{0}'"), strConnexion) + vbCrLf
                                    strText += CIdiomaData.TRANS("Es aconsejable desconectarla primero")
                                    MsgBox(strText)
                                    Return
                                End If
                            Next
                        Else
                            ' With no active connection, the chosen entry is dialled through
                            ' Llamar before the message is built.
                            rasConn.Llamar(strConnection)
                        End If
                    End If

Continuar:
                    ' strMessageNotas fills objCol with the XML text of all the notes, and that
                    ' text becomes the mail body.
                    objError = Me.strMessageNotas(m_objListaNotas, objCol)
                    If objError.MsgBoxError Then
                        Return
                    End If

                    Dim strFromEmail As String
                    ' The sender account and the SMTP server both come from configuration. A
                    ' failure in either shows its error and stops before anything is sent.
                    objError = CDatosConfigData.GetCuentaEmailEnvioNotas(strFromEmail)
                    If objError.MsgBoxError Then
                        Return
                    End If

                    Dim strSMTPServer As String
                    objError = CDatosConfigData.GetServidorSMTP(strSMTPServer)
                    If objError.MsgBoxError Then
                        Return
                    End If


                    ' SendMail gets port 0, the fixed subject "[Envio Notas]" and evProgreso as
                    ' the progress callback.
                    objError = SMTPConnection.SendMail(strSMTPServer, 0, strFromEmail, txtEmail.Text, "[Envio Notas]", objCol, AddressOf Me.evProgreso, False)
                    If Not objError.MsgBoxError Then

                        ' - Se guarda la direccion usada
                        objError = CEmailsData.GuardarValor(Me.txtEmail.Text)
                        If objError.MsgBoxError Then
                            Return
                        End If

                        MsgBox("Envío concluido satisfactoriamente!")
                        Me.CerrarForm(DialogResult.OK)

                    End If
                    Return

                Catch ex As Exception
                    MsgBox(ex.Message)
                    Return
                Finally
                    ' The RAS object is disposed whether sending worked, returned early or threw.
                    If Not rasConn Is Nothing Then
                        rasConn.Dispose()
                        rasConn = Nothing
                    End If
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' iNumConexiones is the total reported by CRas, so the last call leaves m_iNumConexiones at
    ''' that total. Every name is added to m_objConexiones.
    ''' </summary>
    Protected Sub evEnumConnection(ByVal iConexion As Integer, ByVal iNumConexiones As Integer, ByVal strConnection As String)
        m_iNumConexiones = iNumConexiones
        m_objConexiones.Add(strConnection)
    End Sub

    ''' <summary>
    ''' Maximum is set before Value so the new step can lie in the new range. DoEvents lets the bar
    ''' and label repaint during the send. Any exception, such as a step above the total, is
    ''' swallowed.
    ''' </summary>
    Protected Sub evProgreso(ByVal iStep As Integer, ByVal iTotal As Integer, ByVal strInfo As String)
        Try
            Me.ProgressBar1.Minimum = 0
            Me.ProgressBar1.Maximum = iTotal
            Me.ProgressBar1.Value = iStep
            Me.lblInfo.Text = strInfo
            Application.DoEvents()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Builds one XML document. A root "notas" element carries the time and the agent and company
    ''' fields. Under it goes one "NOC" element per note row, holding header fields copied by column
    ''' index. Under each NOC go "NOL" elements for that note's lines. strBody is set only when the
    ''' whole build succeeds, and the wait cursor is hidden on every exit.
    ''' </summary>
    Protected Function strMessageNotas(ByVal objCol As Collection, ByRef strBody As String) As IErrorDesc

        Dim objError As New CErrorDesc
        Dim tblNotasLinea As Tablas.Exportacion.CNotaLineaData
        Try
            tblNotasLinea = New Tablas.Exportacion.CNotaLineaData()
            ' The line file is opened once and reused for every note. The Finally block disposes
            ' it.
            objError = tblNotasLinea.AbrirFichero(True, System.IO.FileMode.OpenOrCreate)
            If objError.IsError Then
                Return objError
            End If

            Dim objDom As XmlDocument
            Dim elmNota As XmlElement
            Dim elmLinea As XmlElement

            objDom = New XmlDocument
            elmNota = objDom.CreateElement("notas")
            ' "hh" is the 12-hour clock and there is no AM/PM marker, so 15:30 is written as
            ' "03:30".
            elmNota.SetAttribute("fecha", Date.Now.ToString("dd/MMM/yyyy hh:mm"))
            elmNota.SetAttribute("c_COD_AGENTE", Tablas.Configuracion.CAgenteData.CodigoAgente)
            elmNota.SetAttribute("c_NOMBRE_AGENTE", Tablas.Configuracion.CAgenteData.NombreAgente)
            elmNota.SetAttribute("c_COD_EMPRESA", Tablas.Configuracion.CEmpresaData.CodigoEmpresa)
            elmNota.SetAttribute("c_NOMBRE_EMPRESA", Tablas.Configuracion.CEmpresaData.Empresa.Value(1))
            objDom.AppendChild(elmNota)

            Dim objRowFind As CFileRow
            Dim strNumero As String
            Dim strSerie As String

            For Each objRowFind In objCol
                strNumero = objRowFind.Value(1)
                strSerie = objRowFind.Value(2)

                'Actualizamos la imegen de la nota.
                Dim objItem As CListViewItem
                ' Marks every list item whose stored row has the same number (Value(1)) and series
                ' (Value(2)) as the note being added.
                For Each objItem In Me.lvwNotas.Items
                    If strNumero = CType(objItem.ItemData, CFileRow).Value(1) And _
                    strSerie = CType(objItem.ItemData, CFileRow).Value(2) Then
                        objItem.ImageIndex = 1
                    End If
                Next

                ' elmNota now points at the new NOC element instead of the root, so the lines
                ' below are appended to this note.
                elmNota = objDom.CreateElement("NOC")


                elmNota.SetAttribute("c_COD_CLIENTE", objRowFind.Value(0))
                elmNota.SetAttribute("c_NUM_NOTA", objRowFind.Value(1))
                elmNota.SetAttribute("c_COD_TIPO_NOTA", objRowFind.Value(2))
                elmNota.SetAttribute("c_NUM_PEDIDO", objRowFind.Value(4))
                elmNota.SetAttribute("c_SU_PEDIDO", objRowFind.Value(5))
                elmNota.SetAttribute("c_SU_PROVEEDOR", objRowFind.Value(6))
                elmNota.SetAttribute("c_DESC_1", objRowFind.Value(7))
                elmNota.SetAttribute("c_DESC_2", objRowFind.Value(8))
                elmNota.SetAttribute("c_DESC_3", objRowFind.Value(9))
                elmNota.SetAttribute("c_BRUTO_1", objRowFind.Value(10))
                elmNota.SetAttribute("c_BRUTO_2", objRowFind.Value(11))
                elmNota.SetAttribute("c_BRUTO_3", objRowFind.Value(12))
                elmNota.SetAttribute("c_BRUTO_4", objRowFind.Value(13))
                elmNota.SetAttribute("c_BRUTO_5", objRowFind.Value(14))
                elmNota.SetAttribute("c_BASE_IMPONIBLE_1", objRowFind.Value(15))
                elmNota.SetAttribute("c_BASE_IMPONIBLE_2", objRowFind.Value(16))
                elmNota.SetAttribute("c_BASE_IMPONIBLE_3", objRowFind.Value(17))
                elmNota.SetAttribute("c_BASE_IMPONIBLE_4", objRowFind.Value(18))
                elmNota.SetAttribute("c_BASE_IMPONIBLE_5", objRowFind.Value(19))
                elmNota.SetAttribute("c_IVA_1", objRowFind.Value(20))
                elmNota.SetAttribute("c_IVA_2", objRowFind.Value(21))
                elmNota.SetAttribute("c_IVA_3", objRowFind.Value(22))
                elmNota.SetAttribute("c_IVA_4", objRowFind.Value(23))
                elmNota.SetAttribute("c_IVA_5", objRowFind.Value(24))
                elmNota.SetAttribute("c_RECARGO_1", objRowFind.Value(25))
                elmNota.SetAttribute("c_RECARGO_2", objRowFind.Value(26))
                elmNota.SetAttribute("c_RECARGO_3", objRowFind.Value(27))
                elmNota.SetAttribute("c_RECARGO_4", objRowFind.Value(28))
                elmNota.SetAttribute("c_RECARGO_5", objRowFind.Value(29))
                elmNota.SetAttribute("c_IMPORTE", objRowFind.Value(32))
                elmNota.SetAttribute("c_COBRADO", objRowFind.Value(33))
                elmNota.SetAttribute("c_COD_FORMA_PAGO_1", objRowFind.Value(34))
                elmNota.SetAttribute("c_COD_FORMA_PAGO_2", objRowFind.Value(35))
                elmNota.SetAttribute("c_FECHA", objRowFind.Value(36))
                elmNota.SetAttribute("c_FECHA_ENTREGA", objRowFind.Value(37))
                elmNota.SetAttribute("c_REPARTIDOR", objRowFind.Value(38))

                elmNota.SetAttribute("c_OBSERVACIONES", objRowFind.Value(41))

                objDom.DocumentElement.AppendChild(elmNota)

                '-----------'
                ' LINEA NOC '
                '-----------'

                ' - Se recuperan las lineas de la nota  '
                strNumero = objRowFind.Value(1)
                strSerie = objRowFind.Value(2)
                ' The search text is the note number followed by the series. For example, number
                ' "00012" and series "A" give "00012A".
                Dim objBusq As New Database.Busqueda.CBusquedaTexto(0, 11)
                objBusq.TextoABuscar = strNumero & strSerie

                Dim objLineRow As CFileRow
                ' The sequential search gives the first matching line. Its Posicion is where the
                ' forward read below begins.
                objError = tblNotasLinea.BusquedaSecuencial(objBusq, objLineRow, True)
                If objError.IsError Then
                    Return objError
                Else
                    Dim iPos As Integer = objLineRow.Posicion
                    ' Reads consecutive rows from the first match onward. The first row whose
                    ' number or series differs is set to Nothing, which ends the loop. This only
                    ' collects every line of a note when the file keeps a note's lines next to
                    ' each other.
                    Do
                        objError = tblNotasLinea.LeerAleatorio(iPos, objLineRow)
                        If objError.IsError Then
                            Return objError
                        End If
                        If Not objLineRow Is Nothing Then
                            If objLineRow.Value(0) <> strNumero Or _
                             objLineRow.Value(1) <> strSerie Then
                                objLineRow = Nothing
                            Else
                                ' - Se crea el elemento de la linea. ' 
                                elmLinea = objDom.CreateElement("NOL")

                                elmLinea.SetAttribute("c_COD_ARTICULO", objLineRow.Value(2))
                                elmLinea.SetAttribute("c_PRECIO", objLineRow.Value(3))
                                elmLinea.SetAttribute("c_DESC_1", objLineRow.Value(4))
                                elmLinea.SetAttribute("c_DESC_2", objLineRow.Value(5))
                                elmLinea.SetAttribute("c_DESC_3", objLineRow.Value(6))
                                elmLinea.SetAttribute("c_UNIDADES_1", objLineRow.Value(7))
                                elmLinea.SetAttribute("c_UNIDADES_2", objLineRow.Value(8))
                                elmLinea.SetAttribute("c_UNIDADES_3", objLineRow.Value(9))
                                elmLinea.SetAttribute("c_COD_TIPO_LINEA", objLineRow.Value(10))
                                elmLinea.SetAttribute("c_COD_TIPO_IVA", objLineRow.Value(11))
                                elmLinea.SetAttribute("c_OBSERVACIONES", objLineRow.Value(19))

                                ' - Se inserta la linea en la nota ' 
                                elmNota.AppendChild(elmLinea)

                            End If
                        End If
                        iPos += 1
                    Loop While objLineRow IsNot Nothing
                End If

            Next

            ' OuterXml gives the whole document as one string with no XML declaration, since none
            ' was added.
            strBody = objDom.OuterXml

        Catch ex As Exception
            ' A failure in any note drops the whole body: strBody keeps its incoming value and the
            ' published error is returned.
            objError.Publish(ex, Nothing)
        Finally
            If Not tblNotasLinea Is Nothing Then
                tblNotasLinea.Dispose()
                tblNotasLinea = Nothing
            End If
            'Cerramos el cursor de espera.
            CWaitCursor.ShowWaitCursor(False)
        End Try

        Return objError
    End Function

    ''' <summary>
    ''' Copies the trimmed item data of the chosen stored address into the address box, where
    ''' EnviarNotas will read it.
    ''' </summary>
    Private Sub cmbEmails_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmails.SelectedIndexChanged
        Dim objConfig As CListItem = Me.cmbEmails.SelectedItem

        If objConfig IsNot Nothing Then
            Dim strValue As String = objConfig.m_ItemData
            strValue = strValue.Trim
            Me.txtEmail.Text = strValue
        End If
    End Sub

    Private Sub mnuVaciarLista_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVaciarLista.Click
        Dim objError As New CErrorDesc
        ' The address file is deleted only after a Yes answer. The drop-down is cleared only if
        ' BorrarFichero reports no error, so on failure the list still shows what is on disk.
        If MsgBox("¿Esta seguro de que quiere borrar la lista de direcciones email.?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            Dim tblEmails As New CEmailsData
            objError = tblEmails.BorrarFichero()
            If Not objError.MsgBoxError Then
                Me.cmbEmails.Items.Clear()
            End If
        End If
    End Sub
End Class
