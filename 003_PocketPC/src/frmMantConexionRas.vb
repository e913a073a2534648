' Lets the user choose a RAS dial-up entry for an FTP server record, shows that entry's settings,
' and saves the choice back into the record. Inicializar must run first: it stores the record,
' raises the loading flag and fills the combo through the evEnumEntries callback. The callback
' selects the stored entry itself, because the selection-change handler ignores changes while
' loading. FillConexionData fills the detail boxes. mnuAceptar_Click writes the choice into the
' same row and saves it, and ExitSeleccion tells the caller whether that save succeeded.
#Region " Imports "
Imports System.IO
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database
Imports PocketPC.Intersoft.NET
Imports PocketPC.Intersoft.Controls
Imports PocketPC.Intersoft.Errors
#End Region

Partial Public Class frmMantConexionRas
    Inherits frmBase

#Region " Enumeraciones "
    Public Enum eExitSeleccion
        c_ES_CANCEL = 0
        c_ES_OK     = 1
    End Enum
#End Region

#Region " Miembros "
    ''' <summary>
    ''' Starts as cancel, and only a successful save in mnuAceptar_Click sets OK, so any other way
    ''' of closing reports cancel.
    ''' </summary>
    Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL
    ''' <summary>
    ''' Column 1 holds the server name that is shown, and column 8 holds the RAS entry name that
    ''' this form reads and overwrites in place.
    ''' </summary>
    Protected m_drServidor  As CFileRow
    ''' <summary>
    ''' Set only while Inicializar runs, so the combo's change handler skips the selections the code
    ''' makes itself.
    ''' </summary>
    Protected m_bLoading    As Boolean
#End Region

#Region " Constructor "
    Public Sub New()
        MyBase.New()

        InitializeComponent()
        InicializarDisposicionControles()
        Traducir(mnuAceptar, "Aceptar")
        Traducir(mnuCancelar, "Cancelar")
        Traducir(Label1, "Conexion RAS:")
        Traducir(Label2, "Servidor FTP:")
        Traducir(Label3, "Usuario:")
        Traducir(Label4, "Telefono:")
        Traducir(Label5, "Country C.:")
        Traducir(Label6, "Area C.:")
        Traducir(Label7, "Dispositivo:")
        Traducir(Label8, "Dominio:")
        Traducir(Me, "Mantenimiento de Conexiones")
    End Sub
#End Region

#Region " Interface Publica "
    Public ReadOnly Property ExitSeleccion() As eExitSeleccion
        Get
            Return m_ExitSeleccion
        End Get
    End Property


    ''' <summary>
    ''' Returns False only if clearing the details for an empty stored name fails, or if an
    ''' exception is raised.
    ''' </summary>
    Public Overloads Function Inicializar(ByVal drServidorFTP As CFileRow) As Boolean
        Dim cError         As New CErrorDesc
        Dim ciConexion     As CListItem
        Dim strConexionRas As String
        Dim ciRas          As New CRas

        Try
            Me.m_bLoading = True
            Me.m_drServidor = drServidorFTP
            Me.txtServidorFTP.Text = CType(drServidorFTP.Value(1), String).Trim
            strConexionRas = CType(drServidorFTP.Value(8), String).Trim

            ' The first item carries empty data, so accepting it stores an empty string in column
            ' 8.
            ciConexion = New CListItem(Traducir("<Sin conexion>"), "")
            Me.cmbConexionesRAS.Items.Add(ciConexion)

            ' When a name is stored, selection is deferred to evEnumEntries; if no enumerated
            ' entry matches it, no item is selected here.
            If strConexionRas.Length = 0 Then
                Me.cmbConexionesRAS.SelectedItem = ciConexion
                cError = FillConexionData("")
                If cError.MsgBoxError Then
                    Return False
                End If
            End If

            ' The handler is attached only around the enumeration, so entries reported by a later
            ' enumeration do not reach this form.
            AddHandler ciRas.evEnumEntries, AddressOf evEnumEntries
            ciRas.EnumerarEntries()
            RemoveHandler ciRas.evEnumEntries, AddressOf evEnumEntries

            Return True

        Catch ex As Exception
            cError.Publish(ex)
            cError.MsgBoxError()
            Return False
        Finally
            ' The flag is reset even after a failure, so later user selections refresh the
            ' details.
            Me.m_bLoading = False
        End Try
    End Function


    ''' <summary>
    ''' Called once per RAS entry and reads m_drServidor, which Inicializar must already have set;
    ''' iEntry and iNumEntries are not used.
    ''' </summary>
    Public Sub evEnumEntries(ByVal iEntry As Integer, ByVal iNumEntries As Integer, ByVal strEntry As String)
        Dim cError         As New CErrorDesc
        Dim ciConexion     As CListItem
        Dim strConexionRas As String

        strConexionRas = CType(m_drServidor.Value(8), String).Trim
        ' Entries whose first character is a backtick or a NUL character are not listed.
        If strEntry.Substring(0, 1) <> "`" And Asc(strEntry.Substring(0, 1)) <> 0 Then
            ciConexion = New CListItem(strEntry, strEntry)
            Me.cmbConexionesRAS.Items.Add(ciConexion)
            ' An exact match against the trimmed stored name; the details are filled here because
            ' m_bLoading suppresses the change handler.
            If strConexionRas = strEntry Then
                Me.cmbConexionesRAS.SelectedItem = ciConexion
                cError = FillConexionData(strEntry)
                If cError.MsgBoxError Then
                End If
            End If
        End If

    End Sub


    Private Sub cmbConexionesRAS_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbConexionesRAS.SelectedValueChanged
        Dim cError      As New CErrorDesc
        Dim ciConexion  As CListItem
        Dim strConexion As String

        Try
            If Not Me.m_bLoading Then
                ciConexion = CType(Me.cmbConexionesRAS.SelectedItem, CListItem)
                strConexion = CType(ciConexion.m_ItemData, String)
                cError = FillConexionData(strConexion)
            End If

        Catch ex As Exception
            cError.Publish(ex)
        End Try

        ' Reports any error published above, whether it came from the fill or from an exception.
        cError.MsgBoxError()
    End Sub


    ''' <summary>
    ''' Returns the error instead of showing it, so each caller decides whether to show it. An empty
    ''' name clears every box, while any other name has its dial parameters and entry structure
    ''' filled by InformacionEntry.
    ''' </summary>
    Private Function FillConexionData(ByVal NombreConexion As String) As IErrorDesc
        Dim cError   As New CErrorDesc
        Dim strMethodName As String = "frmMantConexionRAS:FillConexionData)"
        Dim ciRas    As CRas
        Dim RasParam As CRas.RASDIALPARAMS
        Dim RasEntry As CRas.RASENTRY

        Try
            If NombreConexion.Length = 0 Then
                Me.txtAreaCode.Text = ""
                Me.txtCountryCode.Text = ""
                Me.txtDispositivo.Text = ""
                Me.txtTelefono.Text = ""
                Me.txtUsuario.Text = ""
                Me.txtDominio.Text = ""
            Else
                ciRas = New CRas
                ciRas.InformacionEntry(NombreConexion, RasParam, RasEntry)
                Me.txtAreaCode.Text = RasEntry.szAreaCode
                ' The country code is numeric, so it is converted to text for display.
                Me.txtCountryCode.Text = CStr(RasEntry.dwCountryCode)
                Me.txtDispositivo.Text = RasEntry.szDeviceName
                Me.txtTelefono.Text = RasParam.szPhoneNumber
                Me.txtUsuario.Text = RasParam.szUserName
                Me.txtDominio.Text = RasParam.szDomain
            End If

        Catch ex As Exception
            cError.Publish(ex, strMethodName)
        End Try

        Return cError
    End Function


    ''' <summary>
    ''' Every early exit leaves the form open and m_ExitSeleccion unchanged, but the row's column 8
    ''' has already been overwritten in memory.
    ''' </summary>
    Private Sub mnuAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
        Dim cServidor As CServidorFTPData = Nothing
        Dim cError   As New CErrorDesc
        Dim ciConexion     As CListItem
        Dim strConexionRas As String

        Try
            ciConexion = CType(Me.cmbConexionesRAS.SelectedItem, CListItem)
            strConexionRas = CType(ciConexion.m_ItemData, String).Trim
            Me.m_drServidor.Value(8) = strConexionRas

            cServidor = New CServidorFTPData
            ' OpenOrCreate lets the first save create the server file.
            cError = cServidor.AbrirFichero(True, FileMode.OpenOrCreate)
            If cError.MsgBoxError Then
                Exit Sub
            End If

            cError = cServidor.Modificar(Me.m_drServidor)
            If cError.MsgBoxError Then
                Exit Sub
            End If

            Me.m_ExitSeleccion = eExitSeleccion.c_ES_OK
            CerrarForm(System.Windows.Forms.DialogResult.OK)

        Catch ex As Exception
            cError.Publish(ex)
        Finally
            ' Runs on every path, including the early Exit Sub returns, so the file is always
            ' released.
            If Not cServidor Is Nothing Then
                cServidor.Dispose()
                cServidor = Nothing
            End If
        End Try

        cError.MsgBoxError()
    End Sub


    ''' <summary>
    ''' Closes with DialogResult.OK as well, so callers must check ExitSeleccion to tell the two
    ''' outcomes apart.
    ''' </summary>
    Private Sub mnuCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click
        Me.m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
        CerrarForm(System.Windows.Forms.DialogResult.OK)
    End Sub
#End Region

End Class
