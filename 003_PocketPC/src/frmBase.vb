' Base form for the application's screens. It lays out controls for the configured build and
' screen width, translates captions through CIdiomaData.TRANS, and gives each screen a
' show-and-close pair that imitates a modal dialog. MostrarForm hides the parent, shows this form
' and, when asked, pumps messages until CerrarForm sets the exit flag and the result; CerrarForm
' makes the parent visible again. Derived forms call InicializarDisposicionControles after
' InitializeComponent, as the frmBuscaTodo constructor does.
Imports PocketPC.Intersoft.Tools.PocketPC
Imports PocketPC.Intersoft.Database.Tablas.Configuracion
Imports PocketPC.Intersoft.Errors
Imports PocketPC.Intersoft.Controls
Imports System.Data.SqlTypes
Imports PocketPC.Intersoft.CEWinAPI


Partial Public Class frmBase
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Set only by CerrarForm and polled by the MostrarForm loop; it is the only thing that ends
    ''' that loop.
    ''' </summary>
    Protected m_bExitForm As Boolean
    Protected m_frmParent As Form
    ''' <summary>
    ''' The result that MostrarForm hands back; it stays None until CerrarForm stores one.
    ''' </summary>
    Protected m_eResultado As DialogResult

    Public Property frmParent() As Form
        Get
            Return m_frmParent
        End Get
        Set(ByVal Value As Form)
            m_frmParent = Value
        End Set
    End Property

    Public Overridable Function MostrarForm(ByVal frmParent As Form, Optional ByVal bWaitLoop As Boolean = True) As DialogResult

        ' Informar del formulario padre
        m_bExitForm = False
        ' Both fields are reset on each show, so a form reused after an earlier close waits again
        ' instead of returning at once.
        m_eResultado = DialogResult.None

        Me.Visible = True
        m_frmParent = frmParent


        If Not m_frmParent Is Nothing Then
            m_frmParent.Visible = False
        End If

        If CDatosConfigData.AppExclusiva Then
            PocketPCElements.ShowStart(Me, False)
        Else
            PocketPCElements.ShowStart(Me, True)
        End If
        CWaitCursor.ShowWaitCursor(False)

        If Not m_frmParent Is Nothing Then
            m_frmParent.Visible = False
        End If

        ' With bWaitLoop the call blocks here, sleeping 100 ms and running DoEvents so event
        ' handlers still fire; a handler that calls CerrarForm ends the loop. Nested shows nest
        ' these loops, so an inner screen must close before an outer MostrarForm can return.
        ' Without bWaitLoop the method returns None at once.
        If bWaitLoop Then
            Do
                Threading.Thread.Sleep(100)
                Application.DoEvents()
            Loop While Not m_bExitForm
        End If

        Return m_eResultado

    End Function

    Public Overridable Function CerrarForm(Optional ByVal result As System.Windows.Forms.DialogResult = DialogResult.OK) As DialogResult
        ' With no parent set, closing only hides this form.
        If Not m_frmParent Is Nothing Then
            m_frmParent.Visible = True
        End If
        Me.Visible = False
        m_eResultado = result
        m_bExitForm = True

        'Fuerza la ocultación del teclado al cerrar el form
        Intersoft.CEWinAPI.InputPanel.SipShowIM(Intersoft.CEWinAPI.InputPanel.SIPStatus.SIPF_OFF)

        Return result
    End Function

    Public Sub New()
        MyBase.New()

    End Sub

    ''' <summary>
    ''' Should run once, after InitializeComponent. The special compilation branch moves every
    ''' top-level control down 20 pixels on each run, so a second call would shift them again.
    ''' </summary>
    Protected Sub InicializarDisposicionControles()
        Dim objControl As Control

        Me.BackColor = CMenuArea.ColorFormulario

        If CDatosConfigData.Compilacion = CDatosConfigData.eCompilacion.ciAlmetra Then
            
            '1º PASO:   
            '   Añadir 20 a la posición Y de cada control (espacio en 
            '   la 'barra' superior que se pone en Configura Dispositivo).
            '
            Try
                ' Only the form's direct children move, because controls inside a container move
                ' with it. A font that cannot be set is left as it was, and any failure in the
                ' loop is ignored.
                For Each objControl In Me.Controls
                    objControl.Location = New Drawing.Point(objControl.Location.X, objControl.Location.Y + 20)
                    Try
                        objControl.Font = New Font("Tahoma", 9, FontStyle.Regular)
                    Catch ex As Exception
                    End Try
                Next
            Catch
            End Try

            Me.FormBorderStyle = FormBorderStyle.None
            Me.ControlBox = False
            Me.WindowState = FormWindowState.Maximized
            Me.Font = New Font("Tahoma", 9, FontStyle.Regular)
        Else
            If CDatosConfigData.AppExclusiva Then
                Me.FormBorderStyle = FormBorderStyle.None
                Me.ControlBox = False
                Me.WindowState = FormWindowState.Maximized
            Else
                Me.FormBorderStyle = FormBorderStyle.FixedDialog
                Me.MaximizeBox = False
                Me.MinimizeBox = True
                Me.ControlBox = True
                Me.WindowState = FormWindowState.Normal
            End If
        End If
        '2º PASO:   Escalar todos los controles
        '
        If CDatosConfigData.AnchoPantalla <> 240 Then
            ' 240 is the width the layouts are drawn for; any other width rescales X positions and
            ' widths through Escalar.
            EscalarControles(Me.Controls)
        End If
    End Sub

    ' ---------------------------------------------------------------------
    ' -- Nombre:        EscalarControles
    ' -- Descripción:   Recorre todos los componentes de un formulario
    ' --                y cambia la ubicación y 
    ' --
    ' -- Argumentos:    en    objControles   Colección de controles
    ' --
    ' -- Valor devuelto:  nada
    ' ---------------------------------------------------------------------
    Protected Sub EscalarControles(ByVal objControles As Control.ControlCollection)
        Dim objControl As Control
        Dim bNoEscalar As Boolean

        ' Only horizontal values change. X is scaled for every control, and width for every
        ' control except a PictureBox, whose size is kept. A Panel has its width scaled and its
        ' children handled by the recursive call, then skips the general width step so it is not
        ' scaled twice. Example at AnchoPantalla 480: X 10 and width 100 become X 20 and width
        ' 200.
        For Each objControl In objControles

            bNoEscalar = False

            ' Exceptions are swallowed for each control, so one failing control does not stop the
            ' rest.
            Try

                objControl.Location = New Drawing.Point(Me.Escalar(objControl.Location.X), objControl.Location.Y)

                If TypeOf objControl Is PictureBox Then
                    bNoEscalar = True
                End If

                If TypeOf objControl Is Panel Then
                    objControl.Size = New Drawing.Size(Me.Escalar(objControl.Size.Width), objControl.Size.Height)
                    EscalarControles(objControl.Controls)

                    bNoEscalar = True
                End If

                If Not bNoEscalar Then
                    objControl.Size = New Drawing.Size(Me.Escalar(objControl.Size.Width), objControl.Size.Height)
                End If

            Catch ex As Exception

            End Try

        Next

    End Sub


    ' ---------------------------------------------------------------------
    ' -- Nombre:        Escalar
    ' -- Descripción:   Convierte un valor de pixeles al ancho de la pantalla
    ' ---------------------------------------------------------------------
    Protected Function Escalar(ByVal iValor As Integer) As Integer
        ' The / operator is floating-point division, and the conversion back to Integer rounds to
        ' nearest with ties to even. Example: at width 320 a value of 5 gives 6.67 and returns 7;
        ' at 360 a value of 3 gives 4.5 and returns 4.
        Return ((iValor * CDatosConfigData.AnchoPantalla) / 240)
    End Function

    ' ---------------------------------------------------------------------
    ' -- Nombre:        Traducir
    ' -- Descripción:   Traduce el texto de la propiedad Text de un control
    ' --                a otro idioma
    ' -- Argumentos:    en    objControl  Control.
    ' --                en    strTexto    Texto a traducir
    ' -- Valor devuelto:  nada
    ' ---------------------------------------------------------------------
    Protected Sub Traducir(ByVal objControl As Control, _
                            ByVal strTexto As String)
        objControl.Text = CIdiomaData.TRANS(strTexto)
    End Sub

    ''' <summary>
    ''' MenuItem is not a Control, so menu entries need their own overload.
    ''' </summary>
    Protected Sub Traducir(ByVal objMenu As MenuItem, _
                            ByVal strTexto As String)
        objMenu.Text = CIdiomaData.TRANS(strTexto)
    End Sub

    ''' <summary>
    ''' Returns the translated text for strings that are not captions, such as the MsgBox prompts in
    ''' derived forms.
    ''' </summary>
    Protected Function Traducir(ByVal strTexto As String) As String
        Dim strNueva As String
        strNueva = CIdiomaData.TRANS(strTexto)
        Return strNueva
    End Function

End Class
