Imports System.Runtime.InteropServices

Namespace Intersoft.NET

    ''' <summary>
    ''' A native structure kept as its raw bytes (m_data, GetSize bytes long), read and written by
    ''' the derived classes at fixed offsets. Strings are UTF-16 with a null terminator.
    ''' </summary>
    Public MustInherit Class StructMarshalBase

        Protected m_data() As Byte

        Public Sub New()
            m_data = New Byte(GetSize - 1) {}
        End Sub

        ''' <summary>
        ''' Size of the native structure in bytes.
        ''' </summary>
        Protected MustOverride ReadOnly Property GetSize() As Integer

        ''' <summary>
        ''' The buffer itself, not a copy: writing into the returned array changes the structure.
        ''' </summary>
        Public Property GetBytes() As Byte()
            Get
                Return m_data
            End Get
            Set(ByVal Value As Byte())
                m_data = Value
            End Set
        End Property

        ''' <summary>
        ''' The text held in the iLongitud bytes from iOffset, up to its null terminator.
        ''' </summary>
        Protected Function FromBufferToString(ByVal iOffset As Integer, ByVal iLongitud As Integer) As String
            Dim strTexto As String = System.Text.Encoding.Unicode.GetString(m_data, iOffset, iLongitud)
            Dim iFin As Integer = strTexto.IndexOf(ControlChars.NullChar)
            If iFin >= 0 Then strTexto = strTexto.Substring(0, iFin)
            Return strTexto
        End Function

        ''' <summary>
        ''' Writes strValor and its null terminator into the iLongitud bytes from iOffset, clearing
        ''' the rest of the field. False, with the field unchanged, when it does not fit.
        ''' </summary>
        Protected Function FromStringToBuffer(ByVal strValor As String, ByVal iOffset As Integer, ByVal iLongitud As Integer) As Boolean
            If (strValor.Length + 1) * 2 > iLongitud Then Return False
            System.Array.Clear(m_data, iOffset, iLongitud)
            System.Text.Encoding.Unicode.GetBytes(strValor, 0, strValor.Length, m_data, iOffset)
            Return True
        End Function

        ''' <summary>
        ''' A copy of the structure in unmanaged memory, for calls that take a pointer. The caller
        ''' owns the memory (Marshal.FreeHGlobal).
        ''' </summary>
        Public Function ToIntPtr() As IntPtr
            Dim ptr As IntPtr = Marshal.AllocHGlobal(GetSize)
            Marshal.Copy(m_data, 0, ptr, GetSize)
            Return ptr
        End Function

        ''' <summary>
        ''' Reads GetSize bytes at ptr into the structure.
        ''' </summary>
        Public Sub LoadFromIntPtr(ByVal ptr As IntPtr)
            Marshal.Copy(ptr, m_data, 0, GetSize)
        End Sub

    End Class

End Namespace
