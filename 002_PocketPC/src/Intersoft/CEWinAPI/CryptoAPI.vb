' Constants and Declare imports for the CryptoAPI functions exported by coredll, with every handle
' carried as an Integer. The calls chain through their handles: CryptAcquireContext yields the
' provider handle that CryptCreateHash, CryptDeriveKey and CryptGenKey take; a hash handle feeds
' CryptDeriveKey or CryptSignHash; a key handle feeds CryptEncrypt and CryptDecrypt. Each handle
' is released with its matching Destroy or Release call. The algorithm IDs are built from class,
' type and sub-ID bits combined with Or. Most functions return nonzero on success.
Namespace Intersoft.CEWinAPI
Public Class CryptoAPI
    'prototype of functions and definitions
    Public Const CRYPT_NEWKEYSET = 8
    ''' <summary>
    ''' These are dwFlags values for CryptAcquireContext and can be combined with Or.
    ''' </summary>
    Public Const CRYPT_MACHINE_KEYSET = 32
    ''' <summary>
    ''' A VB hex literal that fits in 32 bits is typed Integer, so this constant is stored as a
    ''' negative Integer with the intended bit pattern.
    ''' </summary>
    Public Const CRYPT_VERIFYCONTEXT = &HF0000000
    ''' <summary>
    ''' Chr(0) adds an explicit terminator to the provider name passed as pszProvider.
    ''' </summary>
    Public Const MS_DEF_PROV = "Microsoft Base Cryptographic Provider v1.0" & Chr(0)
    Public Const PROV_RSA_FULL = 1

    ''' <summary>
    ''' In VB, ^ produces a Double; the constants convert back to Integer: 3 * 8192 = 24576 and 4 *
    ''' 8192 = 32768.
    ''' </summary>
    Public Const ALG_CLASS_DATA_ENCRYPT As Integer = (3 * 2 ^ 13)
    Public Const ALG_CLASS_HASH As Integer = (4 * 2 ^ 13)

    Public Const ALG_TYPE_ANY As Integer = (0)
    ''' <summary>
    ''' 2 ^ 9 = 512, so ALG_TYPE_BLOCK is 1536 and ALG_TYPE_STREAM is 2048.
    ''' </summary>
    Public Const ALG_TYPE_BLOCK As Integer = (3 * 2 ^ 9)
    Public Const ALG_TYPE_STREAM As Integer = (4 * 2 ^ 9)

    'Hash
    Public Const ALG_SID_RC2 As Integer = 2
    Public Const ALG_SID_RC4 As Integer = 1
    Public Const ALG_SID_MD5 As Integer = 3

    ''' <summary>
    ''' 32768 Or 0 Or 3 = 32771.
    ''' </summary>
    Public Const CALG_MD5 = ALG_CLASS_HASH Or ALG_TYPE_ANY Or ALG_SID_MD5
    'Cipher
    Public Const CALG_RC2 = ALG_CLASS_DATA_ENCRYPT Or ALG_TYPE_BLOCK Or ALG_SID_RC2
    ''' <summary>
    ''' CALG_RC2 = 24576 Or 1536 Or 2 = 26114, and CALG_RC4 = 24576 Or 2048 Or 1 = 26625. The class,
    ''' type and sub-ID fields occupy separate bits, so Or acts like addition here.
    ''' </summary>
    Public Const CALG_RC4 = ALG_CLASS_DATA_ENCRYPT Or ALG_TYPE_STREAM Or ALG_SID_RC4


    'Set RC4 as ENCRIPTION algorithm
    Public Const ENCRYPT_ALGORITHM = CALG_RC4
    ''' <summary>
    ''' A block size of 1 fits the stream algorithm selected above, where the output length equals
    ''' the input length. A block algorithm pads to whole blocks, so the two constants change
    ''' together.
    ''' </summary>
    Public Const ENCRYPT_BLOCK_SIZE = 1
    ''' <summary>
    ''' A key derived or generated with this flag can later be written out with CryptExportKey.
    ''' </summary>
    Public Const CRYPT_EXPORTABLE As Integer = &H1

    ''' <summary>
    ''' These are application error codes, separate from Win32 error numbers.
    ''' </summary>
    Public Const ERR_CRYPTOINVALIDINPUTBUFFER = 100
    Public Const ERR_CRYPTOINITILIZEFAILED = 101

    ''' <summary>
    ''' Declare statements marshal String parameters as ANSI by default and record the last error,
    ''' so Marshal.GetLastWin32Error reports the failure cause.
    ''' </summary>
    Public Declare Function CryptAcquireContext Lib "coredll.dll" Alias "CryptAcquireContext" ( _
            ByRef phProv As Integer, _
            ByVal pszContainer As String, _
            ByVal pszProvider As String, _
            ByVal dwProvType As Integer, _
            ByVal dwFlags As Integer) As Integer
    Public Declare Function CryptCreateHash Lib "coredll.dll" ( _
            ByVal hProv As Integer, _
            ByVal Algid As Integer, _
            ByVal hSessionKey As Integer, _
            ByVal dwFlags As Integer, _
            ByRef phHash As Integer) As Integer
    Public Declare Function CryptHashData Lib "coredll.dll" ( _
            ByVal hHash As Integer, _
            ByVal pbData As String, _
            ByVal dwDataLen As Integer, _
            ByVal dwFlags As Integer) As Integer
    Public Declare Function CryptDeriveKey Lib "coredll.dll" ( _
            ByVal hProv As Integer, _
            ByVal Algid As Integer, _
            ByVal hBaseData As Integer, _
            ByVal dwFlags As Integer, _
            ByRef hSessionKey As Integer) As Integer
    Public Declare Function CryptDestroyHash Lib "coredll.dll" ( _
            ByVal hHash As Integer) As Integer
    ''' <summary>
    ''' On input pdwDataLen holds the plaintext length; on return it holds the ciphertext length.
    ''' dwBufLen is the capacity of pbData, which must cover the output. Final is nonzero for the
    ''' last chunk.
    ''' </summary>
    Public Declare Function CryptEncrypt Lib "coredll.dll" ( _
            ByVal hSessionKey As Integer, _
            ByVal hHash As Integer, _
            ByVal Final As Integer, _
            ByVal dwFlags As Integer, _
            ByVal pbData() As Byte, _
            ByRef pdwDataLen As Integer, _
            ByVal dwBufLen As Integer) As Integer
    Public Declare Function CryptDestroyKey Lib "coredll.dll" ( _
            ByVal hSessionKey As Integer) As Integer
    Public Declare Function CryptReleaseContext Lib "coredll.dll" ( _
            ByVal hProv As Integer, _
            ByVal dwFlags As Integer) As Integer
    ''' <summary>
    ''' The data is decrypted in place in pbData, and pdwDataLen is updated to the plaintext length.
    ''' </summary>
    Public Declare Function CryptDecrypt Lib "coredll.dll" ( _
            ByVal hSessionKey As Integer, _
            ByVal hHash As Integer, _
            ByVal Final As Integer, _
            ByVal dwFlags As Integer, _
            ByVal pbData() As Byte, _
            ByRef pdwDataLen As Integer) As Integer
    Public Declare Function CryptGetKeyParam Lib "coredll.dll" ( _
            ByVal hSessionKey As Integer, _
            ByVal dwParam As Integer, _
            ByVal pbData As String, _
            ByRef pdwDataLen As Integer, _
            ByVal dwFlags As Integer) As Integer
    Public Declare Function CryptSetKeyParam Lib "coredll.dll" ( _
            ByVal hSessionKey As Integer, _
            ByVal dwParam As Integer, _
            ByVal pbData As String, _
            ByVal dwFlags As Integer) As Integer
    Public Declare Function CryptGenRandom Lib "coredll.dll" ( _
            ByVal hProv As Integer, _
            ByVal dwLen As Integer, _
            ByVal pbBuffer As String) As Integer
    Public Declare Function CryptGenKey Lib "coredll.dll" ( _
            ByVal hProv As Integer, _
            ByVal Algid As Integer, _
            ByVal dwFlags As Integer, _
            ByRef hSessionKey As Integer) As Integer
    ''' <summary>
    ''' Passing Nothing for pbData returns the required size in pdwDataLen, so the usual pattern is
    ''' to call once for the size and again with a buffer of that size.
    ''' </summary>
    Public Declare Function CryptGetHashParam Lib "coredll.dll" ( _
            ByVal hHash As Integer, _
            ByVal dwParam As Integer, _
            ByVal pbData() As Byte, _
            ByRef pdwDataLen As Integer, _
            ByVal dwFlags As Integer) As Integer
    Public Declare Function CryptSetHashParam Lib "coredll.dll" ( _
            ByVal hHash As Integer, _
            ByVal dwParam As Integer, _
            ByVal pbData As String, _
            ByVal dwFlags As Integer) As Integer
    ''' <summary>
    ''' The same two-call pattern gives the blob size: first with Nothing, then with a buffer of the
    ''' length returned.
    ''' </summary>
    Public Declare Function CryptExportKey Lib "coredll.dll" ( _
            ByVal hSessionKey As Integer, _
            ByVal hExpKey As Integer, _
            ByVal dwBlobType As Integer, _
            ByVal dwFlags As Integer, _
            ByVal pbData() As Byte, _
            ByRef pdwDataLen As Integer) As Integer

    Public Declare Function CryptImportKey Lib "coredll.dll" ( _
            ByVal hProv As Integer, _
            ByVal pbData() As Byte, _
            ByVal dwDataLen As Integer, _
            ByVal hPubKey As Integer, _
            ByVal dwFlags As Integer, _
            ByRef phKey As Integer) As Integer
    Public Declare Function CryptGetUserKey Lib "coredll.dll" ( _
            ByVal hProv As Integer, _
            ByVal dwKeySpec As Integer, _
            ByRef phUserKey As Integer) As Integer
    ''' <summary>
    ''' The Alias names the ANSI export, which matches the String marshaling used by Declare.
    ''' </summary>
    Public Declare Function CryptSignHash Lib "coredll.dll" Alias "CryptSignHashA" ( _
            ByVal hHash As Integer, _
            ByVal dwKeySpec As Integer, _
            ByVal sDescription As String, _
            ByVal dwFlags As Integer, _
            ByVal pbSignature() As Byte, _
            ByRef pdwSigLen As Integer) As Integer
    Public Declare Function CryptVerifySignature Lib "coredll.dll" Alias "CryptVerifySignatureA" ( _
            ByVal hHash As Integer, _
            ByVal pbSignature As String, _
            ByVal dwSigLen As Integer, _
            ByVal hPubKey As Integer, _
            ByVal sDescription As String, _
            ByVal dwFlags As Integer) As Integer

    Public Declare Function GetLastError Lib "coredll.dll" () As Integer

End Class
End Namespace
