Option Explicit On 
Option Strict On

Imports PocketPC.Intersoft.NET.FTP
Imports System.Threading
Imports PocketPC.Intersoft.Preventa.FTP
Imports PocketPC.Intersoft.Preventa.Config

Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Database.Tablas.Importacion
Imports PocketPC.Intersoft.Database

Imports PocketPC.Intersoft.Tools
''' <summary>
''' Progress window that runs one transfer session against an FTP server as a chain of asynchronous
''' commands: zip, RAS dial, FTP login, directory, listing, one upload or download per file, the log
''' upload and the disconnect. Each command reports back through ComandoFinalizado on success or
''' ProcesarError on failure. Both handlers choose the next command from m_eCommState. Callers must
''' call Inicializar before MostrarForm, because MostrarForm starts the chain from the fields
''' Inicializar sets. Afterwards, ErrorObject and Cancelar report the outcome.
''' </summary>
Public Class frmTXFiles

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' The screen's controls are updated through Invoke, from here on and from the transfer
        ' threads, which needs the window to exist before MostrarForm shows it.
        Dim hWnd As IntPtr = Handle
        InicializarDisposicionControles()
        ' The button and window caption are translated once here; ActualizarMenuCancel later
        ' replaces the button text with Cancelar or Cerrar as the session moves on.
        Traducir(cmdCancelar, "Cancelar")
        Traducir(Me, "Progreso de la Transferencia")
    End Sub

    ''' <summary>
    ''' Set by the button while a session runs. ComandoFinalizado and ProcesarError test it on their
    ''' next callback and steer the session to a disconnect. Cancelling therefore takes effect
    ''' between commands, never in the middle of one.
    ''' </summary>
    Protected m_bCancel As Boolean
    ''' <summary>
    ''' Last error recorded by ProcesarError; Nothing means no failure is pending. The retry logic
    ''' clears it when a retry starts, and Finalizar runs the post-transfer processing only while it
    ''' is still Nothing.
    ''' </summary>
    Protected m_objError As CErrorDesc
    Public ReadOnly Property Cancelar() As Boolean
        Get
            Cancelar = m_bCancel
        End Get
    End Property

    ''' <summary>
    ''' Lets the caller read the failure after MostrarForm returns, including a setup failure that
    ''' made MostrarForm return Cancel without showing the window.
    ''' </summary>
    Public ReadOnly Property ErrorObject() As CErrorDesc
        Get
            ErrorObject = m_objError
        End Get
    End Property


    ''' <summary>
    ''' Zip worker that exists only during the compression phase; ComandoFinalizado detaches and
    ''' drops it once its Terminado event arrives.
    ''' </summary>
    Protected WithEvents m_objZip As CCompresionZip

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses for ListadoFichero and BytesTransferidos bind to
    ''' whichever implementation OnTransmitirFTP assigns. FTPError and ComandoFinalizado are
    ''' attached with AddHandler there and detached in Finalizar.
    ''' </summary>
    Protected WithEvents m_objFTP As IFTPConnection

    ''' <summary>
    ''' When set and the list holds exports, OnTransmitirFTP packs all export files into one zip
    ''' before any connection is made.
    ''' </summary>
    Protected m_bComprimirFicheros As Boolean
    ''' <summary>
    ''' Signalled by CDescompresion_Finalizado when a decompression reports it is done.
    ''' </summary>
    Protected m_evFinDescompresion As ManualResetEvent
    Protected m_bBackup As Boolean
    ''' <summary>
    ''' Direction of the whole session; Finalizar runs Comunicacion.ProcesarCarga only for
    ''' e_Importacion or e_Sincronizacion.
    ''' </summary>
    Protected m_dir As eTXDirection
    ''' <summary>
    ''' Server configuration row. Apart from the address and user, which come through
    ''' CServidorFTPData, its columns are read by position for the password, RAS entry, timeout,
    ''' port, passive flag and remote directory.
    ''' </summary>
    Protected m_drServidor As CFileRow
    ''' <summary>
    ''' Kept in fields so the post-compression step and the FTP reconnect in
    ''' ControlarReintentosPorError can log in again with the same credentials.
    ''' </summary>
    Protected m_strPassword As String
    Protected m_strUser As String
    ''' <summary>
    ''' Remote directory whose listing is requested. It is either the directory configured in the
    ''' server row or the one the server reports after login.
    ''' </summary>
    Private m_strCurrentDir As String
    ''' <summary>
    ''' Session log in the temp directory. A line is appended at connect time, after RAS and FTP
    ''' connect, and after each file. The file itself is uploaded as the last transfer and deleted
    ''' in Finalizar.
    ''' </summary>
    Private m_objFinalFile As CFicheroFinal
    ''' <summary>
    ''' Stores the session parameters and resets the list view, the replace mode and the retry
    ''' counters. It issues no network command. It must run before MostrarForm, because
    ''' OnTransmitirFTP reads m_drServidor and m_objFiles. Returns True whenever it completes.
    ''' </summary>
    Public Function Inicializar(ByVal drServidor As CFileRow, ByVal objFiles As CTXFiles, ByVal dir As eTXDirection, ByVal bImportarTodos As Boolean, ByVal bBackup As Boolean, ByVal bComprimirFicheros As Boolean) As Boolean
        Dim objError As New CErrorDesc

        m_dir = dir
        m_drServidor = drServidor
        m_objFiles = objFiles
        m_bImportarTodos = bImportarTodos
        m_bComprimirFicheros = bComprimirFicheros
        ' Cancel stays disabled until FTP login succeeds, when ComandoFinalizado enables it.
        ActualizarMenuCancel(Traducir("Cancelar"), False)
        ' Each session starts by asking before overwriting a file already on the server. The
        ' answers given in TransmitirFichero can switch this to a standing replace or keep
        ' decision for the rest of the session.
        m_ePreguntarReemplazoFicheros = ePreguntarReemplazoFicheros.eSiempre

        m_iNumFTPConnReintentos = 0
        m_iNumTXFilesReintentos = 0

        ' Column 0 shows the file name and column 1 the status text that
        ' ActualizarItemsListaProgreso writes into SubItems(1).
        lvwFiles.Columns.Clear()
        lvwFiles.Items.Clear()

        lvwFiles.Columns.Add(Traducir("Fichero"), 100, HorizontalAlignment.Left)
        lvwFiles.Columns.Add(Traducir("Status"), 1000, HorizontalAlignment.Left)
        lvwFiles.SmallImageList = imgTX
        lvwFiles.View = View.Details

        ActualizarLabelInfo(CIdiomaData.TRANS("Conectandose..."))

        m_bBackup = bBackup

        ' Clearing the previous error matters because Finalizar, ProcesarError and
        ' ControlarReintentosPorError all branch on whether m_objError is Nothing.
        m_objError = Nothing

        ' Index into m_objFiles of the next file to transfer. ComandoFinalizado advances it after
        ' each file, and reconnections leave it alone, so a retried session resumes at the same
        ' file.
        m_iCurrentFile = 0

        Return True
    End Function

   
    ''' <summary>
    ''' While idle (before the start or after Finalizar), the button closes the window by handing OK
    ''' to CerrarForm and keeping its result. During a session it only raises the cancel flag, so
    ''' the running command completes and the next callback disconnects.
    ''' </summary>
    Private Sub cmdCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Dim objError As New CErrorDesc

        If m_eCommState = eEstadosComuniacion.eIdle Then
            DialogResult = CerrarForm(DialogResult.OK)
        Else
            m_bCancel = True
        End If
    End Sub


    ''' <summary>
    ''' Names of active RAS connections, filled by evEnumConnection during the enumeration in
    ''' OnTransmitirFTP or in the post-compression step.
    ''' </summary>
    Protected m_objConexiones As Collection

    ''' <summary>
    ''' Adds or updates the list row for a transfer file. The EventHandler delegate given to Invoke
    ''' carries no data, so the arguments are staged in the m_lvw fields first. Invoke runs
    ''' ActualizarItemsListaProgreso on the UI thread and waits for it, so the staged values are
    ''' used before this method returns. Failures are published and returned, not thrown.
    ''' </summary>
    Public Function AddLinea(ByVal objTXFile As CTXFile, ByVal Status As String, Optional ByVal eTipo As eTipoIcono = eTipoIcono.eUnknown) As IErrorDesc
        Dim objError As New CErrorDesc
        Dim strFuncName As String = "frmTXFiles::AddLinea"

        Try
            ' Tells ActualizarItemsListaProgreso to match rows by their CTXFile item data rather
            ' than by text.
            m_bAnadirPorTXFile = True

            m_lvwTXFile = objTXFile
            m_strStatus = Status
            m_lvwTipo = eTipo
            m_strlvwDescripcion = ""
            m_lvwDir = eTXDirection.e_Unknouwn

            lvwFiles.Invoke(New EventHandler(AddressOf ActualizarItemsListaProgreso))
        Catch ex As Exception
            objError.Publish(ex)

        End Try

        Return objError
    End Function
    ''' <summary>
    ''' Same as the other overload, but for rows keyed only by a description text, such as the "Fin"
    ''' row for the log file or an installed executable. When eTipo is eUnknown, dir picks the
    ''' import or export icon.
    ''' </summary>
    Public Function AddLinea(ByVal Descripcion As String, ByVal Status As String, ByVal dir As eTXDirection, Optional ByVal eTipo As eTipoIcono = eTipoIcono.eUnknown) As IErrorDesc
        Dim objError As New CErrorDesc
        Dim strFuncName As String = "frmTXFiles::AddLinea"

        Try
            ' Row matching will compare each item's text with m_strlvwDescripcion.
            m_bAnadirPorTXFile = False

            m_lvwTXFile = Nothing
            m_strStatus = Status
            m_lvwTipo = eTipo
            m_lvwDir = dir
            m_strlvwDescripcion = Descripcion
            
            lvwFiles.Invoke(New EventHandler(AddressOf ActualizarItemsListaProgreso))
            
        Catch ex As Exception
            objError.Publish(ex, strFuncName)

        End Try

        Return objError
    End Function

     

    ''' <summary>
    ''' Runs on the UI thread through Invoke and reads the values staged by AddLinea. An existing
    ''' row is updated in place and the method exits; otherwise a new row is inserted. Image indexes
    ''' into imgTX: 0 for imports, 1 for exports, 2 for eZipFile and 3 for eUpdFile. Exceptions are
    ''' swallowed, so a display failure never reaches the transfer logic.
    ''' </summary>
    Protected Sub ActualizarItemsListaProgreso(ByVal sender As Object, ByVal e As EventArgs)
        Dim objError As New CErrorDesc
        Dim strFuncName As String = "frmTXFiles::AddLinea"

        Try
            Dim objTxFile As CTXFile
            If m_bAnadirPorTXFile Then
                Dim objItem As Intersoft.Controls.CListViewItem
                ' Rows are compared with Equals on their CTXFile item data. A status change for a
                ' file that already has a row replaces that row's text instead of adding a second
                ' row.
                For Each objItem In lvwFiles.Items
                    If Not objItem Is Nothing Then
                        ' The cast is applied to every row. That is why the description branch
                        ' below also attaches a placeholder CTXFile to its rows.
                        objTxFile = CType(objItem.ItemData, CTXFile)
                        If (objTxFile.Equals(m_lvwTXFile)) Then
                            objItem.SubItems(1).Text = m_strStatus
                            ' With eUnknown the icon follows the file's own direction; a file with
                            ' neither direction keeps whatever icon the row already had.
                            Select Case m_lvwTipo
                                Case eTipoIcono.eUnknown
                                    If m_lvwTXFile.Direcion = eTXDirection.e_Importacion Then
                                        objItem.ImageIndex = 0
                                    End If
                                    If m_lvwTXFile.Direcion = eTXDirection.e_Exportacion Then
                                        objItem.ImageIndex = 1
                                    End If
                                Case eTipoIcono.eUpdFile
                                    objItem.ImageIndex = 3
                                Case eTipoIcono.eZipFile
                                    objItem.ImageIndex = 2
                            End Select
                            Exit Sub
                        End If
                    End If
                Next
                ' No matching row: the new row shows the friendly name of the source file and
                ' stores the CTXFile itself as item data, so later updates find it.
                objItem = New Intersoft.Controls.CListViewItem(m_lvwTXFile.NombreAmigable(m_lvwTXFile.FileNameOrigen), m_lvwTXFile)
                Select Case m_lvwTipo
                    Case eTipoIcono.eUnknown
                        If m_lvwTXFile.Direcion = eTXDirection.e_Importacion Then
                            objItem.ImageIndex = 0
                        End If
                        If m_lvwTXFile.Direcion = eTXDirection.e_Exportacion Then
                            objItem.ImageIndex = 1
                        End If
                    Case eTipoIcono.eUpdFile
                        objItem.ImageIndex = 3
                    Case eTipoIcono.eZipFile
                        objItem.ImageIndex = 2
                End Select
                objItem.SubItems.Add(m_strStatus)
                ' Inserting at position 0 keeps the most recently added entry at the top of the
                ' list.
                lvwFiles.Items.Insert(0, objItem)
            Else
                ' Placeholder item data that uses the description as both names and has an unknown
                ' direction. It lets the cast in the file-matching branch succeed when that branch
                ' meets this row.
                objTxFile = New CTXFile("", m_strlvwDescripcion, m_strlvwDescripcion, eTXDirection.e_Unknouwn)

                Dim objItem As Intersoft.Controls.CListViewItem
                For Each objItem In lvwFiles.Items
                    ' Description rows are matched by visible text. Two calls with the same
                    ' description, such as the translated "Fin" first with Copiando and then with
                    ' Copiado, update a single row.
                    If objItem.Text = m_strlvwDescripcion Then
                        objItem.SubItems(1).Text = m_strStatus
                        Select Case m_lvwTipo
                            Case eTipoIcono.eUnknown
                                ' Here the icon comes from the dir argument, because the
                                ' placeholder file carries no direction.
                                If m_lvwDir = eTXDirection.e_Importacion Then
                                    objItem.ImageIndex = 0
                                End If
                                If m_lvwDir = eTXDirection.e_Exportacion Then
                                    objItem.ImageIndex = 1
                                End If
                            Case eTipoIcono.eUpdFile
                                objItem.ImageIndex = 3
                            Case eTipoIcono.eZipFile
                                objItem.ImageIndex = 2
                        End Select
                        Exit Sub
                    End If
                Next

                objItem = New Intersoft.Controls.CListViewItem(m_strlvwDescripcion, objTxFile)
                Select Case m_lvwTipo
                    Case eTipoIcono.eUnknown
                        If m_lvwDir = eTXDirection.e_Importacion Then
                            objItem.ImageIndex = 0
                        End If
                        If m_lvwDir = eTXDirection.e_Exportacion Then
                            objItem.ImageIndex = 1
                        End If
                    Case eTipoIcono.eUpdFile
                        objItem.ImageIndex = 3
                    Case eTipoIcono.eZipFile
                        objItem.ImageIndex = 2
                End Select
                objItem.SubItems.Add(m_strStatus)

                lvwFiles.Items.Insert(0, objItem)
            End If

            
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Starts the session before the window appears. OnTransmitirFTP only issues the first
    ''' asynchronous command and returns, so an error here is a setup failure, for example an
    ''' unreadable server row or a different RAS connection already active. In that case the error
    ''' is kept for ErrorObject and Cancel is returned without showing the window.
    ''' </summary>
    Public Overrides Function MostrarForm(ByVal frmParent As System.Windows.Forms.Form, Optional ByVal bWaitLoop As Boolean = True) As System.Windows.Forms.DialogResult
        Dim objError As New CErrorDesc
        objError = CType(OnTransmitirFTP(), CErrorDesc)
        Dim result As System.Windows.Forms.DialogResult
        If objError.IsError() Then
            m_objError = objError
            result = System.Windows.Forms.DialogResult.Cancel
        Else
            ' m_bExitForm is the flag the wait loop below polls; it is reset before the form
            ' becomes visible.
            m_bExitForm = False
            Me.Visible = True
            m_frmParent = frmParent
            ' The parent stays hidden while this window is up; it is hidden both before and after
            ' ShowStart.
            If Not m_frmParent Is Nothing Then
                m_frmParent.Visible = False
            End If
            ' ShowStart receives False in exclusive-application mode and True otherwise.
            If CDatosConfigData.AppExclusiva Then
                Intersoft.Tools.PocketPC.PocketPCElements.ShowStart(Me, False)
            Else
                Intersoft.Tools.PocketPC.PocketPCElements.ShowStart(Me, True)
            End If
            Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)
            If Not m_frmParent Is Nothing Then
                m_frmParent.Visible = False
            End If
            ' Every 100 ms the message queue is pumped, so Invoke calls from transfer threads and
            ' button clicks are processed. The system idle timer is also reset so the device stays
            ' awake during a long transfer. The loop ends only when m_bExitForm is set.
            If bWaitLoop Then
                Do
                    System.Threading.Thread.Sleep(100)
                    Application.DoEvents()
                    Intersoft.CEWinAPI.SystemInformation.SystemIdleTimerReset()
                Loop While Not m_bExitForm
                ' With bWaitLoop False the method returns at once, and result keeps its default
                ' value, DialogResult.None.
                result = Me.DialogResult
            End If
        End If
        Return result
    End Function

#Region "Conexion Comunicaciones"

#Region "Declaraciones"
    ''' <summary>
    ''' True when the current export is really sent, or when a download was started.
    ''' ComandoFinalizado uses it to label the row Copiado or No Copiado and to tag the log line.
    ''' </summary>
    Protected m_bCurrentFileUpload As Boolean
    ''' <summary>
    ''' Dial-up link used when the server row names a RAS entry; ControlarReintentosPorError
    ''' rebuilds it on each RAS retry.
    ''' </summary>
    Protected m_objRasConn As CRasComm
    ''' <summary>
    ''' Count reported by the last RAS enumeration; anything above 0 means some connection is
    ''' already up.
    ''' </summary>
    Protected m_iNumConexiones As Integer
    Protected m_iNumRASConnReintentos As Integer
    ''' <summary>
    ''' Each limit allows three retries after the first failure, because a counter that starts at 0
    ''' is raised only while it is below 3. A single file is therefore attempted at most four times.
    ''' </summary>
    Private Const c_iMaxNumRASConnReintentos As Integer = 3
    Protected m_iNumFTPConnReintentos As Integer
    Private Const c_iMaxNumFTPConnReintentos As Integer = 3
    Protected m_iNumTXFilesReintentos As Integer
    Private Const c_iMaxNumTXFilesReintentos As Integer = 3

    ''' <summary>
    ''' Staging area for AddLinea: these fields carry the row data across the Invoke call to
    ''' ActualizarItemsListaProgreso.
    ''' </summary>
    Protected m_bAnadirPorTXFile As Boolean
    Protected m_lvwTXFile As CTXFile
    Protected m_strStatus As String
    Protected m_strlvwDescripcion As String
    Protected m_lvwTipo As eTipoIcono
    Protected m_lvwDir As eTXDirection
    ''' <summary>
    ''' Staging fields for the two progress bars. Callbacks store values here and the Mostrar
    ''' methods apply them on the UI thread.
    ''' </summary>
    Protected m_iTotalBytesFTP As Integer
    Protected m_iNumBytesFTP As Integer
    Protected m_iMaxNumFiles As Integer
    Protected m_iCurNumFile As Integer
    ''' <summary>
    ''' Staging fields for the cancel button text and enabled state and for the info label text,
    ''' applied by the Invoke targets further down.
    ''' </summary>
    Protected m_strCancelText As String
    Protected m_bCancelEnabled As Boolean
    Protected m_strInfoText As String
    ''' <summary>
    ''' Set by ControlarReintentosPorError and cleared by each successful step in ComandoFinalizado.
    ''' When a disconnect completes or fails while it is set, the handlers reconnect instead of
    ''' finishing the session.
    ''' </summary>
    Protected m_bReintentando As Boolean
    ''' <summary>
    ''' Standing answer to "file already on the server": eSiempre asks on each first attempt,
    ''' eReemplazar overwrites without asking and eNoReemplazar skips without asking.
    ''' </summary>
    Protected m_ePreguntarReemplazoFicheros As ePreguntarReemplazoFicheros
    Public Enum ePreguntarReemplazoFicheros
        eSiempre
        eReemplazar
        eNoReemplazar
    End Enum
    ''' <summary>
    ''' Icon choice for a row; eUnknown means the icon follows the transfer direction.
    ''' </summary>
    Public Enum eTipoIcono
        eUnknown
        eZipFile
        eUpdFile
    End Enum

#End Region

    ''' <summary>
    ''' Phases of a session in the order they normally run. m_eCommState always names the command
    ''' whose completion is awaited, and both callbacks dispatch on it.
    ''' </summary>
    Protected Enum eEstadosComuniacion
        eIdle
        eComprimirFicheros
        eConectandoRAS
        eConectandoFTP
        eObtenerDirectorioActual
        eEstablecerDirectorio
        eObtenerListaFicheros
        eTransmitirFichero
        eTransmitirFicheroFinal
        eDesconectar
    End Enum

#Region "Variables"
    Protected m_eCommState As eEstadosComuniacion = eEstadosComuniacion.eIdle
    Protected m_objFiles As CTXFiles
    Protected m_iCurrentFile As Integer
    Protected m_objRemoteFiles As CTXFiles
    Protected m_bImportarTodos As Boolean
    ''' <summary>
    ''' When True, UI updates coming from callbacks are marshalled with Invoke; when False they are
    ''' applied directly and followed by Application.DoEvents. The same value is passed to the FTP
    ''' connection constructor.
    ''' </summary>
    Protected m_bUseTheads As Boolean = True

#End Region

#Region "Transmitir"
    ''' <summary>
    ''' Sets up the session and issues its first asynchronous step. It reads the server row and
    ''' creates FTPConnection, or FTPConnectionRebex when GetFTPRebex is set. It hooks the
    ''' connection's error and completion events and logs the connect attempt. It then does exactly
    ''' one of these: start compression, connect FTP over a matching RAS link that is already up,
    ''' dial RAS, or connect FTP directly. The result arrives later in ComandoFinalizado; the
    ''' returned error covers only this synchronous part.
    ''' </summary>
    Private Function OnTransmitirFTP() As IErrorDesc
        Dim bModoPasivo As Boolean
        Dim objError As New CErrorDesc
        Dim strFuncName As String = "frmTXFiles::OnTransmitirFTP"
        Dim iTimeOut As Integer
        Dim iPuerto As Integer

        Try
            Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(True)
            ' Creating the log object deletes any log left from an earlier session, so the file
            ' holds only this session's lines.
            m_objFinalFile = New CFicheroFinal
            Dim strIP As String = CServidorFTPData.IP_FTP(m_drServidor)
            m_strUser = CServidorFTPData.NombreUsuario(m_drServidor)
            m_strPassword = CType(m_drServidor(5), String).Trim
            Dim strConnRas As String = CType(m_drServidor(8), String).Trim
            iTimeOut = CType(m_drServidor(3), Integer)
            iPuerto = CType(m_drServidor(7), Integer)
            ' The passive flag is case-insensitive: "S" or "s" selects passive mode, "N" selects
            ' active mode, and any other value falls back to passive.
            Select Case CType(m_drServidor(9), String).ToUpper
                Case "S"
                    bModoPasivo = True
                Case "N"
                    bModoPasivo = False
                Case Else
                    bModoPasivo = True
            End Select

            If Not CDatosConfigData.GetFTPRebex() Then
                m_objFTP = New FTPConnection(strIP, bModoPasivo, iPuerto, m_bUseTheads, iTimeOut)
            Else
                m_objFTP = New FTPConnectionRebex(strIP, bModoPasivo, iPuerto, m_bUseTheads, iTimeOut)
            End If
            ' These handlers stay attached until Finalizar removes them. ListadoFichero and
            ' BytesTransferidos are bound through WithEvents instead.
            AddHandler m_objFTP.FTPError, AddressOf ProcesarError
            AddHandler m_objFTP.ComandoFinalizado, AddressOf ComandoFinalizado

            Dim strMsg As String = Date.Now.ToString("dd-MM-yyyy HH:mm:ss") + " - Conectando"
            m_objFinalFile.Write(strMsg)

            ' Every retry counter and the retry flag start fresh for each session.
            m_bReintentando = False
            m_iNumRASConnReintentos = 0
            m_iNumFTPConnReintentos = 0
            m_iNumTXFilesReintentos = 0
            ActualizarMenuCancel(Traducir("Cancelar"), False)

            ' Compression runs first and returns early. The connection steps below are repeated in
            ' ComandoFinalizado once the zip thread reports Terminado. The zip is named "VEN" plus
            ' the company code and the zip extension, and is written to the temp directory.
            If m_bComprimirFicheros And m_objFiles.NumFicherosExportacion() > 0 Then
                ActualizarLabelInfo(CIdiomaData.TRANS("Comprimiendo Ficheros de Exportación"))
                Dim strDirTemp As String = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_TEMP)
                Dim strZipName As String = "VEN" + CEmpresaData.CodigoEmpresa + "." + CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_ZIP)
                m_objZip = New CCompresionZip(Me, strDirTemp, strZipName, m_objFiles)
                AddHandler m_objZip.Terminado, AddressOf ComandoFinalizado
                m_eCommState = eEstadosComuniacion.eComprimirFicheros
                m_objZip.ComprimirFicheros()
                Return objError
            End If

            ' A non-empty RAS entry means the link goes over dial-up. Existing connections are
            ' enumerated first; if the configured entry is already up, FTP connects straight away
            ' without dialing.
            If strConnRas.Length > 0 Then
                ActualizarLabelInfo(CIdiomaData.TRANS("Llamando"))
                Dim objRas As New Intersoft.NET.CRas()
                m_objConexiones = New Collection
                m_objRasConn = New CRasComm(strConnRas)
                AddHandler m_objRasConn.Conectado, AddressOf ComandoFinalizado
                AddHandler m_objRasConn.RASError, AddressOf ProcesarError

                ' The enumeration handler is attached only around this call, and m_iNumConexiones
                ' is read as soon as the call returns.
                AddHandler objRas.evEnumConnection, AddressOf Me.evEnumConnection
                objRas.EnumerarConexiones()
                RemoveHandler objRas.evEnumConnection, AddressOf Me.evEnumConnection

                If m_iNumConexiones > 0 Then
                    Dim strConexion As String
                    ' Only the first enumerated connection is examined, with names compared
                    ' case-insensitively. A match connects FTP. A different name raises an error
                    ' asking the user to disconnect it first, and that error reaches MostrarForm
                    ' as a setup failure.
                    For Each strConexion In m_objConexiones
                        If strConexion.ToUpper = strConnRas.ToUpper Then
                            ActualizarLabelInfo(CIdiomaData.TRANS("Conectando"))
                            m_eCommState = eEstadosComuniacion.eConectandoFTP
                            m_objFTP.ConnectWithEvent(m_strUser, m_strPassword)
                            Return objError
                        End If
                        Dim strError As String = CIdiomaData.TRANS("El dispositivo ya esta conectado") + vbCrLf
                        strError += String.Format(CIdiomaData.TRANS("Utilizando la siguiente conexion: '{0}'"), strConexion) + vbCrLf
                        strError += CIdiomaData.TRANS("Es aconsejable desconectarla primero")
                        Throw New Exception(strError)
                    Next
                Else
                    ' No connection is active, so the entry is dialed; the outcome arrives as
                    ' Conectado or RASError.
                    m_eCommState = eEstadosComuniacion.eConectandoRAS
                    m_objRasConn.Conectar()
                End If
            Else
                ActualizarLabelInfo(CIdiomaData.TRANS("Conectando"))
                m_eCommState = eEstadosComuniacion.eConectandoFTP
                m_objFTP.ConnectWithEvent(m_strUser, m_strPassword)
            End If
        Catch ex As Exception
            objError.Publish(ex, strFuncName)
        End Try

        Return objError
    End Function

    ''' <summary>
    ''' Called by CRas.EnumerarConexiones for each active connection. It records the reported total
    ''' and collects the name for the matching loop.
    ''' </summary>
    Protected Sub evEnumConnection(ByVal iConexion As Integer, ByVal iNumConexiones As Integer, ByVal strConnection As String)
        m_iNumConexiones = iNumConexiones
        m_objConexiones.Add(strConnection)
    End Sub

#Region "Controles Call Back"
    ''' <summary>
    ''' Central success handler. It is called by the FTP connection, the RAS dialer and the zip
    ''' worker, and called directly when a file is skipped. objData carries a command's result where
    ''' one exists, such as the directory name. Each branch logs or shows progress, sets
    ''' m_eCommState to the next phase and issues that phase's command. Exceptions are turned into
    ''' an error and handed to ProcesarError.
    ''' </summary>
    Private Sub ComandoFinalizado(ByVal objData As Object)
        Dim objError As New CErrorDesc
        Try
            If m_bCancel Then 'Si se Cancela la operacion
                m_bReintentando = False
                ' Cancellation is honoured here. The first callback after cancel starts a
                ' disconnect, and that disconnect's completion ends the session through Finalizar.
                ActualizarMenuCancel(Traducir("Cancelar"), False)
                Select Case m_eCommState
                    Case eEstadosComuniacion.eDesconectar
                        m_eCommState = eEstadosComuniacion.eIdle
                        Finalizar()
                    Case Else
                        m_eCommState = eEstadosComuniacion.eDesconectar
                        m_objFTP.DisconnectWithEvent()
                End Select
            Else
                Select Case m_eCommState
                    ' Compression finished: the list and bars are cleared because they were
                    ' showing compression progress. The same RAS and FTP connection logic as in
                    ' OnTransmitirFTP then runs.
                    Case eEstadosComuniacion.eComprimirFicheros 'Inicio Transferencia
                        RemoveHandler m_objZip.Terminado, AddressOf ComandoFinalizado
                        m_objZip = Nothing

                        'Comprobar si hay conexion RAS
                        lvwFiles.Items.Clear()
                        prgBar.Value = 0
                        prgTotal.Value = 0

                        Dim strConnRas As String = CType(m_drServidor(8), String).Trim

                        If strConnRas.Length > 0 Then
                            ActualizarLabelInfo(CIdiomaData.TRANS("Llamando"))
                            Dim objRas As New Intersoft.NET.CRas()
                            m_objConexiones = New Collection
                            m_objRasConn = New CRasComm(strConnRas)
                            AddHandler m_objRasConn.Conectado, AddressOf ComandoFinalizado
                            AddHandler m_objRasConn.RASError, AddressOf ProcesarError

                            AddHandler objRas.evEnumConnection, AddressOf Me.evEnumConnection
                            objRas.EnumerarConexiones()
                            RemoveHandler objRas.evEnumConnection, AddressOf Me.evEnumConnection

                            If m_iNumConexiones > 0 Then
                                Dim strConexion As String
                                ' As in OnTransmitirFTP, only the first enumerated connection is
                                ' examined. A different name throws; the Catch below routes the
                                ' error to ProcesarError while the state is still
                                ' eComprimirFicheros, so the session goes to Finalizar.
                                For Each strConexion In m_objConexiones
                                    If strConexion.ToUpper.Equals(strConnRas.ToUpper) Then
                                        ActualizarLabelInfo(CIdiomaData.TRANS("Conectando"))
                                        m_eCommState = eEstadosComuniacion.eConectandoFTP
                                        m_objFTP.ConnectWithEvent(m_strUser, m_strPassword)
                                        Exit Sub
                                    Else
                                        Dim strMsg As String = CIdiomaData.TRANS("El dispositivo ya esta conectado") + vbCrLf
                                        strMsg += String.Format(CIdiomaData.TRANS("Utilizando la siguiente conexion: '{0}'"), strConexion) + vbCrLf
                                        strMsg += CIdiomaData.TRANS("Es aconsejable desconectarla primero")
                                        Throw New Exception(strMsg)
                                    End If
                                Next
                            Else
                                m_eCommState = eEstadosComuniacion.eConectandoRAS
                                m_objRasConn.Conectar()
                            End If
                        Else
                            ActualizarLabelInfo(CIdiomaData.TRANS("Conectando"))
                            m_eCommState = eEstadosComuniacion.eConectandoFTP
                            m_objFTP.ConnectWithEvent(m_strUser, m_strPassword)
                        End If
                    ' The dial-up link is up; the retry flag is cleared and FTP connects next.
                    Case eEstadosComuniacion.eConectandoRAS
                        m_bReintentando = False
                        Dim strMsg As String = Date.Now.ToString("dd-MM-yyyy HH:mm:ss") + " - RAS Conectado"
                        m_objFinalFile.Write(strMsg)

                        ActualizarLabelInfo(CIdiomaData.TRANS("Conectando"))
                        m_eCommState = eEstadosComuniacion.eConectandoFTP
                        m_objFTP.ConnectWithEvent(m_strUser, m_strPassword)
                    ' Logged in; from here on the user may cancel. A configured remote directory
                    ' is entered first; otherwise the server is asked for its current directory.
                    Case eEstadosComuniacion.eConectandoFTP
                        m_bReintentando = False
                        Dim strMsg As String = Date.Now.ToString("dd-MM-yyyy HH:mm:ss") + " - FTP Conectado"
                        m_objFinalFile.Write(strMsg)
                        ActualizarLabelInfo(CIdiomaData.TRANS("Conectando"))
                        ActualizarMenuCancel(Traducir("Cancelar"), True)

                        'Comprobamos si existe algun directorio
                        Dim strCurrentDir As String = (CType(m_drServidor(13), String).Trim)
                        If strCurrentDir.Length > 0 Then
                            m_eCommState = eEstadosComuniacion.eEstablecerDirectorio
                            m_strCurrentDir = strCurrentDir
                            m_objFTP.SetCurrentDirWithEvent(m_strCurrentDir)
                        Else
                            m_eCommState = eEstadosComuniacion.eObtenerDirectorioActual
                            m_objFTP.GetCurrentDirWithEvent()
                        End If
                    ' The directory is set. A new, empty remote list is created before listing, so
                    ' m_objFTP_ListadoFichero fills it fresh, including after a reconnection.
                    Case eEstadosComuniacion.eEstablecerDirectorio
                        m_bReintentando = False
                        m_objRemoteFiles = New CTXFiles
                        ActualizarLabelInfo(CIdiomaData.TRANS("Consultando ficheros en el servidor"))
                        m_eCommState = eEstadosComuniacion.eObtenerListaFicheros
                        m_objFTP.GetDirFilesWithEvent(m_strCurrentDir)
                    ' objData holds the directory reported by the server; it is stored and then
                    ' listed.
                    Case eEstadosComuniacion.eObtenerDirectorioActual
                        m_bReintentando = False
                        m_strCurrentDir = CType(objData, String)
                        m_objRemoteFiles = New CTXFiles
                        ActualizarLabelInfo(CIdiomaData.TRANS("Consultando ficheros en el servidor"))
                        m_eCommState = eEstadosComuniacion.eObtenerListaFicheros
                        m_objFTP.GetDirFilesWithEvent(m_strCurrentDir)
                    ' Listing done. With nothing to transfer the session simply disconnects.
                    ' Otherwise the total bar is sized for every file plus the log file, and
                    ' transfer starts at m_iCurrentFile, which is 0 in a new session and unchanged
                    ' after a reconnection. The count includes any import entries the listing
                    ' handler added.
                    Case eEstadosComuniacion.eObtenerListaFicheros
                        m_bReintentando = False
                        If m_objFiles.Count = 0 Then
                            m_eCommState = eEstadosComuniacion.eDesconectar
                            m_objFTP.DisconnectWithEvent()
                        Else
                            ActualizarProgresoTotal(0, m_objFiles.Count + 1)
                            m_iNumTXFilesReintentos = 0
                            m_eCommState = eEstadosComuniacion.eTransmitirFichero
                            TransmitirFichero()
                        End If
                    ' One file finished or was skipped. Its row and log line record Copiado with
                    ' the record count, or No Copiado, and the index moves on. After the last file
                    ' the log itself is uploaded. With 3 files, indices 0, 1 and 2 are sent; when
                    ' the index reaches 3 the state switches to the final upload.
                    Case eEstadosComuniacion.eTransmitirFichero
                        m_bReintentando = False
                        Dim objFile As CTXFile = m_objFiles(m_iCurrentFile)
                        ActualizarProgresoTotal(prgTotal.Value + 1, m_iMaxNumFiles)
                        Dim strMsg As String
                        If m_bCurrentFileUpload Then
                            AddLinea(objFile, CIdiomaData.TRANS("Copiado") + " (" + objFile.NumRegistros(True) + ")", eTipoIcono.eUnknown)

                            strMsg = String.Empty

                        Else
                            AddLinea(objFile, CIdiomaData.TRANS("No Copiado"), eTipoIcono.eUnknown)
                            strMsg = " (" + CIdiomaData.TRANS("No Copiado") + ")"
                        End If
                        If objFile.Direcion = eTXDirection.e_Exportacion Then
                            strMsg = String.Format("{0} - Exp: {1} {2}", Date.Now.ToString("dd-MM-yyyy HH:mm:ss"), objFile.FileNameDestino, strMsg)
                        Else
                            strMsg = String.Format("{0} - Imp: {1} {2}", Date.Now.ToString("dd-MM-yyyy HH:mm:ss"), objFile.FileNameDestino, strMsg)
                        End If
                        m_objFinalFile.Write(strMsg)

                        m_iCurrentFile = m_iCurrentFile + 1
                        ' The per-file retry counter is reset, so each file gets its own three
                        ' retries.
                        m_iNumTXFilesReintentos = 0
                        If m_iCurrentFile = m_objFiles.Count Then
                            m_eCommState = eEstadosComuniacion.eTransmitirFicheroFinal
                            TransmitirFicheroFinal()
                        Else
                            TransmitirFichero()
                        End If
                    ' Log uploaded; the "Fin" row is marked as copied and the session disconnects.
                    Case eEstadosComuniacion.eTransmitirFicheroFinal
                        m_bReintentando = False
                        AddLinea(CIdiomaData.TRANS("Fin"), CIdiomaData.TRANS("Copiado"), eTXDirection.e_Exportacion, eTipoIcono.eUnknown)
                        m_eCommState = eEstadosComuniacion.eDesconectar
                        m_objFTP.DisconnectWithEvent()
                    ' Disconnect done. Normally the session ends in Finalizar; after a retry
                    ' disconnect, ControlarReintentosPorError reconnects instead.
                    Case eEstadosComuniacion.eDesconectar
                        If Not m_bReintentando Then
                            m_eCommState = eEstadosComuniacion.eIdle
                            Finalizar()
                        Else
                            ControlarReintentosPorError()
                        End If
                End Select
            End If
        Catch ex As Exception
            objError.Publish(ex)
            ProcesarError(objError)
        End Try
    End Sub
    ''' <summary>
    ''' Starts the transfer of m_objFiles(m_iCurrentFile). Exports are uploaded from OrigenPath to
    ''' FileNameDestino; imports are downloaded from FileNameOrigen to DestinoPath. On a retry the
    ''' status shows the count, for example "Copiando (Reintentos:2)". Completion comes back through
    ''' ComandoFinalizado with the state still eTransmitirFichero.
    ''' </summary>
    Public Sub TransmitirFichero()
        Dim objFIle As CTXFile = m_objFiles(m_iCurrentFile)
        Dim strStatus As String

        If objFIle.Direcion = eTXDirection.e_Exportacion Then
            ActualizarLabelInfo(CIdiomaData.TRANS("Exportando :") + objFIle(objFIle.FileNameOrigen))
            prgBar.Value = 0

            If m_iNumTXFilesReintentos = 0 Then
                strStatus = CIdiomaData.TRANS("Copiando")
            Else
                strStatus = String.Format("{0} ({1}:{2})", CIdiomaData.TRANS("Copiando"), CIdiomaData.TRANS("Reintentos"), m_iNumTXFilesReintentos)
            End If
            AddLinea(objFIle, strStatus, eTipoIcono.eUnknown)

            m_bCurrentFileUpload = True
            ' EstaEnLista compares the pending export with the entries collected from the server
            ' listing. The user is asked only on the first attempt; on a retry
            ' m_bCurrentFileUpload stays True and the file is sent again.
            If m_objRemoteFiles.EstaEnLista(objFIle) Then
                Select Case m_ePreguntarReemplazoFicheros
                    Case ePreguntarReemplazoFicheros.eSiempre
                        If m_iNumTXFilesReintentos = 0 Then
                            Dim result As MsgBoxResult
                            result = MsgBox(CIdiomaData.TRANS("El fichero: ") + objFIle(objFIle.FileNameOrigen) + vbCrLf + CIdiomaData.TRANS("Ya esta en destino.") + vbCrLf + CIdiomaData.TRANS("¿Desea remplazarlo?"), MsgBoxStyle.YesNo)
                            If result = MsgBoxResult.Yes Then
                                m_bCurrentFileUpload = True
                                ' For a zip destination the second question is skipped and the
                                ' mode becomes eReemplazar, so later existing files are replaced
                                ' without asking.
                                If objFIle.FileNameDestino.EndsWith(CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_ZIP)) Then
                                    m_ePreguntarReemplazoFicheros = ePreguntarReemplazoFicheros.eReemplazar
                                Else
                                    ' For other files, a second question decides whether later
                                    ' duplicates are replaced without asking (eReemplazar) or
                                    ' asked about again (eSiempre).
                                    result = MsgBox(CIdiomaData.TRANS("¿Desea reemplazar los siguientes ficheros ya existentes?"), MsgBoxStyle.YesNo)
                                    If result <> MsgBoxResult.Yes Then
                                        m_ePreguntarReemplazoFicheros = ePreguntarReemplazoFicheros.eSiempre
                                    Else
                                        m_ePreguntarReemplazoFicheros = ePreguntarReemplazoFicheros.eReemplazar
                                    End If
                                End If
                            Else
                                m_bCurrentFileUpload = False

                                ' As in the Yes branch, a zip destination sets eReemplazar without
                                ' a second question, although this file itself is skipped.
                                If objFIle.FileNameDestino.EndsWith(CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_ZIP)) Then
                                    m_ePreguntarReemplazoFicheros = ePreguntarReemplazoFicheros.eReemplazar
                                Else
                                    ' Here the second question decides whether later duplicates
                                    ' are kept without asking (eNoReemplazar) or asked about
                                    ' again.
                                    result = MsgBox(CIdiomaData.TRANS("¿Desea dejar como estan los siguientes ficheros ya existentes?"), MsgBoxStyle.YesNo)
                                    If result <> MsgBoxResult.Yes Then
                                        m_ePreguntarReemplazoFicheros = ePreguntarReemplazoFicheros.eSiempre
                                    Else
                                        m_ePreguntarReemplazoFicheros = ePreguntarReemplazoFicheros.eNoReemplazar
                                    End If
                                End If
                            End If
                        End If
                    Case ePreguntarReemplazoFicheros.eNoReemplazar
                        m_bCurrentFileUpload = False
                    Case ePreguntarReemplazoFicheros.eReemplazar
                        m_bCurrentFileUpload = True
                End Select
            End If
            If m_bCurrentFileUpload Then
                m_objFTP.UploadFileWithEvent(objFIle.OrigenPath, objFIle.FileNameDestino)
            Else
                ' A skipped file does not touch the network. Calling the completion handler
                ' directly, with the state still eTransmitirFichero, records the file as not
                ' copied and moves on to the next one.
                ComandoFinalizado(Nothing)
            End If

        End If

        ' Downloads are not checked against the remote list, and they are always reported as
        ' copied once the command completes.
        If objFIle.Direcion = eTXDirection.e_Importacion Then
            m_bCurrentFileUpload = True
            If m_iNumTXFilesReintentos = 0 Then
                strStatus = CIdiomaData.TRANS("Copiando")
            Else
                strStatus = String.Format("{0} ({1}:{2})", CIdiomaData.TRANS("Copiando"), CIdiomaData.TRANS("Reintentos"), m_iNumTXFilesReintentos)
            End If
            AddLinea(objFIle, strStatus, eTipoIcono.eUnknown)
            ActualizarLabelInfo(CIdiomaData.TRANS("Importando:") + objFIle(objFIle.FileNameOrigen))
            m_objFTP.DownloadFileWithEvent(objFIle.FileNameOrigen, objFIle.DestinoPath)

        End If
    End Sub

    ''' <summary>
    ''' Uploads the session log as the last transfer, while the state is eTransmitirFicheroFinal.
    ''' Nothing is issued when the log file is missing. With 3 files the total bar reaches 4 of 4
    ''' here.
    ''' </summary>
    Public Sub TransmitirFicheroFinal()
        If System.IO.File.Exists(m_objFinalFile.FicheroOrigen) Then
            ActualizarLabelInfo(CIdiomaData.TRANS("Exportando : Fichero Final"))
            prgBar.Value = 0
            AddLinea(CIdiomaData.TRANS("Fin"), CIdiomaData.TRANS("Copiando"), eTXDirection.e_Exportacion, eTipoIcono.eUnknown)
            m_objFTP.UploadFileWithEvent(m_objFinalFile.FicheroOrigen, m_objFinalFile.FicheroDestino)
            ActualizarProgresoTotal(prgTotal.Value + 1, m_iMaxNumFiles)

        End If

    End Sub
#End Region

#Region "Manejo de Errores"
    ''' <summary>
    ''' Decides whether a failed phase is retried. It marks the session as retrying and acts only
    ''' while an error is pending. A file error re-sends the same file up to
    ''' c_iMaxNumTXFilesReintentos times and then disconnects. That disconnect's completion calls
    ''' back here in state eDesconectar, which logs in again up to c_iMaxNumFTPConnReintentos times
    ''' and resumes at the same file after a new listing. A RAS failure redials with a fresh
    ''' CRasComm. When a limit is reached the session goes to Finalizar.
    ''' </summary>
    Public Sub ControlarReintentosPorError()
        m_bReintentando = True
        If Not m_objError Is Nothing Then
            Select Case m_eCommState
                Case eEstadosComuniacion.eTransmitirFichero
                    Dim objFile As CTXFile = m_objFiles(m_iCurrentFile)

                    ' The reason for the failure is shown on the file's row before the retry
                    ' decision.
                    AddLinea(objFile, String.Format(CIdiomaData.TRANS("Error: {0}"), m_objError.InnerException.Message), eTipoIcono.eUnknown)
                    If m_iNumTXFilesReintentos < c_iMaxNumTXFilesReintentos Then
                        m_iNumTXFilesReintentos += 1

                        ' Clearing the error before retrying keeps a later successful finish from
                        ' being treated as failed.
                        m_objError = Nothing

                        TransmitirFichero()
                    Else
                        ' Out of file retries: the counter is reset and the link dropped. The
                        ' error stays set and the retry flag stays on, so the disconnect
                        ' completion comes back here under eDesconectar.
                        m_iNumTXFilesReintentos = 0
                        m_eCommState = eEstadosComuniacion.eDesconectar
                        m_objFTP.DisconnectWithEvent()
                    End If
                Case eEstadosComuniacion.eConectandoRAS
                    If m_iNumRASConnReintentos < c_iMaxNumRASConnReintentos Then
                        ' The old dialer's handlers are detached before hanging up, so its later
                        ' events no longer reach this form. A new CRasComm is created for the next
                        ' attempt.
                        RemoveHandler m_objRasConn.Conectado, AddressOf ComandoFinalizado
                        RemoveHandler m_objRasConn.RASError, AddressOf ProcesarError
                        m_objRasConn.Desconectar()
                        m_objRasConn = Nothing

                        Dim strConnRas As String = CType(m_drServidor(8), String).Trim
                        m_objRasConn = New CRasComm(strConnRas)
                        AddHandler m_objRasConn.Conectado, AddressOf ComandoFinalizado
                        AddHandler m_objRasConn.RASError, AddressOf ProcesarError

                        m_iNumRASConnReintentos += 1

                        ActualizarLabelInfo(String.Format("{0} ({1}:{2})", CIdiomaData.TRANS("Llamando"), CIdiomaData.TRANS("Reintento"), m_iNumRASConnReintentos))

                        m_objError = Nothing
                        m_eCommState = eEstadosComuniacion.eConectandoRAS
                        m_objRasConn.Conectar()
                    Else
                        Finalizar()
                    End If
                Case eEstadosComuniacion.eDesconectar
                    ' Login retry after a forced disconnect. This counter is not reset per file,
                    ' so these retries are shared across the whole session.
                    If m_iNumFTPConnReintentos < c_iMaxNumFTPConnReintentos Then
                        m_iNumFTPConnReintentos += 1
                        ActualizarLabelInfo(String.Format("{0} ({1}:{2})", CIdiomaData.TRANS("Conectando"), CIdiomaData.TRANS("Reintento"), m_iNumFTPConnReintentos))
                        m_eCommState = eEstadosComuniacion.eConectandoFTP

                        m_objError = Nothing

                        m_objFTP.ConnectWithEvent(m_strUser, m_strPassword)
                    Else
                        Finalizar()
                    End If

            End Select
        End If
     End Sub
    ''' <summary>
    ''' Ends a session whatever the outcome. It releases the FTP connection, hangs up RAS when an
    ''' entry was configured, and returns to idle. After a clean run it unpacks downloaded zips,
    ''' installs downloaded executables, builds a CArticuloData and, for import or synchronisation,
    ''' processes the loaded data. Each step's error is shown in a message box and the next step
    ''' still runs. Finally, company zips in the temp directory and the log are deleted, and the
    ''' button becomes Cerrar.
    ''' </summary>
    Public Sub Finalizar()
        Dim objError As New CErrorDesc

        Try
            ActualizarMenuCancel(Traducir("Cancelar"), False)
            RemoveHandler m_objFTP.ComandoFinalizado, AddressOf ComandoFinalizado
            RemoveHandler m_objFTP.FTPError, AddressOf Me.ProcesarError
            m_objFTP.Dispose()
            m_objFTP = Nothing
            Dim strConnRas As String = CType(m_drServidor(8), String).Trim
            If strConnRas.Length > 0 Then
                RemoveHandler m_objRasConn.Conectado, AddressOf ComandoFinalizado
                RemoveHandler m_objRasConn.RASError, AddressOf ProcesarError
                m_objRasConn.Desconectar()
            End If
            m_eCommState = eEstadosComuniacion.eIdle

            ' Post-processing runs only when the user did not cancel and no error is pending. The
            ' other branch tells the user which of the two stopped the session.
            If Not m_bCancel And m_objError Is Nothing Then
                ActualizarLabelInfo(CIdiomaData.TRANS("Descomprimiendo Archivos"))
                Application.DoEvents()
                ' Unpacking runs synchronously on this thread; DoEvents first lets the label
                ' change show before the wait.
                objError = CType(DescomprimirArchivos(), CErrorDesc)
                objError.MsgBoxError()
                ActualizarLabelInfo(CIdiomaData.TRANS("Procesando actualizaciones"))
                Application.DoEvents()
                Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(True)
                objError = CType(ProcesarEjecutablesEnFicheroTemporal(), CErrorDesc)
                objError.MsgBoxError()
                Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)

                ActualizarLabelInfo(CIdiomaData.TRANS("Procesando indices"))
                Application.DoEvents()
                Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(True)
                Dim objArticuloData As CArticuloData = New CArticuloData
                Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)

                ActualizarLabelInfo(CIdiomaData.TRANS("Procesando carga"))
                ' Only import and synchronisation sessions run the load processing; exports stop
                ' after unpacking and program updates.
                If m_dir = eTXDirection.e_Importacion Or m_dir = eTXDirection.e_Sincronizacion Then
                    objError = Comunicacion.ProcesarCarga(Nothing)
                    objError.MsgBoxError()
                End If

                ActualizarMenuCancel(Traducir("Cerrar"), True)
                ActualizarLabelInfo(CIdiomaData.TRANS("------ Finalizado ------"))

            Else
                ActualizarMenuCancel(Traducir("Cerrar"), True)
                If m_objError Is Nothing Then
                    ActualizarLabelInfo(CIdiomaData.TRANS("Transferencia cancelada"))
                Else
                    ActualizarLabelInfo(CIdiomaData.TRANS("Transferencia con error"))
                End If
            End If
            ' Errors while cleaning up are swallowed by this inner Catch. Only zip files that
            ' EsFicheroDeEmpresa accepts are deleted; other files in the temp directory stay.
            Try
                Dim objDirInfo As New System.IO.DirectoryInfo(CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_TEMP))
                Dim arrFileInfo() As System.IO.FileInfo = objDirInfo.GetFiles("*." + CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_ZIP))
                Dim bEsFicheroEmpresa As Boolean
                Dim objFileInfo As System.IO.FileInfo
                For Each objFileInfo In arrFileInfo
                    CConfigDir.EsFicheroDeEmpresa(objFileInfo.Name, bEsFicheroEmpresa)
                    If bEsFicheroEmpresa Then
                        objFileInfo.Delete()
                    End If
                Next
                m_objFinalFile.BorrarFichero()
            Catch

            End Try
        Finally
            ' The total bar is reset even when an exception leaves the Try.
            ActualizarProgresoTotal(0, m_iMaxNumFiles)
            Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)
        End Try

 
    End Sub
    ''' <summary>
    ''' Failure handler for FTP and RAS errors and for exceptions caught in ComandoFinalizado. It
    ''' records the error and then chooses by m_eCommState. Login and compression failures go
    ''' straight to Finalizar. Failures after login disconnect first. File and RAS failures go to
    ''' the retry logic.
    ''' </summary>
    Public Sub ProcesarError(ByVal objMessage As IErrorDesc)
        ' A new CErrorDesc is published from the incoming inner exception. From then on m_objError
        ' is not Nothing, which marks the failure for Finalizar and the retry logic.
        m_objError = New CErrorDesc
        m_objError.Publish(objMessage.InnerException)

        ' When cancelled, an error during the disconnect itself is discarded, so the session ends
        ' as cancelled rather than failed. In any other state a disconnect is started.
        If m_bCancel Then 'Si se Cancela la operacion
            ActualizarMenuCancel(Traducir("Cancelar"), True)
            Select Case m_eCommState
                Case eEstadosComuniacion.eDesconectar
                    m_objError = Nothing
                    m_eCommState = eEstadosComuniacion.eIdle
                    Finalizar()
                Case Else
                    m_eCommState = eEstadosComuniacion.eDesconectar
                    m_objFTP.DisconnectWithEvent()
            End Select
        Else
            Select Case m_eCommState
                Case eEstadosComuniacion.eComprimirFicheros
                    Finalizar()
                Case eEstadosComuniacion.eConectandoRAS
                    ControlarReintentosPorError()
                ' A login failure is not retried here and ends the session directly, including
                ' during a reconnection attempt.
                Case eEstadosComuniacion.eConectandoFTP
                    Finalizar()
                Case eEstadosComuniacion.eObtenerDirectorioActual
                    m_eCommState = eEstadosComuniacion.eDesconectar
                    m_objFTP.DisconnectWithEvent()
                Case eEstadosComuniacion.eEstablecerDirectorio
                    m_eCommState = eEstadosComuniacion.eDesconectar
                    m_objFTP.DisconnectWithEvent()
                Case eEstadosComuniacion.eObtenerListaFicheros
                    m_eCommState = eEstadosComuniacion.eDesconectar
                    m_objFTP.DisconnectWithEvent()
                Case eEstadosComuniacion.eTransmitirFichero
                    ControlarReintentosPorError()
                ' A failed log upload is not treated as a session failure. The error is cleared
                ' and the session disconnects normally, so post-processing still runs.
                Case eEstadosComuniacion.eTransmitirFicheroFinal
                    m_objError = Nothing
                    m_eCommState = eEstadosComuniacion.eDesconectar
                    m_objFTP.DisconnectWithEvent()
                ' A failing disconnect finishes the session, unless a retry is in progress; in
                ' that case the retry logic tries to log in again.
                Case eEstadosComuniacion.eDesconectar
                    If m_bReintentando Then
                        ControlarReintentosPorError()
                    Else
                        Finalizar()
                    End If
            End Select
        End If
    End Sub

#End Region

#Region "Manejo Eventos FTP"
    ''' <summary>
    ''' Called for each entry of the server listing. Directories, and files that EsFicheroDeEmpresa
    ''' or EsFicheroDeAgente reject, are ignored. When importing everything, the entry is also
    ''' queued in m_objFiles as an import whose destination folder and local name depend on its
    ''' extension. Every accepted entry is recorded in m_objRemoteFiles, so TransmitirFichero can
    ''' spot exports that already exist on the server.
    ''' </summary>
    Private Sub m_objFTP_ListadoFichero(ByVal objFile As Intersoft.NET.FTP.FTPFile) Handles m_objFTP.ListadoFichero
        Dim objError As New CErrorDesc

        If objFile.IsDirectory Then Exit Sub

        Dim bEsFicheroEmpresa As Boolean
        Dim strFileName As String = objFile.FileTitle
        CConfigDir.EsFicheroDeEmpresa(strFileName, bEsFicheroEmpresa)

        If Not bEsFicheroEmpresa Then Exit Sub
        Dim bEsFicheroAgente As Boolean
        CAgenteData.EsFicheroDeAgente(strFileName, bEsFicheroAgente)
        If Not bEsFicheroAgente Then Exit Sub

        Dim strNomFile As String
        If m_bImportarTodos Then
            Dim strExtension As String
            Dim strDirDest As String
            Dim objFileTX As CTXFile
            strNomFile = objFile.FileTitle
            ' The local name drops the three characters at positions 5 to 7 of the remote name, so
            ' "ABCDE123F.XYZ" becomes "ABCDEF.XYZ". A name shorter than eight characters makes
            ' Substring throw.
            strNomFile = strNomFile.Substring(0, 5) + strNomFile.Substring(8)
            strExtension = objFile.Extension.ToUpper
            Select Case strExtension
                Case CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_DATOS)
                    strDirDest = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_DATOS)
                    objFileTX = New CTXFile(strDirDest, objFile.FileTitle, strNomFile, eTXDirection.e_Importacion)
                    m_objFiles.Agregar(objFileTX)
                Case CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_CONFIG)
                    strDirDest = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_CONFIG)
                    objFileTX = New CTXFile(strDirDest, objFile.FileTitle, strNomFile, eTXDirection.e_Importacion)
                    m_objFiles.Agregar(objFileTX)
                Case CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_TEMP)
                    strDirDest = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_TEMP)
                    objFileTX = New CTXFile(strDirDest, objFile.FileTitle, strNomFile, eTXDirection.e_Importacion)
                    m_objFiles.Agregar(objFileTX)
                ' Report and template files keep their remote names, and both kinds go to the
                ' report folder.
                Case CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_INFORME)
                    strDirDest = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_INFORME)
                    strNomFile = objFile.FileTitle
                    objFileTX = New CTXFile(strDirDest, objFile.FileTitle, strNomFile, eTXDirection.e_Importacion)
                    m_objFiles.Agregar(objFileTX)
                Case CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_PLANTILLA)
                    strDirDest = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_INFORME)
                    strNomFile = objFile.FileTitle
                    objFileTX = New CTXFile(strDirDest, objFile.FileTitle, strNomFile, eTXDirection.e_Importacion)
                    m_objFiles.Agregar(objFileTX)
                Case CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_VENTA)
                    'No se importan los ficheros de ventas porque se guarda toda
                    'la informacion en tablas
                Case CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_ZIP)

                    ' Zip archives are queued only when their name starts with DAT or HTM, in any
                    ' case; other zips are not imported.
                    If (objFile.FileTitle.Substring(0, 3).ToUpper = "DAT") Or (objFile.FileTitle.Substring(0, 3).ToUpper = "HTM") Then
                        strDirDest = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_TEMP)
                        objFileTX = New CTXFile(strDirDest, objFile.FileTitle, strNomFile, eTXDirection.e_Importacion)
                        m_objFiles.Agregar(objFileTX)
                    End If

                Case Else
                    ' Extensions not listed above are classified by name. One entry can pass
                    ' several of these checks and is then queued once for each check it passes.
                    If CConfigExtension.IsIndex(objFile.FileTitle) Then
                        strDirDest = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_TEMP)
                        objFileTX = New CTXFile(strDirDest, objFile.FileTitle, strNomFile, eTXDirection.e_Importacion)
                        m_objFiles.Agregar(objFileTX)
                    End If
                    If CConfigExtension.IsFoto(objFile.FileTitle) Then
                        Dim index As Integer = objFile.FileTitle.LastIndexOf(".")
                        ' Picture files drop the three characters before the extension, so
                        ' "IMG001.JPG" becomes "IMG.JPG", and they go to the images folder.
                        strNomFile = objFile.FileTitle.Substring(0, index - 3) + objFile.FileTitle.Substring(index)
                        strDirDest = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_IMAGES)
                        objFileTX = New CTXFile(strDirDest, objFile.FileTitle, strNomFile, eTXDirection.e_Importacion)
                        m_objFiles.Agregar(objFileTX)
                    End If
                    If CConfigExtension.IsEjecutable(objFile.FileTitle) Then
                        strDirDest = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_TEMP)
                        strNomFile = objFile.FileTitle
                        objFileTX = New CTXFile(strDirDest, objFile.FileTitle, strNomFile, eTXDirection.e_Importacion)
                        m_objFiles.Agregar(objFileTX)
                    End If
            End Select
        End If
        ' Whatever m_bImportarTodos is, the remote list gets an entry with a local name derived as
        ' follows. EXE names stay unchanged. Names with the c_DIR_FIRMA extension lose the three
        ' characters before the dot. All others lose positions 5 to 7. Origin and destination are
        ' swapped compared with the imports, so the entry has the shape of a pending export for
        ' EstaEnLista.
        strNomFile = objFile.FileTitle
        Dim strExt As String = objFile.Extension.ToUpper
        Select Case strExt
            Case "EXE"
            Case CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_FIRMA)
                Dim index As Integer = objFile.FileTitle.LastIndexOf(".")
                strNomFile = objFile.FileTitle.Substring(0, index - 3) + objFile.FileTitle.Substring(index)
            Case Else
                strNomFile = strNomFile.Substring(0, 5) + strNomFile.Substring(8)
        End Select

        Dim strDirDest1 As String = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_VENTA)
        Dim objFileTX1 As New CTXFile(strDirDest1, strNomFile, objFile.FileTitle, eTXDirection.e_Exportacion)
        m_objRemoteFiles.Agregar(objFileTX1)
    End Sub

#Region "Estado FTP"

    ''' <summary>
    ''' Progress from the running transfer. Values are staged and shown through Invoke, or shown
    ''' directly with DoEvents when threads are off. Reports with no known total are ignored.
    ''' </summary>
    Private Sub m_objFTP_BytesTransferidos(ByVal NumBytes As Integer, ByVal TotalBytes As Integer) Handles m_objFTP.BytesTransferidos
        If TotalBytes > 0 Then
            m_iTotalBytesFTP = TotalBytes
            m_iNumBytesFTP = NumBytes
            If m_bUseTheads Then
                prgBar.Invoke(New EventHandler(AddressOf MostrarProgresoFTPFichero))
            Else
                MostrarProgresoFTPFichero(Nothing, Nothing)
                Application.DoEvents()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the range before the value. With a total of 0 the maximum becomes done + 1, keeping
    ''' Value in range: 500 bytes done gives a range of 0 to 501. Exceptions, such as a value above
    ''' the maximum, are swallowed.
    ''' </summary>
    Protected Sub MostrarProgresoFTPFichero(ByVal sender As Object, ByVal e As EventArgs)
        Try
            prgBar.Minimum = 0
            If m_iTotalBytesFTP > 0 Then
                prgBar.Maximum = m_iTotalBytesFTP
            Else
                prgBar.Maximum = m_iNumBytesFTP + 1
            End If
            prgBar.Value = m_iNumBytesFTP
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Stores the values for MostrarProgresoFTPTotal. It also overwrites m_iMaxNumFiles, which
    ''' later per-file calls pass back as the maximum.
    ''' </summary>
    Protected Sub ActualizarProgresoTotal(ByVal iNumFile As Integer, ByVal iTotalFiles As Integer)
        m_iMaxNumFiles = iTotalFiles
        m_iCurNumFile = iNumFile

        If m_bUseTheads Then
            prgTotal.Invoke(New EventHandler(AddressOf MostrarProgresoFTPTotal))
        Else
            MostrarProgresoFTPTotal(Nothing, Nothing)
            Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Same range rule as the file bar: a total of 0 with 3 files done gives a range of 0 to 4 and
    ''' a value of 3.
    ''' </summary>
    Protected Sub MostrarProgresoFTPTotal(ByVal sender As Object, ByVal e As EventArgs)
        Try
            prgTotal.Minimum = 0
            If m_iMaxNumFiles > 0 Then
                prgTotal.Maximum = m_iMaxNumFiles
            Else
                prgTotal.Maximum = m_iCurNumFile + 1
            End If
            prgTotal.Value = m_iCurNumFile
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sets the cancel button's text and enabled state from any thread. The values are staged in
    ''' fields and applied by ActualizarMenuCancelInvoke on the UI thread.
    ''' </summary>
    Protected Sub ActualizarMenuCancel(ByVal strTexto As String, ByVal bEnabled As Boolean)
        m_strCancelText = strTexto
        m_bCancelEnabled = bEnabled
        If m_bUseTheads Then
            cmdCancelar.Invoke(New EventHandler(AddressOf ActualizarMenuCancelInvoke))
        Else
            ActualizarMenuCancelInvoke(Nothing, Nothing)
            Application.DoEvents()
        End If
    End Sub

    Protected Sub ActualizarMenuCancelInvoke(ByVal sender As Object, ByVal e As EventArgs)
        Try
            cmdCancelar.Text = m_strCancelText
            cmdCancelar.Enabled = m_bCancelEnabled
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Overloaded with the EventHandler-shaped version below. AddressOf inside the EventHandler
    ''' constructor resolves to that overload because only it matches the delegate signature; it
    ''' then shows the staged text.
    ''' </summary>
    Protected Sub ActualizarLabelInfo(ByVal strInfo As String)
        m_strInfoText = strInfo
        If m_bUseTheads Then
            lblInfo.Invoke(New EventHandler(AddressOf ActualizarLabelInfo))
        Else
            ActualizarLabelInfo(Nothing, Nothing)
            Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Invoke target that applies the staged text; exceptions while setting it are ignored.
    ''' </summary>
    Protected Sub ActualizarLabelInfo(ByVal sender As Object, ByVal e As EventArgs)
        Try
            lblInfo.Text = m_strInfoText
        Catch ex As Exception
        End Try
    End Sub

#End Region
#End Region


#End Region
#End Region

#Region "Comprimir y descomprimir"

    ''' <summary>
    ''' Runs after a clean session. Each imported zip is unpacked synchronously and its downloaded
    ''' file deleted. Names starting with HTM go to CDescompresionZIPHtml; all others go to
    ''' CDescompresionZIP, which also receives m_objFiles so it can skip entries downloaded on their
    ''' own. Imported index files get their timestamp set to now. The first exception ends the loop
    ''' and is returned, and the Finally disposes any decompressor still open.
    ''' </summary>
    Private Function DescomprimirArchivos() As IErrorDesc
        Dim objError As New CErrorDesc
        Dim strFunName As String = "frmTXFiles::DescromprimirArchivos"

        Dim objZip As CDescompresionZIP = Nothing
        Dim objZipHtml As CDescompresionZIPHtml = Nothing
        Try
            Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(True)

            Dim objFile As CTXFile
            For Each objFile In m_objFiles
                If objFile.Direcion = eTXDirection.e_Importacion Then
                    If CConfigExtension.IsZIP(objFile.FileNameDestino) Then
                        If objFile.FileNameDestino.Substring(0, 3).ToUpper = "HTM" Then
                            ' False makes the decompression run on this thread, so it finishes
                            ' before the zip file is deleted below.
                            objZipHtml = New CDescompresionZIPHtml(Me, objFile.Dir, objFile.FileNameDestino, False)
                            objZipHtml.DescomprimirFicheros()
                            objZipHtml.Dispose()
                            objZipHtml = Nothing
                            System.IO.File.Delete(objFile.DestinoPath)
                        Else
                            objZip = New CDescompresionZIP(Me, objFile.Dir, objFile.FileNameDestino, m_objFiles, False)
                            objZip.DescomprimirFicheros()
                            objZip.Dispose()
                            objZip = Nothing
                            System.IO.File.Delete(objFile.DestinoPath)
                        End If

                    ElseIf CConfigExtension.IsIndex(objFile.FileNameDestino) Then
                        ' Index files downloaded directly, not from a zip, are stamped with the
                        ' current time.
                        Intersoft.Tools.CDateTime.SetFechaFichero(objFile.DestinoPath, Date.Now)
                    End If
                End If
            Next

        Catch ex As Exception
            objError.Publish(ex)

        Finally
            If Not objZip Is Nothing Then objZip.Dispose() : objZip = Nothing
            If Not objZipHtml Is Nothing Then objZipHtml.Dispose() : objZipHtml = Nothing
        End Try

        Return objError
    End Function

    Protected Sub CDescompresion_Finalizado(ByVal obj As Object)
        m_evFinDescompresion.Set()
    End Sub

#End Region

#Region "Proceso Actualizacion Producto"
    ''' <summary>
    ''' Installs executables found in the temp directory into the application folder. The running
    ''' program's own file name is skipped. A new name is moved straight in. An existing program is
    ''' first renamed to its base name plus "old.exe", replacing any earlier backup, so APP.EXE is
    ''' kept as APPold.exe. Each install adds an eUpdFile row, and every EXE left in temp is then
    ''' deleted, including a skipped one.
    ''' </summary>
    Protected Function ProcesarEjecutablesEnFicheroTemporal() As IErrorDesc
        Dim objError As New CErrorDesc
        Try
            ' CodeBase gives the location of the running assembly; only its file name is used in
            ' the comparison below.
            Dim objFileInfoThis As New System.IO.FileInfo(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase)
            Dim strNameEjeThis As String = objFileInfoThis.Name

            Dim strDirTemp As String = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_TEMP)
            Dim strDirApp As String = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_APP)
            Dim strArrFiles() As String = System.IO.Directory.GetFiles(strDirTemp)
            Dim strFileTemp As String
            Dim objFileInfoTemp As System.IO.FileInfo
            For Each strFileTemp In strArrFiles
                objFileInfoTemp = New System.IO.FileInfo(strFileTemp)

                ' The extension is compared without its dot and case-insensitively.
                If objFileInfoTemp.Extension.Substring(1).ToUpper = "EXE" Then
                    If strNameEjeThis <> objFileInfoTemp.Name Then
                        If Not System.IO.File.Exists(strDirApp + objFileInfoTemp.Name) Then
                            System.IO.File.Move(strDirTemp + objFileInfoTemp.Name, strDirApp + objFileInfoTemp.Name)
                            AddLinea(objFileInfoTemp.Name, CIdiomaData.TRANS("Actualizado"), eTXDirection.e_Unknouwn, eTipoIcono.eUpdFile)
                            Application.DoEvents()
                        Else
                            ' The base name ends at the first dot, so "A.B.EXE" is backed up as
                            ' "Aold.exe".
                            Dim index As Integer = objFileInfoTemp.Name.IndexOf("."c)
                            Dim strNameOld As String = strDirApp + objFileInfoTemp.Name.Substring(0, index) + "old.exe"
                            If System.IO.File.Exists(strNameOld) Then
                                System.IO.File.Delete(strNameOld)
                            End If
                            System.IO.File.Move(strDirApp + objFileInfoTemp.Name, strNameOld)
                            System.IO.File.Move(strDirTemp + objFileInfoTemp.Name, strDirApp + objFileInfoTemp.Name)
                            AddLinea(objFileInfoTemp.Name, CIdiomaData.TRANS("Actualizado"), eTXDirection.e_Unknouwn, eTipoIcono.eUpdFile)
                            Application.DoEvents()
                        End If
                    End If
                    ' After a move the temp file is gone, so this delete only removes an
                    ' executable that was skipped.
                    If System.IO.File.Exists(strFileTemp) Then System.IO.File.Delete(strFileTemp)

                End If
            Next
        Catch ex As Exception
            objError.Publish(ex)
        End Try
        Return objError
    End Function

    ''' <summary>
    ''' Loads both files as assemblies and returns True only when the new file's Build number is
    ''' greater: builds 12 against 10 give True, and equal builds give False. The major, minor and
    ''' revision parts are not compared. Load failures propagate to the caller.
    ''' </summary>
    Public Function EsNuevoProgramaVersionMasNueva(ByVal strPathNuevo As String, ByVal strPathAntiguo As String) As Boolean
        Dim objAsem As System.Reflection.Assembly = Nothing
        Dim objAsemProg As System.Reflection.Assembly = Nothing
        Dim iBuildNuevo As Integer
        Dim iBuildAntiguo As Integer

        Try
            objAsem = System.Reflection.Assembly.LoadFrom(strPathNuevo)
            objAsemProg = System.Reflection.Assembly.LoadFrom(strPathAntiguo)

            iBuildNuevo = objAsem.GetName().Version.Build
            iBuildAntiguo = objAsemProg.GetName().Version.Build

            Return (iBuildNuevo > iBuildAntiguo)

        Finally
            If Not objAsem Is Nothing Then objAsem = Nothing
            If Not objAsemProg Is Nothing Then objAsemProg = Nothing
        End Try

    End Function
#End Region

#Region "Clases"
#Region "Comunicaciones"
    ''' <summary>
    ''' Session log file. Its name is "FIN" plus the company code with the c_DIR_VENTA extension,
    ''' with the agent code added by AddCodigoToFileName. It is kept in the temp directory and
    ''' uploaded under that name.
    ''' </summary>
    Protected Class CFicheroFinal
        Private m_strNombreFicheroOrigen As String
        Private m_strNombreFicheroDestino As String

        Public ReadOnly Property FicheroOrigen() As String
            Get
                FicheroOrigen = m_strNombreFicheroOrigen
            End Get
        End Property
        Public ReadOnly Property FicheroDestino() As String
            Get
                FicheroDestino = m_strNombreFicheroDestino
            End Get
        End Property

        ''' <summary>
        ''' Any existing log is deleted, so each session starts with an empty file.
        ''' </summary>
        Public Sub New()
            Dim strNombre As String = "FIN" + CEmpresaData.CodigoEmpresa + "." + CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_VENTA)
            CAgenteData.AddCodigoToFileName(strNombre)
            m_strNombreFicheroDestino = strNombre
            m_strNombreFicheroOrigen = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_TEMP) + strNombre

            If System.IO.File.Exists(m_strNombreFicheroOrigen) Then
                System.IO.File.Delete(m_strNombreFicheroOrigen)
            End If
        End Sub
        ''' <summary>
        ''' Opens, appends one line and closes on every call, so each line is on disk before the
        ''' next step. FileShare.Read lets other readers open the file meanwhile. ASCIIEncoding
        ''' writes characters outside ASCII as question marks.
        ''' </summary>
        Public Sub Write(ByVal strTexto As String)
            Dim objStream As New System.IO.FileStream(m_strNombreFicheroOrigen, System.IO.FileMode.Append, System.IO.FileAccess.Write, System.IO.FileShare.Read)

            Dim writer As New System.IO.StreamWriter(objStream, New System.Text.ASCIIEncoding())
            objStream.Seek(0, System.IO.SeekOrigin.End)
            writer.WriteLine(strTexto)
            writer.Flush()
            writer.Close()
            writer = Nothing
            objStream.Close()
            objStream = Nothing
        End Sub
        ''' <summary>
        ''' Errors while deleting are ignored.
        ''' </summary>
        Public Sub BorrarFichero()
            Try
                If System.IO.File.Exists(m_strNombreFicheroOrigen) Then
                    System.IO.File.Delete(m_strNombreFicheroOrigen)
                End If
            Catch ex As Exception

            End Try
        End Sub
    End Class
    ''' <summary>
    ''' Dials a RAS entry on its own thread and reports the outcome with events: Conectado after
    ''' Llamar returns, RASError when Llamar throws or when the connection timer fires. The dial
    ''' events are raised from the worker thread, which is why the form's UI updates go through
    ''' Invoke.
    ''' </summary>
    Protected Class CRasComm

        Private m_objRasConn As Intersoft.NET.CRas
        Private WithEvents m_objTimerConexion As CTemporizador
        Private m_thrd As System.Threading.Thread
        Private m_strConnRas As String

        Public Event Conectado(ByVal obj As Object)
        Public Event RASError(ByVal objError As IErrorDesc)
        Public Sub New(ByVal strConnRas As String)
            m_strConnRas = strConnRas
            m_objRasConn = New Intersoft.NET.CRas
            m_objTimerConexion = New CTemporizador(10000)
        End Sub

        ''' <summary>
        ''' Returns at once; the dialing happens on the new thread.
        ''' </summary>
        Public Sub Conectar()
            m_thrd = New System.Threading.Thread(AddressOf Connectar_Thread)
            m_thrd.Start()

        End Sub
        ''' <summary>
        ''' Exactly one event is raised per call: RASError when Llamar throws, otherwise Conectado.
        ''' </summary>
        Private Sub Connectar_Thread()
            Dim objError As New CErrorDesc
            Try
                m_objRasConn.Llamar(m_strConnRas)
            Catch ex As Exception
                objError.Publish(ex)
                RaiseEvent RASError(objError)
                Exit Sub
            End Try
            RaiseEvent Conectado(Nothing)

        End Sub
        ''' <summary>
        ''' Hangs up only when hRasConn is not negative.
        ''' </summary>
        Public Sub Desconectar()
            If m_objRasConn.hRasConn >= 0 Then _
            m_objRasConn.Colgar()
        End Sub
        ''' <summary>
        ''' Timeout path: hangs up, then builds the error through a throw and catch so it is
        ''' published like any other exception, and reports it as RASError, which the form handles
        ''' as a dial failure.
        ''' </summary>
        Private Sub m_objTimerConexion_PasoTiempo() Handles m_objTimerConexion.PasoTiempo
            'No se conecto en ese tiempo
            Dim objError As New CErrorDesc
            m_objRasConn.Colgar()
            Try
                Throw New Exception("No se conecto por RAS en un tiempo maximo")
            Catch ex As Exception
                objError.Publish(ex)
            End Try
            RaiseEvent RASError(objError)
        End Sub

    End Class


#End Region

#Region "Clases Compression"
    ''' <summary>
    ''' Packs every export file of the given list into one zip on a worker thread and replaces the
    ''' export entries with a single entry for the zip. Progress and row updates reach the parent
    ''' form through Invoke. Terminado is raised on the UI thread once the archive has been written.
    ''' </summary>
    Protected Class CCompresionZip
        Public Event Terminado(ByVal obj As Object)
        Protected m_strZipDir As String
        Protected m_strZipName As String
        Protected m_objFiles As CTXFiles
        Protected m_iCurrentFile As Integer
        Protected m_strStatus As String
        Protected m_objCurFile As CTXFile
        Protected m_iMaxNumFiles As Integer
        Protected m_iBytesCompressed As Integer
        Protected m_iTotalBytesCompressed As Integer

        Protected m_objTempZipFolder As Xceed.FileSystem.AbstractFolder
        Protected m_objZipFile As Xceed.FileSystem.AbstractFile
        Protected m_objZipArchive As Xceed.Zip.ZipArchive

        Protected m_thrd As System.Threading.Thread
        Protected m_frmParent As frmTXFiles


        ''' <summary>
        ''' An existing zip with the same name is deleted before a new archive is created in strDir,
        ''' using Deflated compression at the highest level and no spanning.
        ''' </summary>
        Public Sub New(ByVal frmParent As frmTXFiles, ByVal strDir As String, ByVal strZipName As String, ByVal objFiles As CTXFiles)
            Dim strFileName As String = strDir + strZipName
            m_frmParent = frmParent
            m_strZipDir = strDir
            m_strZipName = strZipName
            m_objFiles = objFiles
            If System.IO.File.Exists(strFileName) Then
                System.IO.File.Delete(strFileName)
            End If

            Xceed.Zip.Licenser.LicenseKey = "YOUR-XCEED-ZIP-LICENSE-KEY"
            m_objTempZipFolder = New Xceed.FileSystem.DiskFolder(strDir)
            m_objZipFile = m_objTempZipFolder.CreateFile(strZipName, True)
            m_objZipArchive = New Xceed.Zip.ZipArchive(m_objZipFile)

            m_objZipArchive.DefaultCompressionLevel = Xceed.Compression.CompressionLevel.Highest
            m_objZipArchive.AllowSpanning = False
            m_objZipArchive.DefaultCompressionMethod = Xceed.Compression.CompressionMethod.Deflated

        End Sub

        ''' <summary>
        ''' Returns at once; the work happens on a new thread.
        ''' </summary>
        Public Sub ComprimirFicheros()
            m_thrd = New System.Threading.Thread(AddressOf ComprimirFicheros_thread)
            m_thrd.Start()
        End Sub
        Protected Sub ComprimirFicheros_thread()
            Xceed.Zip.Licenser.LicenseKey = "YOUR-XCEED-ZIP-LICENSE-KEY"

            ' The total is the count before removal, because the loop shrinks the list.
            m_iMaxNumFiles = m_objFiles.Count
            m_frmParent.prgTotal.Invoke(New EventHandler(AddressOf MostrarProgresoTotal))
            m_iCurrentFile = 0

            Dim i As Integer

            m_objZipArchive.BeginUpdate()
            ' Iterates from the end because export entries are removed inside the loop, and
            ' walking backwards keeps the indices not yet visited valid. An export whose source
            ' file is missing is still removed, so it is neither zipped nor sent.
            For i = m_objFiles.Count - 1 To 0 Step -1
                m_objCurFile = m_objFiles.Item(i)
                If m_objCurFile.Direcion = eTXDirection.e_Exportacion Then
                    If System.IO.File.Exists(m_objCurFile.OrigenPath) Then
                        ' The file bar uses a fixed scale of 5: 0 of 5 before compressing and 5 of
                        ' 5 afterwards, since the copy reports no byte progress.
                        m_iBytesCompressed = 0
                        m_iTotalBytesCompressed = 5
                        m_frmParent.prgBar.Invoke(New EventHandler(AddressOf MostrarProgresoFichero))

                        Dim objFileOrigen As New Xceed.FileSystem.DiskFile(m_objCurFile.OrigenPath)
                        m_strStatus = CIdiomaData.TRANS("Comprimiendo")
                        m_frmParent.lvwFiles.Invoke(New EventHandler(AddressOf MostrarEstadoFichero))
                        Dim objFileDest As Xceed.Zip.ZippedFile
                        ' The copy overwrites any entry of the same name; the entry is then
                        ' renamed to the file's destination name inside the archive.
                        objFileDest = CType(objFileOrigen.CopyTo(m_objZipArchive, True), Xceed.Zip.ZippedFile)
                        objFileDest.Name = m_objCurFile.FileNameDestino
                        m_iBytesCompressed = 5
                        m_iTotalBytesCompressed = 5
                        m_frmParent.prgBar.Invoke(New EventHandler(AddressOf MostrarProgresoFichero))
                        m_strStatus = CIdiomaData.TRANS("Comprimido")
                        m_frmParent.lvwFiles.Invoke(New EventHandler(AddressOf MostrarEstadoFichero))
                    End If
                    m_objFiles.Quitar(m_objCurFile)
                End If

                m_iCurrentFile = m_iCurrentFile + 1
                m_frmParent.prgTotal.Invoke(New EventHandler(AddressOf MostrarProgresoTotal))
            Next i
            ' EndUpdate writes the batched changes to the zip file.
            m_objZipArchive.EndUpdate()

            ' The zip keeps m_strZipName as its local name, while its upload name gets the agent
            ' code from AddCodigoToFileName.
            Dim strFileName As String = m_strZipName
            CAgenteData.AddCodigoToFileName(strFileName)

            m_objCurFile = New CTXFile(m_strZipDir, m_strZipName, strFileName, eTXDirection.e_Exportacion)
            m_objFiles.Agregar(m_objCurFile)

            ' Terminado is raised through Invoke, so ComandoFinalizado runs on the UI thread.
            m_frmParent.lvwFiles.Invoke(New EventHandler(AddressOf AvisarTerminado))
        End Sub

        Protected Sub AvisarTerminado(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent Terminado(Nothing)
        End Sub

        ''' <summary>
        ''' Total range rule: with no files the maximum becomes done + 1 so the value stays in
        ''' range.
        ''' </summary>
        Protected Sub MostrarProgresoTotal(ByVal sender As Object, ByVal e As EventArgs)
            m_frmParent.prgTotal.Minimum = 0
            If m_iMaxNumFiles > 0 Then
                m_frmParent.prgTotal.Maximum = m_iMaxNumFiles
            Else
                m_frmParent.prgTotal.Maximum = m_iCurrentFile + 1
            End If
            m_frmParent.prgTotal.Value = m_iCurrentFile
        End Sub

        Protected Sub MostrarProgresoFichero(ByVal sender As Object, ByVal e As EventArgs)
            m_frmParent.prgBar.Minimum = 0
            If m_iTotalBytesCompressed > 0 Then
                m_frmParent.prgBar.Maximum = m_iTotalBytesCompressed
            Else
                m_frmParent.prgBar.Maximum = m_iBytesCompressed + 1
            End If
            m_frmParent.prgBar.Value = m_iBytesCompressed
        End Sub

        Protected Sub MostrarEstadoFichero(ByVal sender As Object, ByVal e As EventArgs)
            ' Rows written by the zip worker carry the zip icon regardless of direction.
            m_frmParent.AddLinea(m_objCurFile, m_strStatus, eTipoIcono.eZipFile)
        End Sub
    End Class

    ''' <summary>
    ''' Extracts a downloaded zip. Entries accepted by EsFicheroDeEmpresa and EsFicheroDeAgente, and
    ''' not already in the import list, are moved into folders chosen by extension, with names
    ''' adjusted as for direct imports. It runs inline or on its own thread according to bUseThread,
    ''' updating the parent's bars and rows directly or through Invoke.
    ''' </summary>
    Protected Class CDescompresionZIP
        Implements IDisposable
        Public Event Terminado(ByVal obj As Object)
        Protected m_strZipDir As String
        Protected m_strZipName As String
        Protected m_objFiles As CTXFiles
        Protected m_iCurrentFile As Integer
        Protected m_strStatus As String
        Protected m_objCurFile As CTXFile
        Protected m_iMaxNumFiles As Integer
        Protected m_iBytesCompressed As Integer
        Protected m_iTotalBytesCompressed As Integer
        Protected m_frmParent As frmTXFiles
        Protected m_bUseThread As Boolean
        Protected m_thrd As System.Threading.Thread
        Protected m_objZipArchive As Xceed.Zip.ZipArchive

        Protected m_objDiskFile As Xceed.FileSystem.AbstractFile
        Protected m_objZippedFiles() As Xceed.FileSystem.AbstractFile
        Protected m_objZippedFile As Xceed.FileSystem.AbstractFile

        ''' <summary>
        ''' Opens the archive and takes its list of entries once; both loops below walk this
        ''' snapshot.
        ''' </summary>
        Public Sub New(ByVal frmParent As frmTXFiles, ByVal strDir As String, ByVal strZipName As String, ByVal objFiles As CTXFiles, ByVal bUseThread As Boolean)
            Dim strFileName As String = strDir + strZipName

            m_frmParent = frmParent
            m_strZipDir = strDir
            m_strZipName = strZipName
            m_objFiles = objFiles
            m_bUseThread = bUseThread

            Xceed.Zip.Licenser.LicenseKey = "YOUR-XCEED-ZIP-LICENSE-KEY"
          
            m_objDiskFile = New Xceed.FileSystem.DiskFile(strFileName)
            m_objZipArchive = New Xceed.Zip.ZipArchive(m_objDiskFile)
            m_objZippedFiles = m_objZipArchive.GetFiles(False, Nothing)


        End Sub

        Public Sub DescomprimirFicheros()
            If m_bUseThread Then
                m_thrd = New System.Threading.Thread(AddressOf DescomprimirFicheros_thread)
                m_thrd.Start()
            Else
                DescomprimirFicheros_thread()
            End If
        End Sub
        ''' <summary>
        ''' For each entry, a destination folder and name are chosen by extension. Entries with no
        ''' destination, such as c_DIR_VENTA files or unmatched extensions, are left unextracted. A
        ''' failing entry rethrows its inner exception, which ends the loop after EndUpdate runs in
        ''' the Finally, so Terminado is raised only after a full pass. A second pass stamps index
        ''' files one minute ahead.
        ''' </summary>
        Protected Sub DescomprimirFicheros_thread()
            Xceed.Zip.Licenser.LicenseKey = "YOUR-XCEED-ZIP-LICENSE-KEY"

            Dim bEsFicheroAgente As Boolean
            Dim bEsFicheroEmpresa As Boolean
            Dim strDirDest As String
            Dim strFileDest As String
            Dim strExt As String

            m_iCurrentFile = 0
            m_iMaxNumFiles = m_objZippedFiles.Length
            If m_bUseThread Then
                m_frmParent.prgTotal.Invoke(New EventHandler(AddressOf MostrarProgresoTotal))
            Else
                MostrarProgresoTotal(Nothing, Nothing)
            End If
            Try
                m_objZipArchive.BeginUpdate()
                Dim index As Integer
                For Each m_objZippedFile In m_objZippedFiles
                    strFileDest = m_objZippedFile.Name
                    strExt = System.IO.Path.GetExtension(m_objZippedFile.Name).ToUpper

                    CConfigDir.EsFicheroDeEmpresa(m_objZippedFile.Name, bEsFicheroEmpresa)
                    If bEsFicheroEmpresa Then
                        CAgenteData.EsFicheroDeAgente(m_objZippedFile.Name, bEsFicheroAgente)
                        If bEsFicheroAgente Then
                            If Not ExisteFicheroEnImportados(m_objZippedFile.Name) Then
                                strExt = System.IO.Path.GetExtension(m_objZippedFile.Name)
                                strFileDest = m_objZippedFile.Name
                                ' Same renaming as for direct imports: positions 5 to 7 are
                                ' removed, so "ABCDE123F.XYZ" becomes "ABCDEF.XYZ". Report,
                                ' template and EXE entries keep their names.
                                strFileDest = strFileDest.Substring(0, 5) + strFileDest.Substring(8)
                                strDirDest = Nothing
                                ' The extension is matched without its dot and uppercased.
                                Select Case strExt.Substring(1).ToUpper
                                    Case CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_DATOS)
                                        strDirDest = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_DATOS)
                                    Case CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_CONFIG)
                                        strDirDest = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_CONFIG)
                                    Case CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_TEMP)
                                        strDirDest = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_TEMP)
                                    Case CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_INFORME)
                                        strDirDest = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_INFORME)
                                        strFileDest = m_objZippedFile.Name
                                    Case CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_PLANTILLA)
                                        strDirDest = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_INFORME)
                                        strFileDest = m_objZippedFile.Name
                                    Case CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_VENTA)
                                        'No se importan los ficheros de ventas porque se guarda toda
                                        'la informacion en tablas
                                    Case CConfigExtension.GetExtension(CConfigExtension.eCodExtension.c_DIR_ZIP)
                                        strDirDest = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_TEMP)
                                    Case "EXE"
                                        strDirDest = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_TEMP)
                                        strFileDest = m_objZippedFile.Name
                                    Case Else
                                        If CConfigExtension.IsIndex(m_objZippedFile.Name) Then
                                            strDirDest = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_TEMP)
                                        End If
                                        If CConfigExtension.IsFoto(m_objZippedFile.Name) Then
                                            index = m_objZippedFile.Name.LastIndexOf(".")
                                            strFileDest = m_objZippedFile.Name.Substring(0, index - 3) + m_objZippedFile.Name.Substring(index)
                                            strDirDest = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_IMAGES)
                                        End If
                                End Select
                                If Not strDirDest Is Nothing Then
                                    Dim objErrFich As CErrorDesc = DescomprimirFichero(strDirDest, strFileDest)
                                    If objErrFich.IsError() Then Throw objErrFich.InnerException
                                End If
                            End If
                        End If
                    End If

                    m_iCurrentFile = m_iCurrentFile + 1
                    If m_bUseThread Then
                        m_frmParent.prgTotal.Invoke(New EventHandler(AddressOf MostrarProgresoTotal))
                    Else
                        MostrarProgresoTotal(Nothing, Nothing)
                    End If
                Next
                ' Second pass over every entry, extracted or not: for each index-named entry, the
                ' matching temp-directory file gets its time set one minute ahead.
                For Each m_objZippedFile In m_objZippedFiles
                    If CConfigExtension.IsIndex(m_objZippedFile.Name) Then
                        strFileDest = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_TEMP) + m_objZippedFile.Name
                        Intersoft.Tools.CDateTime.SetFechaFichero(strFileDest, Date.Now.AddMinutes(1))
                    End If
                Next
            Finally
                m_objZipArchive.EndUpdate()
            End Try
            RaiseEvent Terminado(Nothing)
        End Sub
        ''' <summary>
        ''' Extracts the current entry m_objZippedFile into strDirDest under strFileDest,
        ''' overwriting. An empty entry is not extracted; instead any existing file at the
        ''' destination is deleted, so an empty entry removes the local copy. Errors are returned
        ''' rather than thrown.
        ''' </summary>
        Protected Function DescomprimirFichero(ByVal strDirDest As String, ByVal strFileDest As String) As CErrorDesc
            Dim objError As New CErrorDesc
            Dim objFolderOrigen As Xceed.FileSystem.AbstractFolder = Nothing

            Try
                m_iBytesCompressed = 0
                m_iTotalBytesCompressed = 5
                If m_bUseThread Then
                    m_frmParent.prgBar.Invoke(New EventHandler(AddressOf MostrarProgresoFichero))
                Else
                    MostrarProgresoFichero(Nothing, Nothing)
                End If

                objFolderOrigen = New Xceed.FileSystem.DiskFolder(strDirDest)
                m_strStatus = CIdiomaData.TRANS("Descomprimiendo")

                Dim objFile As New CTXFile(strDirDest, m_objZippedFile.Name, strFileDest, eTXDirection.e_Importacion)
                If m_objZippedFile.Size > 0 Then
                    m_objCurFile = objFile
                    If m_bUseThread Then
                        m_frmParent.lvwFiles.Invoke(New EventHandler(AddressOf MostrarEstadoFichero))
                    Else
                        MostrarEstadoFichero(Nothing, Nothing)
                    End If

                    ' Renaming the entry inside the archive before MoveTo makes the extracted file
                    ' take the destination name.
                    m_objZippedFile.Name = strFileDest
                    m_objDiskFile = CType(m_objZippedFile.MoveTo(objFolderOrigen, True), Xceed.FileSystem.AbstractFile)
                Else
                    If System.IO.File.Exists(objFile.DestinoPath) Then
                        System.IO.File.Delete(objFile.DestinoPath)
                    End If

                End If

                m_iBytesCompressed = 5
                m_iTotalBytesCompressed = 5
                If m_bUseThread Then
                    m_frmParent.prgBar.Invoke(New EventHandler(AddressOf MostrarProgresoFichero))
                Else
                    MostrarProgresoFichero(Nothing, Nothing)
                End If

                m_strStatus = CIdiomaData.TRANS("Descomprimido")
                If m_bUseThread Then
                    m_frmParent.lvwFiles.Invoke(New EventHandler(AddressOf MostrarEstadoFichero))
                Else
                    MostrarEstadoFichero(Nothing, Nothing)
                End If

            Catch ex As Exception
                objError.Publish(ex)
            Finally
                If Not objFolderOrigen Is Nothing Then objFolderOrigen = Nothing
            End Try
            Return objError
        End Function
        ''' <summary>
        ''' Case-insensitive match on FileNameOrigen among import entries only. A file downloaded on
        ''' its own is therefore not overwritten by the copy inside the zip.
        ''' </summary>
        Protected Function ExisteFicheroEnImportados(ByVal strNombreFichero As String) As Boolean
            Dim objFile As CTXFile

            For Each objFile In m_objFiles
                If objFile.Direcion = eTXDirection.e_Importacion Then
                    If objFile.FileNameOrigen.ToUpper = strNombreFichero.ToUpper Then
                        Return True
                    End If
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Same total-range rule as the form: with no entries the maximum becomes done + 1.
        ''' </summary>
        Protected Sub MostrarProgresoTotal(ByVal sender As Object, ByVal e As EventArgs)
            m_frmParent.prgTotal.Minimum = 0
            If m_iMaxNumFiles > 0 Then
                m_frmParent.prgTotal.Maximum = m_iMaxNumFiles
            Else
                m_frmParent.prgTotal.Maximum = m_iCurrentFile + 1
            End If
            m_frmParent.prgTotal.Value = m_iCurrentFile
        End Sub

        Protected Sub MostrarProgresoFichero(ByVal sender As Object, ByVal e As EventArgs)
            m_frmParent.prgBar.Minimum = 0
            If m_iTotalBytesCompressed > 0 Then
                m_frmParent.prgBar.Maximum = m_iTotalBytesCompressed
            Else
                m_frmParent.prgBar.Maximum = m_iBytesCompressed + 1
            End If
            m_frmParent.prgBar.Value = m_iBytesCompressed
        End Sub

        Protected Sub MostrarEstadoFichero(ByVal sender As Object, ByVal e As EventArgs)
            m_frmParent.AddLinea(m_objCurFile, m_strStatus, eTipoIcono.eZipFile)
        End Sub


        ''' <summary>
        ''' Dispose only drops the references to the disk file and the archive.
        ''' </summary>
        Public Sub Dispose() Implements System.IDisposable.Dispose
            If Not m_objDiskFile Is Nothing Then
                m_objDiskFile = Nothing
            End If
            If Not m_objZipArchive Is Nothing Then
                m_objZipArchive = Nothing
            End If
        End Sub
    End Class
    ''' <summary>
    ''' Variant for zips whose names start with HTM: every entry is extracted to the c_DIR_VARIOS
    ''' folder under its own name, without company or agent filtering.
    ''' </summary>
    Protected Class CDescompresionZIPHtml
        Implements IDisposable
        Public Event Terminado(ByVal obj As Object)
        Protected m_strZipDir As String
        Protected m_strZipName As String
        Protected m_iCurrentFile As Integer
        Protected m_strStatus As String
        Protected m_objCurFile As CTXFile
        Protected m_iMaxNumFiles As Integer
        Protected m_iBytesCompressed As Integer
        Protected m_iTotalBytesCompressed As Integer
        Protected m_frmParent As frmTXFiles
        Protected m_bUseThread As Boolean
        Protected m_thrd As System.Threading.Thread
        Protected m_objZipArchive As Xceed.Zip.ZipArchive

        Protected m_objDiskFile As Xceed.FileSystem.AbstractFile
        Protected m_objZippedFiles() As Xceed.FileSystem.AbstractFile
        Protected m_objZippedFile As Xceed.FileSystem.AbstractFile

        Public Sub New(ByVal frmParent As frmTXFiles, ByVal strDir As String, ByVal strZipName As String, ByVal bUseThread As Boolean)
            Dim strFileName As String = strDir + strZipName

            m_frmParent = frmParent
            m_strZipDir = strDir
            m_strZipName = strZipName
            m_bUseThread = bUseThread

            Xceed.Zip.Licenser.LicenseKey = "YOUR-XCEED-ZIP-LICENSE-KEY"

            m_objDiskFile = New Xceed.FileSystem.DiskFile(strFileName)
            m_objZipArchive = New Xceed.Zip.ZipArchive(m_objDiskFile)
            m_objZippedFiles = m_objZipArchive.GetFiles(False, Nothing)
        End Sub

        Public Sub DescomprimirFicheros()
            If m_bUseThread Then
                m_thrd = New System.Threading.Thread(AddressOf DescomprimirFicheros_thread)
                m_thrd.Start()

            Else
                DescomprimirFicheros_thread()

            End If
        End Sub
        ''' <summary>
        ''' An extraction error rethrows and ends the loop. EndUpdate still runs, and Terminado is
        ''' raised only after a full pass.
        ''' </summary>
        Protected Sub DescomprimirFicheros_thread()
            Xceed.Zip.Licenser.LicenseKey = "YOUR-XCEED-ZIP-LICENSE-KEY"

            Dim strDirDest As String
            Dim strFileDest As String
            m_iCurrentFile = 0
            m_iMaxNumFiles = m_objZippedFiles.Length
            If m_bUseThread Then
                m_frmParent.prgTotal.Invoke(New EventHandler(AddressOf MostrarProgresoTotal))
            Else
                MostrarProgresoTotal(Nothing, Nothing)
            End If
            Try
                m_objZipArchive.BeginUpdate()
                For Each m_objZippedFile In m_objZippedFiles
                    strFileDest = m_objZippedFile.Name
                    strDirDest = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_VARIOS)
                    Dim objErrFich As CErrorDesc = DescomprimirFichero(strDirDest, strFileDest)
                    If objErrFich.IsError() Then Throw objErrFich.InnerException

                    m_iCurrentFile = m_iCurrentFile + 1
                    If m_bUseThread Then
                        m_frmParent.prgTotal.Invoke(New EventHandler(AddressOf MostrarProgresoTotal))
                    Else
                        MostrarProgresoTotal(Nothing, Nothing)
                    End If
                Next
            Finally
                m_objZipArchive.EndUpdate()
            End Try
            RaiseEvent Terminado(Nothing)
        End Sub
        ''' <summary>
        ''' Same extraction rule as CDescompresionZIP: an empty entry deletes an existing
        ''' destination file instead of being extracted.
        ''' </summary>
        Protected Function DescomprimirFichero(ByVal strDirDest As String, ByVal strFileDest As String) As CErrorDesc
            Dim objError As New CErrorDesc
            Dim objFolderOrigen As Xceed.FileSystem.AbstractFolder = Nothing

            Try
                m_iBytesCompressed = 0
                m_iTotalBytesCompressed = 5
                If m_bUseThread Then
                    m_frmParent.prgBar.Invoke(New EventHandler(AddressOf MostrarProgresoFichero))
                Else
                    MostrarProgresoFichero(Nothing, Nothing)
                End If

                objFolderOrigen = New Xceed.FileSystem.DiskFolder(strDirDest)
                m_strStatus = CIdiomaData.TRANS("Descomprimiendo")

                Dim objFile As New CTXFile(strDirDest, m_objZippedFile.Name, strFileDest, eTXDirection.e_Importacion)
                If m_objZippedFile.Size > 0 Then
                    m_objCurFile = objFile
                    If m_bUseThread Then
                        m_frmParent.lvwFiles.Invoke(New EventHandler(AddressOf MostrarEstadoFichero))
                    Else
                        MostrarEstadoFichero(Nothing, Nothing)
                    End If

                    m_objZippedFile.Name = strFileDest
                    m_objDiskFile = CType(m_objZippedFile.MoveTo(objFolderOrigen, True), Xceed.FileSystem.AbstractFile)
                Else
                    If System.IO.File.Exists(objFile.DestinoPath) Then
                        System.IO.File.Delete(objFile.DestinoPath)
                    End If

                End If

                m_iBytesCompressed = 5
                m_iTotalBytesCompressed = 5

                If m_bUseThread Then
                    m_frmParent.prgBar.Invoke(New EventHandler(AddressOf MostrarProgresoFichero))
                Else
                    MostrarProgresoFichero(Nothing, Nothing)
                End If

                m_strStatus = CIdiomaData.TRANS("Descomprimido")
                If m_bUseThread Then
                    m_frmParent.lvwFiles.Invoke(New EventHandler(AddressOf MostrarEstadoFichero))
                Else
                    MostrarEstadoFichero(Nothing, Nothing)
                End If


            Catch ex As Exception
                objError.Publish(ex)
            Finally
                If Not objFolderOrigen Is Nothing Then objFolderOrigen = Nothing
            End Try
            Return objError
        End Function


        Protected Sub MostrarProgresoTotal(ByVal sender As Object, ByVal e As EventArgs)
            m_frmParent.prgTotal.Minimum = 0
            If m_iMaxNumFiles > 0 Then
                m_frmParent.prgTotal.Maximum = m_iMaxNumFiles
            Else
                m_frmParent.prgTotal.Maximum = m_iCurrentFile + 1
            End If
            m_frmParent.prgTotal.Value = m_iCurrentFile
        End Sub

        Protected Sub MostrarProgresoFichero(ByVal sender As Object, ByVal e As EventArgs)
            m_frmParent.prgBar.Minimum = 0
            If m_iTotalBytesCompressed > 0 Then
                m_frmParent.prgBar.Maximum = m_iTotalBytesCompressed
            Else
                m_frmParent.prgBar.Maximum = m_iBytesCompressed + 1
            End If
            m_frmParent.prgBar.Value = m_iBytesCompressed
        End Sub

        Protected Sub MostrarEstadoFichero(ByVal sender As Object, ByVal e As EventArgs)
            m_frmParent.AddLinea(m_objCurFile, m_strStatus, eTipoIcono.eZipFile)
        End Sub

        ''' <summary>
        ''' Only the references are dropped here.
        ''' </summary>
        Public Sub Dispose() Implements System.IDisposable.Dispose
            If Not m_objDiskFile Is Nothing Then
                m_objDiskFile = Nothing
            End If
            If Not m_objZipArchive Is Nothing Then
                m_objZipArchive = Nothing
            End If
        End Sub
    End Class

#End Region
#End Region

End Class
