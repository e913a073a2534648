Imports System.Runtime.InteropServices

Namespace Intersoft.Runtime.InteropServices

    ''' <summary>
    ''' Unmanaged memory for the native calls that fill a caller's buffer (CRas).
    ''' </summary>
    Public Class Memory

        ''' <summary>
        ''' iBytes of unmanaged memory; the caller owns it (Marshal.FreeHGlobal).
        ''' </summary>
        Public Shared Function AllocHGlobal(ByVal iBytes As Integer) As IntPtr
            Return Marshal.AllocHGlobal(iBytes)
        End Function

        ''' <summary>
        ''' A copy of the iLongitud bytes that start iOffset bytes after ptr.
        ''' </summary>
        Public Shared Function ReadByteArray(ByVal ptr As IntPtr, ByVal iOffset As Integer, ByVal iLongitud As Integer) As Byte()
            Dim bytDatos(iLongitud - 1) As Byte
            Marshal.Copy(New IntPtr(ptr.ToInt64 + iOffset), bytDatos, 0, iLongitud)
            Return bytDatos
        End Function

    End Class

End Namespace
