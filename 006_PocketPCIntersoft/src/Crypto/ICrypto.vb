' Declares string encryption and decryption that report success and return their output through
' ByRef.
Namespace Crypto
Public Interface ICrypto
    Function Encrypt(ByVal InputBuffer As String, ByRef OutputString As String) As Boolean
    Function Decrypt(ByVal InputBuffer As String, ByRef OutputString As String) As Boolean
End Interface
End Namespace
