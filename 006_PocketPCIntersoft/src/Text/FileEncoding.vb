Imports System.Text
Namespace Text
'*** Codificación Ansi ***
Public Class FileEncoding
    Inherits Encoding
    ''' <summary>
    ''' Returns the number of bytes produced by encoding a set of characters from the specified
    ''' character array.
    ''' </summary>
    ''' <param name="chars">
    ''' The character array containing the set of characters to encode.
    ''' </param>
    ''' <param name="index">
    ''' The index of the first character to encode.
    ''' </param>
    ''' <param name="count">
    ''' The number of characters to encode.
    ''' </param>
    ''' <returns>
    ''' The number of bytes produced by encoding the specified characters.
    ''' </returns>
    Public Overrides Function GetByteCount(chars() As Char, ByVal index As Integer, count As Integer) As Integer
        ' Plain one byte per character ANSI encoding. The count is the character count, and index
        ' is ignored.
        Return count
    End Function 'GetByteCount

    Public Overrides Function GetBytes(chars() As Char, charIndex As Integer, ByVal charCount As Integer, bytes() As Byte, ByVal byteIndex As Integer) As Integer
        Dim rtdo As Integer

        Dim posChar As Integer

        posChar = 0
        For i As Integer = charIndex To charIndex + charCount - 1
            ' Asc gives the code in the system ANSI code page. CByte throws OverflowException for
            ' values above 255.
            bytes(byteIndex + posChar) = CByte(Asc(chars(i)))
            posChar += 1
        Next

        rtdo = charCount

        Return rtdo
    End Function 'GetBytes

    Public Overrides Function GetCharCount(bytes() As Byte, index As Integer, count As Integer) As Integer
        Return count
    End Function 'GetCharCount


    Public Overrides Function GetChars(bytes() As Byte, ByVal byteIndex As Integer, ByVal byteCount As Integer, chars() As Char, charIndex As Integer) As Integer
        Dim rtdo As Integer

        Dim posChar As Integer

        posChar = charIndex
        For i As Integer = byteIndex To byteIndex + byteCount - 1
            ' Chr maps each byte back through the same code page that Asc used.
            chars(posChar) = Chr(bytes(i))
            posChar += 1
        Next

        rtdo = byteCount

        Return rtdo
    End Function 'GetChars

    Public Overrides Function GetMaxByteCount(ByVal charCount As Integer) As Integer
        Dim rtdo As Integer

        ' There is one byte per character in both directions, so the maximum equals the input
        ' count.
        rtdo = charCount

        Return rtdo
    End Function 'GetMaxByteCount

    Public Overrides Function GetMaxCharCount(ByVal byteCount As Integer) As Integer
        Dim rtdo As Integer

        rtdo = byteCount

        Return rtdo
    End Function 'GetMaxCharCount
End Class
End Namespace
