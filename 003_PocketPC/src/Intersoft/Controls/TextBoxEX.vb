' Extends the text box with per-character input filtering chosen by Format, and with conversions
' of the text to numbers and other bases. Typed keys, the Text setter, InsertText, InsertChar and
' the attached NumberPanel all run each character through validar, which builds the set of
' characters allowed for the current text, caret and selection. Accepted characters are then
' placed by InsertCaracter or by the base key handling. Changing Format or UserValues rebuilds
' okValues and re-filters the existing text. An attached NumberPanel is shown beside the box on
' focus, hidden on focus loss, and its keys are inserted only while this box has focus.
Imports System
Imports System.Globalization


Namespace Intersoft.Controls
Public Class TextBoxEX
    Inherits System.Windows.Forms.TextBox
    Public Enum tbFormats
        SpacedAlphaNumeric
        NoSpacedAlphaNumeric
        SpacedAlphabetic
        NoSpacedAlphabetic
        UnsignedNumber
        SignedNumber
        UnsignedFloatingPointNumber
        SignedFloatingPointNumber
        UnsignedFixedPointNumber
        SignedFixedPointNumber
        HexadecNumber
        OctalNumber
        BynaryNumber
        UserDefined
    End Enum

    ''' <summary>
    ''' WithEvents lets the Handles clauses at the end subscribe to whichever panel is assigned. If
    ''' several boxes share one panel, the Focused checks make only the focused box react.
    ''' </summary>
    Private WithEvents m_NumberPanel As NumberPanel = Nothing

    Protected mFormat As tbFormats = tbFormats.NoSpacedAlphaNumeric
    ''' <summary>
    ''' Backspace, Tab and Enter (Keys values 8, 9 and 13 as characters), appended to the allowed
    ''' sets so that these keys pass in the filtered formats.
    ''' </summary>
    Protected ControlKeys As String = Chr(Keys.Back) & Chr(Keys.Tab) & Chr(Keys.Enter)
    Protected mUserValues As String
    ''' <summary>
    ''' Maximum number of digits after the separator in the fixed-point formats.
    ''' </summary>
    Protected mDecimals As Byte = 2

    ''' <summary>
    ''' Allowed characters for the formats handled in validar's Case Else. The Format and UserValues
    ''' setters build it with ControlKeys appended.
    ''' </summary>
    Private okValues As String
    Private mValorMinimo As Double = 0
    ''' <summary>
    ''' When both limits are 0, RangoValido performs no range check.
    ''' </summary>
    Private mValorMaximo As Double = 0
    ''' <summary>
    ''' Only the first character of the culture's separator is kept.
    ''' </summary>
    Private m_DecimalDigit As Char = CType(CultureInfo.CurrentUICulture.NumberFormat.CurrencyDecimalSeparator, Char)

    ''' <summary>
    ''' Returns whether KeyChar may be entered now. For the numeric formats it builds the allowed
    ''' set from ControlKeys plus whatever the helpers add for the current text and selection, then
    ''' tests membership. KeyChar is ByRef: in the decimal formats '.' or ',' is rewritten to the
    ''' culture separator, and callers then insert the rewritten character.
    ''' </summary>
    Private Function validar(ByRef KeyChar As Char) As Boolean

        Dim values As String = ""

        Select Case mFormat

            ' Fixed-point formats start from the control keys only; ComprobarPosicion decides
            ' whether digits and the separator are allowed at the caret.
            Case tbFormats.UnsignedFixedPointNumber
                values = ControlKeys
                If KeyChar = "." OrElse KeyChar = "," Then
                    KeyChar = m_DecimalDigit
                End If
                ComprobarPosicion(values)
                RangoValido(KeyChar, values)

            ' Digits are always allowed, the separator at most once, and the minus only at the
            ' start.
            Case tbFormats.SignedFloatingPointNumber
                values = "0123456789" & ControlKeys
                If KeyChar = "." OrElse KeyChar = "," Then
                    KeyChar = m_DecimalDigit
                End If
                ComprobarComa(values)
                ComprobarSigno(values)
                RangoValido(KeyChar, values)

            Case tbFormats.SignedNumber
                values = "0123456789" & ControlKeys
                ComprobarSigno(values)
                RangoValido(KeyChar, values)

            Case tbFormats.UnsignedFloatingPointNumber
                values = "0123456789" & ControlKeys
                If KeyChar = "." OrElse KeyChar = "," Then
                    KeyChar = m_DecimalDigit
                End If
                ComprobarComa(values)
                RangoValido(KeyChar, values)

            Case tbFormats.SignedFixedPointNumber
                values = ControlKeys
                If KeyChar = "." OrElse KeyChar = "," Then
                    KeyChar = m_DecimalDigit
                End If
                ComprobarSigno(values)
                ComprobarPosicion(values)
                RangoValido(KeyChar, values)

            Case tbFormats.SpacedAlphaNumeric
                Return True

            Case tbFormats.NoSpacedAlphaNumeric
                If KeyChar = " " Then Return False
                Return True

            ' Unsigned integer, hexadecimal, octal, binary, alphabetic and user-defined formats
            ' use the precomputed okValues.
            Case Else
                values = okValues

        End Select

        ' Membership test. An empty set left by RangoValido rejects everything, control keys
        ' included.
        If values.IndexOf(KeyChar) >= 0 Then Return True

        Return False

    End Function

    ''' <summary>
    ''' True for the four floating- and fixed-point formats; this relies on their consecutive order
    ''' in tbFormats.
    ''' </summary>
    Private Function EsFormatoDecimal() As Boolean
        Return mFormat >= tbFormats.UnsignedFloatingPointNumber AndAlso mFormat <= tbFormats.SignedFixedPointNumber
    End Function

    ''' <summary>
    ''' Allows the separator only if the text has none yet, or if the existing one lies inside the
    ''' selection that typing would replace.
    ''' </summary>
    Private Sub ComprobarComa(ByRef values As String)
        If Me.Text.IndexOf(m_DecimalDigit) >= 0 Then
            If Me.SelectedText.IndexOf(m_DecimalDigit) >= 0 Then values &= m_DecimalDigit
        Else
            values &= m_DecimalDigit
        End If
    End Sub

    ''' <summary>
    ''' Allows the minus when the text has none and the caret is at position 0, or when the existing
    ''' minus lies inside the selection.
    ''' </summary>
    Private Sub ComprobarSigno(ByRef values As String)
        If Me.Text.IndexOf("-") >= 0 Then
            If Me.SelectedText.IndexOf("-") >= 0 Then values &= "-"
        ElseIf Me.SelectionStart = 0 Then
            values &= "-"
        End If
    End Sub

    ''' <summary>
    ''' The separator is allowed only when at most mDecimals characters follow the selection. Digits
    ''' before an existing separator are always allowed; after it they are allowed when replacing a
    ''' selection or while Text.Length - Pos &lt;= mDecimals. Example with mDecimals 2 and the caret
    ''' at the end: "12.5" gives 4 - 2 = 2, so one more digit is accepted, while "12.56" gives 3 and
    ''' digits are refused.
    ''' </summary>
    Private Sub ComprobarPosicion(ByRef values As String)
        If (Me.Text.Length - (Me.SelectionStart + Me.SelectionLength)) <= mDecimals Then ComprobarComa(values)
        Dim Pos As Integer = Me.Text.IndexOf(m_DecimalDigit)
        If Pos >= 0 Then
            If Me.SelectionStart > Pos Then
                If Me.SelectionLength > 0 OrElse (Me.Text.Length - Pos) <= mDecimals Then values &= "0123456789"
            Else
                values &= "0123456789"
            End If
        Else
            values &= "0123456789"
        End If
    End Sub

    ''' <summary>
    ''' Runs only for digit keys and only when a limit is set. The candidate value is the current
    ''' text with the key appended at the end, wherever the caret is; a non-numeric candidate counts
    ''' as 0. A positive value above mValorMaximo, or a negative one below mValorMinimo, empties
    ''' values so that validar rejects the key. Example: with maximum 100 and text "12", key '5'
    ''' gives 125, which is rejected.
    ''' </summary>
    Private Sub RangoValido(ByVal KeyChar As Char, ByRef values As String)
        If IsNumeric(KeyChar) And (mValorMaximo <> 0 Or mValorMinimo <> 0) Then
            Dim NewVal As String = Me.Text & KeyChar
            Dim NewValNum As Double
            If IsNumeric(NewVal) Then
                NewValNum = CDbl(NewVal)
            Else
                NewValNum = 0
            End If
            If (NewValNum >= 0 And NewValNum > mValorMaximo) Or (NewValNum < 0 And NewValNum < mValorMinimo) Then values = ""
        End If
    End Sub


    ''' <summary>
    ''' Reads Text as a number in the given base, starting from the rightmost character. Each
    ''' digit's weight is the base raised to its distance from the end, and letters fall back to
    ''' their offset from 'A' plus 10. Example: "1F" in base 16 is 15 × 1 + 1 × 16 = 31.
    ''' </summary>
    Private Function BaseADecimal(ByVal base As Integer) As Long
        Dim myArray() As Char = Me.Text.ToUpper.ToCharArray
        Dim curdigit As Double
        Dim ResultLongValue As Long = 0
        Dim v As Integer
        For v = myArray.Length - 1 To 0 Step -1
            Try
                curdigit = Double.Parse(myArray(v).ToString)
            Catch
                curdigit = Asc(myArray(v)) - Asc("A"c) + 10
            End Try
            ResultLongValue += CLng(Math.Pow(base, (myArray.Length - 1 - v)) * curdigit)
        Next v
        Return ResultLongValue
    End Function

    ''' <summary>
    ''' Divides repeatedly by the base and prepends each remainder's digit, using letters from 10
    ''' upwards, then adds the sign. The loop runs at least once, so 0 gives "0". Example: 31 in
    ''' base 16 leaves 15 ("F") and then 1, giving "1F"; -31 gives "-1F" because remainders are
    ''' taken as absolute values.
    ''' </summary>
    Private Function DecimalABase(ByVal num As Long, ByVal base As Integer) As String
        Dim Result As String
        Dim Negativo As Boolean = num < 0
        Do
            Dim curDigit As Integer = Math.Abs(CInt(num Mod base))
            If curDigit < 10 Then
                Result = curDigit.ToString & Result
            Else
                Result = Chr(Asc("A"c) + curDigit - 10).ToString & Result
            End If
            num \= base
        Loop While Not num = 0
        If Negativo Then Result = "-" & Result
        Return Result
    End Function

    ''' <summary>
    ''' Edits through MyBase.Text, which bypasses the overridden Text setter that re-validates the
    ''' whole text. Backspace removes the selection, or the character before the caret when nothing
    ''' is selected. Any other character replaces the selection and leaves the caret just after it.
    ''' </summary>
    Private Sub InsertCaracter(ByVal ValueChar As Char)
        Dim SelectinStart As Integer = MyBase.SelectionStart

        Select Case Asc(ValueChar)
            Case Keys.Back
                If MyBase.SelectionLength > 0 Then
                    MyBase.Text = MyBase.Text.Remove(SelectinStart, MyBase.SelectionLength)
                    MyBase.SelectionStart = SelectinStart
                Else
                    If SelectinStart > 0 Then
                        MyBase.Text = MyBase.Text.Remove(SelectinStart - 1, 1)
                        MyBase.SelectionStart = SelectinStart - 1
                    End If
                End If

            Case Else
                If MyBase.Text = "" Then
                    MyBase.Text = ValueChar
                    MyBase.SelectionStart = 1
                Else
                    If MyBase.SelectionLength > 0 Then
                        MyBase.Text = MyBase.Text.Remove(SelectinStart, MyBase.SelectionLength)
                        MyBase.SelectionStart = SelectinStart
                    End If
                    MyBase.Text = MyBase.Text.Insert(SelectinStart, ValueChar)
                    MyBase.SelectionStart = SelectinStart + 1
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Rejected keys are swallowed through Handled. An accepted separator is inserted here by hand
    ''' because validar may have turned '.' or ',' into the culture separator while e.KeyChar still
    ''' holds the typed key. Other accepted keys go to the base handler unchanged.
    ''' </summary>
    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        Dim KeyChar As Char = e.KeyChar
        If Not validar(KeyChar) Then
            e.Handled = True
            Return
        Else
            If KeyChar = m_DecimalDigit Then
                InsertCaracter(KeyChar)
                e.Handled = True
            Else
                e.Handled = False
                MyBase.OnKeyPress(e)
            End If
        End If
    End Sub

    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            ' Rebuilds the text one character at a time from empty, so each character is validated
            ' against the text built so far. A second separator is dropped, and in the signed
            ' formats so is a minus that is not at the start.
            Dim dChars() As Char = Value.ToCharArray
            Dim ch As Char
            MyBase.Text = ""
            For Each ch In dChars
                If validar(ch) Then
                    InsertCaracter(CType(ch.ToString, Char))
                End If
            Next
        End Set
    End Property

    Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
        If Not m_NumberPanel Is Nothing Then
            ' Positions the panel from the box's Bounds before showing it.
            m_NumberPanel.Location = m_NumberPanel.PosicionCorrecta(Me.Bounds)
            m_NumberPanel.Visible = True
        End If
        MyBase.OnGotFocus(e)
    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
        If Not m_NumberPanel Is Nothing Then m_NumberPanel.Visible = False
        MyBase.OnLostFocus(e)
    End Sub

    Public Property Decimals() As Byte
        Get
            Return mDecimals
        End Get
        Set(ByVal Value As Byte)
            mDecimals = Value
        End Set
    End Property

    Public Property Format() As tbFormats
        Get
            Return mFormat
        End Get
        Set(ByVal Value As tbFormats)
            ' Sets okValues for the formats checked in validar's Case Else, and an empty set for
            ' the others, which validar builds itself. It appends ControlKeys, then reassigns the
            ' text through the validating setter so that existing content is filtered to the new
            ' format.
            mFormat = Value
            Select Case Value
                Case tbFormats.BynaryNumber
                    okValues = "01"

                Case tbFormats.HexadecNumber
                    okValues = "0123456789AaBbCcDdEeFf"

                Case tbFormats.NoSpacedAlphabetic
                    okValues = "abcdefghijklmnñopqrstuvwxyzáéíóúäëïöüàèìòùâêîôû"
                    okValues &= okValues.ToUpper

                Case tbFormats.OctalNumber
                    okValues = "01234567"

                Case tbFormats.SpacedAlphabetic
                    okValues = "abcdefghijklmnñopqrstuvwxyzáéíóúäëïöüàèìòùâêîôû"
                    okValues = okValues & okValues.ToUpper & " "

                Case tbFormats.UnsignedNumber
                    okValues = "0123456789"

                Case tbFormats.UserDefined
                    okValues = mUserValues

                Case Else
                    okValues = ""

            End Select
            okValues &= ControlKeys
            Me.Text = MyBase.Text
        End Set
    End Property

    Public Property UserValues() As String
        Get
            Return mUserValues
        End Get
        Set(ByVal value As String)
            ' The user set takes effect at once only while Format is UserDefined; otherwise it is
            ' picked up when Format is later set to UserDefined.
            mUserValues = value
            If Me.Format = tbFormats.UserDefined Then
                okValues = value & ControlKeys
                Me.Text = MyBase.Text
            End If
        End Set
    End Property

    Public Property ValorMinimo() As Double
        Get
            Return mValorMinimo
        End Get
        Set(ByVal Value As Double)
            ' Clamped so the minimum never exceeds the maximum. Both start at 0, so a positive
            ' minimum set before the maximum is stored as 0: with the maximum at 0, setting 5
            ' stores 0. Set ValorMaximo first.
            If Value > mValorMaximo Then
                mValorMinimo = mValorMaximo
            Else
                mValorMinimo = Value
            End If
        End Set
    End Property

    Public Property ValorMaximo() As Double
        Get
            Return mValorMaximo
        End Get
        Set(ByVal Value As Double)
            ' Mirror of ValorMinimo: a maximum below the minimum is raised to the minimum.
            If Value < mValorMinimo Then
                mValorMaximo = mValorMinimo
            Else
                mValorMaximo = Value
            End If
        End Set
    End Property

    Public Property TecladoNumerico() As NumberPanel
        Get
            Return Me.m_NumberPanel
        End Get
        Set(ByVal NumberPanel As NumberPanel)
            m_NumberPanel = NumberPanel
        End Set
    End Property

    ''' <summary>
    ''' Hexadecimal, octal and binary text goes through BaseADecimal. Text formats parse with the
    ''' current culture and return 0 on failure, and integer formats use CDbl. The decimal formats
    ''' swap the culture separator for '.' and parse with the invariant culture, so "12,5" under a
    ''' comma culture yields 12.5.
    ''' </summary>
    Public Function ToDouble() As Double
        Select Case Me.Format
            Case tbFormats.HexadecNumber
                Return BaseADecimal(16)

            Case tbFormats.OctalNumber
                Return BaseADecimal(8)

            Case tbFormats.BynaryNumber
                Return BaseADecimal(2)

            Case tbFormats.NoSpacedAlphaNumeric, tbFormats.SpacedAlphaNumeric, _
            tbFormats.NoSpacedAlphabetic, tbFormats.SpacedAlphabetic, _
            tbFormats.UserDefined
                Try
                    Return Double.Parse(Me.Text)
                Catch
                    Return 0
                End Try


            Case tbFormats.UnsignedNumber, tbFormats.SignedNumber
                Return CDbl(Me.Text)

            Case Else
                Dim v As Integer
                Dim myArray() As Char = Me.Text.ToCharArray
                Dim NewText As String = ""
                For v = 0 To myArray.Length - 1
                    If myArray(v) = m_DecimalDigit Then myArray(v) = "."c
                    NewText &= myArray(v).ToString
                Next v
                Return Double.Parse(NewText, System.Globalization.NumberStyles.Float, CultureInfo.InvariantCulture)
        End Select
    End Function

    Public Function ToInt64() As Long
        ' CLng rounds to the nearest integer with halves going to even, so 2.5 gives 2.
        Return CLng(Me.ToDouble)
    End Function

    Public Function ToOctal() As String
        Return DecimalABase(Me.ToInt64, 8)
    End Function

    Public Function ToHexadecimal() As String
        Return DecimalABase(Me.ToInt64, 16)
    End Function

    Public Function ToBynary() As String
        Return DecimalABase(Me.ToInt64, 2)
    End Function

    Public Sub InsertText(ByVal ValueText As String)
        Dim dChars() As Char = ValueText.ToCharArray
        Dim ch As Char
        For Each ch In dChars
            If validar(ch) Then
                InsertCaracter(ch)
            End If
        Next
    End Sub

    Public Sub InsertChar(ByVal ValueChar As Char)
        If validar(ValueChar) Then InsertCaracter(ValueChar)
    End Sub

    Public Sub Teclado(ByVal value As NumberPanel)
        m_NumberPanel = value
    End Sub

    ''' <summary>
    ''' Detaches the panel; Teclado(value) and TecladoNumerico attach one.
    ''' </summary>
    Public Sub Teclado()
        m_NumberPanel = Nothing
    End Sub

    Private Sub m_NumberPanel_OnKeyPressed(ByVal Key As String) Handles m_NumberPanel.OnKeyPressed
        ' The first character of the key string goes through the same validation as typing.
        If Me.Focused Then
            Me.InsertChar(CType(Key, Char))
        End If
    End Sub

    Private Sub m_NumberPanel_OnDelPressed() Handles m_NumberPanel.OnDelPressed
        If Me.Focused Then
            ' Del is sent as a Backspace character, which validar accepts wherever ControlKeys are
            ' in the allowed set.
            Me.InsertChar(Chr(Keys.Back))
        End If
    End Sub

End Class
End Namespace
