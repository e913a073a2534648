' A list view item that carries the database file row it was built for, readable afterwards
' through FileRow.
Namespace Intersoft.Controls
    Public Class ListViewItemData
        Inherits ListViewItem

        Private m_drData As Database.CFileRow

        Public ReadOnly Property FileRow() As Database.CFileRow
            Get
                Return m_drData
            End Get
        End Property

        Public Sub New(ByVal dr As Database.CFileRow)
            MyBase.New()

            m_drData = dr
        End Sub
    End Class
End Namespace
