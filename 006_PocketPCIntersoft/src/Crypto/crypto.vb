Imports System.Text
Imports System.Convert
Imports System.IO

Namespace Crypto
#Region "Crypto provider base clases"

  Public Class CRC4
    Implements ICrypto

#Region " State and key "
    '
    ' The state.
    ' All these variables need to be reset to empty state after encrypt/decrypt
    ' therefore they are best held in a state object.
    '
    Protected m_s() As Int32
    Protected m_kep() As Int32
    Protected m_strPassword As String

    Public Sub New(ByVal strPassword As String)
      m_s = New Int32(255) {}
      m_kep = New Int32(255) {}
      m_strPassword = strPassword
    End Sub
    '
    '  Init key data (local + external RC4 states)
    '
    Private Sub InitEngine()
      Dim i As Int32
      Dim j As Int32
      j = 0
      For i = 0 To 255
        j = j + 1
        If j > Len(Me.m_strPassword) Then
          j = 1
        End If
        m_kep(i) = Asc(Mid$(Me.m_strPassword, j, 1))
      Next
      ' Init the state array
      For i = 0 To 255
        m_s(i) = i
      Next
      j = 0
      For i = 0 To 255
        j = (j + m_s(i) + m_kep(i)) Mod 256
        Dim keytemp As Int32
        keytemp = m_s(i)
        m_s(i) = m_s(j)
        m_s(j) = keytemp
      Next
    End Sub
#End Region
    '
    ' Encrytion is very simple. 
    '
    Public Function Encrypt(ByVal InputBuffer As String, ByRef OutputString As String) As Boolean Implements ICrypto.Encrypt
      Dim ByteArray() As Byte
      Dim larg As Integer
      Dim uEnc As New UnicodeEncoding
      Dim Datos As String
      larg = InputBuffer.Length * 2
      ' To encrypt we init and crypt
      InitEngine()
      Datos = EnDeCrypt(InputBuffer)
      ByteArray = uEnc.GetBytes(Datos)
      OutputString = System.Convert.ToBase64String(ByteArray, 0, larg)
      ByteArray = System.Convert.FromBase64String(OutputString)
      Datos = uEnc.GetString(ByteArray, 0, larg)
      ' Decrypt again to check the result
      InitEngine()
      Dim I As String = EnDeCrypt(Datos)

      If I <> InputBuffer Then
        Throw New System.Exception("Error en el motor criptografico")
      End If
      Return True
    End Function
    ' To decrypt we init and crypt
    Public Function Decrypt(ByVal InputBuffer As String, ByRef OutputString As String) As Boolean Implements ICrypto.Decrypt
      Dim ByteArray() As Byte
      Dim uEnc As New UnicodeEncoding
      Dim Datos As String
      ByteArray = System.Convert.FromBase64String(InputBuffer)
      Dim larg As Integer
      larg = ByteArray.GetLength(0)
      Datos = uEnc.GetString(ByteArray, 0, larg)
      InitEngine()
      OutputString = EnDeCrypt(Datos)
      Return True
    End Function
    '
    ' This function encrypts or decrypts the passed text with the key stream.
    ' Note that the State array is a 256 entry substitution key that changes
    ' as the text is encrypted or decrypted.
    '
    Private Function EnDeCrypt(ByVal plaintxt As String) As String

      Dim i As Int64
      Dim thisKey As Integer   ' Holds the target XOR value from the key stream
      Dim cipherby As Byte     ' Cipher by 
      Dim cipherby2 As String
      Dim ctext As Object      ' Cipher text

      ' Loop through the plain text, XORing each character with a value from the key stream
      Dim temp As Int32
      Dim x As Int32
      Dim y As Int32
      For i = 1 To Len(plaintxt)
        ' Next PRG (The following three lines are the RC4).
        x = (x + 1) Mod 256
        y = (y + m_s(x)) Mod 256
        temp = m_s(x)
        m_s(x) = m_s(y)
        m_s(y) = temp
        ' Next key byte
        thisKey = m_s((m_s(x) + m_s(y)) Mod 256)
        cipherby = CByte(Asc(Mid(plaintxt, CInt(i), 1)) Xor thisKey)
        ctext = ctext & Chr(cipherby)
      Next
      cipherby2 = CType(ctext, String)
      ' Return the result
      EnDeCrypt = cipherby2
    End Function

    ' for protocol use, encrypts one byte
    Protected Function EnDeCryptSingle(ByVal plainbyte As Byte) As Byte
      Dim x As Integer
      Dim y As Integer
      Dim temp As Integer
      Dim thisKey As Integer   ' Holds the target XOR value from the key stream
      Dim cipherby As Byte     ' Cipher by 
      ' Next PRG (The following three lines are the RC4).
      x = (x + 1) Mod 256
      y = (y + m_s(x)) Mod 256
      temp = m_s(x)
      m_s(x) = m_s(y)
      m_s(y) = temp
      ' Next key byte
      thisKey = m_s((m_s(x) + m_s(y)) Mod 256)
      cipherby = CByte(plainbyte) Xor CByte(thisKey)
      EnDeCryptSingle = cipherby
    End Function

  End Class

  Public Class CCryptoXor
    Implements ICrypto

    Public Function Decrypt(ByVal InputBuffer As String, ByRef OutputString As String) As Boolean Implements ICrypto.Decrypt
      ' The code page of Asc and Chr, so that characters above 127 keep their byte.
      Dim ascii As System.Text.Encoding = System.Text.Encoding.GetEncoding(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ANSICodePage)
      Dim ByteArray() As Byte
      ByteArray = Convert.FromBase64String(InputBuffer)
      Dim i As Integer
      Dim larg As Integer
      larg = ByteArray.GetLength(0)
      InputBuffer = ascii.GetString(ByteArray, 0, larg)
      OutputString = ""
      For i = 0 To InputBuffer.Length - 1
        OutputString = OutputString & Chr(85 Xor Asc(InputBuffer.Substring(i, 1)))
      Next
    End Function

    Public Function Encrypt(ByVal InputBuffer As String, ByRef OutputString As String) As Boolean Implements ICrypto.Encrypt
      ' The code page of Asc and Chr, so that characters above 127 keep their byte.
      Dim ascii As System.Text.Encoding = System.Text.Encoding.GetEncoding(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ANSICodePage)
      Dim ByteArray() As Byte
      Dim i As Integer
      Dim larg As Integer
      Dim Data As String = ""
      larg = InputBuffer.Length
      For i = 0 To larg - 1
        Data += Chr(85 Xor Asc(InputBuffer.Substring(i, 1)))

      Next
      ByteArray = ascii.GetBytes(Data)
      OutputString = Convert.ToBase64String(ByteArray, 0, larg)
    End Function
  End Class

  Public Class CCryptoReplace1
    Implements ICrypto

    Protected m_char As String = "NOPQRSTUVW_______XYZ0123456789ABCDEFGHIJKLM"

    Public Function Decrypt(ByVal InputBuffer As String, ByRef OutputString As String) As Boolean Implements ICrypto.Decrypt
      Dim i As Integer
      Dim j As Integer
      Dim bEncontrado As Boolean

      OutputString = ""
      For i = 0 To InputBuffer.Length - 1
        bEncontrado = False
        For j = 0 To m_char.Length - 1
          If m_char.Substring(j, 1) = InputBuffer.Substring(i, 1).ToUpper Then
            OutputString += (Chr(j + 48))
            bEncontrado = True
            Exit For
          End If
        Next
        If Not bEncontrado Then
          ' Aquí no habría caracteres discordantes entre la especificación "m_char" y la codificación original
        End If
      Next
    End Function

    Public Function Encrypt(ByVal InputBuffer As String, ByRef OutputString As String) As Boolean Implements ICrypto.Encrypt
      Dim i As Integer
      Dim i2 As Integer

      OutputString = ""
      For i = 0 To InputBuffer.Length - 1
        i2 = Asc(InputBuffer.Substring(i, 1).ToUpper)
        If i2 - 48 >= 0 And i2 - 48 <= 42 Then
          OutputString += m_char.Substring(i2 - 48, 1)
        End If
      Next
    End Function
  End Class

#End Region

End Namespace
