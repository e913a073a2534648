Namespace Intersoft.Controls
    ''' <summary>
    ''' A group of buttons (type 3 record of MENU.CFG), shown in the left column of its tab. When
    ''' it is the selected group its buttons are drawn too.
    ''' </summary>
    Public Class CSubMenu
        Protected m_frmParent As Form
        Protected m_Rect As Rectangle
        Protected m_ColorTexto As Color
        Protected m_ColorMarco As Color
        Protected m_ColorFondo As Color
        Protected m_strImagenEn As String
        Protected m_strImagenDis As String
        Protected m_strTexto As String
        Protected m_bEnabled As Boolean = False
        ''' <summary>
        ''' Buttons in the order added. They are drawn only while this group is selected; duplicates
        ''' are not checked, so a button added twice is drawn twice.
        ''' </summary>
        Protected m_colButtons As New Microsoft.VisualBasic.Collection

        Public Sub New(ByVal frmParent As Form, ByVal x As Integer, ByVal y As Integer, ByVal Ancho As Integer, ByVal Alto As Integer, _
                       ByVal ColorTexto As Color, ByVal ColorMarco As Color, ByVal ColorFondo As Color, _
                       ByVal ImagenEn As String, ByVal ImagenDis As String, ByVal Texto As String)
            m_frmParent = frmParent
            m_Rect = New Rectangle(x, y, Ancho, Alto)
            m_ColorTexto = ColorTexto
            m_ColorMarco = ColorMarco
            m_ColorFondo = ColorFondo
            m_strImagenEn = ImagenEn
            m_strImagenDis = ImagenDis
            m_strTexto = Texto
        End Sub

        ''' <summary>
        ''' PosX, PosY, Ancho and Alto all read the group's rectangle and are fixed once the group
        ''' is built.
        ''' </summary>
        Public ReadOnly Property PosX() As Integer
            Get
                Return m_Rect.X
            End Get
        End Property

        Public ReadOnly Property PosY() As Integer
            Get
                Return m_Rect.Y
            End Get
        End Property

        Public ReadOnly Property Ancho() As Integer
            Get
                Return m_Rect.Width
            End Get
        End Property

        Public ReadOnly Property Alto() As Integer
            Get
                Return m_Rect.Height
            End Get
        End Property

        ''' <summary>
        ''' The single text colour given to the constructor, returned whether or not the group is
        ''' selected.
        ''' </summary>
        Public ReadOnly Property EnTextColor() As Color
            Get
                Return m_ColorTexto
            End Get
        End Property

        Public ReadOnly Property Buttons() As Microsoft.VisualBasic.Collection
            Get
                Return m_colButtons
            End Get
        End Property

        ''' <summary>True for the selected group of its tab.</summary>
        Public Property Enabled() As Boolean
            Get
                Return m_bEnabled
            End Get
            Set(ByVal Value As Boolean)
                m_bEnabled = Value
            End Set
        End Property

        Public Sub AgregarBoton(ByVal objBoton As CButtonMenu)
            m_colButtons.Add(objBoton)
        End Sub

        ''' <summary>
        ''' The left and top edges count as inside, the right and bottom edges do not. For x 0 and
        ''' Ancho 80, x 80 misses.
        ''' </summary>
        Public Function SeHaPulsado(ByVal x As Integer, ByVal y As Integer) As Boolean
            Return m_Rect.Contains(x, y)
        End Function

        Public Sub Paint(ByVal g As Graphics)
            ' The group frame and text are drawn first, then its buttons on top. Unselected groups
            ' get the lighter background and ImagenDis.
            CButtonMenu.PintarElemento(g, m_Rect, IIf(m_bEnabled, m_strImagenEn, m_strImagenDis), m_bEnabled, m_ColorFondo, m_ColorTexto, m_ColorMarco, m_strTexto)
            ' Buttons of unselected groups are neither drawn nor, through Paint, visible, although
            ' they stay in the collection.
            If m_bEnabled Then
                For Each objBoton As CButtonMenu In m_colButtons
                    objBoton.Paint(g)
                Next
            End If
        End Sub
    End Class
End Namespace
