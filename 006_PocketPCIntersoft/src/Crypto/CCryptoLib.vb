Option Explicit

Imports PocketPC.Intersoft.CEWinAPI.CryptoAPI

Namespace Crypto
''' -----------------------------------------------------------------------------
''' <summary>
'''   Clase para criptografia usando la libreria cryptoapi
''' </summary>
''' -----------------------------------------------------------------------------
Public Class CCryptoLib
    Implements IDisposable, ICrypto

#Region " Variables propias "

    ''' <summary>
    ''' Provider context handle; it stays 0 until CryptAcquireContext succeeds, and Dispose releases
    ''' it only when nonzero.
    ''' </summary>
    Protected m_lngHCryptprov As Integer
    ''' <summary>
    ''' MD5 hash object of the password; it stays open after the key is derived and is destroyed in
    ''' Dispose.
    ''' </summary>
    Protected m_lngHHash As Integer
    ''' <summary>
    ''' RC4 session key derived from the password hash; every Encrypt and Decrypt call runs through
    ''' it.
    ''' </summary>
    Protected m_lngHKey As Integer
    Protected m_strPassword As String
    ''' <summary>
    ''' UTF-16 little-endian, so each character becomes exactly two bytes; the char/byte packing in
    ''' the public Encrypt and Decrypt depends on that 2:1 ratio.
    ''' </summary>
    Protected m_objEncoding As System.Text.Encoding = New System.Text.UnicodeEncoding
#End Region

#Region " Constructor "

    '-- Constructor
    Public Sub New(ByVal strPassword As String)
        ' Opens the default key container first. If that fails, the second call creates it with
        ' CRYPT_NEWKEYSET, and construction aborts only when both calls fail.
        If CryptAcquireContext(Me.m_lngHCryptprov, _
                CStr(0), "Microsoft Base Cryptographic Provider v1.0" + vbNullChar, _
                PROV_RSA_FULL, 0) = False Then
            If CryptAcquireContext(Me.m_lngHCryptprov, _
                    CStr(0), "Microsoft Base Cryptographic Provider v1.0" + vbNullChar, _
                    PROV_RSA_FULL, CRYPT_NEWKEYSET) = False Then
                Throw New Exception("Error occurred during CryptAcquireContext.")
            End If
        End If

        ' The key comes from three steps that must run in this order: create an MD5 hash on the
        ' context, feed it the password, then derive an RC4 key from that hash. Equal passwords
        ' therefore give equal keys, which lets one instance decrypt what another encrypted.
        If CryptCreateHash(Me.m_lngHCryptprov, CALG_MD5, _
                0, 0, Me.m_lngHHash) = False Then
            Throw New Exception("Error occurred during CryptCreateHash.")
        End If

        If CryptHashData(Me.m_lngHHash, strPassword, _
                Len(strPassword), 0) = False Then
            Throw New Exception("Error occurred during CryptHashData.")
        End If

        If CryptDeriveKey(Me.m_lngHCryptprov, CALG_RC4, _
                Me.m_lngHHash, 0, Me.m_lngHKey) = False Then
            Throw New Exception("Error occurred during CryptDeriveKey.")
        End If

        Me.m_strPassword = strPassword
    End Sub

    '-- Liberar
    Public Sub Dispose() Implements IDisposable.Dispose
        '-- Destruir la clave
        Dim lngResult As Long
        ' Key and hash are destroyed before the context is released, since both were created from
        ' that context.
        If Me.m_lngHKey <> 0 Then
            lngResult = CryptDestroyKey(Me.m_lngHKey)
        End If

        '-- Destruir el hash
        If Me.m_lngHHash <> 0 Then
            CryptDestroyHash(Me.m_lngHHash)
        End If

        '-- Liberar el contexto cryptografico
        If Me.m_lngHCryptprov <> 0 Then
            lngResult = CryptReleaseContext(Me.m_lngHCryptprov, 0)
        End If
    End Sub

#End Region

#Region " Encriptacion, desencriptacion "
    Protected Function Encrypt(ByVal InputBuffer As String, _
            ByRef OutputBytes() As Byte) As Boolean
        Encrypt = False

        ' The comparison yields a Boolean, CStr turns it into "True" or "False" and the If
        ' converts it back, so this throws exactly when InputBuffer is empty.
        If Trim$(CStr(InputBuffer = "")) Then
            Throw New Exception("modCrypto.Encrypt PROC" + vbCrLf + "InputBuffer can not be empty.")
        End If

        ' The encoded bytes double as the buffer handed to CryptEncrypt. RC4 is a stream cipher,
        ' so the data length and buffer size passed are the same count; for example, "AB" gives 4
        ' bytes.
        OutputBytes = m_objEncoding.GetBytes(InputBuffer)

        Dim lngTemp As Integer
        '-- Get the strlen of InputBuffer
        lngTemp = InputBuffer.Length * 2
        ' Final is passed as 1 and no hash handle is used, so each call treats the buffer as one
        ' complete message; on failure the byte count goes into the exception text.
        If CryptEncrypt(Me.m_lngHKey, 0, _
                        1, 0, OutputBytes, lngTemp, lngTemp) = False Then
            Dim strMsg As String = "Error occurred during CryptEncrypt." + vbCrLf
            strMsg = strMsg + "Bytes required:" & CStr(lngTemp) + vbCrLf
            Throw New Exception("modCrypto.Encrypt PROC" + vbCrLf + strMsg)
        End If

        Encrypt = True
    End Function

    ''' <summary>
    ''' Returns ciphertext as a string with one char per plaintext char, so the result is as long as
    ''' InputBuffer and Decrypt(String, String) can rebuild the bytes from it.
    ''' </summary>
    Public Function Encrypt(ByVal InputBuffer As String, _
            ByRef OutputString As String) As Boolean Implements ICrypto.Encrypt
        OutputString = ""

        Dim bResult As Boolean
        Dim OutputBytes() As Byte
        bResult = Me.Encrypt(InputBuffer, OutputBytes)

        Dim lngTemp As Integer
        '-- Get the strlen of InputBuffer
        lngTemp = InputBuffer.Length * 2
        Dim chrOutput(InputBuffer.Length - 1) As Char
        Dim i As Integer
        For i = 0 To InputBuffer.Length - 1
            ' Byte 2i becomes the low half and byte 2i+1 the high half of char i; for example,
            ' bytes 0x41 and 0x00 give U+0041, the same little-endian layout Decrypt(String,
            ' String) splits back out.
            chrOutput(i) = ChrW(CInt(OutputBytes(2 * i)) Or (CInt(OutputBytes(2 * i + 1)) << 8))
        Next
        OutputString = New String(chrOutput)

        Encrypt = bResult
    End Function

    ''' <summary>
    ''' Hands the whole array to CryptDecrypt under the same RC4 key with its full length as the
    ''' data size, so the array must hold exactly the ciphertext.
    ''' </summary>
    Protected Function Decrypt(ByRef OutputBytes() As Byte) As Boolean
        Dim lngResult As Long
        lngResult = CryptDecrypt(Me.m_lngHKey, 0, 1, 0, OutputBytes, OutputBytes.GetLength(0))
        ' A zero result is turned into an exception, so this method returns True or throws.
        If lngResult = 0 Then
            Dim strMsg As String = "Error occurred during CryptEncrypt." + vbCrLf
            strMsg = strMsg + "Bytes required:" & CStr(OutputBytes.GetLength(0)) + vbCrLf
            Throw New Exception("modCrypto.Decrypt PROC" + vbCrLf + strMsg)
        End If

        Decrypt = True
    End Function

    Public Function Decrypt(ByVal InputBuffer As String, ByRef OutputString As String) As Boolean Implements ICrypto.Decrypt
        OutputString = ""

        If Trim$(CStr(InputBuffer = "")) Then
            Throw New Exception("modCrypto.Decrypt PROC" + vbCrLf + "InputBuffer can not be empty.")
        End If

        Dim bResult As Boolean
        Dim OutputBytes() As Byte
        ReDim OutputBytes(InputBuffer.Length * 2 - 1)
        Dim i As Integer
        For i = 0 To InputBuffer.Length - 1
            ' Splits each char into its low byte and then its high byte, the inverse of the
            ' packing in Encrypt(String, String).
            OutputBytes(2 * i) = CByte(AscW(InputBuffer.Chars(i)) And &HFF)
            OutputBytes(2 * i + 1) = CByte((AscW(InputBuffer.Chars(i)) >> 8) And &HFF)
        Next
        bResult = Me.Decrypt(OutputBytes)

        Dim lngTemp As Integer
        '-- Get the strlen of InputBuffer
        lngTemp = InputBuffer.Length * 2
        ' Decodes all Length*2 bytes as UTF-16, giving a string of the same length as InputBuffer.
        OutputString = m_objEncoding.GetString(OutputBytes, 0, lngTemp)

        Decrypt = bResult
    End Function

    ''' <summary>
    ''' Takes raw ciphertext bytes, such as those the protected Encrypt produces, and decodes the
    ''' whole array as UTF-16 after decryption; an empty array is rejected before any CryptoAPI
    ''' call.
    ''' </summary>
    Public Function Decrypt(ByVal InputByte() As Byte, ByRef OutputString As String) As Boolean
        OutputString = ""

        If InputByte.GetLength(0) = 0 Then
            Throw New Exception("modCrypto.Decrypt PROC" + vbCrLf + "InputByte can not be empty.")
        End If

        Dim bResult As Boolean
        bResult = Me.Decrypt(InputByte)
        OutputString = m_objEncoding.GetString(InputByte, 0, InputByte.GetLength(0))

        Decrypt = bResult
    End Function

#End Region

End Class
End Namespace
