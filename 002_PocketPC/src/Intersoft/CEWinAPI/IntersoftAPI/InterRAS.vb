' Dial-up connection helpers. DialRAS builds the native RAS dial-parameters block by hand in
' unmanaged memory: a size header, then fixed-width character fields for the entry name, user name
' and password. It then passes that block to Networking.RasDial and returns the connection handle
' through a ByRef parameter. HangUpRAS closes such a handle. The remaining members import a
' separate native InterRAS library.
Imports System.Runtime.InteropServices

Namespace Intersoft.CEWinAPI.IntersoftAPI
Public Class InterRAS
    ''' <summary>
    ''' This is instance storage for a handle. The Shared methods below pass handles only through
    ''' their parameters and never read or write this field.
    ''' </summary>
    Protected m_hRasConnection As Integer
    Public Property hRasConnection() As Integer
        Get
            Return m_hRasConnection
        End Get
        Set(ByVal value As Integer)
            m_hRasConnection = value
        End Set
    End Property
    ''' <summary>
    ''' Returns True and the connection handle on success, or False and -1 on failure. The name must
    ''' fit its 21-character field, the user name and password their 257-character fields, because
    ''' each copy length comes from the string's own length.
    ''' </summary>
    Public Shared Function DialRAS(ByVal szRasConnection As String, ByVal szUsername As String, ByVal szPassword As String, ByRef hRasConnection As Integer) As Boolean
        Dim szRasConn_anyChar() As Char
        Dim szUsername_anyChar() As Char
        Dim szPassword_anyChar() As Char
        Dim buffer As IntPtr
        Dim dialParams As New CEWinAPI.Networking.rasDialParams
        Dim nBytes As Integer
        Dim newpos As System.IntPtr
        Dim ret As Integer
        Dim hRasDial As Integer
        Dim retorno As Boolean

        ReDim szRasConn_anyChar(szRasConnection.Length)
        ReDim szUsername_anyChar(szUsername.Length)
        ReDim szPassword_anyChar(szPassword.Length)
        ' The buffer holds the header followed by fixed fields of 21, 129, 49, 257, 257 and 16
        ' characters. With a 4-byte header and 2-byte characters that is 4 + 2 * 729 = 1462 bytes,
        ' rounded up to 1464 for the 4-byte packing of the native structure.
        nBytes = Marshal.SizeOf(dialParams)
        ' Each addition is a field width in characters times the platform character size, which is
        ' 2 on the device.
        nBytes = nBytes + (Marshal.SystemDefaultCharSize * 21)
        nBytes = nBytes + (Marshal.SystemDefaultCharSize * 129)
        nBytes = nBytes + (Marshal.SystemDefaultCharSize * 49)
        nBytes = nBytes + (Marshal.SystemDefaultCharSize * 257)
        nBytes = nBytes + (Marshal.SystemDefaultCharSize * 257)
        nBytes = nBytes + (Marshal.SystemDefaultCharSize * 16)

        szRasConn_anyChar = szRasConnection.ToCharArray()
        szUsername_anyChar = szUsername.ToCharArray()
        szPassword_anyChar = szPassword.ToCharArray()
        'Copy all structure on buffer
        nBytes = (nBytes + 3) And Not 3
        ' This method owns the 1464-byte block and frees it before returning.
        buffer = CEWinAPI.MemoryManagement.AllocHLocal(nBytes)
        ' The size field receives the whole block size (1464), not the 4-byte header size.
        Marshal.WriteInt32(buffer, nBytes)
        ' Writing starts after the header. With 2-byte characters the fields begin at bytes 4
        ' (name), 46, 304, 402 (user), 916 (password) and 1430 (domain), and the last one ends at
        ' 1462.
        newpos = New System.IntPtr(buffer.ToInt32 + Marshal.SizeOf(dialParams))

        ' Write szRasConnection
        Marshal.Copy(szRasConn_anyChar, 0, newpos, (szRasConnection.Length))

        ' Each step advances by the full field width, whatever the length of the string just
        ' written.
        newpos = New System.IntPtr(newpos.ToInt32 + (Marshal.SystemDefaultCharSize * 21))

        ' Write szReserved1
        Marshal.Copy("".ToCharArray(), 0, newpos, ("".Length))
        ' Copying an empty string writes nothing, so the reserved fields are only skipped over.
        newpos = New System.IntPtr(newpos.ToInt32 + (Marshal.SystemDefaultCharSize * 129))

        ' Write szReserved2
        Marshal.Copy("".ToCharArray(), 0, newpos, ("".Length))
        newpos = New System.IntPtr(newpos.ToInt32 + (Marshal.SystemDefaultCharSize * 49))

        ' Write szUsername
        Marshal.Copy(szUsername_anyChar, 0, newpos, (szUsername.Length))
        ' 257 characters means 514 bytes, which moves the pointer from 402 to 916.
        newpos = New System.IntPtr(newpos.ToInt32 + (Marshal.SystemDefaultCharSize * 257))

        ' Write szPassword
        Marshal.Copy(szPassword_anyChar, 0, newpos, (szPassword.Length))
        newpos = New System.IntPtr(newpos.ToInt32 + (Marshal.SystemDefaultCharSize * 257))

        ' Write szDomain
        Marshal.Copy("".ToCharArray(), 0, newpos, ("".Length))

        ' Nothing turns into 0 for the Integer parameters. Only the parameter block and the output
        ' handle carry data.
        ret = CEWinAPI.Networking.RasDial(Nothing, Nothing, buffer, Nothing, Nothing, hRasDial)

        If (ret = 0) Then
            'exitoso
            hRasConnection = hRasDial
            retorno = True
        Else
            ' A failed dial can still return a handle; hanging it up releases that partial
            ' connection.
            If (hRasDial <> 0) Then
                CEWinAPI.Networking.RasHangUp(hRasDial)
            End If
            ' -1 is the failure value seen by the caller.
            hRasConnection = -1
            retorno = False
        End If

        ' The block is freed on both branches, after RasDial has returned.
        Marshal.FreeHGlobal(buffer)
        Return retorno

    End Function
    ''' <summary>
    ''' Returns True only when RasHangUp reports 0. The function declares no return type.
    ''' </summary>
    Public Shared Function HangUpRAS(ByVal hrasconn As Integer)
        Dim resultado As Integer
        resultado = CEWinAPI.Networking.RasHangUp(hrasconn)
        If (resultado = 0) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' These imports from InterRAS.dll are independent of the coredll RAS calls that DialRAS and
    ''' HangUpRAS use through Networking.
    ''' </summary>
    <DllImport("InterRAS.dll")> _
    Public Shared Function Dial(ByVal nombre As String) As Integer
    End Function
    <DllImport("InterRAS.dll")> _
    Public Shared Function GetRasConnectionState(ByVal hRasConn As Integer) As Integer
    End Function
    <DllImport("InterRAS.dll")> _
    Public Shared Function HangUp(ByVal hConn As Integer) As Integer
    End Function
    <DllImport("InterRAS.dll")> _
    Public Shared Function EnumEntries(ByVal strEntries() As Byte) As Integer
    End Function
    <DllImport("InterRAS.dll")> _
    Public Shared Function EnumConnections(ByVal strEntries() As Byte) As Integer
    End Function
    <DllImport("InterRAS.dll")> _
    Public Shared Function EnumDev(ByVal strEntries() As Byte) As Integer
    End Function
    <DllImport("InterRAS.dll")> _
    Public Shared Function GetRasEntry(ByVal lpszLogin As String, ByVal lpszUserName() As Byte, ByVal lpszPassword() As Byte, ByVal lpszDomain() As Byte, ByRef dwCountryCode As Integer, ByVal lpszPhoneNumber() As Byte, ByVal lpszAreaCode() As Byte, ByVal lpszDeviceName() As Byte, ByVal lpszReserved() As Byte) As Integer
    End Function
    <DllImport("InterRAS.dll")> _
    Public Shared Function CreateRasEntry(ByVal lpszName As String, ByVal lpszUserName As String, ByVal lpszPassword As String, ByVal lpszDomain As String, ByVal dwCountryCode As Integer, ByVal lpszPhoneNumber As String, ByVal lpszAreaCode As String, ByVal lpszDeviceName As String, ByVal lpszReserved As String) As Integer
    End Function
    <DllImport("InterRAS.dll")> _
    Public Shared Function DeleteEntry(ByVal nombre As String) As Integer
    End Function
    <DllImport("InterRAS.dll")> _
    Public Shared Function GetVersion(ByRef version As Integer) As Integer
    End Function
End Class
End Namespace
