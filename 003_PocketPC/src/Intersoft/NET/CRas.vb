' Wraps the Windows CE dial-up (RAS) functions in coredll.dll. The nested classes lay out the
' native structures as byte buffers at fixed offsets, and the CRas methods fill them, pass them to
' the native calls and report results through events. Each structure class inherits
' StructMarshalBase and reads or writes its fields in the inherited m_data buffer. Its byte size
' comes from GetSize and is also exposed through a shared Sizeof. Llamar dials a named entry and
' keeps the connection handle in m_hRasConn, which Colgar and Dispose later use to hang up.
' Nonzero return codes from the enumerate, read and dial calls become a CRasException carrying the
' function name and the code, except 603 from RasGetEntryProperties.
Imports PocketPC.Intersoft.Runtime.InteropServices

Namespace Intersoft.NET

    ''' <summary>
    ''' Each instance tracks one dialed connection at a time in m_hRasConn. InformacionEntry, Llamar
    ''' and Colgar show a wait cursor and restore the default one in a Finally block, so the cursor
    ''' comes back even when a CRasException escapes. All events are raised on the calling thread
    ''' before the method returns.
    ''' </summary>
    Public Class CRas
        'Empaquetado a 4 bytes
        Public Class RASDIALPARAMS
            Inherits StructMarshalBase

            ''' <summary>
            ''' These widths are byte counts, since they are summed straight into byte offsets
            ''' below. At two bytes per character, as RASENTRYNAME's setter encodes, 42 bytes fits
            ''' 21 characters: 20 plus a terminator.
            ''' </summary>
            Protected Const RAS_MaxEntryName As Integer = 42
            Protected Const RAS_MaxPhoneNumber As Integer = 258
            Protected Const RAS_MaxCallbackNumber As Integer = 98
            Protected Const PWLEN As Integer = 514
            Protected Const UNLEN As Integer = 514
            Protected Const DNLEN As Integer = 32

            ''' <summary>
            ''' Each field starts where the previous one ends, after the 4-byte dwSize. Entry name
            ''' is at 4, phone number at 46, callback at 304, user name at 402, password at 916 and
            ''' domain at 1430, and the domain ends at 1462. Changing any width shifts every later
            ''' offset.
            ''' </summary>
            Protected Const c_szEntryNameOffset As Integer = 4
            Protected Const c_szPhoneNumberOffset As Integer = c_szEntryNameOffset + RAS_MaxEntryName
            Protected Const c_szCallbackNumberOffset As Integer = c_szPhoneNumberOffset + RAS_MaxPhoneNumber
            Protected Const c_szUserNameOffset As Integer = c_szCallbackNumberOffset + RAS_MaxCallbackNumber
            Protected Const c_szPasswordOffset As Integer = c_szUserNameOffset + UNLEN
            Protected Const c_szDomainOffset As Integer = c_szPasswordOffset + PWLEN


            Public Sub New()

            End Sub

            ''' <summary>
            ''' Stored as four bytes at offset 0 in the machine's byte order via BitConverter.
            ''' InformacionEntry and Llamar set it to Sizeof before the buffer goes to a native
            ''' call.
            ''' </summary>
            Public Property dwSize() As Integer

                Set(ByVal value As Integer)
                    ' GetBytes is called a second time only for its length, which is always 4 for
                    ' an Integer.
                    System.Buffer.BlockCopy(BitConverter.GetBytes(value), 0, m_data, 0, BitConverter.GetBytes(value).Length)
                End Set
                Get
                    Return BitConverter.ToInt32(m_data, 0)
                End Get


            End Property

            ''' <summary>
            ''' The setter writes the 42-byte span at offset 4 and throws when FromStringToBuffer
            ''' returns False. Along with dwSize, this name is the only input InformacionEntry and
            ''' Llamar place in the buffer before reading stored dial parameters.
            ''' </summary>
            Public Property szEntryName() As String

                Set(ByVal value As String)
                    If Not FromStringToBuffer(value, c_szEntryNameOffset, RAS_MaxEntryName) Then
                        Throw New Exception("Error al establecer el valor de RASDIALPARAMS.szEntryName")
                    End If
                End Set
                Get
                    Return FromBufferToString(c_szEntryNameOffset, RAS_MaxEntryName)
                End Get

            End Property

            ''' <summary>
            ''' Same pattern as szEntryName. Each setter passes its own offset and byte width to
            ''' FromStringToBuffer and throws on a False result, and each getter reads back that
            ''' same span.
            ''' </summary>
            Public Property szPhoneNumber() As String

                Set(ByVal value As String)
                    If Not FromStringToBuffer(value, c_szPhoneNumberOffset, RAS_MaxPhoneNumber) Then
                        Throw New Exception("Error al establecer el valor de RASDIALPARAMS.szPhoneNumber")
                    End If
                End Set
                Get
                    Return FromBufferToString(c_szPhoneNumberOffset, RAS_MaxPhoneNumber)
                End Get

            End Property

            Public Property szCallbackNumber() As String

                Set(ByVal value As String)
                    If Not FromStringToBuffer(value, c_szCallbackNumberOffset, RAS_MaxCallbackNumber) Then
                        Throw New Exception("Error al establecer el valor de RASDIALPARAMS.szPhoneNumber")
                    End If
                End Set
                Get
                    Return FromBufferToString(c_szCallbackNumberOffset, RAS_MaxCallbackNumber)
                End Get

            End Property

            Public Property szUserName() As String

                Set(ByVal value As String)
                    If Not FromStringToBuffer(value, c_szUserNameOffset, UNLEN) Then
                        Throw New Exception("Error al establecer el valor de RASDIALPARAMS.szUserName")
                    End If
                End Set
                Get
                    Return FromBufferToString(c_szUserNameOffset, UNLEN)
                End Get

            End Property

            Public Property szPassword() As String

                Set(ByVal value As String)
                    If Not FromStringToBuffer(value, c_szPasswordOffset, PWLEN) Then
                        Throw New Exception("Error al establecer el valor de RASDIALPARAMS.szPassword")
                    End If
                End Set
                Get
                    Return FromBufferToString(c_szPasswordOffset, PWLEN)
                End Get

            End Property

            Public Property szDomain() As String

                Set(ByVal value As String)
                    If Not FromStringToBuffer(value, c_szDomainOffset, DNLEN) Then
                        Throw New Exception("Error al establecer el valor de RASDIALPARAMS.szDomain")
                    End If
                End Set
                Get
                    Return FromBufferToString(c_szDomainOffset, DNLEN)
                End Get

            End Property

            ''' <summary>
            ''' The 1462 bytes of fields, rounded up to the next multiple of 4 to fit the 4-byte
            ''' packing: 1462 + 2 = 1464.
            ''' </summary>
            Protected Overloads Overrides ReadOnly Property GetSize() As Integer

                Get
                    Return 1464
                End Get

            End Property

            ''' <summary>
            ''' Creates a throwaway instance only to read its GetSize, so each class defines its
            ''' size in a single place.
            ''' </summary>
            Public Overloads Shared ReadOnly Property Sizeof() As Integer

                Get
                    Dim dialParams As New CRas.RASDIALPARAMS()
                    Return dialParams.GetSize
                End Get

            End Property

        End Class

        ''' <summary>
        ''' Layout: dwSize at 0, the connection handle at 4, and the 42-byte entry name at 8, ending
        ''' at 50. GetSize pads this to 52.
        ''' </summary>
        Public Class RASCONN
            Inherits StructMarshalBase


            Protected Const RAS_MaxEntryName As Integer = 42
            Protected Const RAS_MaxPhoneNumber As Integer = 258
            Protected Const RAS_MaxCallbackNumber As Integer = 98
            Protected Const PWLEN As Integer = 514
            Protected Const UNLEN As Integer = 514
            Protected Const DNLEN As Integer = 32

            Public Sub New()

            End Sub

            Public Property dwSize() As Integer
                Set(ByVal value As Integer)
                    System.Buffer.BlockCopy(BitConverter.GetBytes(value), 0, m_data, 0, BitConverter.GetBytes(value).Length)
                End Set
                Get
                    Return BitConverter.ToInt32(m_data, 0)
                End Get
            End Property

            ''' <summary>
            ''' The handle is kept as a 32-bit value. The setter writes value.ToInt32, and the
            ''' getter widens those four bytes back into an IntPtr.
            ''' </summary>
            Public Property hRasCon() As IntPtr

                Set(ByVal value As IntPtr)
                    System.Buffer.BlockCopy(BitConverter.GetBytes(value.ToInt32), 0, m_data, 4, BitConverter.GetBytes(value.ToInt32).Length)
                End Set
                Get
                    Dim iRasConn As New IntPtr(BitConverter.ToInt32(m_data, 4))
                    Return iRasConn
                End Get

            End Property

            Public Property szEntryName() As String

                Set(ByVal value As String)
                    ' Unlike RASDIALPARAMS, the result of FromStringToBuffer is ignored here, so a
                    ' value it rejects is dropped without any error.
                    FromStringToBuffer(value, 8, RAS_MaxEntryName)
                End Set
                Get
                    Return FromBufferToString(8, RAS_MaxEntryName)
                End Get

            End Property

            Protected Overloads Overrides ReadOnly Property GetSize() As Integer
                Get
                    ' 50 bytes of fields padded to the next multiple of 4. EnumerarConexiones
                    ' sizes its one-element buffer by this value.
                    Return 52
                End Get
            End Property

            Public Overloads Shared ReadOnly Property Sizeof() As Integer
                Get
                    Dim conn As New CRas.RASCONN()
                    Return conn.GetSize
                End Get
            End Property


        End Class

        ''' <summary>
        ''' One element of the array RasEnumEntries fills: dwSize at 0 and the 42-byte name at 4, 46
        ''' bytes in all, padded to 48.
        ''' </summary>
        Public Class RASENTRYNAME

            Inherits StructMarshalBase

            Protected Const RAS_MaxEntryName As Integer = 42
            Protected Const RAS_MaxPhoneNumber As Integer = 258
            Protected Const RAS_MaxCallbackNumber As Integer = 98
            Protected Const PWLEN As Integer = 514
            Protected Const UNLEN As Integer = 514
            Protected Const DNLEN As Integer = 32

            Public Sub New()

            End Sub

            Public Property dwSize() As Integer

                Set(ByVal value As Integer)
                    System.Buffer.BlockCopy(BitConverter.GetBytes(value), 0, m_data, 0, BitConverter.GetBytes(value).Length)
                End Set
                Get
                    Return BitConverter.ToInt32(m_data, 0)
                End Get

            End Property

            Public Property szEntryName() As String

                Set(ByVal value As String)
                    ' Names over 20 characters are dropped without an error and leave the buffer
                    ' unchanged. A null value fails at value.Length with a NullReferenceException.
                    If value.Length > 20 Then Exit Property
                    ' New Byte(42) makes 43 bytes, which is enough for the at most 20 characters
                    ' at two bytes each that pass the check above.
                    Dim bEntryName As Byte() = New Byte(42) {}
                    Dim U As New System.Text.UnicodeEncoding
                    U.GetBytes(value, 0, value.Length, bEntryName, 0)
                    ' Copies only the encoded characters, value.Length * 2 bytes. For "Work" that
                    ' is 8 bytes at offsets 4 to 11; no byte after them is written by this setter.
                    System.Buffer.BlockCopy(bEntryName, 0, m_data, 4, value.Length * 2)

                End Set
                Get
                    ' Reads the full 42-byte span at offset 4, whatever number of bytes the setter
                    ' last wrote.
                    Return FromBufferToString(4, RAS_MaxEntryName)
                End Get
            End Property

            Protected Overloads Overrides ReadOnly Property GetSize() As Integer

                Get
                    ' 46 bytes of fields padded to 48. EnumerarEntries steps through its native
                    ' buffer in units of this size.
                    Return 48
                End Get
            End Property


            Public Overloads Shared ReadOnly Property Sizeof() As Integer
                Get
                    Dim entryName As New CRas.RASENTRYNAME()
                    Return entryName.GetSize
                End Get
            End Property
        End Class


        ''' <summary>
        ''' Four raw bytes of an IPv4 address, with a, b, c and d naming bytes 0 to 3 of m_data.
        ''' RASENTRY embeds five of these.
        ''' </summary>
        Public Class RASIPADDR
            Inherits StructMarshalBase
            Public Sub New()
            End Sub

            Protected Overloads Overrides ReadOnly Property GetSize() As Integer
                Get
                    Return 4
                End Get
            End Property

            Public Property a() As Byte
                Get
                    Return m_data(0)
                End Get
                Set(ByVal Value As Byte)
                    m_data(0) = Value
                End Set
            End Property

            Public Property b() As Byte
                Get
                    Return m_data(1)
                End Get
                Set(ByVal Value As Byte)
                    m_data(1) = Value
                End Set
            End Property

            Public Property c() As Byte
                Get
                    Return m_data(2)
                End Get
                Set(ByVal Value As Byte)
                    m_data(2) = Value
                End Set
            End Property
            Public Property d() As Byte
                Get
                    Return m_data(3)
                End Get
                Set(ByVal Value As Byte)
                    m_data(3) = Value
                End Set
            End Property

            Public Overloads Shared ReadOnly Property Sizeof() As Integer
                Get
                    Dim RasIpAddress As New CRas.RASIPADDR()
                    Return RasIpAddress.GetSize
                End Get
            End Property

            Public Overrides Function ToString() As String
                Return String.Format("{0}.{1}.{2}.{3}", d, c, b, a)
            End Function
        End Class

        ' ============================
        ' Clase encargada de agrupar la información de una entrada de CRas
        ' ============================
        Public Class RASENTRY
            Inherits StructMarshalBase

            'Константы (const)
            Protected Const RAS_MaxAreaCode As Integer = 22
            ''' <summary>
            ''' Byte widths of the text fields below. szDeviceName uses RAS_MaxPhoneNumber and
            ''' szX25UserData uses RAS_MaxX25Address, which have the same values as
            ''' RAS_MaxDeviceName and RAS_MaxUserData.
            ''' </summary>
            Protected Const RAS_MaxPhoneNumber As Integer = 258
            Protected Const MAX_PATH As Integer = 520
            Protected Const RAS_MaxDeviceType As Integer = 34
            Protected Const RAS_MaxDeviceName As Integer = 258
            Protected Const RAS_MaxPadType As Integer = 66
            Protected Const RAS_MaxX25Address As Integer = 402
            Protected Const RAS_MaxFacilities As Integer = 402
            Protected Const RAS_MaxUserData As Integer = 402

            'Смещения Offsets
            Protected Const offset_dwSize As Integer = 0
            ''' <summary>
            ''' Each text field's offset plus its width gives the next offset. For example: area
            ''' code 16 + 22 = 38, phone number 38 + 258 = 296, script 332 + 520 = 852, device name
            ''' 1926 + 258 = 2184, X.25 user data 3054 + 402 = 3456. Every later offset must move if
            ''' a width changes.
            ''' </summary>
            Protected Const offset_dwfOptions As Integer = 4
            Protected Const offset_dwCountryID As Integer = 8
            Protected Const offset_dwCountryCode As Integer = 12
            Protected Const offset_szAreaCode As Integer = 16
            Protected Const offset_szLocalPhoneNumber As Integer = 38
            Protected Const offset_dwAlternatesOffset As Integer = 296
            ''' <summary>
            ''' The five address fields are 4-byte RASIPADDR values laid end to end from byte 300 to
            ''' byte 319, followed by the three Integers at 320, 324 and 328.
            ''' </summary>
            Protected Const offset_ipaddr As Integer = 300
            Protected Const offset_ipaddrDns As Integer = 304
            Protected Const offset_ipaddrDnsAlt As Integer = 308
            Protected Const offset_ipaddrWins As Integer = 312
            Protected Const offset_ipaddrWinsAlt As Integer = 316
            Protected Const offset_dwFrameSize As Integer = 320
            Protected Const offset_dwfNetProtocols As Integer = 324
            Protected Const offset_dwFramingProtocol As Integer = 328
            Protected Const offset_szScript As Integer = 332
            Protected Const offset_szAutoDialDll As Integer = 852
            Protected Const offset_szAutoDialFunc As Integer = 1372
            Protected Const offset_szDeviceType As Integer = 1892
            Protected Const offset_szDeviceName As Integer = 1926
            Protected Const offset_szX25PadType As Integer = 2184
            Protected Const offset_szX25Address As Integer = 2250
            Protected Const offset_szX25Facilities As Integer = 2652
            Protected Const offset_szX25UserData As Integer = 3054
            Protected Const offset_dwChannels As Integer = 3456
            Protected Const offset_dwReserved1 As Integer = 3460
            Protected Const offset_dwReserved2 As Integer = 3464
            Public Sub New()

            End Sub

            Public Property dwSize() As Integer
                Set(ByVal value As Integer)
                    System.Buffer.BlockCopy(BitConverter.GetBytes(value), 0, m_data, 0, BitConverter.GetBytes(value).Length)
                End Set
                Get
                    Return BitConverter.ToInt32(m_data, 0)
                End Get
            End Property

            Public Property dwfOptions() As Integer
                Set(ByVal value As Integer)
                    System.Buffer.BlockCopy(BitConverter.GetBytes(value), 0, m_data, offset_dwfOptions, BitConverter.GetBytes(value).Length)
                End Set
                Get
                    Return BitConverter.ToInt32(m_data, offset_dwfOptions)
                End Get
            End Property

            Public Property dwCountryID() As Integer
                Set(ByVal value As Integer)
                    System.Buffer.BlockCopy(BitConverter.GetBytes(value), 0, m_data, offset_dwCountryID, BitConverter.GetBytes(value).Length)
                End Set
                Get
                    Return BitConverter.ToInt32(m_data, offset_dwCountryID)
                End Get
            End Property

            Public Property dwCountryCode() As Integer
                Set(ByVal value As Integer)
                    System.Buffer.BlockCopy(BitConverter.GetBytes(value), 0, m_data, offset_dwCountryCode, BitConverter.GetBytes(value).Length)
                End Set
                Get
                    Return BitConverter.ToInt32(m_data, offset_dwCountryCode)
                End Get
            End Property

            ''' <summary>
            ''' Text setters in this class ignore FromStringToBuffer's result, so a value it rejects
            ''' is dropped without an error. Each getter reads the full width of its field.
            ''' </summary>
            Public Property szAreaCode() As String

                Set(ByVal value As String)
                    FromStringToBuffer(value, offset_szAreaCode, RAS_MaxAreaCode)
                End Set
                Get
                    Return FromBufferToString(offset_szAreaCode, RAS_MaxAreaCode)
                End Get

            End Property

            Public Property szLocalPhoneNumber() As String
                Set(ByVal value As String)
                    FromStringToBuffer(value, offset_szLocalPhoneNumber, RAS_MaxPhoneNumber)
                End Set

                Get
                    Return FromBufferToString(offset_szLocalPhoneNumber, RAS_MaxPhoneNumber)
                End Get
            End Property

            Public Property dwAlternatesOffset() As Integer
                Set(ByVal value As Integer)
                    System.Buffer.BlockCopy(BitConverter.GetBytes(value), 0, m_data, offset_dwAlternatesOffset, BitConverter.GetBytes(value).Length)
                End Set

                Get
                    Return BitConverter.ToInt32(m_data, offset_dwAlternatesOffset)
                End Get

            End Property

            ''' <summary>
            ''' All five address properties follow this pattern, going through GetBytes rather than
            ''' m_data. The setter copies 4 bytes from value.GetBytes into this buffer at the
            ''' field's offset, and the getter copies those 4 bytes into a new RASIPADDR. A null
            ''' value makes the setter fail at value.GetBytes.
            ''' </summary>
            Public Property ipaddr() As RASIPADDR
                Set(ByVal value As RASIPADDR)
                    System.Buffer.BlockCopy(value.GetBytes, 0, GetBytes, offset_ipaddr, 4)
                End Set
                Get
                    Dim tmpData As New RASIPADDR
                    System.Buffer.BlockCopy(GetBytes, offset_ipaddr, tmpData.GetBytes, 0, 4)
                    Return tmpData
                End Get
            End Property

            Public Property ipaddrDns() As RASIPADDR
                Set(ByVal value As RASIPADDR)
                    System.Buffer.BlockCopy(value.GetBytes, 0, GetBytes, offset_ipaddrDns, 4)
                End Set

                Get
                    Dim tmpData As New RASIPADDR
                    System.Buffer.BlockCopy(GetBytes, offset_ipaddrDns, tmpData.GetBytes, 0, 4)
                    Return tmpData
                End Get

            End Property

            Public Property ipaddrDnsAlt() As RASIPADDR
                Set(ByVal value As RASIPADDR)
                    System.Buffer.BlockCopy(value.GetBytes, 0, GetBytes, offset_ipaddrDnsAlt, 4)
                End Set

                Get
                    Dim tmpData As New RASIPADDR
                    System.Buffer.BlockCopy(GetBytes, offset_ipaddrDnsAlt, tmpData.GetBytes, 0, 4)
                    Return tmpData
                End Get

            End Property

            Public Property ipaddrWins() As RASIPADDR
                Set(ByVal value As RASIPADDR)
                    System.Buffer.BlockCopy(value.GetBytes, 0, GetBytes, offset_ipaddrWins, 4)
                End Set
                Get
                    Dim tmpData As New RASIPADDR
                    System.Buffer.BlockCopy(GetBytes, offset_ipaddrWins, tmpData.GetBytes, 0, 4)
                    Return tmpData
                End Get
            End Property

            Public Property ipaddrWinsAlt() As RASIPADDR
                Set(ByVal value As RASIPADDR)
                    System.Buffer.BlockCopy(value.GetBytes, 0, GetBytes, offset_ipaddrWinsAlt, 4)
                End Set
                Get
                    Dim tmpData As New RASIPADDR
                    System.Buffer.BlockCopy(GetBytes, offset_ipaddrWinsAlt, tmpData.GetBytes, 0, 4)
                    Return tmpData
                End Get
            End Property

            Public Property dwFrameSize() As Integer
                Set(ByVal value As Integer)
                    System.Buffer.BlockCopy(BitConverter.GetBytes(value), 0, m_data, offset_dwFrameSize, BitConverter.GetBytes(value).Length)
                End Set
                Get
                    Return BitConverter.ToInt32(m_data, offset_dwFrameSize)
                End Get
            End Property

            Public Property dwfNetProtocols() As Integer
                Set(ByVal value As Integer)
                    System.Buffer.BlockCopy(BitConverter.GetBytes(value), 0, m_data, offset_dwfNetProtocols, BitConverter.GetBytes(value).Length)
                End Set
                Get
                    Return BitConverter.ToInt32(m_data, offset_dwfNetProtocols)
                End Get
            End Property

            Public Property dwFramingProtocol() As Integer
                Set(ByVal value As Integer)
                    System.Buffer.BlockCopy(BitConverter.GetBytes(value), 0, m_data, offset_dwFramingProtocol, BitConverter.GetBytes(value).Length)

                End Set

                Get
                    Return BitConverter.ToInt32(m_data, offset_dwFramingProtocol)
                End Get

            End Property

            Public Property szScript() As String

                Set(ByVal value As String)
                    FromStringToBuffer(value, offset_szScript, MAX_PATH)
                End Set
                Get
                    Return FromBufferToString(offset_szScript, MAX_PATH)
                End Get
            End Property

            Public Property szAutoDialDll() As String
                Set(ByVal value As String)
                    FromStringToBuffer(value, offset_szAutoDialDll, MAX_PATH)
                End Set
                Get
                    Return FromBufferToString(offset_szAutoDialDll, MAX_PATH)
                End Get
            End Property

            Public Property szAutoDialFunc() As String

                Set(ByVal value As String)
                    FromStringToBuffer(value, offset_szAutoDialFunc, MAX_PATH)
                End Set
                Get
                    Return FromBufferToString(offset_szAutoDialFunc, MAX_PATH)
                End Get

            End Property


            Public Property szDeviceType() As String
                Set(ByVal value As String)
                    FromStringToBuffer(value, offset_szDeviceType, RAS_MaxDeviceType)
                End Set
                Get
                    Return FromBufferToString(offset_szDeviceType, RAS_MaxDeviceType)
                End Get
            End Property


            Public Property szDeviceName() As String
                Set(ByVal value As String)
                    FromStringToBuffer(value, offset_szDeviceName, RAS_MaxPhoneNumber)
                End Set
                Get
                    Return FromBufferToString(offset_szDeviceName, RAS_MaxPhoneNumber)
                End Get
            End Property


            Public Property szX25PadType() As String
                Set(ByVal value As String)
                    FromStringToBuffer(value, offset_szX25PadType, RAS_MaxPadType)

                End Set
                Get
                    Return FromBufferToString(offset_szX25PadType, RAS_MaxPadType)

                End Get
            End Property


            Public Property szX25Address() As String

                Set(ByVal value As String)
                    FromStringToBuffer(value, offset_szX25Address, RAS_MaxX25Address)
                End Set
                Get
                    Return FromBufferToString(offset_szX25Address, RAS_MaxX25Address)
                End Get

            End Property


            Public Property szX25Facilities() As String

                Set(ByVal value As String)
                    FromStringToBuffer(value, offset_szX25Facilities, RAS_MaxFacilities)

                End Set
                Get
                    Return FromBufferToString(offset_szX25Facilities, RAS_MaxFacilities)
                End Get
            End Property


            Public Property szX25UserData() As String

                Set(ByVal value As String)
                    FromStringToBuffer(value, offset_szX25UserData, RAS_MaxX25Address)
                End Set
                Get
                    Return FromBufferToString(offset_szX25UserData, RAS_MaxX25Address)
                End Get

            End Property

            Public Property dwChannels() As Integer
                Set(ByVal value As Integer)
                    System.Buffer.BlockCopy(BitConverter.GetBytes(value), 0, m_data, offset_dwChannels, BitConverter.GetBytes(value).Length)
                End Set

                Get
                    Return BitConverter.ToInt32(m_data, offset_dwChannels)
                End Get

            End Property


            Public Property dwReserved1() As Integer
                Set(ByVal value As Integer)
                    System.Buffer.BlockCopy(BitConverter.GetBytes(value), 0, m_data, offset_dwReserved1, BitConverter.GetBytes(value).Length)
                End Set

                Get
                    Return BitConverter.ToInt32(m_data, offset_dwReserved1)

                End Get

            End Property

            Public Property dwReserved2() As Integer
                Set(ByVal value As Integer)
                    System.Buffer.BlockCopy(BitConverter.GetBytes(value), 0, m_data, offset_dwReserved2, BitConverter.GetBytes(value).Length)

                End Set
                Get
                    Return BitConverter.ToInt32(m_data, offset_dwReserved2)

                End Get
            End Property

            ''' <summary>
            ''' Returns 3472: the offset of dwReserved2 plus two more 4-byte slots. InformacionEntry
            ''' passes this as the entry size to RasGetEntryProperties.
            ''' </summary>
            Protected Overloads Overrides ReadOnly Property GetSize() As Integer
                Get
                    Return 3464 + 4 + 4
                End Get

            End Property

            Public Overloads Shared ReadOnly Property Sizeof() As Integer
                Get
                    Dim entry As New CRas.RASENTRY()
                    Return entry.GetSize
                End Get
            End Property


        End Class


        ''' <summary>
        ''' The methods below treat a return of 0 from these calls as success. RasHangUp's result is
        ''' never checked.
        ''' </summary>
        Private Declare Function RasEnumConnections Lib "coredll.dll" Alias "RasEnumConnections" (ByVal lpRasCon As IntPtr, ByRef lpCb As Integer, ByRef lpcConnections As Integer) As Integer
        ''' <summary>
        ''' hRasConn is ByRef, so the native call writes the new connection handle straight into the
        ''' Integer passed, which in Llamar is m_hRasConn.
        ''' </summary>
        Private Declare Function RasDial Lib "coredll.dll" (ByVal dialExtensions As IntPtr, ByVal phoneBookPath As IntPtr, ByVal rasDialParam() As Byte, ByVal NotifierType As Integer, ByVal notifier As IntPtr, ByRef hRasConn As Integer) As Integer
        Private Declare Function RasHangUp Lib "coredll.dll" (ByVal hRasConn As Integer) As Integer
        ' The reserved and phone-book arguments here and below are always NULL. As Declare strings
        ' they would go by reference, and Mono's marshaller fails on a null one.
        Private Declare Function RasEnumEntries Lib "coredll.dll" (ByVal strReserved As IntPtr, ByVal lpszPhoneBookPath As IntPtr, ByVal lprasentryname As IntPtr, ByRef lpcb As Integer, ByRef lpcEntries As Integer) As Integer
        ''' <summary>
        ''' The byte array goes to the native side, which writes the stored dial parameters into it.
        ''' lpfPassword is ByRef, so the call can write back to it.
        ''' </summary>
        Private Declare Function RasGetEntryDialParams Lib "coredll.dll" (ByVal lpszPhoneBook As IntPtr, ByVal lpRasDialParams() As Byte, ByRef lpfPassword As Integer) As Integer
        ''' <summary>
        ''' The entry name goes as a String, unlike the IntPtr-typed phone-book argument.
        ''' InformacionEntry passes Nothing and 0 for the last two arguments.
        ''' </summary>
        Private Declare Function RasGetEntryProperties Lib "coredll.dll" (ByVal lpszPhoneBook As IntPtr, ByVal szEntry As String, ByVal lpbEntry() As Byte, ByRef lpdwEntrySize As Integer, ByRef lpbByte() As Byte, ByRef lpdwSize As Integer) As Integer

        ''' <summary>
        ''' -1 means no connection has been dialed, and it is reset to -1 after hanging up. Each dial
        ''' attempt starts it at 0 (NULL), as RasDial requires.
        ''' </summary>
        Protected m_hRasConn As Integer = -1

        'Declaración de delegados
        Public Delegate Sub evDesconectadoEventHandler()
        ''' <summary>
        ''' The index arguments are zero-based and the count arguments give the total. The
        ''' enumerators raise (0, 0, "") once when there is nothing to report, so a handler can spot
        ''' that case by the zero total.
        ''' </summary>
        Public Delegate Sub evConectadoEventHandler(ByVal strConexion As String)
        Public Delegate Sub evEnumEntriesEventHandler(ByVal iEntry As Integer, ByVal iNumEntries As Integer, ByVal strEntry As String)
        Public Delegate Sub evEnumConnectionEventHandler(ByVal iConexion As Integer, ByVal iNumConexiones As Integer, ByVal strConnection As String)

        Public Event evDesconectado As evDesconectadoEventHandler
        Public Event evConectado As evConectadoEventHandler
        Public Event evEnumEntries As evEnumEntriesEventHandler
        Public Event evEnumConnection As evEnumConnectionEventHandler

        ''' <summary>
        ''' Lists phone-book entry names through evEnumEntries, one event per entry in the order the
        ''' native call returns them.
        ''' </summary>
        Public Sub EnumerarEntries()
            Dim nEntries As Integer
            Dim bufSize As Integer
            Dim ret As Integer

            '20 entries.
            Dim entryNames(20) As RASENTRYNAME 'Lista de entradas de conexion.

            ' Room for 20 RASENTRYNAME structures: 20 * 48 = 960 bytes. entryNames has 21 slots (0
            ' to 20), so it covers every index this buffer can yield.
            bufSize = 20 * RASENTRYNAME.Sizeof

            Dim ptrEnum As IntPtr = PocketPC.Intersoft.Runtime.InteropServices.Memory.AllocHGlobal(bufSize)
            ' Only the first element's dwSize is written; the native call reads it to learn the
            ' element size, 48.
            System.Runtime.InteropServices.Marshal.WriteInt32(ptrEnum, RASENTRYNAME.Sizeof)

            ' bufSize and nEntries are ByRef, so the call writes back the byte size and entry
            ' count. A phone book that does not fit in 960 bytes comes back as a nonzero code,
            ' which throws below before any event.
            ret = CRas.RasEnumEntries(IntPtr.Zero, IntPtr.Zero, ptrEnum, bufSize, nEntries)

            If ret <> 0 Then
                Throw New CRasException("EnumerarEntries", ret)
            End If

            If nEntries = 0 Then 'No hay conexiones de CRas definidas
                RaiseEvent evEnumEntries(0, 0, "")
            Else
                For i As Integer = 0 To nEntries - 1
                    entryNames(i) = New RASENTRYNAME
                    ' Copies the i-th 48-byte slot out of the native buffer; for i = 2 that is
                    ' bytes 96 to 143.
                    entryNames(i).GetBytes = Memory.ReadByteArray(ptrEnum, i * RASENTRYNAME.Sizeof, RASENTRYNAME.Sizeof)
                    RaiseEvent evEnumEntries(i, nEntries, entryNames(i).szEntryName)
                Next
            End If
        End Sub


        ''' <summary>
        ''' Reads the stored dial parameters and the entry properties of the named entry into new
        ''' structures returned through the two ByRef parameters. Whatever the caller passed in is
        ''' replaced, never filled in place.
        ''' </summary>
        Public Sub InformacionEntry(ByVal strConexion As String, ByRef rasDialParams As CRas.RASDIALPARAMS, ByRef lpRasEntry As CRas.RASENTRY)
            Dim ret As Integer = 0
            Dim dwSize As Integer
            Dim lpbByte() As Byte 'no se utiliza

            Try
                Cursor.Current = Cursors.WaitCursor

                '<1> Liberamos memoria de estructuras
                If Not rasDialParams Is Nothing Then
                    rasDialParams = Nothing
                End If
                If Not lpRasEntry Is Nothing Then
                    lpRasEntry = Nothing
                End If
                ' dwSize (1464) and szEntryName are set first because they are the inputs the
                ' native call reads from the buffer. A name that FromStringToBuffer rejects throws
                ' here, before any native call.
                rasDialParams = New CRas.RASDIALPARAMS()
                rasDialParams.dwSize = CRas.RASDIALPARAMS.Sizeof
                rasDialParams.szEntryName = strConexion

                '<2> Llamada a RasGetEntryDialParams
                'Obtenemos información del entry de acceso telefónico
                Dim bDialParams() As Byte = rasDialParams.GetBytes

                ' The native call fills bDialParams. Its results reach rasDialParams only if
                ' GetBytes returns the structure's own buffer rather than a copy.
                Dim ipfPassword As Integer = 1

                ret = RasGetEntryDialParams(Nothing, bDialParams, ipfPassword)

                If ret <> 0 Then
                    Throw New CRasException("RasGetEntryDialParams", ret)
                End If

                '<3> Llamada a RasGetEntryProperties, esta devuelve un error 603 porque lpbEntrySize no es lo suficientemente grande
                dwSize = RASENTRY.Sizeof 'pasándole el tamaño de la estructura RASENTRY devuelve el error RAS_ERROR_BUFFERTOOSMALL       As Integer = 603
                ' dwSize starts at 3472. The call receives it ByRef and may rewrite it, but
                ' lpRasEntry.dwSize keeps the value set here.
                lpRasEntry = New RASENTRY
                lpRasEntry.dwSize = dwSize
                Dim bEntry() As Byte = lpRasEntry.GetBytes

                ret = RasGetEntryProperties(Nothing, strConexion, bEntry, dwSize, lpbByte, 0)

                ' With 603 let through, the method returns normally when the entry buffer is
                ' reported too small. lpRasEntry then holds whatever bEntry contains after the
                ' call.
                If ret <> 0 And ret <> 603 Then 'RAS_ERROR_BUFFERTOOSMALL = 603
                    Throw New CRasException("RasGetEntryProperties", ret)
                End If

                ' Raised after only reading the entry. No connection is made, and m_hRasConn keeps
                ' the handle of any connection dialed earlier.
                RaiseEvent evConectado(strConexion)

            Finally
                Cursor.Current = Cursors.Default
            End Try

        End Sub


        ''' <summary>
        ''' Lists the entry names of active connections through evEnumConnection. It uses a single
        ''' 52-byte RASCONN as the native buffer, so dataSize tells the call there is room for one
        ''' connection.
        ''' </summary>
        Public Sub EnumerarConexiones()
            Dim ret As Integer
            Dim nConexiones As Integer
            Dim ptrEnum As IntPtr

            Dim dataSize As Integer
            Dim rasPhoneConnection As New RASCONN

            Dim strName As String

            dataSize = RASCONN.Sizeof
            rasPhoneConnection.dwSize = RASCONN.Sizeof
            ptrEnum = rasPhoneConnection.ToIntPtr
            ' dataSize and nConexiones are ByRef and are updated by the call. A nonzero code
            ' throws before any event is raised.
            ret = CRas.RasEnumConnections(ptrEnum, dataSize, nConexiones)

            If ret <> 0 Then
                Throw New CRasException("EnumerarConexiones", ret)
            End If

            If nConexiones = 0 Then
                RaiseEvent evEnumConnection(0, 0, "")
            Else
                For i As Integer = 0 To nConexiones - 1
                    ' The address is computed with ToInt32, that is, as a 32-bit integer offset by
                    ' multiples of 52 bytes.
                    Dim ptr As New IntPtr(ptrEnum.ToInt32 + (i * RASCONN.Sizeof))
                    ptrEnum = ptr
                    ' Reloads rasPhoneConnection from the pointer before its name is read, so each
                    ' event reports the structure at that address.
                    rasPhoneConnection.LoadFromIntPtr(ptrEnum)
                    strName = rasPhoneConnection.szEntryName
                    RaiseEvent evEnumConnection(i, nConexiones, strName)
                Next
            End If

        End Sub


        ''' <summary>
        ''' Dials the named phone-book entry with its stored parameters and raises evConectado once
        ''' the dial call returns 0. On any nonzero code, a CRasException propagates after the
        ''' cursor is restored.
        ''' </summary>
        Public Sub Llamar(ByVal strConexion As String)
            Dim ret As Integer = 0


            Dim dialParams As New RASDIALPARAMS()

            Dim ipfPassword As Integer

            Dim bDialParams() As Byte
            Dim tempFlag As Boolean = True

            Try
                Cursor.Current = Cursors.WaitCursor

                ' Reset to 0 before the dial. If a later step throws, m_hRasConn keeps 0 or
                ' whatever RasDial wrote, not -1, so Dispose will still call Colgar.
                m_hRasConn = 0
                dialParams.dwSize = RASDIALPARAMS.Sizeof
                dialParams.szEntryName = strConexion
                bDialParams = dialParams.GetBytes()
                ipfPassword = 1

                ' Fills bDialParams with the stored parameters for the entry whose name was
                ' written into the buffer above.
                ret = RasGetEntryDialParams(Nothing, bDialParams, ipfPassword)
                If ret <> 0 Then
                    Throw New CRasException("RasGetEntryDialParams", ret)
                End If

                ' Passes dialParams.GetBytes() again instead of bDialParams, so the dial uses the
                ' filled-in parameters only when GetBytes returns the same array both times. No
                ' notifier is given (type 0, Nothing), so the call returns only when dialing ends.
                ret = RasDial(Nothing, Nothing, dialParams.GetBytes(), 0, Nothing, m_hRasConn)

                If ret <> 0 Then
                    Throw New CRasException("RasDial", ret)
                End If

                RaiseEvent evConectado(strConexion)

            Finally
                Cursor.Current = Cursors.Default
            End Try
        End Sub

        ''' <summary>
        ''' Hangs up m_hRasConn without checking RasHangUp's return code, then marks the instance as
        ''' not connected and raises evDesconectado. Called while m_hRasConn is -1, it still passes
        ''' -1 to RasHangUp.
        ''' </summary>
        Public Function Colgar() As Object
            Try
                Cursor.Current = Cursors.WaitCursor

                RasHangUp(m_hRasConn) 'Cuelga!
                m_hRasConn = -1
                RaiseEvent evDesconectado()

            Finally
                Cursor.Current = Cursors.Default
            End Try
        End Function

        ''' <summary>Hangs up the connection this instance dialed, if any.</summary>
        Public Sub Dispose()
            ' Skips the hang-up only for -1, so Dispose after Colgar does nothing, and a second
            ' Dispose after the first is a no-op.
            If m_hRasConn <> -1 Then Colgar()
        End Sub

        ''' <summary>
        ''' -1 before any dial and after Colgar; after Llamar, the handle RasDial gave (0 for none).
        ''' </summary>
        Public ReadOnly Property hRasConn() As Integer
            Get
                Return m_hRasConn
            End Get
        End Property

    End Class

    ' ============================
    ' Clases auxiliares
    ' ============================

    Public Class CRasException
        Inherits ApplicationException

        ''' <summary>
        ''' Builds a Spanish message naming the RAS function and its return code in decimal. For
        ''' example, ("RasDial", 603) yields a message containing 'RasDial' and 603. The code itself
        ''' is not kept as a separate property.
        ''' </summary>
        Public Sub New(ByVal strRasFunction As String, ByVal iError As Integer)
            MyBase.New(String.Format("La funcion RAS: '{0}' devolvio el siguiente código de error: {1}", strRasFunction, iError))
        End Sub

    End Class
End Namespace
