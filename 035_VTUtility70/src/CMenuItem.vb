Option Strict Off
Option Explicit On

''' <summary>
''' A menu item with an id, and the items under it by id. A click on any item raises Click with
''' the id of its parent and its own.
''' </summary>
Public Class CMenuItem
    Implements IDisposable

    ''' <summary>
    ''' Builds a tree of Windows Forms menu items, each wrapped with a string id and its children
    ''' kept by id. AddItem links a child both ways: it stamps the parent's id on the child, stores
    ''' it, and attaches the child's menu to the parent's, so Initialize must run on both before
    ''' AddItem. A click on any wrapped menu leaves as Click with the parent's id and its own.
    ''' Dispose walks down the whole tree.
    ''' </summary>
    Public Event Click(ByVal sParentId As String, ByVal sId As String)

    Private WithEvents moMenu As System.Windows.Forms.MenuItem
    Private msId As String = String.Empty
    Private msParentId As String = String.Empty
    Private ReadOnly mcolItems As New Generic.Dictionary(Of String, CMenuItem)

    ''' <summary>
    ''' Creates moMenu; Checked, Menu and AddItem need it to exist.
    ''' </summary>
    Public Sub Initialize(ByVal sCaption As String, ByVal sId As String, ByVal bBreak As Boolean)
        msId = sId
        moMenu = New System.Windows.Forms.MenuItem(sCaption)
        moMenu.Break = bBreak
    End Sub

    ''' <summary>
    ''' Adds a new item under this one; bBreak starts a new column with it.
    ''' </summary>
    Public Function AddItem(ByVal sCaption As String, ByVal sId As String, ByVal bBreak As Boolean) As CMenuItem
        Dim oItem As New CMenuItem
        oItem.Initialize(sCaption, sId, bBreak)
        Return AddItem(oItem)
    End Function

    Public Function AddItem(ByVal oItem As CMenuItem) As CMenuItem
        ' The parent id is copied now, so it is the parent's id at the time of adding.
        oItem.ParentId = msId
        ' Dictionary.Add throws on an id already used under this item, after ParentId is set but
        ' before the menu is attached.
        mcolItems.Add(oItem.Id, oItem)
        moMenu.MenuItems.Add(oItem.Menu)
        Return oItem
    End Function

    Public ReadOnly Property Item(ByVal sId As String) As CMenuItem
        Get
            ' An unknown id throws KeyNotFoundException.
            Return mcolItems(sId)
        End Get
    End Property

    Public ReadOnly Property Items() As Generic.Dictionary(Of String, CMenuItem)
        Get
            Return mcolItems
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return mcolItems.Count
        End Get
    End Property

    Public ReadOnly Property Id() As String
        Get
            Return msId
        End Get
    End Property

    Public Property ParentId() As String
        Get
            Return msParentId
        End Get
        Set(ByVal Value As String)
            msParentId = Value
        End Set
    End Property

    Public Property Checked() As Boolean
        Get
            Return moMenu.Checked
        End Get
        Set(ByVal Value As Boolean)
            moMenu.Checked = Value
        End Set
    End Property

    Public ReadOnly Property Menu() As System.Windows.Forms.MenuItem
        Get
            Return moMenu
        End Get
    End Property

    Private Sub moMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles moMenu.Click
        ' An item never added under another reports an empty parent id.
        RaiseEvent Click(msParentId, msId)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Children go first, so disposing the root releases every item below it.
        For Each oItem As CMenuItem In mcolItems.Values
            oItem.Dispose()
        Next
        mcolItems.Clear()
        If Not moMenu Is Nothing Then
            moMenu.Dispose()
            moMenu = Nothing
        End If
    End Sub

End Class
