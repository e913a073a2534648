Namespace Intersoft.Controls
    ''' <summary>
    ''' A tab of the menu (type 2 record of MENU.CFG). The selected tab draws its groups; its first
    ''' group starts selected.
    ''' </summary>
    Public Class CMainMenu
        ''' <summary>
        ''' Tab rectangle, used for both hit-testing and drawing.
        ''' </summary>
        Protected m_Rect As Rectangle
        Protected m_ColorFondo As Color
        Protected m_ColorTextoEn As Color
        ''' <summary>
        ''' Text colour while the tab is not selected. Paint also uses it as the frame colour.
        ''' </summary>
        Protected m_ColorTextoDis As Color
        Protected m_strImagenEn As String
        Protected m_strImagenDis As String
        Protected m_strTexto As String
        Protected m_strCodPassword As String
        Protected m_bEnabled As Boolean = False
        ''' <summary>
        ''' Groups of the tab, kept in the order they were added. Paint draws them in that order, so
        ''' later groups are drawn over earlier ones where they overlap.
        ''' </summary>
        Protected m_colSubMenus As New Microsoft.VisualBasic.Collection
        ''' <summary>
        ''' Stays Nothing until the first group is added.
        ''' </summary>
        Protected m_objSubMenuSeleccionado As CSubMenu = Nothing

        Public Sub New(ByVal x As Integer, ByVal y As Integer, ByVal Ancho As Integer, ByVal Alto As Integer, _
                       ByVal ColorFondo As Color, ByVal ColorTextoEn As Color, ByVal ColorTextoDis As Color, _
                       ByVal ImagenEn As String, ByVal ImagenDis As String, ByVal Texto As String, ByVal CodPassword As String)
            m_Rect = New Rectangle(x, y, Ancho, Alto)
            m_ColorFondo = ColorFondo
            m_ColorTextoEn = ColorTextoEn
            m_ColorTextoDis = ColorTextoDis
            m_strImagenEn = ImagenEn
            m_strImagenDis = ImagenDis
            m_strTexto = Texto
            m_strCodPassword = CodPassword
        End Sub

        Public ReadOnly Property CodPassword() As String
            Get
                Return m_strCodPassword
            End Get
        End Property

        ''' <summary>True for the selected tab.</summary>
        Public Property Enabled() As Boolean
            Get
                Return m_bEnabled
            End Get
            Set(ByVal Value As Boolean)
                m_bEnabled = Value
            End Set
        End Property

        Public ReadOnly Property SubMenus() As Microsoft.VisualBasic.Collection
            Get
                Return m_colSubMenus
            End Get
        End Property

        ''' <summary>
        ''' Setting this does not change any group's Enabled flag. A caller switching groups has to
        ''' clear the old one and set the new one itself, or both will draw as selected.
        ''' </summary>
        Public Property SubMenuSeleccionado() As CSubMenu
            Get
                Return m_objSubMenuSeleccionado
            End Get
            Set(ByVal Value As CSubMenu)
                m_objSubMenuSeleccionado = Value
            End Set
        End Property

        ''' <summary>
        ''' Only the first group added becomes selected and is marked Enabled. Groups added later
        ''' keep whatever Enabled state they already had.
        ''' </summary>
        Public Sub AgregarSubMenu(ByVal objSubMenu As CSubMenu)
            m_colSubMenus.Add(objSubMenu)
            If m_objSubMenuSeleccionado Is Nothing Then
                objSubMenu.Enabled = True
                m_objSubMenuSeleccionado = objSubMenu
            End If
        End Sub

        Public Function SeHaPulsado(ByVal x As Integer, ByVal y As Integer) As Boolean
            Return m_Rect.Contains(x, y)
        End Function

        Public Sub Paint(ByVal g As Graphics)
            ' The image and text colour follow the selected state. Unlike the other elements, the
            ' frame always uses the unselected text colour.
            CButtonMenu.PintarElemento(g, m_Rect, IIf(m_bEnabled, m_strImagenEn, m_strImagenDis), m_bEnabled, m_ColorFondo, _
                                       IIf(m_bEnabled, m_ColorTextoEn, m_ColorTextoDis), m_ColorTextoDis, m_strTexto)
            ' Groups are drawn only for the selected tab, and after the tab itself, so they appear
            ' on top of it.
            If m_bEnabled Then
                For Each objSubMenu As CSubMenu In m_colSubMenus
                    objSubMenu.Paint(g)
                Next
            End If
        End Sub
    End Class
End Namespace
