Imports PocketPC.Intersoft.Preventa.Config

Namespace Intersoft.Controls
    ''' <summary>
    ''' A button of the menu (type 4 record of MENU.CFG): it carries the command raised when it is
    ''' pressed and the password code asked first. Drawn by its group when the group is selected.
    ''' </summary>
    Public Class CButtonMenu
        ''' <summary>
        ''' Position and size in form pixels. The same rectangle is used for hit-testing in
        ''' SeHaPulsado and for drawing in Paint, so moving it moves both.
        ''' </summary>
        Protected m_Rect As Rectangle
        Protected m_ColorTexto As Color
        Protected m_ColorMarco As Color
        ''' <summary>
        ''' Background used only when no image file is drawn. It is drawn at full colour while the
        ''' button is pressed and lightened otherwise.
        ''' </summary>
        Protected m_ColorFondo As Color
        ''' <summary>
        ''' Image file names are relative to the menu folder. ImagenDis is used while not pressed
        ''' and ImagenEn while pressed; an empty name means the button is drawn from its colours.
        ''' </summary>
        Protected m_strImagenDis As String
        Protected m_strImagenEn As String
        Protected m_strTexto As String
        Protected m_strComando As String
        Protected m_strCodPassword As String
        ''' <summary>
        ''' Starts False, so a new button paints with ImagenDis and the lighter background until it
        ''' is set pressed.
        ''' </summary>
        Protected m_bEnabled As Boolean = False

        Public Sub New(ByVal x As Integer, ByVal y As Integer, ByVal Ancho As Integer, ByVal Alto As Integer, _
                       ByVal ColorTexto As Color, ByVal ColorMarco As Color, ByVal ColorFondo As Color, _
                       ByVal ImagenDis As String, ByVal ImagenEn As String, ByVal Texto As String, _
                       ByVal Comando As String, ByVal CodPassword As String)
            ' For example, x 10, y 20, Ancho 60, Alto 30 covers pixels 10..69 across and 20..49
            ' down.
            m_Rect = New Rectangle(x, y, Ancho, Alto)
            m_ColorTexto = ColorTexto
            m_ColorMarco = ColorMarco
            m_ColorFondo = ColorFondo
            m_strImagenDis = ImagenDis
            m_strImagenEn = ImagenEn
            m_strTexto = Texto
            m_strComando = Comando
            m_strCodPassword = CodPassword
        End Sub

        Public ReadOnly Property Comando() As String
            Get
                Return m_strComando
            End Get
        End Property

        Public ReadOnly Property CodPassword() As String
            Get
                Return m_strCodPassword
            End Get
        End Property

        Public ReadOnly Property Rectangulo() As Rectangle
            Get
                Return m_Rect
            End Get
        End Property

        ''' <summary>True while the button is pressed.</summary>
        Public Property Enabled() As Boolean
            Get
                Return m_bEnabled
            End Get
            Set(ByVal Value As Boolean)
                m_bEnabled = Value
            End Set
        End Property

        ''' <summary>
        ''' Rectangle.Contains includes the left and top edges but not the right and bottom ones.
        ''' With the rectangle above, (10,20) hits and (70,20) misses.
        ''' </summary>
        Public Function SeHaPulsado(ByVal x As Integer, ByVal y As Integer) As Boolean
            Return m_Rect.Contains(x, y)
        End Function

        Public Sub Paint(ByVal g As Graphics)
            ' The image name is chosen by the pressed state; the same flag also selects full or
            ' light background in PintarElemento.
            PintarElemento(g, m_Rect, IIf(m_bEnabled, m_strImagenEn, m_strImagenDis), m_bEnabled, m_ColorFondo, m_ColorTexto, m_ColorMarco, m_strTexto)
        End Sub

        ''' <summary>
        ''' Draws a menu element: its image from the menu folder when the file is there, otherwise
        ''' its colours, frame and centred text. Selected elements are drawn in their colour,
        ''' the others lighter.
        ''' </summary>
        Friend Shared Sub PintarElemento(ByVal g As Graphics, ByVal Rect As Rectangle, ByVal Imagen As String, ByVal bSeleccionado As Boolean, _
                                         ByVal ColorFondo As Color, ByVal ColorTexto As Color, ByVal ColorMarco As Color, ByVal Texto As String)
            ' The path is the menu folder followed by the name. It is built even for an empty
            ' name, but only used when the name is not empty.
            Dim Ruta As String = CConfigDir.GetDirectorio(CConfigDir.eCodDir.c_DIR_MENU) & Imagen
            ' AndAlso skips the file check for an empty name. A missing file falls back to colour
            ' drawing instead of failing.
            If Imagen.Length > 0 AndAlso System.IO.File.Exists(Ruta) Then
                ' Backslashes become the platform separator before loading. The bitmap is loaded
                ' and disposed on every paint.
                Using bmp As New Bitmap(Ruta.Replace("\"c, System.IO.Path.DirectorySeparatorChar))
                    ' The image is drawn at its own size from the top-left corner and is not
                    ' scaled to Rect.
                    g.DrawImage(bmp, Rect.X, Rect.Y)
                End Using
            Else
                Using Fondo As New SolidBrush(IIf(bSeleccionado, ColorFondo, ControlPaint.Light(ColorFondo)))
                    g.FillRectangle(Fondo, Rect)
                End Using
                Using Marco As New Pen(ColorMarco)
                    ' Width-1 and Height-1 keep the one-pixel frame inside Rect, because
                    ' DrawRectangle's outline covers one pixel more than the given size.
                    g.DrawRectangle(Marco, Rect.X, Rect.Y, Rect.Width - 1, Rect.Height - 1)
                End Using
            End If
            ' Text is drawn in both branches, so it also appears on top of an image.
            Using Fuente As New Font("Arial", 8, FontStyle.Bold), Pincel As New SolidBrush(ColorTexto)
                Dim sf As SizeF = g.MeasureString(Texto, Fuente)
                ' Centring example: a rectangle 60 wide at x 10 with text 40 wide draws at x
                ' 10+(60-40)/2 = 20. Text wider than the rectangle gets a negative offset and
                ' spills out on both sides.
                g.DrawString(Texto, Fuente, Pincel, Rect.X + (Rect.Width - sf.Width) / 2, Rect.Y + (Rect.Height - sf.Height) / 2)
            End Using
        End Sub
    End Class
End Namespace
