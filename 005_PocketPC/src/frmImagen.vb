''' <summary>
''' Shows one image file in a picture box and lets the user switch between normal, centered and
''' stretched display from the menu. Inicializar must be called with the image path to load the
''' bitmap, and the shared ExisteFoto check can be used on its own to see whether a file is there.
''' </summary>
Public Class frmImagen

#Region "Member Variables"
    ''' <summary>
    ''' The only exit path in this form sets it to c_ES_CANCEL, so ExitSeleccion reports c_ES_CANCEL
    ''' after closing.
    ''' </summary>
    Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL
#End Region

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        InicializarDisposicionControles()

        ' Menu and form captions are set through Traducir from these Spanish texts.
        Traducir(mnuCancelar, "Salir")
        Traducir(MenuItem1, "Tamaño")
        Traducir(mnuNormal, "Normal")
        Traducir(mnuCompleta, "Pantalla Completa")
        Traducir(mnuCentrado, "Centrado")

        Traducir(Me, "Imagenes")

    End Sub

#End Region

#Region "Actions"

    Public ReadOnly Property ExitSeleccion() As eExitSeleccion
        Get
            Return m_ExitSeleccion
        End Get
    End Property

    Public Shared Function ExisteFoto(ByVal RutaImagen As String) As Boolean
        Dim err As New Intersoft.Errors.CErrorDesc

        ' Any exception during the check is reported as False, the same as a missing file.
        Try
            If System.IO.File.Exists(RutaImagen) Then
                Return True
            Else
                Return False
            End If
        Catch e As Exception
            Return False
        End Try
    End Function

    Public Function Inicializar(ByVal RutaImagen As String) As Boolean
        Dim err As New Intersoft.Errors.CErrorDesc
        Dim ImagenBit As Bitmap

        Try
            ' When the file is missing nothing is loaded and no error is shown; the function ends
            ' without a Return, so it gives the Boolean default False.
            If ExisteFoto(RutaImagen) Then
                ' Backslashes are replaced with the platform directory separator before the bitmap
                ' is built from the file.
                ImagenBit = New System.Drawing.Bitmap(RutaImagen.Replace("\"c, System.IO.Path.DirectorySeparatorChar))
                Me.PictureBox1.Image = ImagenBit
                Return True
            End If
        Catch e As Exception
            ' Load failures, such as an unreadable image, are published and shown to the user
            ' before returning False.
            err.Publish(e)
            err.MsgBoxError()
            Return False
        End Try

    End Function

#End Region

#Region "Handlers"

    Private Sub mnuCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click
        m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
        CerrarForm(DialogResult.OK)
    End Sub

    Private Sub mnuNormal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNormal.Click
        ' Each size option only changes SizeMode and repaints: Normal draws at original size from
        ' the top-left corner and clips the rest.
        Me.PictureBox1.SizeMode = PictureBoxSizeMode.Normal
        Me.PictureBox1.Refresh()
    End Sub

    Private Sub mnuCentrado_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCentrado.Click
        Me.PictureBox1.SizeMode = PictureBoxSizeMode.CenterImage
        Me.PictureBox1.Refresh()
    End Sub

    Private Sub mnuCompleta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCompleta.Click
        Me.PictureBox1.SizeMode = PictureBoxSizeMode.StretchImage
        Me.PictureBox1.Refresh()
    End Sub

#End Region

#Region "Enumerated"
    Public Enum eExitSeleccion
        c_ES_CANCEL = 0
        c_ES_OK = 1
    End Enum

#End Region

End Class
