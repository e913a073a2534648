' Shows a registration prompt and collects the user's details, then e-mails them as XML to a
' configured account and stores the registered flag. MostrarFormulario reads the stored
' configuration and opens the form modally only when the user is not registered and more than ten
' days separate now from the stored start date. Both pages are built inside this one form:
' MostrarControlesAviso and MostrarControlesRegistro dispose whatever controls exist and recreate
' them, so the shared control fields always refer to the current page. The data page lists RAS
' entries in a combo, and Aceptar validates the fields, reuses or dials a connection, builds the
' XML body and sends it with progress reported to the form.
Imports PocketPC.Intersoft.Reportes
Imports PocketPC.Intersoft.Controls
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.NET
Imports PocketPC.Intersoft.Tools.PocketPC
Imports PocketPC.Intersoft.NET.SMTP
Imports PocketPC.Intersoft.Crypto.Licencia
Imports PocketPC.Intersoft.Database.Tablas.Configuracion

Imports System.Text.RegularExpressions

Public Class frmRegistro

    ''' <summary>
    ''' Mode passed to the constructor and to MostrarFormulario, which forwards it unchanged.
    ''' </summary>
    Public Enum eModoFormulario
        eAviso
        eRegistro
    End Enum

    '******************[ Interface ]*************************************
#Region "Interface"
    ''' <summary>
    ''' Set once in the constructor and kept for the form's lifetime.
    ''' </summary>
    Protected m_eModo As eModoFormulario
#End Region

	''' <summary>
	''' Stores the mode before InitializeComponent builds the designer layout; the page methods
	''' below later replace that layout.
	''' </summary>
	Public Sub New(ByVal modo As eModoFormulario)
		MyBase.New()

		m_eModo = modo
		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
	End Sub

#Region "Wizards Pattern"

    ''' <summary>
    ''' Builds the notice page: a heading, the list of advantages and two buttons, one to switch to
    ''' the data page and one to postpone.
    ''' </summary>
    Protected Function MostrarControlesAviso()
        'Borrar controles antiguos
        Dim oCtrl As Control
        ' Runs from the last index down because disposing a control removes it from its parent's
        ' Controls collection, and a forward loop would skip every other control.
        For iCtrl As Integer = Me.Controls.Count - 1 To 0 Step -1
            oCtrl = Me.Controls(iCtrl)
            oCtrl.Dispose()
            oCtrl = Nothing
        Next
        ' Empties the collection of any entries still left after the disposals.
        Me.Controls.Clear()

        'Crear los nuevos
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label

        ' These fields carry Handles clauses, so assigning new instances moves the Click handlers
        ' onto the new buttons under VB's WithEvents rules; without the assignment the handlers
        ' would stay on the disposed buttons.
        Me.cmdRegistrarMasTarde = New System.Windows.Forms.Button
        Me.cmdRegistrar = New System.Windows.Forms.Button

        'Las propiedades de los objetos 
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(8, 10)
        Me.Label1.Size = New System.Drawing.Size(216, 20)
        Me.Label1.Text = "Registrese ahora mismo..."

        Me.Label2.Location = New System.Drawing.Point(8, 40)
        Me.Label2.Size = New System.Drawing.Size(216, 32)
        Me.Label2.Text = "Y podrá disfrutar de innumerables ventajas tales como:"

        Me.Label3.Location = New System.Drawing.Point(24, 72)
        Me.Label3.Size = New System.Drawing.Size(200, 32)
        Me.Label3.Text = "- Acceso a los foros de soporte en: http://www.foros-soporte.example"

        Me.Label4.Location = New System.Drawing.Point(24, 104)
        Me.Label4.Size = New System.Drawing.Size(200, 32)
        Me.Label4.Text = "- Notificación automática de nuevas versiones de Brivilia."

        Me.Label5.Location = New System.Drawing.Point(24, 136)
        Me.Label5.Size = New System.Drawing.Size(200, 16)
        Me.Label5.Text = "- etc. , etc."

        Me.cmdRegistrar.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.cmdRegistrar.Location = New System.Drawing.Point(24, 164)
        Me.cmdRegistrar.Size = New System.Drawing.Size(184, 30)
        Me.cmdRegistrar.Text = "Registrar"

        ' Placed well below the Registrar button, near the bottom of the 240 by 295 client area
        ' set next.
        Me.cmdRegistrarMasTarde.Location = New System.Drawing.Point(24, 240)
        Me.cmdRegistrarMasTarde.Size = New System.Drawing.Size(184, 20)
        Me.cmdRegistrarMasTarde.Text = "Recordar mas tarde..."

        'Dimensiones del formulario
        Me.ClientSize = New System.Drawing.Size(240, 295)

        'Añadir los controles
        Me.Controls.Add(Me.cmdRegistrarMasTarde)
        ' Adding order only fixes z-order and tab order; the positions come from the Location
        ' values above.
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.cmdRegistrar)

        Me.Text = "Registro"

    End Function

    ''' <summary>
    ''' Builds the data page: four text fields, a connection combo, a status label, a progress bar
    ''' and an Aceptar/Cancelar menu, then fills the combo.
    ''' </summary>
    Protected Function MostrarControlesRegistro()
        'Borrar controles antiguos
        Dim oCtrl As Control
        For iCtrl As Integer = Me.Controls.Count - 1 To 0 Step -1
            oCtrl = Me.Controls(iCtrl)
            oCtrl.Dispose()
            oCtrl = Nothing
        Next
        Me.Controls.Clear()

        'Crear los nuevos
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtNombre = New System.Windows.Forms.TextBox
        Me.txtEmpresa = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtTelefono = New System.Windows.Forms.TextBox
        Me.txtEmail = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        ' Only this page creates a menu; the notice page relies on its two buttons instead.
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuAceptar = New System.Windows.Forms.MenuItem
        Me.mnuCancelar = New System.Windows.Forms.MenuItem
        Me.cmbConexion = New System.Windows.Forms.ComboBox
        Me.lblInfo = New System.Windows.Forms.Label
        Me.prgBar = New System.Windows.Forms.ProgressBar

        Me.Label1.Location = New System.Drawing.Point(8, 22)
        Me.Label1.Size = New System.Drawing.Size(216, 16)
        Me.Label1.Text = "Por favor, rellene los datos:"

        Me.Label2.Location = New System.Drawing.Point(24, 44)
        Me.Label2.Size = New System.Drawing.Size(56, 16)
        Me.Label2.Text = "Nombre:"

        Me.txtNombre.Location = New System.Drawing.Point(80, 44)
        Me.txtNombre.Size = New System.Drawing.Size(136, 20)
        Me.txtNombre.Text = ""

        Me.Label3.Location = New System.Drawing.Point(24, 66)
        Me.Label3.Size = New System.Drawing.Size(56, 16)
        Me.Label3.Text = "Empresa:"

        Me.txtEmpresa.Location = New System.Drawing.Point(80, 66)
        Me.txtEmpresa.Size = New System.Drawing.Size(136, 20)
        Me.txtEmpresa.Text = ""

        Me.Label4.Location = New System.Drawing.Point(24, 88)
        Me.Label4.Size = New System.Drawing.Size(56, 16)
        Me.Label4.Text = "Telefóno:"

        Me.txtTelefono.Location = New System.Drawing.Point(80, 88)
        Me.txtTelefono.Size = New System.Drawing.Size(136, 20)
        Me.txtTelefono.Text = ""

        Me.Label5.Location = New System.Drawing.Point(24, 110)
        Me.Label5.Size = New System.Drawing.Size(56, 16)
        Me.Label5.Text = "Email:"

        Me.txtEmail.Location = New System.Drawing.Point(80, 110)
        Me.txtEmail.Size = New System.Drawing.Size(136, 20)
        Me.txtEmail.Text = ""

        Me.Label6.Location = New System.Drawing.Point(8, 144)
        Me.Label6.Size = New System.Drawing.Size(208, 30)
        Me.Label6.Text = "Enviar los datos utilizando la siguiente conexión:"

        Me.MainMenu1.MenuItems.Add(Me.mnuAceptar)
        Me.MainMenu1.MenuItems.Add(Me.mnuCancelar)
        Me.mnuAceptar.Text = "Aceptar"
        Me.mnuCancelar.Text = "Cancelar"

        Me.cmbConexion.Location = New System.Drawing.Point(32, 186)
        ' DropDownList restricts the choice to items placed in the list, so the selected item is
        ' always a CListItem added by ActualizarListaRas or evEnumEntries.
        Me.cmbConexion.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cmbConexion.Size = New System.Drawing.Size(128, 20)

        ' lblInfo and prgBar stay empty until evProgreso updates them while the mail is being
        ' sent.
        Me.lblInfo.Location = New System.Drawing.Point(8, 218)
        Me.lblInfo.Size = New System.Drawing.Size(224, 20)
        Me.lblInfo.Text = ""

        Me.prgBar.Location = New System.Drawing.Point(8, 240)
        Me.prgBar.Size = New System.Drawing.Size(224, 30)

        Me.ClientSize = New System.Drawing.Size(240, 318)
        Me.Controls.Add(cmbConexion)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtNombre)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtEmpresa)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtTelefono)
        Me.Controls.Add(Me.txtEmail)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.prgBar)

        ' Attaching the menu here makes Aceptar and Cancelar reachable only once the data page
        ' exists.
        Me.Menu = Me.MainMenu1
        Me.Text = "Registro"

        ' Filled only after all controls exist, because the enumeration callbacks add items to
        ' cmbConexion.
        Call ActualizarListaRas()
    End Function

    ''' <summary>
    ''' Rebuilds the connection list: one fixed entry with empty item data, followed by one entry
    ''' per RAS phone-book entry reported by CRas.
    ''' </summary>
    Private Sub ActualizarListaRas()
        '****************[ Declaraciones ]************************************
        'Locales
        '*********************************************************************
        Dim oRas As New CRas
        Dim oListItem As CListItem

        Me.cmbConexion.Items.Clear()
        ' The empty item data is what mnuAceptar reads as "do not dial", which sends it down the
        ' ActiveSync path.
        oListItem = New CListItem(Me.Traducir("<Sin Conexion>"), "")
        Me.cmbConexion.Items.Add(oListItem)

        ' The handler is attached only for the duration of EnumerarEntries, so only entries raised
        ' during that call reach the combo, and the CRas instance is released afterwards.
        AddHandler oRas.evEnumEntries, AddressOf Me.evEnumEntries
        oRas.EnumerarEntries()
        RemoveHandler oRas.evEnumEntries, AddressOf Me.evEnumEntries
        oRas.Dispose()

    End Sub

    ''' <summary>
    ''' Callback for each RAS entry; it uses only strEntry, and the index and total are ignored.
    ''' </summary>
    Public Sub evEnumEntries(ByVal iEntry As Integer, ByVal iNumEntries As Integer, ByVal strEntry As String)
        '****************[ Declaraciones ]************************************
        'Locales
        '*********************************************************************
        Dim oListItem As CListItem
        Dim oErrDesc As New CErrorDesc

        '******************[ Asignaciones ]*************************************
        'Locales
        '*********************************************************************
        ' CRas reports an empty phone book as one empty entry, which is skipped too.
        If strEntry <> "" AndAlso (strEntry.Substring(0, 1) <> "`" And Asc(strEntry.Substring(0, 1)) <> 0) Then
            ' Each accepted entry name serves as both display text and item data, so mnuAceptar
            ' later dials it by that same name; for example, an entry that starts with a backtick
            ' never appears in the list.
            oListItem = New CListItem(strEntry, strEntry)
            Me.cmbConexion.Items.Add(oListItem)
            ' The comparison is case-insensitive against one fixed name, and a match becomes the
            ' preselected item; with no match, nothing is selected.
            If strEntry.ToUpper = "AMENA GPRS" Then
                Me.cmbConexion.SelectedItem = oListItem
            End If
        End If
    End Sub

#End Region

#Region "Handlers"
    ''' <summary>
    ''' Switches the form from the notice page to the data page in place, without opening a new
    ''' form.
    ''' </summary>
    Private Sub cmdRegistrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRegistrar.Click
        Call MostrarControlesRegistro()
    End Sub

    ''' <summary>
    ''' Submits the registration. It validates the input, secures a network path, builds and sends
    ''' the mail, then marks the user as registered and closes the form. Each failure shows a
    ''' message and returns with the form still open.
    ''' </summary>
    Private Sub mnuAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
        '****************[ Declaraciones ]************************************
        'Locales
        '*********************************************************************
        Dim oErrDesc As New CErrorDesc
        Dim oCListItem As CListItem
        Dim regEx As Regex


        ' The checks run in on-screen order, and the first empty field gets the focus, so the user
        ' fixes one field at a time.
        If Me.txtNombre.Text.Length = 0 Then
            Me.txtNombre.Focus()
            MsgBox("Por favor, rellene con un nombre")
            Return
        End If
        If Me.txtEmpresa.Text.Length = 0 Then
            Me.txtEmpresa.Focus()
            MsgBox("Por favor, rellene con una empresa")
            Return
        End If
        If Me.txtTelefono.Text.Length = 0 Then
            Me.txtTelefono.Focus()
            MsgBox("Por favor, rellene con un telefono")
            Return
        End If
        If Me.txtEmail.Text.Length = 0 Then
            Me.txtEmail.Focus()
            MsgBox("Por favor, rellene una direccion de correo electronico")
            Return
        End If
        regEx = New Regex("^([a-zA-Z0-9_\-])([a-zA-Z0-9_\-\.]*)@(\[((25[0-5]|2[0-4][0-9]|1[0-9][0-9]|[1-9][0-9]|[0-9])\.){3}|((([a-zA-Z0-9\-]+)\.)+))([a-zA-Z]{2,}|(25[0-5]|2[0-4][0-9]|1[0-9][0-9]|[1-9][0-9]|[0-9])\])$")
        If Not regEx.IsMatch(Me.txtEmail.Text) Then
            Me.txtEmail.Focus()
            MsgBox("La direccion de correo introducida no es correcta")
            Return
        End If
        ' Any answer other than Yes returns the focus to the e-mail box and stops before any
        ' connection is attempted.
        If MsgBox(String.Format("Su dirección de correo electronico es: '{0}'?" + vbNewLine + _
            "En este dirección recibira información relacionada con su registro." + vbNewLine + _
                "Es importante que este correctamente introducida.", Me.txtEmail.Text), MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
            Me.txtEmail.Focus()
            Return
        End If

        Dim oRas As CRas
        Dim strRas As String

        Try
            ' No selection counts the same as the fixed first item: strRas is empty.
            If Not Me.cmbConexion.SelectedItem Is Nothing Then
                oCListItem = Me.cmbConexion.SelectedItem
                strRas = oCListItem.m_ItemData
            Else
                strRas = ""
            End If
            ' With no RAS entry chosen, the code only reminds the user about ActiveSync and still
            ' goes on to send the mail over whatever link exists.
            If strRas.Length = 0 Then
                MsgBox("Asegurese de que tiene el terminal conectado por ActiveSync" + vbNewLine + _
                        "a un ordenador conectado, a su vez, a Internet")
            Else
                oRas = New CRas
                ' The collection and the counter are reset before each enumeration, so if no
                ' connection is reported, m_iNumConexiones stays 0 and the code dials.
                m_objConexiones = New Collection
                m_iNumConexiones = 0
                AddHandler oRas.evEnumConnection, AddressOf Me.evEnumConnection
                oRas.EnumerarConexiones()
                RemoveHandler oRas.evEnumConnection, AddressOf Me.evEnumConnection

                ' Only the first active connection is compared. If its name matches the chosen
                ' entry case-insensitively, the loop ends and the existing link is reused without
                ' dialing; otherwise the user is told to disconnect and the method returns.
                If m_iNumConexiones > 0 Then
                    'El dispositivo ya esta conectado

                    Dim strConnMsg As String
                    Dim strConnActive As String

                    For Each strConnActive In m_objConexiones
                        If strConnActive.ToUpper = strRas.ToUpper Then
                            Exit For
                        Else
                            'Informar del problema
                            strConnMsg = CIdiomaData.TRANS("El dispositivo ya esta conectado") & vbNewLine
                            strConnMsg &= String.Format(CIdiomaData.TRANS("Utilizando la siguiente conexion: '{0}'"), strConnActive) & vbNewLine
                            strConnMsg &= CIdiomaData.TRANS("Es aconsejable desconectarla primero")
                            MsgBox(strConnMsg)
                            Return
                        End If

                    Next
                Else
                    ' Dials the chosen entry by name, reached only when no active connection was
                    ' reported.
                    oRas.Llamar(strRas)
                End If
            End If


            Dim strBody As String
            ' A failure here, such as a licence that cannot be loaded, is shown to the user, and
            ' the method returns before any mail is sent.
            oErrDesc = strMessageRegistro(Me.txtNombre.Text, Me.txtEmpresa.Text, Me.txtTelefono.Text, Me.txtEmail.Text, strBody)
            If oErrDesc.MsgBoxError Then Return

            Dim strMailAddress As String = ""
            ' Both the destination account and the SMTP server come from stored configuration and
            ' are read only after the body has been built.
            oErrDesc = CDatosConfigData.GetCuentaEmailRegistro(strMailAddress)
            If oErrDesc.MsgBoxError Then Return

            Dim strSMTPSrv As String = ""
            oErrDesc = CDatosConfigData.GetServidorSMTP(strSMTPSrv)
            If oErrDesc.MsgBoxError Then Return

            ' evProgreso is passed as the progress callback, so the bar and the label update
            ' during the send.
            oErrDesc = SMTPConnection.SendMail(strSMTPSrv, 0, Me.txtEmail.Text, strMailAddress, "[Registro]", _
                                                            strBody, AddressOf Me.evProgreso, False)
            If oErrDesc.MsgBoxError Then Return

            'Actualizar indicando que ya está registrado
            oErrDesc = CDatosConfigData.SetRegistrado(CInt(True))
            ' CInt(True) is -1 in VB, so the flag is stored as -1; MostrarFormulario reads it back
            ' through GetRegistrado and skips the form.
            If oErrDesc.MsgBoxError Then Return

            MsgBox("Muchas gracias por registrarse!" + vbNewLine + _
                    "En breve recibira por email toda la información necesaria" & _
                    " para disfrutar de las ventajas de estar registrado")
            ' Reached only after the mail has been sent and the registered flag stored.
            Me.CerrarForm(DialogResult.OK)
        Catch exp As System.Exception
            ' Any unexpected exception is shown as a plain message, and the form stays open for a
            ' retry.
            MsgBox(exp.Message)
        Finally
            ' Runs on every exit path, including the early Returns inside the Try, so a CRas
            ' created for dialing is disposed.
            If Not oRas Is Nothing Then
                oRas.Dispose()
                oRas = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Names of active RAS connections, filled by evEnumConnection during EnumerarConexiones.
    ''' </summary>
    Protected m_objConexiones As Collection
    ''' <summary>
    ''' Last total reported by the callback, not a count of the calls received.
    ''' </summary>
    Protected m_iNumConexiones As Integer
    ''' <summary>
    ''' Stores the total on every call and appends the name, so after enumeration the collection
    ''' holds one name per callback.
    ''' </summary>
    Protected Sub evEnumConnection(ByVal iConexion As Integer, ByVal iNumConexiones As Integer, ByVal strConnection As String)
        m_iNumConexiones = iNumConexiones
        m_objConexiones.Add(strConnection)
    End Sub

    ''' <summary>
    ''' Builds a &lt;registro&gt; document with one &lt;dato key valor&gt; child per field,
    ''' including licence data and every CBriviliaProperties entry. The XML goes back in strBody.
    ''' </summary>
    Protected Function strMessageRegistro(ByVal strNombre As String, ByVal strEmpresa As String, ByVal strTelefono As String, ByVal strEmail As String, ByRef strBody As String) As IErrorDesc
        '****************[ Declaraciones ]************************************
        'Locales
        '*********************************************************************
        Dim oErrDesc As New CErrorDesc
        Dim strEquipo As String
        Dim strLicencia As String

        Dim strSerie As String
        Dim dateLimit As DateTime
        Dim iNumDelVolumen As Integer

        Dim oXMLDoc As Xml.XmlDocument
        Dim oXMLElements As Xml.XmlElement
        Dim oSettings As CBriviliaProperties

        ' The licence is loaded first, so a licence error returns before any XML is built and
        ' leaves strBody unassigned.
        oErrDesc = CLicencia.CargarLicencia(CLicencia.LicFilePath, iNumDelVolumen, strLicencia, strEquipo, dateLimit, strSerie)
        If oErrDesc.IsError Then Return oErrDesc

        oXMLDoc = New Xml.XmlDocument
        oXMLElements = oXMLDoc.CreateElement("registro")
        ' The timestamp uses a 12-hour "hh", so the attribute carries no AM/PM marker.
        oXMLElements.SetAttribute("fecha", Date.Now.ToString("dd/MMM/yyyy hh:mm"))
        oXMLDoc.AppendChild(oXMLElements)

        ' Each field becomes its own element under the root, with the field name in "key" and the
        ' text in "valor"; user text is escaped by the XML writer.
        oXMLElements = oXMLDoc.CreateElement("dato")
        oXMLElements.SetAttribute("key", "nombre")
        oXMLElements.SetAttribute("valor", strNombre)
        oXMLDoc.DocumentElement.AppendChild(oXMLElements)

        oXMLElements = oXMLDoc.CreateElement("dato")
        oXMLElements.SetAttribute("key", "empresa")
        oXMLElements.SetAttribute("valor", strEmpresa)
        oXMLDoc.DocumentElement.AppendChild(oXMLElements)

        oXMLElements = oXMLDoc.CreateElement("dato")
        oXMLElements.SetAttribute("key", "telefono")
        oXMLElements.SetAttribute("valor", strTelefono)
        oXMLDoc.DocumentElement.AppendChild(oXMLElements)

        oXMLElements = oXMLDoc.CreateElement("dato")
        oXMLElements.SetAttribute("key", "email")
        oXMLElements.SetAttribute("valor", strEmail)
        oXMLDoc.DocumentElement.AppendChild(oXMLElements)

        oXMLElements = oXMLDoc.CreateElement("dato")
        oXMLElements.SetAttribute("key", "num_vol")
        oXMLElements.SetAttribute("valor", iNumDelVolumen.ToString)
        oXMLDoc.DocumentElement.AppendChild(oXMLElements)

        oXMLElements = oXMLDoc.CreateElement("dato")
        oXMLElements.SetAttribute("key", "cod_licencia")
        oXMLElements.SetAttribute("valor", strLicencia)
        oXMLDoc.DocumentElement.AppendChild(oXMLElements)

        oXMLElements = oXMLDoc.CreateElement("dato")
        oXMLElements.SetAttribute("key", "cod_equipo")
        oXMLElements.SetAttribute("valor", strEquipo)
        oXMLDoc.DocumentElement.AppendChild(oXMLElements)


        oXMLElements = oXMLDoc.CreateElement("dato")
        oXMLElements.SetAttribute("key", "fecha_limite")
        ' Uses the same format as the root's fecha attribute.
        oXMLElements.SetAttribute("valor", dateLimit.ToString("dd/MMM/yyyy hh:mm"))
        oXMLDoc.DocumentElement.AppendChild(oXMLElements)

        oXMLElements = oXMLDoc.CreateElement("dato")
        oXMLElements.SetAttribute("key", "serie")
        oXMLElements.SetAttribute("valor", strSerie)
        oXMLDoc.DocumentElement.AppendChild(oXMLElements)

        ' Setting keys are written after the fixed fields, so a setting key that equals a fixed
        ' one such as "email" produces a second dato with the same key.
        oSettings = New CBriviliaProperties
        Dim strSettingKey As String
        For Each strSettingKey In oSettings.Properties.Keys
            oXMLElements = oXMLDoc.CreateElement("dato")
            oXMLElements.SetAttribute("key", strSettingKey)
            oXMLElements.SetAttribute("valor", oSettings.Properties.Item(strSettingKey))
            oXMLDoc.DocumentElement.AppendChild(oXMLElements)
        Next


        ' OuterXml serializes the whole document without an XML declaration, since none was added.
        strBody = oXMLDoc.OuterXml

        Return oErrDesc
    End Function

    ''' <summary>
    ''' Progress callback used by SendMail. It rescales the bar to 0..iTotal each time and shows
    ''' strInfo in the status label.
    ''' </summary>
    Protected Sub evProgreso(ByVal iStep As Integer, ByVal iTotal As Integer, ByVal strInfo As String)
        Try
            Me.prgBar.Minimum = 0
            Me.prgBar.Maximum = iTotal
            Me.prgBar.Value = iStep
            Me.lblInfo.Text = strInfo
            ' Pumps pending messages so the bar and label repaint while the send runs on the UI
            ' thread; any exception, such as a step outside the range, is discarded.
            Application.DoEvents()
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' One handler serves all four text boxes and shows the soft keyboard whenever any of them
    ''' gains the focus.
    ''' </summary>
    Private Sub txtEmail_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNombre.GotFocus, txtEmpresa.GotFocus, txtTelefono.GotFocus, txtEmail.GotFocus
        PocketPC.Intersoft.Tools.PocketPC.InputPanel.ShowInputPanel(True)
    End Sub

    ''' <summary>
    ''' Hides the soft keyboard when a field loses the focus; moving between fields hides it and the
    ''' next GotFocus shows it again.
    ''' </summary>
    Private Sub txtEmail_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNombre.LostFocus, txtEmpresa.LostFocus, txtTelefono.LostFocus, txtEmail.LostFocus
        PocketPC.Intersoft.Tools.PocketPC.InputPanel.ShowInputPanel(False)
    End Sub

    ''' <summary>
    ''' Postpones the registration by storing the current time and closing the form with OK.
    ''' </summary>
    Private Sub cmdRegistrarMasTarde_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRegistrarMasTarde.Click
        '****************[ Declaraciones ]************************************
        'Locales
        '*********************************************************************
        Dim oErrDesc As New CErrorDesc

        'Indicar nueva fecha
        oErrDesc = CDatosConfigData.SetFechaFinRegistro(Date.Now)
        ' If the date cannot be stored, the error is shown and the form stays open.
        If oErrDesc.MsgBoxError Then Return

        ' Closes with OK, the same result as a successful registration, so the result alone does
        ' not tell the caller which path was taken.
        Me.CerrarForm(DialogResult.OK)
    End Sub

    ''' <summary>
    ''' Entry point for callers. It returns without showing anything when the user is already
    ''' registered or is still within the ten-day window, and it returns any configuration error
    ''' without showing a message.
    ''' </summary>
    Public Overloads Shared Function MostrarFormulario(ByVal frmParent As Form, _
                                                       ByVal modo As frmRegistro.eModoFormulario) As PocketPC.Intersoft.Errors.CErrorDesc
        '****************[ Declaraciones ]************************************
        'Locales
        '*********************************************************************
        Dim oErrDesc As New CErrorDesc
        Dim boolYaRegistrado As Boolean
        Dim datePrimerRegistro As Date
        Dim oSpanDias As TimeSpan
        Dim oRegistro As frmRegistro

        Try
            'Si ya tiene registro
            oErrDesc = CDatosConfigData.GetRegistrado(boolYaRegistrado)
            If oErrDesc.IsError Then Return oErrDesc
            ' A registered user gets the unchanged, error-free descriptor back.
            If boolYaRegistrado Then Return oErrDesc

            'Ver fecha de ultimo registro
            oErrDesc = CDatosConfigData.GetFechaInicioRegistro(datePrimerRegistro)
            If oErrDesc.IsError Then Return oErrDesc

            oSpanDias = Date.Now.Subtract(datePrimerRegistro)
            ' Math.Abs also treats a start date in the future as recent. For example, a date 5
            ' days ago or 8 days ahead suppresses the form, while one 11 days ago shows it.
            If Math.Abs(oSpanDias.Days) <= 10 Then Return oErrDesc

            oRegistro = New frmRegistro(modo)
            ' The form is shown over frmParent with the second argument True, and its result is
            ' not read here.
            oRegistro.MostrarForm(frmParent, True)

        Catch exp As System.Exception
            ' Exceptions are recorded in the returned descriptor instead of being rethrown to the
            ' caller.
            oErrDesc.Publish(exp, Nothing)
        End Try
        Return oErrDesc
    End Function

    ''' <summary>
    ''' Cancel also closes with OK and stores nothing, so the next call to MostrarFormulario decides
    ''' again from the unchanged dates.
    ''' </summary>
    Private Sub mnuCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click
        Me.CerrarForm(DialogResult.OK)
    End Sub
#End Region

End Class
