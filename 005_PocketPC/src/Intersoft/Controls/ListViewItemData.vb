' A list view item that keeps the CFileRow it was built from, so code handling a selected entry
' can read that row back through FileRow.
Imports PocketPC.Intersoft.Database

Namespace Intersoft.Controls
Public Class ListViewItemData
    Inherits Windows.Forms.ListViewItem

#Region "Variables"
    Private m_drData As CFileRow
#End Region

#Region "Propiedades"
    Public ReadOnly Property FileRow() As CFileRow
        Get
            Return Me.m_drData
        End Get
    End Property
#End Region

#Region "Constructores"
    Public Sub New(ByVal dr As CFileRow)
        Me.m_drData = dr
    End Sub
#End Region

End Class
End Namespace
