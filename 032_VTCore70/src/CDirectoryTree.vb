Option Strict Off
Option Explicit On

''' <summary>
''' A tree of names: a directory holds items, which are directories or leaves.
''' </summary>
<ComClass(CDirectoryTreeClassID, CDirectoryTreeInterfaceID)> _
Public Class CDirectoryTree

    Private ReadOnly mcolItems As New Generic.List(Of CDirectoryTree)

    Public Property Name() As String
    Public Property IsDirectory() As Boolean

    Public ReadOnly Property NumItems() As Integer
        Get
            Return mcolItems.Count
        End Get
    End Property

    Public ReadOnly Property Item(ByVal nIndex As Integer) As CDirectoryTree
        Get
            Return mcolItems(nIndex)
        End Get
    End Property

    ''' <summary>
    ''' The item named sName, added when it is missing.
    ''' </summary>
    Public Function Add(ByVal sName As String, ByVal bDirectory As Boolean) As CDirectoryTree
        For Each oItem As CDirectoryTree In mcolItems
            If String.Equals(oItem.Name, sName, StringComparison.OrdinalIgnoreCase) Then Return oItem
        Next
        Dim oNew As New CDirectoryTree With {.Name = sName, .IsDirectory = bDirectory}
        mcolItems.Add(oNew)
        Return oNew
    End Function

End Class
