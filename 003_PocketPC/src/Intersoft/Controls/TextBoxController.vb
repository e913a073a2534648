Imports System.Windows.Forms

Namespace Intersoft.Controls
Public Class TextBoxController

  ''' <summary>
  ''' The box being filtered. Because this is a WithEvents field, assigning a new box moves the
  ''' KeyPress, GotFocus and LostFocus handlers to it.
  ''' </summary>
  Private WithEvents m_CajaTextoActiva As TextBox
  ''' <summary>
  ''' On-screen keypad whose key and delete events go through the same validation as typed keys.
  ''' Nothing means there is no keypad.
  ''' </summary>
  Private WithEvents m_NumberPanel As NumberPanel

  Protected mFormat As tbFormats = tbFormats.NoSpacedAlphaNumeric
  ''' <summary>
  ''' Backspace, tab and enter characters. They are appended to the allowed lists so that editing
  ''' and navigation keys are not blocked by the format.
  ''' </summary>
  Protected ControlKeys As String = Chr(Keys.Back) + Chr(Keys.Tab) + Chr(Keys.Enter)
  Protected mUserValues As String
  ''' <summary>
  ''' Maximum number of digits after the separator in the fixed point formats. The constructor
  ''' overwrites this default with its Decimales argument.
  ''' </summary>
  Protected mDecimals As Byte = 2
  ''' <summary>
  ''' Allowed characters for the formats that validar handles in its Case Else branch. The Format
  ''' and UserValues setters rebuild it.
  ''' </summary>
  Private okValues As String
  ''' <summary>
  ''' Together with mValorMaximo, this is the range checked by RangoValido. When both are zero, no
  ''' range check is made.
  ''' </summary>
  Private mValorMinimo As Double = 0
  Private mValorMaximo As Double = 0
  ''' <summary>
  ''' Decimal separator of the culture, taken as a single character. In the decimal formats, a typed
  ''' '.' or ',' is replaced by it.
  ''' </summary>
  Private m_DecimalDigit As Char = System.Globalization.CultureInfo.CurrentUICulture.NumberFormat.CurrencyDecimalSeparator

  Public Enum tbFormats As Integer
    SpacedAlphaNumeric        ' Caracteres validos = cualquier caracter
    NoSpacedAlphaNumeric      ' Caracteres validos = cualquier caracter salvo el espacio
    SpacedAlphabetic          ' Caracteres validos = A..Z + espacio
    NoSpacedAlphabetic        ' Caracteres validos = A..Z
    UnsignedNumber            ' Caracteres validos = 0..9
    SignedNumber              ' Caracteres validos = 0..9 + -
    UnsignedFloatingPointNumber   ' Caracteres validos = 0..9 + ,
    SignedFloatingPointNumber ' Caracteres validos = 0..9 + - + ,
    UnsignedFixedPointNumber  ' Caracteres validos = 0..9 + ,
    SignedFixedPointNumber    ' Caracteres validos = 0..9 + - +(, <=(mDecimals manda))
    HexadecNumber            ' Caracteres validos = 0..9 + A..F
    OctalNumber               ' Caracteres validos = 0..7
    BynaryNumber             ' Caracteres validos = 0..1
    UserDefined               ' Caracteres validos = mUserValues
  End Enum

  ''' <summary>
  ''' Returns whether KeyChar may be entered at the current caret and selection. The numeric formats
  ''' build ResultValues from digits, ControlKeys and whatever the Comprobar helpers add for the
  ''' caret position, and RangoValido may then empty it. KeyChar is ByRef because '.' or ',' is
  ''' rewritten to the separator, and callers insert the rewritten character.
  ''' </summary>
  Private Function validar(ByRef KeyChar As Char) As Boolean
    Dim ResultValues As String = ""

    Select Case mFormat
      Case tbFormats.SpacedAlphaNumeric
        validar = True
        Exit Function
      Case tbFormats.NoSpacedAlphaNumeric
        If KeyChar = Chr(Keys.Space) Then
          validar = False
        Else
          validar = True
        End If
        Exit Function

      Case tbFormats.SignedNumber
        ResultValues = "0123456789" + ControlKeys
        Me.ComprobarSigno(ResultValues)
        RangoValido(KeyChar, ResultValues)

      Case tbFormats.UnsignedNumber
        ResultValues = "0123456789" + ControlKeys
        Me.RangoValido(KeyChar, ResultValues)

      Case tbFormats.UnsignedFloatingPointNumber
        ResultValues = "0123456789" + ControlKeys
        If KeyChar = "." Or KeyChar = "," Then KeyChar = m_DecimalDigit
        Me.ComprobarComa(ResultValues)
        RangoValido(KeyChar, ResultValues)

      Case tbFormats.SignedFloatingPointNumber
        ResultValues = "0123456789" + ControlKeys
        If KeyChar = "." Or KeyChar = "," Then KeyChar = m_DecimalDigit
        Me.ComprobarComa(ResultValues)
        Me.ComprobarSigno(ResultValues)
        RangoValido(KeyChar, ResultValues)


      Case tbFormats.UnsignedFixedPointNumber
        ' Digits are not added here. ComprobarPosicion decides whether they are allowed, depending
        ' on which side of the separator the caret is.
        ResultValues = ControlKeys
        If KeyChar = "." Or KeyChar = "," Then KeyChar = m_DecimalDigit
        Me.ComprobarPosicion(ResultValues)
        RangoValido(KeyChar, ResultValues)


      Case tbFormats.SignedFixedPointNumber
        ResultValues = ControlKeys
        If KeyChar = "." Or KeyChar = "," Then KeyChar = m_DecimalDigit
        Me.ComprobarSigno(ResultValues)
        Me.ComprobarPosicion(ResultValues)
        RangoValido(KeyChar, ResultValues)

      Case Else
        ' Binary, octal, hexadecimal, alphabetic and user-defined formats use the list built by
        ' the Format setter.
        ResultValues = okValues
    End Select

    ' Example: in UnsignedNumber, typing "a" gives IndexOf -1 and the key is rejected, while
    ' backspace is found through ControlKeys.
    If ResultValues.IndexOf(KeyChar) >= 0 Then
      Return True
    End If
    Return False
  End Function

  ''' <summary>
  ''' True for the four floating and fixed point formats.
  ''' </summary>
  Private Function EsFormatoDecimal() As Boolean
    EsFormatoDecimal = _
      mFormat = tbFormats.UnsignedFloatingPointNumber _
    Or mFormat = tbFormats.SignedFloatingPointNumber _
    Or mFormat = tbFormats.UnsignedFixedPointNumber _
    Or mFormat = tbFormats.SignedFixedPointNumber
  End Function
  
  ''' <summary>
  ''' Adds the separator when the text has none, or when the existing one lies inside the selection
  ''' and will be replaced. This keeps the text from holding two separators.
  ''' </summary>
  Private Sub ComprobarComa(ByRef values As String)
    If m_CajaTextoActiva.Text.IndexOf(m_DecimalDigit) >= 0 Then
      If m_CajaTextoActiva.SelectedText.IndexOf(m_DecimalDigit) >= 0 Then
        values += m_DecimalDigit
      End If
    Else
      values += m_DecimalDigit
    End If
  End Sub

  ''' <summary>
  ''' Adds '-' when the existing minus is inside the selection, or when there is no minus and the
  ''' caret is at position 0. So a sign can only be the first character.
  ''' </summary>
  Private Sub ComprobarSigno(ByRef values As String)
    If m_CajaTextoActiva.Text.IndexOf("-") >= 0 Then
      If m_CajaTextoActiva.SelectedText.IndexOf("-") >= 0 Then
        values += "-"
      End If
    Else
      If m_CajaTextoActiva.SelectionStart = 0 Then
        values += "-"
      End If
    End If
  End Sub

  ''' <summary>
  ''' Allows the separator only if at most mDecimals characters follow the selection. Example with
  ''' mDecimals 2 and text "12345": with the caret at 3, two characters follow, so "123,45" is
  ''' allowed; with the caret at 2, three follow, so the separator is refused.
  ''' </summary>
  Private Sub ComprobarPosicion(ByRef values As String)
    If _
      m_CajaTextoActiva.Text.Length - (m_CajaTextoActiva.SelectionStart + m_CajaTextoActiva.SelectionLength) _
    <= mDecimals Then
      ComprobarComa(values)
    End If

    ' Digits after an existing separator are allowed only while at most mDecimals characters run
    ' from the separator on, or when a selection will be replaced. For example, "1,5" counts 2, so
    ' a second decimal is accepted, while "1,55" counts 3, so a third is refused. Digits before
    ' the separator are always allowed.
    Dim DecimalPos As Integer = m_CajaTextoActiva.Text.IndexOf(m_DecimalDigit)
    If DecimalPos >= 0 Then
      If m_CajaTextoActiva.SelectionStart > DecimalPos Then
        If _
          m_CajaTextoActiva.SelectionLength > 0 _
          OrElse _
          m_CajaTextoActiva.Text.Length - DecimalPos <= mDecimals _
        Then
          values += "0123456789"
        End If
      Else
        values += "0123456789"
      End If
    Else
      values += "0123456789"
    End If

  End Sub

  ''' <summary>
  ''' Simulates the edit by removing the selection and inserting the key at the caret. If the result
  ''' leaves the range, it clears values so validar rejects the key. This only happens for numeric
  ''' keys when a bound is non-zero.
  ''' </summary>
  Private Sub RangoValido(ByVal KeyChar As Char, ByRef values As String)
    Dim SelStart As Integer = m_CajaTextoActiva.SelectionStart
    If IsNumeric(KeyChar) And (mValorMaximo <> 0 Or mValorMinimo <> 0) Then
      Dim TextoPrevio As String = m_CajaTextoActiva.Text
      If m_CajaTextoActiva.SelectionLength > 0 Then
        TextoPrevio = TextoPrevio.Remove(SelStart, m_CajaTextoActiva.SelectionLength)
      End If
      TextoPrevio = TextoPrevio.Insert(SelStart, KeyChar)
      Dim ValorPrevio As Double
      If IsNumeric(TextoPrevio) Then
        ValorPrevio = CType(TextoPrevio, Double)
      Else
        ' Text that is not yet numeric, such as a lone "-", counts as 0 and passes.
        ValorPrevio = 0
      End If
      ' Non-negative results are checked only against the maximum, and negative ones only against
      ' the minimum. Example: with a maximum of 100, text "12" and the caret at the end, the key
      ' '5' gives 125 > 100 and is rejected.
      If (ValorPrevio > mValorMaximo And ValorPrevio >= 0) Or (ValorPrevio < mValorMinimo And ValorPrevio < 0) Then
        values = ""
      End If
    End If
  End Sub

  ''' <summary>
  ''' Reads the box text as a number in the given base. It walks from the rightmost character,
  ''' taking digits as themselves and letters as 10 upward (A=10), each multiplied by base raised to
  ''' its position. Example in base 16: "1F" gives 15*1 + 1*16 = 31.
  ''' </summary>
  Private Function BaseADecimal(ByVal base As Int32) As Int64
    Dim xnum As Double, i As Integer
    Dim valor As Int64
    Dim cotizador(-1) As Char
    cotizador = m_CajaTextoActiva.Text.ToUpper.ToCharArray
    valor = 0

    For i = cotizador.Length - 1 To 0 Step -1
      Try
        xnum = Double.Parse(cotizador(i).ToString)
      Catch
        xnum = Asc(cotizador(i)) - Asc("A") + 10
      End Try
      valor += CType(base ^ (cotizador.Length - 1 - i) * xnum, Int64)
    Next

    BaseADecimal = valor
  End Function

  ''' <summary>
  ''' Takes remainders and integer-divides until num reaches zero. Remainders of 10 and above become
  ''' letters, since 55 + 10 is the code of "A". Example: 31 in base 16 gives "F", then "1F". Zero
  ''' yields "0" because the loop body runs once, and negatives get a leading "-".
  ''' </summary>
  Private Function DecimalABase(ByVal num As Int64, ByVal base As Int32) As String
    Dim resto As Int32
    Dim cad As String = ""
    Dim Negativo As Boolean = num < 0

    Do
      resto = Math.Abs(CInt(num Mod base))
      If (resto < 10) Then
        cad = resto.ToString & cad
      Else
        cad = Chr(55 + resto).ToString & cad
      End If
      num \= base
    Loop While num <> 0
    If Negativo Then cad = "-" & cad

    DecimalABase = cad
  End Function

  ''' <summary>
  ''' Edits Text directly and leaves the caret after the edit. Panel keys and the keys handled
  ''' manually in KeyPress are never inserted by the TextBox itself.
  ''' </summary>
  Private Sub InsertCaracter(ByVal ValueChar As Char)
    Dim position As Integer = m_CajaTextoActiva.SelectionStart
    Select Case Asc(ValueChar)
      ' Backspace, the character Keys.Back produces. It deletes the selection if there is one,
      ' otherwise the character before the caret; at position 0 with no selection nothing happens.
      Case 8
        If m_CajaTextoActiva.SelectionLength > 0 Then
          m_CajaTextoActiva.Text = m_CajaTextoActiva.Text.Remove(position, m_CajaTextoActiva.SelectionLength)
          m_CajaTextoActiva.SelectionStart = position
        ElseIf position > 0 Then
          m_CajaTextoActiva.Text = m_CajaTextoActiva.Text.Remove(position - 1, 1)
          m_CajaTextoActiva.SelectionStart = position - 1
        End If
      Case Else
        If m_CajaTextoActiva.Text = "" Then
          m_CajaTextoActiva.Text = ValueChar
          m_CajaTextoActiva.SelectionStart = 1
        Else
          ' The selection is removed first so the character replaces it, as in normal typing.
          If m_CajaTextoActiva.SelectionLength > 0 Then
            m_CajaTextoActiva.Text = m_CajaTextoActiva.Text.Remove(position, m_CajaTextoActiva.SelectionLength)
            m_CajaTextoActiva.SelectionStart = position
          End If
          m_CajaTextoActiva.Text = m_CajaTextoActiva.Text.Insert(position, ValueChar)
          m_CajaTextoActiva.SelectionStart = position + 1
        End If
    End Select
  End Sub
  
  Public Property Decimals() As Byte
    Get
      Return mDecimals
    End Get
    Set(ByVal value As Byte)
      mDecimals = value
    End Set
  End Property

  ''' <summary>
  ''' Rebuilds okValues. Hexadecimal accepts both letter cases, and the alphabetic lists include ñ
  ''' and accented vowels in both cases.
  ''' </summary>
  Public Property Format() As tbFormats
    Get
      Return mFormat
    End Get
    Set(ByVal value As tbFormats)
      mFormat = value
      Select Case value
        Case tbFormats.BynaryNumber
          okValues = "01"
        Case tbFormats.HexadecNumber
          okValues = "0123456789AaBbCcDdEeFf"
        Case tbFormats.NoSpacedAlphaNumeric
          okValues = "0123456789abcdefghijklmnñopqrstuvwxyzáéíóúäëïöüàèìòùâêîôû"
          okValues += okValues.ToUpper
        Case tbFormats.NoSpacedAlphabetic
          okValues = "abcdefghijklmnñopqrstuvwxyzáéíóúäëïöüàèìòùâêîôû"
          okValues += okValues.ToUpper
        Case tbFormats.OctalNumber
          okValues = "01234567"
        Case tbFormats.SpacedAlphabetic
          okValues = "abcdefghijklmnñopqrstuvwxyzáéíóúäëïöüàèìòùâêîôû"
          okValues += okValues.ToUpper + Chr(Keys.Space)
        Case tbFormats.UnsignedNumber
          okValues = "0123456789"
        Case tbFormats.UserDefined
          ' Uses mUserValues as stored at this moment, which is why the constructor assigns it
          ' before Format.
          okValues = mUserValues
        Case Else
          okValues = ""
      End Select
      okValues += ControlKeys
    End Set
  End Property
  Public Property UserValues() As String
    Get
      Return mUserValues
    End Get
    Set(ByVal value As String)
      mUserValues = value
      ' Keeps okValues current when the user characters change after the format is already
      ' UserDefined.
      If Me.Format = tbFormats.UserDefined Then
        okValues = value + ControlKeys
      End If
    End Set
  End Property
  ''' <summary>
  ''' A minimum above the current maximum is clamped to the maximum. Since the maximum starts at 0,
  ''' set ValorMaximo first when both bounds are positive.
  ''' </summary>
  Public Property ValorMinimo() As Double
    Get
      Return mValorMinimo
    End Get
    Set(ByVal value As Double)
      If value > mValorMaximo Then
        mValorMinimo = mValorMaximo
      Else
        mValorMinimo = value
      End If
    End Set
  End Property
  ''' <summary>
  ''' A maximum below the current minimum is clamped to the minimum.
  ''' </summary>
  Public Property ValorMaximo() As Double
    Get
      Return mValorMaximo
    End Get
    Set(ByVal value As Double)
      If value < mValorMinimo Then
        mValorMaximo = mValorMinimo
      Else
        mValorMaximo = value
      End If
    End Set
  End Property
  
  Public Property TecladoNumerico() As NumberPanel
    Get
      TecladoNumerico = m_NumberPanel
    End Get
    Set(ByVal value As NumberPanel)
      m_NumberPanel = value
    End Set
  End Property
  Public Property CajaTexto() As TextBox
    Get
      CajaTexto = m_CajaTextoActiva
    End Get
    Set(ByVal value As TextBox)
      m_CajaTextoActiva = value
    End Set
  End Property
  
  ''' <summary>
  ''' Base 2, 8 and 16 formats go through BaseADecimal. Text formats use Double.Parse and fall back
  ''' to 0 on failure. Integer formats use CType, which throws on empty or non-numeric text. Decimal
  ''' formats use Double.Parse after turning '.' into the separator.
  ''' </summary>
  Public Function ToDouble() As Double
    Select Case Format
      Case tbFormats.HexadecNumber
        ToDouble = BaseADecimal(16)
      Case tbFormats.OctalNumber
        ToDouble = BaseADecimal(8)
      Case tbFormats.BynaryNumber
        ToDouble = BaseADecimal(2)
      Case tbFormats.SpacedAlphaNumeric, tbFormats.NoSpacedAlphaNumeric, tbFormats.SpacedAlphabetic, tbFormats.NoSpacedAlphabetic, tbFormats.UserDefined
        Try
          ToDouble = Double.Parse(m_CajaTextoActiva.Text)
        Catch
          ToDouble = 0
        End Try
      Case tbFormats.UnsignedNumber, tbFormats.SignedNumber
        ToDouble = CType(m_CajaTextoActiva.Text, Double)
      Case Else
        Dim Longitud As Integer
        Dim Datos() As Char = m_CajaTextoActiva.Text.ToCharArray
        Dim resultado As String = ""

        For Longitud = 0 To Datos.Length - 1
          If Datos(Longitud) = "." Then
            Datos(Longitud) = m_DecimalDigit
          End If
          resultado += Datos(Longitud).ToString
        Next
        ToDouble = Double.Parse(resultado, System.Globalization.NumberStyles.Float)
    End Select

  End Function

  ''' <summary>
  ''' CType from Double rounds halves to the even neighbour, so 2.5 gives 2. It throws if the value
  ''' is outside the Int64 range.
  ''' </summary>
  Public Function ToInt64() As Int64
    ToInt64 = CType(ToDouble, Int64)
  End Function

  Public Function ToOctal() As String
    'Si se devuelve la base sin la cabecera, es conjeturable que retorne un string
    ToOctal = DecimalABase(ToInt64, 8)
  End Function

  Public Function ToHexadecimal() As String
    ToHexadecimal = DecimalABase(ToInt64, 16)
  End Function

  Public Function ToBynary() As String
    ToBynary = DecimalABase(ToInt64, 2)
  End Function

  ''' <summary>
  ''' Each character is validated against the text as left by the previous insertions, not against
  ''' the original text.
  ''' </summary>
  Public Sub InsertText(ByVal ValueText As String)
    For Each car As Char In ValueText.ToCharArray
      If validar(car) Then
        InsertCaracter(car)
      End If
    Next
  End Sub
  
  Public Sub InsertChar(ByVal ValueChar As Char)
    If validar(ValueChar) Then
      InsertCaracter(ValueChar)
    End If
  End Sub
  
  ''' <summary>
  ''' Assigning the WithEvents field moves the keypad handlers to the new panel. The overload
  ''' without arguments detaches it.
  ''' </summary>
  Public Sub Teclado(ByVal value As NumberPanel)
    m_NumberPanel = value
  End Sub

  Public Sub Teclado()
    m_NumberPanel = Nothing
  End Sub

  ''' <summary>
  ''' Rejected keys are swallowed through Handled. The separator and '#' (a minus) are inserted here
  ''' under the MaxLength limit, because the TextBox would insert the original key rather than the
  ''' rewritten one. Other accepted keys are left to the TextBox.
  ''' </summary>
  Private Sub m_CajaTextoActiva_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles m_CajaTextoActiva.KeyPress
    If m_CajaTextoActiva.ReadOnly Then Exit Sub
    Dim myKey As Char = e.KeyChar
    '# = signo menos
    If myKey = "#" Then myKey = "-"
    If Not validar(myKey) Then
      e.Handled = True
    Else
      If myKey = m_DecimalDigit And m_CajaTextoActiva.TextLength < m_CajaTextoActiva.MaxLength Then
        InsertCaracter(myKey)
        e.Handled = True
      ElseIf e.KeyChar = "#" And m_CajaTextoActiva.TextLength < m_CajaTextoActiva.MaxLength Then
        InsertCaracter(myKey)
        e.Handled = True
      Else
        e.Handled = False
      End If
    End If
  End Sub

  ''' <summary>
  ''' Panel keys reach the box only while it has focus.
  ''' </summary>
  Private Sub m_NumberPanel_OnKeyPressed(ByVal Key As String) Handles m_NumberPanel.OnKeyPressed
    If Me.m_CajaTextoActiva.Focused Then InsertChar(Key)
  End Sub

  Private Sub m_NumberPanel_OnDelPressed() Handles m_NumberPanel.OnDelPressed
    ' Delete is sent as the backspace character, which validar accepts through ControlKeys and
    ' InsertCaracter treats as a deletion.
    If Me.m_CajaTextoActiva.Focused Then InsertChar(Chr(Keys.Back))
  End Sub

  Private Sub m_CajaTextoActiva_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_CajaTextoActiva.LostFocus
    If Not m_NumberPanel Is Nothing Then m_NumberPanel.Visible = False
  End Sub

  Private Sub m_CajaTextoActiva_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_CajaTextoActiva.GotFocus
    If Not m_NumberPanel Is Nothing Then
      ' The panel computes its own location from the box bounds before it is shown.
      m_NumberPanel.Location = m_NumberPanel.PosicionCorrecta(m_CajaTextoActiva.Bounds)
      m_NumberPanel.Visible = True
    End If
  End Sub

  ''' <summary>
  ''' ValorMin and ValorMax go straight to the fields, skipping the clamping in the properties.
  ''' Decimales must fit in a Byte, otherwise CByte throws. With the defaults (UserDefined and no
  ''' valid characters), only control keys are accepted.
  ''' </summary>
  Public Sub New( _
  ByRef TxtBox As TextBox, _
  ByRef Teclado As NumberPanel, _
  Optional ByVal Formato As tbFormats = tbFormats.UserDefined, _
  Optional ByVal Decimales As Integer = 0, _
  Optional ByVal CaracteresValidos As String = "", _
  Optional ByVal ValorMin As Double = 0, _
  Optional ByVal ValorMax As Double = 0)

    m_NumberPanel = Nothing
    ' Must precede Me.Format so that the UserDefined list includes these characters.
    mUserValues = CaracteresValidos
    Me.Format = Formato
    mDecimals = CByte(Decimales)
    mValorMinimo = ValorMin
    mValorMaximo = ValorMax
    m_NumberPanel = Teclado
    m_CajaTextoActiva = TxtBox
  End Sub

End Class
End Namespace
