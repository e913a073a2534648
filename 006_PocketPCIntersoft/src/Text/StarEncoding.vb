' Converts between strings and single bytes, one byte per character. A fixed substitution table
' covers a few character codes, and the rest go through the system ANSI code page. The counting
' methods all return their input, so buffer sizes always equal character counts. Encoding
' substitutes 14 character codes, but decoding reverses only 9 of the substituted bytes. The five
' characters encoded to &H41, &H45, &H49, &H4F and &H55 therefore come back as the plain
' characters for those bytes.
Imports System.Text
Namespace Text
Public Class StarEncoding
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
        ' One byte per character, whatever the contents.
        Return count
    End Function 'GetByteCount

    Public Overrides Function GetBytes(chars() As Char, charIndex As Integer, ByVal charCount As Integer, bytes() As Byte, ByVal byteIndex As Integer) As Integer
        Dim rtdo As Integer
        Dim posChar As Integer

        posChar = charIndex
        ' i walks the output bytes from byteIndex while posChar walks the input from charIndex.
        ' For example, "a" followed by ChrW(241), with charIndex 0 and byteIndex 2, writes &H61 to
        ' bytes(2) and &HA4 to bytes(3) and returns 2.
        For i As Integer = byteIndex To byteIndex + charCount - 1
            Select Case chars(posChar)
                Case ChrW(241)
                    bytes(i) = &HA4
                Case ChrW(209)
                    bytes(i) = &HA5
                Case ChrW(231)
                    bytes(i) = &H87
                Case ChrW(199)
                    bytes(i) = &H80
                Case ChrW(225)
                    bytes(i) = &HA0
                Case ChrW(233)
                    bytes(i) = &H82
                Case ChrW(237)
                    bytes(i) = &HA1
                Case ChrW(243)
                    bytes(i) = &HA2
                Case ChrW(250)
                    bytes(i) = &HA3
                Case ChrW(193)
                    bytes(i) = &H41
                Case ChrW(201)
                    bytes(i) = &H45
                Case ChrW(205)
                    bytes(i) = &H49
                Case ChrW(211)
                    bytes(i) = &H4F
                Case ChrW(218)
                    bytes(i) = &H55
                Case Else
                    ' Unlisted characters take Asc, their code in the current ANSI code page;
                    ' CByte raises OverflowException if that code falls outside 0 to 255.
                    bytes(i) = CByte(Asc(chars(posChar)))
            End Select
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
        ' Mirrors GetBytes with the roles swapped: i walks the input bytes, posChar walks the
        ' output chars, and exactly byteCount chars are written.
        For i As Integer = byteIndex To byteIndex + byteCount - 1
            Select Case bytes(i)
                Case &HA4
                    chars(posChar) = ChrW(241)
                Case &HA5
                    chars(posChar) = ChrW(209)
                Case &H87
                    chars(posChar) = ChrW(231)
                Case &H80
                    chars(posChar) = ChrW(199)
                Case &HA0
                    chars(posChar) = ChrW(225)
                Case &H82
                    chars(posChar) = ChrW(233)
                Case &HA1
                    chars(posChar) = ChrW(237)
                Case &HA2
                    chars(posChar) = ChrW(243)
                Case &HA3
                    chars(posChar) = ChrW(250)
                Case Else
                    ' Bytes without a case go through Chr, which maps values 128 to 255 through
                    ' the current ANSI code page.
                    chars(posChar) = Chr(bytes(i))
            End Select
            posChar += 1
        Next

        rtdo = byteCount

        Return rtdo
    End Function 'GetChars

    Public Overrides Function GetMaxByteCount(ByVal charCount As Integer) As Integer
        Dim rtdo As Integer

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
