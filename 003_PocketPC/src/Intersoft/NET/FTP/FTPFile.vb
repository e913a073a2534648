Namespace Intersoft.NET.FTP

    ''' <summary>
    ''' One entry of a server listing. The listing also gives size, owner, group, permissions,
    ''' date and folder; nothing reads them, so only the name and the folder flag are kept.
    ''' Entries sort by name (DataConnection sorts the listing).
    ''' </summary>
    Public Class FTPFile
        Implements IComparable

        Protected m_strFileTitle As String
        Protected m_bIsDirectory As Boolean

        Public Sub New(ByVal strFileTitle As String, ByVal lSize As Long, ByVal strOwner As String, ByVal strGroup As String, _
                       ByVal strPermisos As String, ByVal dtFecha As DateTime, ByVal bIsDirectory As Boolean, ByVal strDirectorio As String)
            m_strFileTitle = strFileTitle
            m_bIsDirectory = bIsDirectory
        End Sub

        ''' <summary>
        ''' The name as listed, e.g. "ART01001.DAT".
        ''' </summary>
        Public ReadOnly Property FileTitle() As String
            Get
                Return m_strFileTitle
            End Get
        End Property

        ''' <summary>
        ''' The text after the last dot, without the dot ("DAT"); empty when the name has no dot.
        ''' </summary>
        Public ReadOnly Property Extension() As String
            Get
                Dim iPunto As Integer = m_strFileTitle.LastIndexOf("."c)
                If iPunto < 0 Then Return ""
                Return m_strFileTitle.Substring(iPunto + 1)
            End Get
        End Property

        Public ReadOnly Property IsDirectory() As Boolean
            Get
                Return m_bIsDirectory
            End Get
        End Property

        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            Return String.CompareOrdinal(m_strFileTitle, CType(obj, FTPFile).m_strFileTitle)
        End Function

    End Class

End Namespace
