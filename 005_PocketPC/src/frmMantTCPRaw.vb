''' <summary>
''' A modal dialog for editing a TCP destination: an IP address, a port, a block size and a delay
''' between blocks. The caller first passes the current values to Inicializado, which stores them
''' and copies them into the text boxes, then shows the form. Accept checks and converts the inputs
''' back into the fields and marks the exit as OK. Cancel leaves the fields as they were. The caller
''' reads the results through the read-only properties.
''' </summary>
Public Class frmMantTCPRaw
    Inherits PocketPC.frmBase

	Protected m_strIP As String
	Protected m_iPuerto As Int32
    Protected m_iTamanoBloque As Integer
    Protected m_iTiempoBloque As Integer
    ''' <summary>
    ''' Starts as cancel, so the dialog reports cancel when it is closed any way other than through
    ''' Accept.
    ''' </summary>
    Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL
    Private m_drImpresora As Intersoft.Database.CFileRow

    Enum eExitSeleccion
        c_ES_CANCEL = 0
        c_ES_OK = 1
    End Enum

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()
        InicializarDisposicionControles()
		Traducir(mnuAceptar, "Aceptar")
		Traducir(mnuCancel, "Cancelar")
        Traducir(Label6, "Tam. Bloque:")
        Traducir(Label7, "Tiempo entre Bloque:")
		Traducir(Me, "Mantenimiento Puerto Serie")
    End Sub

    Public ReadOnly Property strIP() As String
        Get
            Return m_strIP
        End Get
    End Property

	Public ReadOnly Property Puerto() As Int32
		Get
			Return m_iPuerto
		End Get
	End Property

    Public ReadOnly Property TamanoBloque() As Integer
        Get
            Return m_iTamanoBloque
        End Get
    End Property

    Public ReadOnly Property TiempoBloque() As Integer
        Get
            Return m_iTiempoBloque
        End Get
    End Property

    Public ReadOnly Property ExitSeleccion() As eExitSeleccion
        Get
            Return m_ExitSeleccion
        End Get
    End Property

    Public ReadOnly Property ImpresoraSeleccionada() As Intersoft.Database.CFileRow
        Get
            Return m_drImpresora
        End Get
    End Property

    ''' <summary>
    ''' Sets both the stored values and the visible controls, so a caller that later cancels still
    ''' reads these values from the properties. strInfo is only displayed, and the result is always
    ''' True.
    ''' </summary>
    Public Function Inicializado(ByVal strInfo As String, ByVal strIp As String, _
                                 ByVal iPuerto As Integer, ByVal iTamanoBloque As Integer, _
                                 ByVal iTiempoBloque As Integer) As Boolean

        m_strIP = strIp
        m_iPuerto = iPuerto
        m_iTamanoBloque = iTamanoBloque
        m_iTiempoBloque = iTiempoBloque

        txtIP.Text = m_strIP
        txtPuerto.Text = m_iPuerto.ToString
        udTamBloque.Text = m_iTamanoBloque.ToString
        udTiempoBloque.Text = m_iTiempoBloque.ToString
        txtInfo.Text = strInfo

        Inicializado = True
    End Function

    Private Sub mnuAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
		Dim objError As New PocketPC.Intersoft.Errors.CErrorDesc
        ' Empty fields are checked first, so they get their own message instead of the format or
        ' conversion errors below.
        If txtPuerto.Text.Length = 0 Then
            MsgBox(Traducir("Debe introduir un valor en el puerto"))
            Exit Sub
        End If
        If txtIP.Text.Length = 0 Then
            MsgBox(Traducir("Debe introduir un valor en la IP"))
            Exit Sub
        End If
        Try
            If Not EsIPEnFormatoCorrecto(txtIP.Text) Then
                MsgBox(Traducir("La IP debe estar en formato: xxx.xxx.xxx.xxx"))
                Exit Sub
            End If
            m_strIP = txtIP.Text
            Try
                ' A port that cannot be parsed, such as "80a", shows a message and keeps the form
                ' open. The IP has already been stored in m_strIP by this point.
                m_iPuerto = Convert.ToInt32(txtPuerto.Text)
            Catch ex As Exception
                MsgBox(Traducir("El valor del puerto no es valido"))
                Exit Sub
            End Try
            ' A block value that cannot be converted falls to the outer Catch. The error is
            ' published and shown there, and the form stays open with ExitSeleccion unchanged.
            m_iTamanoBloque = Convert.ToInt32(udTamBloque.Text)
            m_iTiempoBloque = Convert.ToInt32(udTiempoBloque.Text)
            m_ExitSeleccion = eExitSeleccion.c_ES_OK
            CerrarForm(Windows.Forms.DialogResult.OK)

        Catch e1 As Exception
            objError.Publish(e1, Nothing)
            objError.MsgBoxError()
        End Try
    End Sub

    ''' <summary>
    ''' True only when there are exactly four dot-separated parts and each parses as Int32 from 0
    ''' to 255; any other number of parts, a part out of range, or an empty or non-numeric part
    ''' gives False. For example "10.0.0" returns False.
    ''' </summary>
    Private Function EsIPEnFormatoCorrecto(ByVal strIP As String) As Boolean
        Dim i, j As Int32
        Dim arrCadena() As String
        Try
            arrCadena = strIP.Split("."c)
            If arrCadena.Length <> 4 Then Return False
            For i = 0 To 3
                ' Convert.ToInt32 accepts surrounding spaces and a sign, so parts such as " 192"
                ' or "+10" still pass.
                j = Convert.ToInt32(arrCadena(i))
                If j < 0 OrElse j > 255 Then Return False
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub mnuCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancel.Click
        ' The form also closes with DialogResult.OK here, so callers tell accept from cancel only
        ' through ExitSeleccion.
        m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
        CerrarForm(Windows.Forms.DialogResult.OK)
    End Sub
End Class
