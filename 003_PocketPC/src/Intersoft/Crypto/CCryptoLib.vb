Imports PocketPC.Intersoft.CEWinAPI.CryptoAPI
Imports PocketPC.Intersoft.Conversion

Namespace Intersoft.Crypto
    'Clase que realiza la encriptacion y desencriptacion de datos
    Public Class CCryptoLib
        Implements System.IDisposable
        Implements ICrypto

        ''' <summary>
        ''' CryptoAPI handles, 0 until acquired. Dispose releases only the nonzero ones, in order
        ''' key, hash, provider.
        ''' </summary>
        Protected m_lngHCryptprov As Integer
        Protected m_lngHHash As Integer
        Protected m_lngHKey As Integer
        Protected m_strPassword As String
        ''' <summary>
        ''' UTF-16 encoding, two bytes per character. The string overloads of Encrypt and Decrypt
        ''' rely on that fixed size.
        ''' </summary>
        Protected m_objEncoding As System.Text.Encoding

        ''' <summary>
        ''' Acquires the provider context, creating the key container on a second attempt if the
        ''' first fails. It then hashes the password with MD5 and derives the session key from that
        ''' hash. Any failing step throws.
        ''' </summary>
        Public Sub New(ByVal strPassword As String)
            Me.m_objEncoding = New System.Text.UnicodeEncoding

            ' /*  Get handle to user default provider. */
            If (CryptAcquireContext(Me.m_lngHCryptprov, CStr(0L), "Microsoft Base Cryptographic Provider v1.0" & vbNullChar, PROV_RSA_FULL, 0) = 0) Then
                'Si no existe el contenedor de claves lo creamos
                If (CryptAcquireContext(Me.m_lngHCryptprov, CStr(0L), "Microsoft Base Cryptographic Provider v1.0" & vbNullChar, PROV_RSA_FULL, CRYPT_NEWKEYSET) = 0) Then
                    Throw New System.Exception("Error occurred during CryptAcquireContext.")
                End If
            End If
            '// Create an empty hash object.
            If (CryptCreateHash(Me.m_lngHCryptprov, CALG_MD5, 0, 0, Me.m_lngHHash) = 0) Then
                Throw New System.Exception("Error occurred during CryptCreateHash.")
            End If
            '// Hash in the password data.
            If (CryptHashData(Me.m_lngHHash, strPassword, Len(strPassword), 0) = 0) Then
                Throw New System.Exception("Error occurred during CryptHashData.")
            End If
            ' /* Derive a session key (RC4) from the hash object. */
            If (CryptDeriveKey(Me.m_lngHCryptprov, &H6801, Me.m_lngHHash, 0, Me.m_lngHKey) = 0) Then
                Throw New System.Exception("Error occurred during CryptDeriveKey.")
            End If

            'Guardamos el password usado.
            Me.m_strPassword = strPassword

        End Sub

        '// Free the provider handle.
        Public Sub Dispose() Implements System.IDisposable.Dispose
            ' The key is destroyed before the hash and provider it came from.
            If (Me.m_lngHKey <> 0) Then
                Dim lngResult As Long = CryptDestroyKey(Me.m_lngHKey)
            End If
            If (Me.m_lngHHash <> 0) Then
                CryptDestroyHash(Me.m_lngHHash)
            End If
            If (Me.m_lngHCryptprov <> 0) Then
                Dim lngResult As Long = CryptReleaseContext(Me.m_lngHCryptprov, 0)
            End If
        End Sub

        ''' <summary>
        ''' Converts the text to UTF-16 and encrypts it in place with the final flag set, so each
        ''' call is one complete message. nLen is both the data length and the buffer size, e.g.
        ''' "abc" gives 6 bytes.
        ''' </summary>
        Protected Function Encrypt(ByVal InputBuffer As String, _
                         ByRef OutputBytes() As Byte) As Boolean
            Dim nLen As Integer

            If Trim(InputBuffer = "") Then
                Throw New System.Exception("modCrypto.Encrypt PROC" & vbNewLine & _
                                           "InputBuffer can not be empty.")
            End If
            '//
            '// Encrypt data
            '// return lenght
            nLen = InputBuffer.Length * 2 '//Caracteres de dos bytes minimo

            'Convertimos nuestra cadena en un BYTE() para poder cifrarla con los
            'algoritmos de windows

            OutputBytes = Me.m_objEncoding.GetBytes(InputBuffer)

            If (CryptEncrypt(Me.m_lngHKey, 0, 1, 0, OutputBytes, nLen, nLen) = 0) Then
                Dim strMessage As String
                strMessage = "Error occurred during CryptEncrypt." & vbNewLine
                strMessage = strMessage & "Bytes required:" & CStr(nLen) & vbNewLine

                Throw New System.Exception("modCrypto.Encrypt PROC" & vbNewLine & _
                                           strMessage)
            End If
            Encrypt = True

        End Function
        ''' <summary>
        ''' Packs the ciphertext back into characters, two bytes per character, low byte first. E.g.
        ''' bytes 0x41, 0x00 become U+0041. The output string has the same length as the input.
        ''' </summary>
        Public Function Encrypt(ByVal InputBuffer As String, _
                                ByRef OutputString As String) As Boolean Implements ICrypto.Encrypt

            Dim bEncrypted As Boolean
            Dim nLen As Integer
            Dim byt() As Byte

            OutputString = ""

            'Encriptamos la informacion

            bEncrypted = Encrypt(InputBuffer, byt)

            'Ahora que esta encriptado convertimos todo el BYTE() a
            'cadena para almacenarlo

            nLen = InputBuffer.Length * 2 '//Caracteres de dos bytes minimo
            Dim chrOutput(InputBuffer.Length - 1) As Char
            For i As Integer = 0 To InputBuffer.Length - 1
                chrOutput(i) = ChrW(CInt(byt(2 * i)) Or (CInt(byt(2 * i + 1)) << 8))
            Next
            OutputString = New String(chrOutput)


            Encrypt = bEncrypted

        End Function

        ''' <summary>
        ''' Decrypts the array in place over its full length, with the final flag set.
        ''' </summary>
        Protected Function Decrypt(ByRef OutputBytes() As Byte) As Boolean
            Dim lngResult As Long
            Dim strMessage As String

            lngResult = CryptDecrypt(Me.m_lngHKey, 0, 1, 0, OutputBytes, OutputBytes.GetLength(0))


            If (lngResult = 0) Then
                strMessage = "Error occurred during CryptEncrypt." & vbNewLine
                strMessage = strMessage & "Bytes required:" & CStr(OutputBytes.GetLength(0)) & vbNewLine
                Throw New System.Exception("modCrypto.Decrypt PROC" & vbNewLine & _
                                           strMessage)
            End If
            Decrypt = True
        End Function

        ''' <summary>
        ''' Reverses the packing done by the string Encrypt, then decrypts the bytes and decodes
        ''' them as UTF-16.
        ''' </summary>
        Public Function Decrypt(ByVal InputBuffer As String, _
                                ByRef OutputString As String) As Boolean Implements ICrypto.Decrypt
            Dim nLen As Integer
            Dim bDecrypted As Boolean

            OutputString = ""

            If Trim(InputBuffer = "") Then
                Throw New System.Exception("modCrypto.Decrypt PROC" & vbNewLine & _
                                           "InputBuffer can not be empty.")
            End If
            '//
            '// Decrypt data
            '//
            Dim byt() As Byte

            ReDim byt(InputBuffer.Length * 2 - 1)
            For i As Integer = 0 To InputBuffer.Length - 1
                ' Splits each character into low then high byte. E.g. U+1234 becomes 0x34, 0x12.
                byt(2 * i) = CByte(AscW(InputBuffer.Chars(i)) And &HFF)
                byt(2 * i + 1) = CByte((AscW(InputBuffer.Chars(i)) >> 8) And &HFF)
            Next

            bDecrypted = Decrypt(byt)

            'Ahora que esta desencriptado convertimos todo el BYTE() a
            'cadena para usarlo otra vez

            nLen = InputBuffer.Length * 2 '//Caracteres de dos bytes minimo

            OutputString = Me.m_objEncoding.GetString(byt, 0, nLen)

            Decrypt = bDecrypted

        End Function
        ''' <summary>
        ''' Decrypts the caller's array in place, so InputByte holds plaintext afterwards. The whole
        ''' array is then decoded as UTF-16.
        ''' </summary>
        Public Function Decrypt(ByVal InputByte() As Byte, _
                                ByRef OutputString As String) As Boolean Implements ICrypto.Decrypt
            Dim bDecrypted As Boolean

            OutputString = ""

            If (InputByte.GetLength(0) = 0) Then
                Throw New System.Exception("modCrypto.Decrypt PROC" & vbNewLine & _
                                           "InputByte can not be empty.")
            End If
            '//
            '// Decrypt data
            '//
            bDecrypted = Decrypt(InputByte)

            'Ahora que esta desencriptado convertimos todo el BYTE() a
            'cadena para usarlo

            OutputString = Me.m_objEncoding.GetString(InputByte, 0, InputByte.GetLength(0))

            Decrypt = bDecrypted

        End Function

    End Class

End Namespace
