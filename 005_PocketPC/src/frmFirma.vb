' Captures a handwritten signature and saves it as a monochrome BMP file. Inicializar must run
' first: it loads an existing signature with the given name or creates a blank white canvas, and
' sets up the bitmap and Graphics that the stylus handlers draw line segments onto. Clearing
' repaints that bitmap, and Accept writes it through WriteBMP at one bit per pixel before closing.
' Accept and Cancel both close with DialogResult.OK, so callers learn the outcome from
' ExitSeleccion.
Imports System.IO


Partial Public Class frmFirma
    Inherits PocketPC.frmBase

    Public Sub New()
        MyBase.New()

        InitializeComponent()
        InicializarDisposicionControles()
        Traducir(Me.mnuBorrar, "Borrar")
        Traducir(Me.mnuAceptar, "Aceptar")
        Traducir(Me.mnuCancelar, "Cancelar")
        Traducir(Me.Label1, "Por favor, firme en el recuadro blanco de abajo")
        Traducir(Me, "Firma")

    End Sub


    Private m_NombreImagen As String

    ''' <summary>
    ''' Signature folder taken from configuration; file names are appended to it directly, with no
    ''' separator added.
    ''' </summary>
    Public Shared ReadOnly Property Dir() As String
        Get
            Return PocketPC.Intersoft.Preventa.Config.CConfigDir.GetDirectorio(PocketPC.Intersoft.Preventa.Config.CConfigDir.eCodDir.c_DIR_FIRMA)
        End Get
    End Property

    Public Enum eExitSeleccion As Integer
        c_ES_CANCEL = 0
        c_ES_OK = 1
    End Enum

    Private m_gphDraw As Graphics
    Private m_bmp As Bitmap
    Private m_oldX As Integer
    Private m_oldY As Integer
    ''' <summary>
    ''' Starts as cancel and becomes OK only after a save that did not throw.
    ''' </summary>
    Private m_ExitSeleccion As eExitSeleccion = eExitSeleccion.c_ES_CANCEL

    Public ReadOnly Property ExitSeleccion() As eExitSeleccion
        Get
            Return m_ExitSeleccion
        End Get
    End Property

    Public Function Inicializar(ByVal fichero As String) As Boolean
        Dim gE As New PocketPC.Intersoft.Errors.CErrorDesc

        Try

            ' The name is the trimmed base name plus the configured signature extension; the same
            ' name is used for loading here and for saving on Accept.
            m_NombreImagen = fichero.Trim & "." & PocketPC.Intersoft.Preventa.Config.CConfigExtension.GetExtension(PocketPC.Intersoft.Preventa.Config.CConfigExtension.eCodExtension.c_DIR_FIRMA) 'fichero

            If System.IO.File.Exists(Dir & m_NombreImagen) Then
                ' The file's image is copied into a new bitmap of the same size, so drawing
                ' continues on an image independent of the one disposed at End Using.
                Using bmpFichero As New Bitmap(Dir & m_NombreImagen)
                    m_bmp = New Bitmap(bmpFichero.Width, bmpFichero.Height)
                    m_gphDraw = Graphics.FromImage(m_bmp)
                    m_gphDraw.DrawImage(bmpFichero, 0, 0)
                End Using

            Else
                m_bmp = New Bitmap(Me.PictureBox1.Width, Me.PictureBox1.Height)
                m_gphDraw = Graphics.FromImage(m_bmp)
                m_gphDraw.FillRectangle(New SolidBrush(Color.White), New Rectangle(0, 0, Me.PictureBox1.Width, Me.PictureBox1.Height))

            End If

            ' The border is sized from the picture box, not from the loaded image, and Borrar
            ' redraws it after each clear.
            m_gphDraw.DrawRectangle(New Pen(Color.Black), New Rectangle(0, 0, Me.PictureBox1.Width - 1, Me.PictureBox1.Height - 1))
            Me.PictureBox1.Image = m_bmp
            Me.PictureBox1.Refresh()

        Catch ex As Exception
            gE.Publish(ex, Nothing)
            gE.MsgBoxError()
            Return False
        End Try

        Return True
    End Function

    Private Sub mnuCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancelar.Click
        m_ExitSeleccion = eExitSeleccion.c_ES_CANCEL
        Me.CerrarForm(DialogResult.OK)
    End Sub

    Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
        m_oldX = e.X
        m_oldY = e.Y
    End Sub

    ''' <summary>
    ''' Each move draws from the last stored point to the new one and then stores it, so strokes are
    ''' chains of short lines; MouseDown resets the start point so separate strokes are not joined.
    ''' </summary>
    Private Sub PictureBox1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove
        Using penTrazo As New Pen(Color.Black)
            m_gphDraw.DrawLine(penTrazo, m_oldX, m_oldY, e.X, e.Y)
        End Using
        m_oldX = e.X
        m_oldY = e.Y
        PictureBox1.Image = m_bmp

    End Sub

    Private Sub mnuBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBorrar.Click
        ' Clears the same bitmap the picture box shows, so a refresh is enough to display the
        ' change.
        m_gphDraw.Clear(Color.White)
        m_gphDraw.DrawRectangle(New Pen(Color.Black), New Rectangle(0, 0, Me.PictureBox1.Width - 1, Me.PictureBox1.Height - 1))
        PictureBox1.Refresh()
    End Sub

    Private Sub mnuAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAceptar.Click
        PocketPC.Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(True)
        Me.ProgressBar1.Visible = True

        ' The Finally restores the cursor and progress bar even if writing throws; in that case
        ' the lines below are skipped and the form stays open.
        Try
            WriteBMP(Dir & m_NombreImagen, m_bmp)
        Finally
            Me.ProgressBar1.Visible = False
            PocketPC.Intersoft.Tools.PocketPC.CWaitCursor.ShowWaitCursor(False)
        End Try

        m_ExitSeleccion = eExitSeleccion.c_ES_OK
        Me.CerrarForm(DialogResult.OK)

    End Sub


    Private Function WriteBMP(ByVal FileName As String, ByVal BMPImage As Bitmap) As Boolean

        Dim bwStream As BinaryWriter
        Dim ptPoint As Color
        Dim bitX As Integer
        Dim byteX As Byte
        Dim bitrest As Integer
        Dim fsStream As FileStream
        Dim intBytesPerLine As Integer
        Dim intTemp As Integer
        Dim intFileSize As Integer
        Dim iX As Integer
        Dim iY As Integer
        Dim iCount As Integer
        Dim aTwoPows() As Integer = {1, 2, 4, 8, 16, 32, 64, 128}


        ' Row size in bytes: width/8 rounded up to a multiple of four, as BMP rows require. For a
        ' width of 240, 30 becomes 31, then 32 and stops, so each row holds 30 bytes of pixels and
        ' 2 of padding.
        intBytesPerLine = BMPImage.Width / 8
        Do
            intTemp = intBytesPerLine Mod 4
            If intTemp <> 0 Then intBytesPerLine = intBytesPerLine + 1
        Loop While intTemp <> 0

        intFileSize = BMPImage.Height * intBytesPerLine
        ' The stream below opens with CreateNew, which fails if the file exists, so any earlier
        ' copy is removed first.
        If File.Exists(FileName) = True Then File.Delete(FileName)

        'Crear File Stream para construir la imagen binaria
        'y asignarle un Binary Writer
        Dim completo As Boolean = False
        Try
        fsStream = New FileStream(FileName, FileMode.CreateNew, FileAccess.Write)
        bwStream = New BinaryWriter(fsStream)


        'Construir la cabecera del archivo
        'Bytes 0 - 13 - Bitmap header
        bwStream.Write(CShort(&H4D42)) '"BM" in Intel Byte Order 
        ' Total size adds 62 header bytes: 14 for the file header, 40 for the info header and 8
        ' for the two-entry palette, which is also the offset of the pixel data.
        bwStream.Write(intFileSize + 62)
        bwStream.Write(CInt(0))
        bwStream.Write(CInt(62)) 'startbitmap offset


        'Bytes 14 - 53 - Bitmap Info & Color Table (for a monochrome image)
        'Windows type bitmap
        bwStream.Write(CInt(40))
        bwStream.Write(BMPImage.Width)
        bwStream.Write(BMPImage.Height)
        bwStream.Write(CShort(1)) 'planes
        bwStream.Write(CShort(1)) 'bits per pixel
        bwStream.Write(CInt(0)) 'compression
        bwStream.Write(intFileSize)
        bwStream.Write(CInt(25591))
        bwStream.Write(CInt(25591))
        bwStream.Write(CInt(0))
        bwStream.Write(CInt(0))
        'color table (2 * 4 bytes) B,G,R,0 in Intel Byte Order 
        'Color Palette
        bwStream.Write(CInt(0))
        bwStream.Write(16777215)

        'Escribir los datos en la imagen binaria
        iCount = 0
        ProgressBar1.Minimum = 0
        ProgressBar1.Maximum = BMPImage.Height
        'Start at bottom line because of the BMP - format functions
        For iY = BMPImage.Height - 1 To 0 Step -1
            byteX = 0
            bitrest = 7
            iCount = 0

            'Loop through image pixels
            For iX = 0 To BMPImage.Width - 1
                'Get the current pixel
                ptPoint = BMPImage.GetPixel(iX, iY)

                ' Any pixel with a red value above zero sets its bit and so takes the second
                ' palette entry; the others stay zero and take the first. The first pixel of each
                ' byte goes into the highest bit.
                If ptPoint.R > 0 Then
                    byteX = byteX + aTwoPows(bitrest)
                End If
                bitrest = bitrest - 1

                'All eight pixels have to be stored in 1 byte (8 x 1Bit...)             
                If bitrest < 0 Then
                    bitrest = 7
                    bwStream.Write(byteX)
                    byteX = 0
                    iCount = iCount + 1
                End If
            Next

            ' Pads the row with zero bytes up to the computed row size, so every row has the same
            ' length.
            Do While iCount < intBytesPerLine
                bwStream.Write(CByte(0))
                iCount = iCount + 1
            Loop

            ' Counts rows done: the first row written gives 1 and the last gives Height, the bar's
            ' maximum.
            ProgressBar1.Value = BMPImage.Height - iY
        Next

        bwStream.Flush()
        bwStream.Close()
        fsStream.Close()
        completo = True
        Finally
            If bwStream IsNot Nothing Then bwStream.Close()
            If fsStream IsNot Nothing Then fsStream.Close()
            ' A write that fails partway leaves no incomplete file behind.
            If Not completo AndAlso File.Exists(FileName) Then File.Delete(FileName)
        End Try

        Return True


    End Function

    Private Function MakeGray(ByVal Red As Int64, ByVal Green As Int64, ByVal Blue As Int64) As System.Drawing.Color
        Red = CLng(0.3 * Red)
        Green = CLng(0.59 * Green)
        Blue = CLng(0.11 * Blue)
        Dim Gray As Int64 = Red + Green + Blue
        Dim c As System.Drawing.Color = System.Drawing.Color.FromArgb(Gray, Gray, Gray)
        Return c
    End Function

End Class
