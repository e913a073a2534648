' Draws a 4 by 4 on-screen numeric keypad of 20-pixel cells and reports taps on it as events. The
' constructor fills m_btnArray with CRectInfo cells in row order, and OnPaint asks each cell to
' draw itself. OnMouseDown hit-tests the cells, remembers the hit cell in m_btnPressed and draws
' it inverted. OnMouseUp redraws that cell normally and raises OnOkPressed, OnDelPressed or
' OnKeyPressed with the cell's text. The panel starts hidden; a host places it with
' PosicionCorrecta and switches Visible.
Imports System
Imports System.Drawing
Imports System.Collections
Imports System.Windows.Forms
Imports System.Globalization


Namespace Intersoft.Controls
Public Class NumberPanel
    Inherits Control

    Public Delegate Sub del_OkPressed()
    Public Delegate Sub del_KeyPressed(ByVal Key As String)
    Public Delegate Sub del_DelPressed()

    Public Event OnOkPressed As del_OkPressed
    ''' <summary>
    ''' Carries the cell text: a digit, "-" or the culture's currency decimal separator. It is never
    ''' raised for a cell whose text is empty.
    ''' </summary>
    Public Event OnKeyPressed As del_KeyPressed
    Public Event OnDelPressed As del_DelPressed
    Public Enum eTecla
        eT_EMPTY = -1
        eT_CERO
        eT_UNO
        eT_DOS
        eT_TRES
        eT_CUATRO
        eT_CINCO
        eT_SEIS
        eT_SIETE
        eT_OCHO
        eT_NUEVE
        eT_DECIMAL
        eT_OK
        eT_DEL
        eT_MINUS
    End Enum

    ''' <summary>
    ''' One keypad cell: its rectangle in panel client coordinates, the key it stands for and
    ''' whether it draws a label. It does its own painting and hit-testing, so the panel only has to
    ''' loop over cells.
    ''' </summary>
    Private Class CRectInfo
        Dim m_PosX As Integer
        Dim m_PosY As Integer
        Dim m_Width As Integer
        Dim m_Height As Integer
        Dim m_eTecla As eTecla
        Dim m_Text As String
        ''' <summary>
        ''' In the constructor the disabled cells are also eT_EMPTY, so although they still
        ''' hit-test, their empty text produces no event.
        ''' </summary>
        Dim m_bEnabled As Boolean
        ''' <summary>
        ''' Read from the current UI culture when each cell is created; converting the separator
        ''' string to Char keeps only its first character.
        ''' </summary>
        Dim m_DecimalDigit As Char = CType(CultureInfo.CurrentUICulture.NumberFormat.CurrencyDecimalSeparator, Char)

        Public Sub New(ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer, ByVal tecla As eTecla, Optional ByVal bEnabled As Boolean = True)
            m_PosX = x
            m_PosY = y
            m_Width = w
            m_Height = h
            m_eTecla = tecla
            m_bEnabled = bEnabled
        End Sub

        ''' <summary>
        ''' Draws black text on white, or white text on black when bPressed, then a black border.
        ''' Every drawing object created here is disposed before returning, including the copy of
        ''' fFont, so the caller's font is never disposed.
        ''' </summary>
        Public Sub Paint(ByVal graph As Graphics, ByVal fFont As Font, Optional ByVal bPressed As Boolean = False)
            Dim oPen As New Pen(System.Drawing.Color.Black)
            Dim oSolidBrush As New SolidBrush(System.Drawing.Color.Black)
            Dim oBackGroundBrush As New SolidBrush(System.Drawing.Color.White)
            Dim newFont As New Font(fFont.Name, fFont.Size, fFont.Style)
            Dim btnRect As New Rectangle(m_PosX, m_PosY, m_Width, m_Height)
            If (m_bEnabled) Then
                Dim sizeText As SizeF = graph.MeasureString(TextoTecla, newFont)
                If (bPressed) Then
                    graph.FillRectangle(oSolidBrush, btnRect)
                    ' Centres the label: for a 20-pixel cell and a label 8 pixels wide the text
                    ' starts (20 - 8) / 2 + 1 = 7 pixels from the cell's left edge.
                    graph.DrawString(Me.TextoTecla, newFont, oBackGroundBrush, m_PosX + (m_Width - sizeText.Width) / 2 + 1, m_PosY + (m_Height - sizeText.Height) / 2)
                Else
                    graph.FillRectangle(oBackGroundBrush, btnRect)
                    graph.DrawString(Me.TextoTecla, newFont, oSolidBrush, m_PosX + (m_Width - sizeText.Width) / 2 + 1, m_PosY + (m_Height - sizeText.Height) / 2)
                End If
            Else
                graph.FillRectangle(oBackGroundBrush, btnRect)
            End If
            ' The border is drawn in every state, so blank cells still show the grid.
            graph.DrawRectangle(oPen, btnRect)
            oPen.Dispose()
            oSolidBrush.Dispose()
            oBackGroundBrush.Dispose()
            newFont.Dispose()
        End Sub

        ''' <summary>
        ''' Rectangle.Contains excludes the right and bottom edges, so a point on an edge shared by
        ''' two neighbours (for example x = 20) belongs only to the right-hand or lower cell.
        ''' </summary>
        Public Function Contains(ByVal x As Integer, ByVal y As Integer) As Boolean
            Dim btnRect As New Rectangle(m_PosX, m_PosY, m_Width, m_Height)
            Contains = btnRect.Contains(x, y)
        End Function

        ''' <summary>
        ''' Label of the cell's key. OnMouseUp also sends this text as the key value, so changing a
        ''' label changes what the host receives.
        ''' </summary>
        Public Function TextoTecla() As String
            Select Case m_eTecla
                Case eTecla.eT_EMPTY : Return ""
                Case eTecla.eT_CERO : Return "0"
                Case eTecla.eT_UNO : Return "1"
                Case eTecla.eT_DOS : Return "2"
                Case eTecla.eT_TRES : Return "3"
                Case eTecla.eT_CUATRO : Return "4"
                Case eTecla.eT_CINCO : Return "5"
                Case eTecla.eT_SEIS : Return "6"
                Case eTecla.eT_SIETE : Return "7"
                Case eTecla.eT_OCHO : Return "8"
                Case eTecla.eT_NUEVE : Return "9"
                ' Returns the culture separator character, widened to a String by the function's
                ' return type.
                Case eTecla.eT_DECIMAL : Return m_DecimalDigit
                Case eTecla.eT_OK : Return "Ok"
                Case eTecla.eT_DEL : Return "Del"
                Case eTecla.eT_MINUS : Return "-"
            End Select
        End Function

        ''' <summary>
        ''' Together with EsDel, lets OnMouseUp send Ok and Del to their own events instead of
        ''' OnKeyPressed.
        ''' </summary>
        Public Function EsOK() As Boolean
            EsOK = (m_eTecla = eTecla.eT_OK)
        End Function

        Public Function EsDel() As Boolean
            EsDel = (m_eTecla = eTecla.eT_DEL)
        End Function
    End Class

    Const c_BTN_WIDTH As Integer = 20
    Const c_BTN_HEIGHT As Integer = 20
    Const c_NUM_BTN_HORZ As Integer = 4
    Const c_NUM_BTN_VERT As Integer = 4
    ''' <summary>
    ''' Holds the 16 cells in row-major order; painting and hit-testing walk it in that order.
    ''' </summary>
    Dim m_btnArray As New ArrayList
    ''' <summary>
    ''' Cell hit by the last mouse-down, or Nothing when the press landed outside every cell;
    ''' OnMouseUp acts only when it is not Nothing.
    ''' </summary>
    Dim m_btnPressed As CRectInfo

    Public Sub New()
        MyBase.New()
        ' Four cells of 20 pixels give 81 by 81.
        MyBase.Size = New Size(c_BTN_WIDTH * 4 + 1, c_BTN_HEIGHT * 4 + 1) ' The last pixel added is for the closing rectangle
        ' Stays hidden until a host shows it.
        MyBase.Visible = False

        ' 0 Row
        Dim pBtn As New CRectInfo(0, 0, c_BTN_WIDTH, c_BTN_HEIGHT, eTecla.eT_UNO)
        ' Layout by row: 1 2 3 Del, 4 5 6 blank, 7 8 9 blank, decimal 0 minus Ok. Each cell's
        ' origin is column × 20, row × 20.
        m_btnArray.Add(pBtn)
        pBtn = New CRectInfo(c_BTN_WIDTH, 0, c_BTN_WIDTH, c_BTN_HEIGHT, eTecla.eT_DOS)
        m_btnArray.Add(pBtn)
        pBtn = New CRectInfo(c_BTN_WIDTH * 2, 0, c_BTN_WIDTH, c_BTN_HEIGHT, eTecla.eT_TRES)
        m_btnArray.Add(pBtn)
        pBtn = New CRectInfo(c_BTN_WIDTH * 3, 0, c_BTN_WIDTH, c_BTN_HEIGHT, eTecla.eT_DEL)
        m_btnArray.Add(pBtn)

        ' 1 Row
        pBtn = New CRectInfo(0, c_BTN_HEIGHT, c_BTN_WIDTH, c_BTN_HEIGHT, eTecla.eT_CUATRO)
        m_btnArray.Add(pBtn)
        pBtn = New CRectInfo(c_BTN_WIDTH, c_BTN_HEIGHT, c_BTN_WIDTH, c_BTN_HEIGHT, eTecla.eT_CINCO)
        m_btnArray.Add(pBtn)
        pBtn = New CRectInfo(c_BTN_WIDTH * 2, c_BTN_HEIGHT, c_BTN_WIDTH, c_BTN_HEIGHT, eTecla.eT_SEIS)
        m_btnArray.Add(pBtn)
        pBtn = New CRectInfo(c_BTN_WIDTH * 3, c_BTN_HEIGHT, c_BTN_WIDTH, c_BTN_HEIGHT, eTecla.eT_EMPTY, False)
        m_btnArray.Add(pBtn)

        ' 2 Row
        pBtn = New CRectInfo(0, c_BTN_HEIGHT * 2, c_BTN_WIDTH, c_BTN_HEIGHT, eTecla.eT_SIETE)
        m_btnArray.Add(pBtn)
        pBtn = New CRectInfo(c_BTN_WIDTH, c_BTN_HEIGHT * 2, c_BTN_WIDTH, c_BTN_HEIGHT, eTecla.eT_OCHO)
        m_btnArray.Add(pBtn)
        pBtn = New CRectInfo(c_BTN_WIDTH * 2, c_BTN_HEIGHT * 2, c_BTN_WIDTH, c_BTN_HEIGHT, eTecla.eT_NUEVE)
        m_btnArray.Add(pBtn)
        pBtn = New CRectInfo(c_BTN_WIDTH * 3, c_BTN_HEIGHT * 2, c_BTN_WIDTH, c_BTN_HEIGHT, eTecla.eT_EMPTY, False)
        m_btnArray.Add(pBtn)

        ' 3 Row
        pBtn = New CRectInfo(0, c_BTN_HEIGHT * 3, c_BTN_WIDTH, c_BTN_HEIGHT, eTecla.eT_DECIMAL)
        m_btnArray.Add(pBtn)
        pBtn = New CRectInfo(c_BTN_WIDTH, c_BTN_HEIGHT * 3, c_BTN_WIDTH, c_BTN_HEIGHT, eTecla.eT_CERO)
        m_btnArray.Add(pBtn)
        pBtn = New CRectInfo(c_BTN_WIDTH * 2, c_BTN_HEIGHT * 3, c_BTN_WIDTH, c_BTN_HEIGHT, eTecla.eT_MINUS)
        m_btnArray.Add(pBtn)
        pBtn = New CRectInfo(c_BTN_WIDTH * 3, c_BTN_HEIGHT * 3, c_BTN_WIDTH, c_BTN_HEIGHT, eTecla.eT_OK)
        m_btnArray.Add(pBtn)

        m_btnPressed = Nothing
    End Sub

    ''' <summary>
    ''' Chooses where to put the panel next to ControlPos so that it lies wholly inside the primary
    ''' screen bounds. Candidates are tried in order: below and left-aligned, below and
    ''' right-aligned, above and left-aligned, above and right-aligned. A candidate fits when its
    ''' intersection with the screen equals itself. If none fits, the first position is returned
    ''' anyway. Example: with a screen 240 wide, Left 200, Right 230 and Bottom 100, the first
    ''' candidate spans x 200 to 281 and fails, so the second, at 230 - 81 = 149, is returned.
    ''' </summary>
    Public Overloads Function PosicionCorrecta(ByVal ControlPos As Rectangle) As Point
        Dim Height As Integer = c_BTN_HEIGHT * c_NUM_BTN_VERT + 1
        Dim Width As Integer = c_BTN_WIDTH * c_NUM_BTN_HORZ + 1
        Dim scrAreaWrk As Rectangle = Screen.PrimaryScreen.Bounds

        Dim itemRect1 As Rectangle = New Rectangle(0, 0, Width, Height)
        Dim scrtRect1 As Rectangle = itemRect1
        Dim pntStart1 As Point
        Dim intRect1 As Rectangle

        ' Default positions
        pntStart1 = New Point(ControlPos.Left, ControlPos.Bottom)
        scrtRect1.Offset(pntStart1.X, pntStart1.Y)
        intRect1 = Rectangle.Intersect(scrAreaWrk, scrtRect1)
        If intRect1.Equals(scrtRect1) Then
            Return pntStart1
        Else
            itemRect1 = New Rectangle(0, 0, Width, Height)
            scrtRect1 = itemRect1
            pntStart1 = New Point(ControlPos.Right - Width, ControlPos.Bottom)
            scrtRect1.Offset(pntStart1.X, pntStart1.Y)
            intRect1 = Rectangle.Intersect(scrAreaWrk, scrtRect1)
            If intRect1.Equals(scrtRect1) Then
                Return pntStart1
            Else
                itemRect1 = New Rectangle(0, 0, Width, Height)
                scrtRect1 = itemRect1
                pntStart1 = New Point(ControlPos.Left, ControlPos.Top - Height)
                scrtRect1.Offset(pntStart1.X, pntStart1.Y)
                intRect1 = Rectangle.Intersect(scrAreaWrk, scrtRect1)
                If intRect1.Equals(scrtRect1) Then
                    Return pntStart1
                Else
                    itemRect1 = New Rectangle(0, 0, Width, Height)
                    scrtRect1 = itemRect1
                    pntStart1 = New Point(ControlPos.Right - Width, ControlPos.Top - Height)
                    scrtRect1.Offset(pntStart1.X, pntStart1.Y)
                    intRect1 = Rectangle.Intersect(scrAreaWrk, scrtRect1)
                    If intRect1.Equals(scrtRect1) Then
                        Return pntStart1
                    Else
                        pntStart1 = New Point(ControlPos.Left, ControlPos.Bottom)
                        Return pntStart1
                    End If
                End If
            End If
        End If
    End Function


    ''' <summary>
    ''' Cells are painted only while Visible; the base call runs in both branches.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        If Not Visible Then
            MyBase.OnPaint(e)
        Else
            Dim pBtn As CRectInfo
            For Each pBtn In m_btnArray
                pBtn.Paint(e.Graphics, Font)
            Next pBtn
            MyBase.OnPaint(e)
        End If
    End Sub

    ''' <summary>
    ''' Clearing first means that a press outside every cell cancels any earlier pressed cell. The
    ''' hit cell is drawn at once through CreateGraphics rather than by invalidating the control.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        Dim pBtn As CRectInfo
        m_btnPressed = Nothing
        For Each pBtn In m_btnArray
            If pBtn.Contains(e.X, e.Y) Then
                m_btnPressed = pBtn
                Dim g As Graphics = Me.CreateGraphics
                pBtn.Paint(g, Font, True)
                g.Dispose()
            End If
        Next
        MyBase.OnMouseDown(e)
    End Sub

    ''' <summary>
    ''' The pressed cell is redrawn unpressed before any event is raised. The event follows the cell
    ''' hit on mouse-down, wherever the pointer is released.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        If Not m_btnPressed Is Nothing Then
            Dim g As Graphics = Me.CreateGraphics
            m_btnPressed.Paint(g, Font, False)
            g.Dispose()
            If m_btnPressed.EsOK Then
                RaiseEvent OnOkPressed()
                MyBase.OnMouseUp(e)
            ElseIf m_btnPressed.EsDel Then
                RaiseEvent OnDelPressed()
                MyBase.OnMouseUp(e)
            Else
                ' The empty-text check filters out the blank cells.
                If m_btnPressed.TextoTecla().Length > 0 Then
                    RaiseEvent OnKeyPressed(m_btnPressed.TextoTecla())
                End If
                MyBase.OnMouseUp(e)
            End If
        End If
    End Sub

End Class
End Namespace
