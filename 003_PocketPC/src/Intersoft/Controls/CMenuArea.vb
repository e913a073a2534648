Imports PocketPC.Intersoft.Preventa.Config
Imports PocketPC.Intersoft.Database.Tablas
Imports PocketPC.Intersoft.Tools.PocketPC

Namespace Intersoft.Controls
    ''' <summary>
    ''' Draws the menu area (background fill, background bitmap, main menus, logo, agent name and
    ''' date) and turns taps into selections. A tap can pick a main menu, a submenu or a button, and
    ''' a granted button tap is reported through OnCommand.
    ''' </summary>
    Public Class CMenuArea
        Inherits System.Windows.Forms.Control

        ''' <summary>
        ''' Receives the Comando string of the button that was tapped and allowed.
        ''' </summary>
        Public Delegate Sub del_OnCommand(ByVal Comando As String)

        ''' <summary>
        ''' Raised from OnMouseDown only after the password prompt grants the button. Handlers run
        ''' synchronously while the button is drawn as enabled, and the button is drawn disabled
        ''' again once they return.
        ''' </summary>
        Public Event OnCommand As del_OnCommand

        'Coleccion de objetos del menu horizontal Publico
        Public ReadOnly Property MainMenu() As Microsoft.VisualBasic.Collection
            Get
                ' Returns the collection object itself, so items added through this property skip
                ' AgregarMenuHorizontal and are not auto-selected as the first menu.
                Return Me.m_colHorzMenu
            End Get
        End Property

        'Coleccion de objetos del menu horizontal
        Protected m_colHorzMenu As New Microsoft.VisualBasic.Collection

        'Objeto de menu Actual horizontal (El seleccionado)
        Private m_objSelHorzMenu As CMainMenu = Nothing

        'Objeto de boton seleccionado
        Private m_objSelButton As CButtonMenu

        ''' <summary>
        ''' Prefix for the embedded resource names used as fallback images, e.g. "PocketPC" &amp;
        ''' ".fondo.gif" gives "PocketPC.fondo.gif".
        ''' </summary>
        Public Shared g_NamespaceName As String = "PocketPC"

        'Formulario donde se renderizara el menu (Solo dibuja los submenus y los botones,
        'los menus principales los dibuja el propio Menuarea
        Protected m_frmParent As Form

        'Area de dibujado de menu
        'Rectangulo que va de left 0 top 0 del formulario hasta el final del mismo
        Protected m_X As Integer
        ''' <summary>
        ''' m_X, m_Y, m_Ancho and m_Alto are set only by a type "1" record in LoadFormFile. Until
        ''' then they stay 0, so OnPaint fills nothing and the button hit test in OnMouseDown never
        ''' matches.
        ''' </summary>
        Protected m_Y As Integer
        Protected m_Ancho As Integer
        Protected m_Alto As Integer

        'Bitmap con el logo de la empresa el agente y/o efe descargados de la misma
        Protected m_BMPLogo As System.Drawing.Bitmap

        'Posicion donde se pondra el logo
        Protected m_BMPLogoPos As Point

        'bitmap de fondo
        Protected m_BMPBotonera As System.Drawing.Bitmap

        ''' <summary>
        ''' Shared default colour, overwritten by each type "1" record. Because it is Shared, every
        ''' instance, ColorFormulario and AreaColor all see the last value loaded.
        ''' </summary>
        Protected Shared m_Color As Color = System.Drawing.Color.FromArgb(143, 163, 178)
        ''' <summary>
        ''' Gives access to the shared area colour without needing an instance, e.g. for forms that
        ''' want to match the menu background.
        ''' </summary>
        Public Shared ReadOnly Property ColorFormulario() As Color
            Get
                Return m_Color
            End Get
        End Property

        'Posicion del cuadro donde se presenta el agente
        Protected m_rectAgente As System.Drawing.Rectangle

        ''' <summary>
        ''' Instance view of the same shared colour returned by ColorFormulario.
        ''' </summary>
        Public ReadOnly Property AreaColor() As Color
            Get
                Return CMenuArea.m_Color
            End Get
        End Property

        ''' <summary>
        ''' frmParent is kept so submenus can be built on it, the password dialog can be owned by
        ''' it, and PocketPCElements.ShowStart can act on it during every paint.
        ''' </summary>
        Public Sub New(ByVal frmParent As Form)
            MyBase.New()

            Me.m_frmParent = frmParent
            Me.m_objSelButton = Nothing
            Me.m_rectAgente = New System.Drawing.Rectangle(112, 240, 104, 32)
        End Sub

        ''' <summary>
        ''' Reads the menu file one record at a time and builds the menu tree from it. The first
        ''' byte of each record ('1'..'4') sets its length and meaning: '1' area layout and images,
        ''' '2' main menu, '3' submenu, '4' button. A submenu is attached to the latest main menu
        ''' and a button to the latest submenu, so the file order defines the tree. Exceptions are
        ''' published into the returned error object rather than thrown.
        ''' </summary>
        Public Function LoadFormFile(ByVal File As String) As PocketPC.Intersoft.Errors.IErrorDesc
            Const strFuncName As String = "CMenuArea::LoadFromFile ()"

            Dim ConfigMenuData As Configuracion.CConfigMenuData
            Dim ConfigMenuFile As PocketPC.Intersoft.IO.CFileReg
            Dim fRowMenu As PocketPC.Intersoft.Database.CFileRow
            Dim bufferRead() As Byte

            Dim objMenuPri As CMainMenu
            Dim objSubMenu As CSubMenu
            Dim colorText As Color

            Dim TextoPri As String

            Dim sCodBoton As String
            Dim sUrlBoton As String

            Dim ErrorDesc As New PocketPC.Intersoft.Errors.CErrorDesc
            Dim strIconEnable As String
            Dim colorFondo As Color

            Try
                ' Folder where image file names from the records are looked up. Missing files fall
                ' back to embedded resources.
                Dim dir As String = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_MENU)
                ConfigMenuData = New Configuracion.CConfigMenuData()
                ConfigMenuFile = New PocketPC.Intersoft.IO.CFileReg(Configuracion.CConfigMenuData.Directorio, _
                                                                    Configuracion.CConfigMenuData.NombreFichero, _
                                                                    Configuracion.CConfigMenuData.Extension, _
                                                                    False, True)
                Dim Encoder As New System.Text.ASCIIEncoding
                Dim cont As Integer
                Dim sSizeAboutReg As Integer
                Dim strButtonEnable As String
                Dim sNombreMenuPri As String
                ' ConfigMenuData(i) holds the record length for type i+1. The file is opened with
                ' the type "1" length, but the loop below reads every record itself with the
                ' length of its own type.
                ConfigMenuFile.TamanoReg = ConfigMenuData(0)
                ' OpenOrCreate means a missing file is created empty. The first position check
                ' then fails, fRowMenu becomes Nothing, and the loop ends with no menus loaded.
                ErrorDesc = ConfigMenuFile.AbrirFichero(System.IO.FileMode.OpenOrCreate)
                If ErrorDesc.IsError Then
                    Return ErrorDesc
                End If
                ' Counts main-menu records from 1. It picks the default images main1/main2/main3
                ' in the type "2" branch.
                cont = 1
                Do
                    Dim pos_lect As Integer = ConfigMenuFile.FileStream.Position
                    If pos_lect < ConfigMenuFile.FileStream.Length Then
                        Dim TipoReg As Byte
                        ' Peeks at the type byte, then seeks back so the full record, type byte
                        ' included, is read into the buffer below.
                        TipoReg = ConfigMenuFile.FileStream.ReadByte()
                        ConfigMenuFile.FileStream.Seek(pos_lect, System.IO.SeekOrigin.Begin)
                        Select Case TipoReg
                            Case CInt(Asc("1"))
                                ' Each record takes its declared length plus two bytes in the
                                ' file. E.g. with ConfigMenuData(0) = 50, the next 52 bytes are
                                ' read and decoded.
                                sSizeAboutReg = ConfigMenuData(0) + 2
                            Case CInt(Asc("2"))
                                sSizeAboutReg = ConfigMenuData(1) + 2
                            Case CInt(Asc("3"))
                                sSizeAboutReg = ConfigMenuData(2) + 2
                            Case CInt(Asc("4"))
                                sSizeAboutReg = ConfigMenuData(3) + 2
                        End Select
                        ' ReDim with upper bound sSizeAboutReg makes sSizeAboutReg+1 elements, but
                        ' only sSizeAboutReg bytes are filled and decoded.
                        ReDim bufferRead(sSizeAboutReg)
                        ConfigMenuFile.FileStream.Read(bufferRead, 0, sSizeAboutReg)
                        Dim sRowData As String = Encoder.GetString(bufferRead, 0, sSizeAboutReg)
                        Select Case TipoReg
                            Case CInt(Asc("1"))
                                ' Type "1" columns: 1 area colour, 2-5 area x/y/width/height, 6
                                ' background image name, 7 logo image name, 8-9 logo position.
                                fRowMenu = New PocketPC.Intersoft.Database.CFileRow(Configuracion.CConfigMenuData.NombreFichero, _
                                                                                    ConfigMenuData.Columnas(0), _
                                                                                    sRowData)
                                Dim x, y, ancho, alto As Integer
                                x = CInt(fRowMenu.Value(2))
                                y = CInt(fRowMenu.Value(3))
                                ancho = CInt(fRowMenu.Value(4))
                                alto = CInt(fRowMenu.Value(5))
                                ' The file stores RGB colours: they are made opaque here and below.
                                m_Color = Color.FromArgb(&HFF000000 Or CInt(fRowMenu.Value(1)))
                                strIconEnable = CStr(fRowMenu.Value(7)).Trim
                                Dim LogoX, LogoY As Integer
                                LogoX = CInt(fRowMenu.Value(8))
                                LogoY = CInt(fRowMenu.Value(9))
                                TextoPri = CStr(fRowMenu.Value(6)).Trim

                                ' If the name is blank, the path is just the folder, which
                                ' File.Exists reports as absent. The embedded background is then
                                ' used, with the colour or monochrome variant chosen by
                                ' CSystemInfo.IsMonocromo.
                                If Not System.IO.File.Exists(dir & TextoPri) Then
                                    'Cargamos el gif
                                    If Not CSystemInfo.IsMonocromo Then
                                        m_BMPBotonera = New Bitmap(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(g_NamespaceName & ".fondo.gif"))
                                    Else
                                        m_BMPBotonera = New Bitmap(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(g_NamespaceName & ".fondobn.gif"))
                                    End If
                                Else
                                    m_BMPBotonera = New Bitmap(dir & TextoPri)
                                End If

                                If Not System.IO.File.Exists(dir & strIconEnable) Then
                                    'Cargamos el gif
                                    If Not CSystemInfo.IsMonocromo Then
                                        m_BMPLogo = New Bitmap(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(g_NamespaceName & ".logo.gif"))
                                    Else
                                        m_BMPLogo = New Bitmap(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(g_NamespaceName & ".logobn.gif"))
                                    End If
                                Else
                                    m_BMPLogo = New Bitmap(dir & strIconEnable)
                                End If

                                ' Area bounds and logo position are stored only after both bitmaps
                                ' load. If a bitmap throws, the Catch runs and the earlier values
                                ' remain.
                                Me.m_BMPLogoPos.X = LogoX
                                Me.m_BMPLogoPos.Y = LogoY
                                m_Alto = alto
                                m_Ancho = ancho
                                m_X = x
                                m_Y = y

                            Case CInt(Asc("2"))
                                'CREAR EL OBJETO HORIZONTAL PRINCIPAL '
                                fRowMenu = New PocketPC.Intersoft.Database.CFileRow(Configuracion.CConfigMenuData.NombreFichero, _
                                                                                    ConfigMenuData.Columnas(1), _
                                                                                    sRowData)
                                Dim x, y, ancho, alto As Integer
                                ' Type "2" columns: 1 background colour, 2 text colour (passed
                                ' twice to CMainMenu), 3-6 bounds, 7-8 image names, 9 code, 10
                                ' name.
                                x = CInt(fRowMenu.Value(3))
                                y = CInt(fRowMenu.Value(4))
                                ancho = CInt(fRowMenu.Value(5))
                                alto = CInt(fRowMenu.Value(6))
                                colorFondo = Color.FromArgb(&HFF000000 Or CInt((fRowMenu.Value(1))))
                                colorText = Color.FromArgb(&HFF000000 Or CInt((fRowMenu.Value(2))))
                                TextoPri = CStr(fRowMenu.Value(7)).Trim
                                strButtonEnable = CStr(fRowMenu.Value(8)).Trim
                                ' Default image names for a blank column depend on position. The
                                ' first three main menus get main1/main2/main3 ("mainbn" on
                                ' monochrome), and later ones reuse 1. E.g. the 3rd main menu gets
                                ' "main3e.gif", the 5th gets "main1e.gif".
                                If TextoPri.Length = 0 Then
                                    If cont < 4 Then
                                        If Not CSystemInfo.IsMonocromo Then
                                            TextoPri = "main" & CStr(cont) & "e.gif"
                                        Else
                                            TextoPri = "mainbn" & CStr(cont) & "e.gif"
                                        End If
                                    Else
                                        If Not CSystemInfo.IsMonocromo Then
                                            TextoPri = "main1e.gif"
                                        Else
                                            TextoPri = "mainbn1e.gif"
                                        End If
                                    End If
                                End If
                                If strButtonEnable.Length = 0 Then
                                    If cont < 4 Then
                                        If Not CSystemInfo.IsMonocromo Then
                                            strButtonEnable = "main" & CStr(cont) & "d.gif"
                                        Else
                                            strButtonEnable = "mainbn" & CStr(cont) & "d.gif"
                                        End If
                                    Else
                                        If Not CSystemInfo.IsMonocromo Then
                                            strButtonEnable = "main1d.gif"
                                        Else
                                            strButtonEnable = "mainbn1d.gif"
                                        End If
                                    End If
                                End If
                                sCodBoton = CStr(fRowMenu.Value(9)).Trim
                                sNombreMenuPri = CStr(fRowMenu.Value(10)).Trim
                                objMenuPri = New CMainMenu(x, y, ancho, alto, _
                                                            colorFondo, colorText, colorText, _
                                                            TextoPri, _
                                                            strButtonEnable, sCodBoton, sNombreMenuPri)
                                ' Incremented only for type "2" records, so submenu and button
                                ' records between main menus don't shift the default numbering.
                                cont += 1
                                ' The first main menu added becomes the enabled, selected one.
                                Me.AgregarMenuHorizontal(objMenuPri)
                            Case CInt(Asc("3"))
                                'CREAR EL OBJETO HORIZONTAL SECUNDARIO '
                                fRowMenu = New PocketPC.Intersoft.Database.CFileRow(Configuracion.CConfigMenuData.NombreFichero, _
                                                                                    ConfigMenuData.Columnas(2), _
                                                                                    sRowData)
                                ' A type "3" record that comes before any main menu is read and
                                ' then dropped. objMenuPri is still Nothing at that point.
                                If Not objMenuPri Is Nothing Then
                                    Dim x, y, ancho, alto As Integer
                                    ' Type "3" columns: 1 background, 2 text colour, 3 frame
                                    ' colour, 4-7 bounds, 8-9 image names, 10 name.
                                    x = CInt(fRowMenu.Value(4))
                                    y = CInt(fRowMenu.Value(5))
                                    ancho = CInt(fRowMenu.Value(6))
                                    alto = CInt(fRowMenu.Value(7))
                                    colorFondo = Color.FromArgb(&HFF000000 Or CInt((fRowMenu.Value(1))))
                                    Dim colorTextoNivel2 As Color = Color.FromArgb(&HFF000000 Or CInt((fRowMenu.Value(2))))
                                    Dim colorMarcoBoton As Color = Color.FromArgb(&HFF000000 Or CInt((fRowMenu.Value(3))))
                                    TextoPri = CStr(fRowMenu.Value(8)).Trim
                                    Dim strSubEnableName As String = CStr(fRowMenu.Value(9)).Trim
                                    If TextoPri.Length = 0 Then
                                        If Not CSystemInfo.IsMonocromo Then
                                            TextoPri = "sub1e.gif"
                                        Else
                                            TextoPri = "subbn1e.gif"
                                        End If
                                    End If
                                    If strSubEnableName.Length = 0 Then
                                        If Not CSystemInfo.IsMonocromo Then
                                            strSubEnableName = "sub1d.gif"
                                        Else
                                            strSubEnableName = "subbn1d.gif"
                                        End If
                                    End If
                                    Dim sNombreMenuSec As String
                                    sNombreMenuSec = CStr(fRowMenu.Value(10)).Trim
                                    ' Submenus get the parent form, since they and their buttons
                                    ' are drawn on the form rather than by this control.
                                    objSubMenu = New CSubMenu(Me.m_frmParent, x, y, ancho, alto, colorTextoNivel2, colorMarcoBoton, colorFondo, TextoPri, strSubEnableName, sNombreMenuSec)
                                    objMenuPri.AgregarSubMenu(objSubMenu)
                                End If
                            Case CInt(Asc("4"))
                                'CREAR EL OBJETO VERTICAl SECUNDARIO '
                                fRowMenu = New PocketPC.Intersoft.Database.CFileRow(Configuracion.CConfigMenuData.NombreFichero, _
                                                                                    ConfigMenuData.Columnas(3), _
                                                                                    sRowData)
                                ' Buttons go to the most recent submenu, even if a later type "2"
                                ' record started a new main menu with no submenu yet. A button
                                ' before any submenu is dropped.
                                If Not objSubMenu Is Nothing Then
                                    Dim x, y, ancho, alto As Integer
                                    ' Type "4" columns: 1 background, 2 text, 3 frame colour, 4-7
                                    ' bounds, 8 code, 9-10 image names, 11 icon, 12 URL.
                                    x = CInt(fRowMenu.Value(4))
                                    y = CInt(fRowMenu.Value(5))
                                    ancho = CInt(fRowMenu.Value(6))
                                    alto = CInt(fRowMenu.Value(7))
                                    colorFondo = Color.FromArgb(&HFF000000 Or CInt((fRowMenu.Value(1))))
                                    colorText = Color.FromArgb(&HFF000000 Or CInt((fRowMenu.Value(2))))
                                    Dim colorMarcoBoton As Color = Color.FromArgb(&HFF000000 Or CInt((fRowMenu.Value(3))))
                                    TextoPri = CStr(fRowMenu.Value(9)).Trim
                                    strButtonEnable = CStr(fRowMenu.Value(10)).Trim
                                    ' Defaults here are "btn1d" for column 9 and "btn1e" for
                                    ' column 10, with the "btnbn" variants on monochrome devices.
                                    If TextoPri.Length = 0 Then
                                        If Not CSystemInfo.IsMonocromo Then
                                            TextoPri = "btn1d.gif"
                                        Else
                                            TextoPri = "btnbn1d.gif"
                                        End If
                                    End If
                                    If strButtonEnable.Length = 0 Then
                                        If Not CSystemInfo.IsMonocromo Then
                                            strButtonEnable = "btn1e.gif"
                                        Else
                                            strButtonEnable = "btnbn1e.gif"
                                        End If
                                    End If

                                    sCodBoton = CStr(fRowMenu.Value(8)).Trim
                                    strIconEnable = CStr(fRowMenu.Value(11)).Trim
                                    sUrlBoton = CStr(fRowMenu.Value(12)).Trim
                                    Dim objBoton As CButtonMenu
                                    objBoton = New CButtonMenu(x, y, ancho, alto, colorText, colorMarcoBoton, colorFondo, TextoPri, strButtonEnable, sCodBoton, strIconEnable, sUrlBoton)
                                    objSubMenu.AgregarBoton(objBoton)
                                End If
                        End Select
                    Else
                        ' The loop ends only when fRowMenu is Nothing. Reaching the end of the
                        ' stream is the normal exit.
                        fRowMenu = Nothing
                    End If
                Loop While Not fRowMenu Is Nothing
            Catch ex As Exception
                ' Menus added before the exception stay in m_colHorzMenu. The caller sees only the
                ' error object.
                ErrorDesc.Publish(ex, strFuncName)
            Finally
                ' Runs on every path, including the early Return after a failed open, so the file
                ' is always closed.
                If (Not ConfigMenuFile Is Nothing) Then
                    ConfigMenuFile.Dispose()
                    ConfigMenuFile = Nothing
                End If
            End Try
            Return ErrorDesc
        End Function

        'Metodo para agregar un menu horizontal
        Public Function AgregarMenuHorizontal(ByVal objMenu As CMainMenu) As Boolean
            ' Items are stored without a key, so the same menu can be added twice and is then
            ' painted and hit-tested twice.
            Me.m_colHorzMenu.Add(objMenu)

            ' Only the very first menu ever added is auto-selected. Later ones keep whatever
            ' Enabled state they were built with.
            If Me.m_colHorzMenu.Count = 1 Then
                objMenu.Enabled = True
                Me.m_objSelHorzMenu = objMenu
            End If
        End Function

        ''' <summary>
        ''' Later drawing covers earlier drawing: area fill, background bitmap, main menus, logo,
        ''' then the agent text and date on top.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

            Dim borde As System.Drawing.SolidBrush = New SolidBrush(Color.White)
            Dim text As System.Drawing.SolidBrush = New SolidBrush(Color.Bisque)
            Dim objColorBrush As SolidBrush
            Dim objGd As System.Drawing.Graphics = e.Graphics

            objColorBrush = New SolidBrush(Me.m_Color)
            ' The fill shows wherever the background bitmap is transparent or smaller than the
            ' area.
            objGd.FillRectangle(objColorBrush, Me.m_X, Me.m_Y, Me.m_Ancho, Me.m_Alto)
            objColorBrush.Dispose()

            'Primero pintamos el fondo de la botonera
            If Not m_BMPBotonera Is Nothing Then
                objGd.DrawImage(Me.m_BMPBotonera, Me.m_X, Me.m_Y)
            End If

            'Ahora pintamos los botones
            Dim objMenuHorz As CMainMenu

            For Each objMenuHorz In Me.m_colHorzMenu
                ' Each main menu draws itself with the shared Graphics. The collection order is
                ' the file order.
                objMenuHorz.Paint(objGd)
            Next

            'Dibujando el Bitmap con el Logo
            If Not Me.m_BMPLogo Is Nothing Then
                objGd.DrawImage(Me.m_BMPLogo, Me.m_BMPLogoPos.X, Me.m_BMPLogoPos.Y)
            End If

            'PINTANDO EL AGENTE'
            Dim fechaActual As DateTime = DateTime.Now

            Dim font As Font

            'Pintamos el Nombre del Agente '
            'Primero dibujamos la cadena'
            Dim CodigoNombreAgente As String = PocketPC.Intersoft.Database.Tablas.Configuracion.CAgenteData.CodigoAgente.Trim + "-" + PocketPC.Intersoft.Database.Tablas.Configuracion.CAgenteData.NombreAgente.Trim
            Dim sf As Drawing.SizeF
            font = New Font("Arial", 10, FontStyle.Bold)

            'Pintamos la cadena en color blanco si no tenemos submenu seleccionado,
            'si no, lo pintamos del color del texto del submenu seleccionado
            If m_objSelHorzMenu Is Nothing OrElse m_objSelHorzMenu.SubMenuSeleccionado Is Nothing Then
                objColorBrush = New SolidBrush(Color.White)
            Else
                objColorBrush = New SolidBrush(m_objSelHorzMenu.SubMenuSeleccionado.EnTextColor)
            End If
            sf = objGd.MeasureString(CodigoNombreAgente, font)
            'X Centrada
            Dim pose As Point = New Point(CInt(m_rectAgente.Left + ((m_rectAgente.Width - sf.Width) / 2)), m_rectAgente.Top)
            objGd.DrawString(CodigoNombreAgente, font, objColorBrush, pose.X, pose.Y)

            'Y Ahora pintamos es String de la fecha
            'Primero dibujamos la cadena'
            Dim CadFecha As String = fechaActual.ToString("dd-MMM-yyyy")
            sf = objGd.MeasureString(CadFecha, font)
            'X Centrada
            pose = New Point(CInt(m_rectAgente.Left + ((m_rectAgente.Width - sf.Width) / 2)), (m_rectAgente.Top + 12))
            objGd.DrawString(CadFecha, font, objColorBrush, pose.X, pose.Y)

            font.Dispose()
            font = Nothing
            objColorBrush.Dispose()
            borde.Dispose()
            text.Dispose()


            ' Runs on every repaint, including the small agent-box refreshes triggered by each
            ' tap.
            If PocketPC.Intersoft.Database.Tablas.Configuracion.CDatosConfigData.AppExclusiva Then
                PocketPCElements.ShowStart(m_frmParent, False)
            Else
                PocketPCElements.ShowStart(m_frmParent, True)
            End If

        End Sub

        ''' <summary>
        ''' Hit-tests three zones in order: the top strip (y ≤ 30) for main menus, the left column
        ''' (x ≤ 90) for submenus, then the area rectangle for buttons. The first zone that handles
        ''' the tap ends processing.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
            Dim x, y As Integer
            Dim bEnable As Boolean
            Dim ErrorDesc As New PocketPC.Intersoft.Errors.CErrorDesc
            Dim objButton As CButtonMenu
            Dim objMenuPadre As CMainMenu

            x = e.X
            y = e.Y

            'Actualizamos el Agente en el Menu principal'
            ActualizarAgente()

            If y <= 30 Then
                'Miramos en el caso de estar en la parte superior donde podemos pulsar
                'Que boton de entre los menus principales se ha pulsado'
                For Each objMenuPadre In Me.m_colHorzMenu
                    ' A hit on a main menu ends the handler below even if access is denied, so the
                    ' tap never reaches the submenu or button zones.
                    If objMenuPadre.SeHaPulsado(x, y) Then
                        'Se ha pulsado este objeto, tenemos que ponerlo como seleccionado''
                        If Not Me.m_objSelHorzMenu Is Nothing Then
                            If (Me.m_objSelHorzMenu.Equals(objMenuPadre)) Then
                                Exit Sub
                            Else
                                ' bEnable starts False and is set by the prompt for the menu's
                                ' CodPassword. If no menu is selected yet, no prompt runs, bEnable
                                ' stays False and the tapped menu is not selected.
                                ErrorDesc = frmPassword.PreguntarPassword(Me.m_frmParent, objMenuPadre.CodPassword, bEnable)
                                If ErrorDesc.MsgBoxError Then
                                    bEnable = False
                                End If

                                If bEnable Then
                                    Me.m_objSelHorzMenu.Enabled = False
                                End If
                            End If
                        End If

                        If bEnable Then
                            objMenuPadre.Enabled = True
                            Me.m_objSelHorzMenu = objMenuPadre
                            'Borramos todo y lo dibujamos
                            Invalidate(New Rectangle(0, 0, Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height))
                        End If

                        Exit Sub
                    End If
                Next
            End If

            'Si hemos pulsado en el area del Submenu comprobamos este'
            If x <= 90 Then
                'Como se ha pinchado en la columna seleccionamos el menu adecuado
                'Si no hay un menu principal seleccionado no hace falta pintar nada
                If Not (Me.m_objSelHorzMenu Is Nothing) Then
                    'El menu esta activo
                    Dim objSubEnc As CSubMenu
                    For Each objSubEnc In Me.m_objSelHorzMenu.SubMenus
                        ' Submenu selection has no password check, unlike main menus and buttons.
                        If objSubEnc.SeHaPulsado(x, y) Then
                            'Se ha pulsado este objeto, tenemos que ponerlo como seleccionado''
                            If Not objSubEnc Is Nothing Then
                                'Si hay un submenu anterior lo invalidamos

                                If Me.m_objSelHorzMenu.SubMenuSeleccionado.Equals(objSubEnc) Then
                                    Exit Sub
                                Else
                                    Me.m_objSelHorzMenu.SubMenuSeleccionado.Enabled = False

                                    Invalidate(New Rectangle(Me.m_objSelHorzMenu.SubMenuSeleccionado.PosX, Me.m_objSelHorzMenu.SubMenuSeleccionado.PosY, Me.m_objSelHorzMenu.SubMenuSeleccionado.Ancho, Me.m_objSelHorzMenu.SubMenuSeleccionado.Alto))
                                End If
                            End If

                            objSubEnc.Enabled = True
                            Me.m_objSelHorzMenu.SubMenuSeleccionado = objSubEnc

                            Invalidate(New Rectangle(Me.m_objSelHorzMenu.SubMenuSeleccionado.PosX, Me.m_objSelHorzMenu.SubMenuSeleccionado.PosY, Me.m_objSelHorzMenu.SubMenuSeleccionado.Ancho, Me.m_objSelHorzMenu.SubMenuSeleccionado.Alto))
                            ' The button area is repainted too, so the newly selected submenu's
                            ' buttons replace the old ones.
                            Invalidate(New Rectangle(Me.m_X, Me.m_Y, Me.m_Ancho, Me.m_Alto))

                            Exit Sub
                        End If
                    Next
                End If
            End If

            'Apartir de aqui es el area de botones'
            Dim botonera As Rectangle
            ' Button area, taken from the type "1" record bounds.
            botonera = New System.Drawing.Rectangle(Me.m_X, Me.m_Y, Me.m_Ancho, Me.m_Alto)
            If botonera.Contains(x, y) Then
                If Not (Me.m_objSelHorzMenu Is Nothing) _
                AndAlso Not (Me.m_objSelHorzMenu.SubMenuSeleccionado Is Nothing) Then
                    'Buscamos El boton'
                    For Each objButton In Me.m_objSelHorzMenu.SubMenuSeleccionado.Buttons
                        If objButton.SeHaPulsado(x, y) Then
                            ' m_objSelButton is cleared after each button tap, so this match only
                            ' happens when a tap is handled while a previous OnCommand is still
                            ' running, for example during DoEvents.
                            If Not (Me.m_objSelButton Is Nothing) Then
                                If objButton.Equals(Me.m_objSelButton) Then
                                    Exit Sub
                                End If
                            End If

                            ErrorDesc = frmPassword.PreguntarPassword(Me.m_frmParent, objButton.CodPassword, bEnable)
                            ' An error reported by the prompt counts as a denial.
                            If ErrorDesc.MsgBoxError Then
                                bEnable = False
                            End If

                            If bEnable AndAlso Not (Me.m_objSelButton Is Nothing) Then
                                Me.m_objSelButton.Enabled = False
                                Invalidate(Me.m_objSelButton.Rectangulo)
                            End If

                            ' Momentary press: the button is drawn enabled, DoEvents lets that
                            ' repaint show, the command runs, then the button is drawn disabled
                            ' again.
                            If bEnable Then
                                Me.m_objSelButton = objButton
                                Me.m_objSelButton.Enabled = True
                                Invalidate(Me.m_objSelButton.Rectangulo)
                                Application.DoEvents()
                                RaiseEvent OnCommand(Me.m_objSelButton.Comando)
                                Me.m_objSelButton.Enabled = False
                                Invalidate(Me.m_objSelButton.Rectangulo)
                            End If

                            ' Cleared whether the tap was granted or not, so no button stays
                            ' selected between taps.
                            Me.m_objSelButton = Nothing
                            'Nos salimos del boton'
                            Exit Sub
                        End If
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Invalidates only the agent box. OnPaint still runs, but its output is clipped to that
        ''' box.
        ''' </summary>
        Public Sub ActualizarAgente()
            'Refrescamos solo el cuadrado del agente'
            Invalidate(m_rectAgente)
        End Sub

    End Class
End Namespace
