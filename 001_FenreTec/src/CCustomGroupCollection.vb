Option Strict On
Option Explicit On

''' <summary>
''' The custom groups of the manager, keyed by group symbol; symbols and names are compared
''' without regard to case, as the file names they stand for are.
''' </summary>
<Microsoft.VisualBasic.ComClass(CCustomGroupCollectionClassId, CCustomGroupCollectionInterfaceId, CCustomGroupCollectionEventID)> _
Public Class CCustomGroupCollection

    ''' <summary>
    ''' Symbol keys differing only in case count as one key. Add therefore throws ArgumentException
    ''' for such a duplicate, and Item, Contains and Remove find a group whatever case the caller
    ''' uses.
    ''' </summary>
    Private ReadOnly mcolGroups As New Generic.Dictionary(Of String, CCustomGroup)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Walks the groups: Current is the group itself (Key its symbol).
    ''' </summary>
    Private Class CGroupEnumerator
        Implements IDictionaryEnumerator

        ''' <summary>
        ''' The dictionary's own non-generic enumerator, whose entries are DictionaryEntry pairs of
        ''' group symbol and CCustomGroup.
        ''' </summary>
        Private ReadOnly moEnum As IDictionaryEnumerator

        Public Sub New(ByVal oEnum As IDictionaryEnumerator)
            moEnum = oEnum
        End Sub

        Public ReadOnly Property Current() As Object Implements IEnumerator.Current
            Get
                ' Returning Value rather than the DictionaryEntry lets callers cast each item
                ' straight to CCustomGroup.
                Return moEnum.Value
            End Get
        End Property

        Public ReadOnly Property Entry() As DictionaryEntry Implements IDictionaryEnumerator.Entry
            Get
                Return moEnum.Entry
            End Get
        End Property

        Public ReadOnly Property Key() As Object Implements IDictionaryEnumerator.Key
            Get
                Return moEnum.Key
            End Get
        End Property

        Public ReadOnly Property Value() As Object Implements IDictionaryEnumerator.Value
            Get
                Return moEnum.Value
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            Return moEnum.MoveNext()
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            moEnum.Reset()
        End Sub
    End Class

    Public ReadOnly Property Count() As Integer
        Get
            Return mcolGroups.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal sSymbol As String) As CCustomGroup
        Get
            ' An unknown symbol throws KeyNotFoundException here, unlike Remove, so callers check
            ' Contains first.
            Return mcolGroups(sSymbol)
        End Get
    End Property

    Public Sub Add(ByVal oGroup As CCustomGroup)
        ' The key is taken once from Symbol at this point. Rename changes only the group's name,
        ' so the key stays valid afterwards.
        mcolGroups.Add(oGroup.Symbol, oGroup)
    End Sub

    ''' <summary>
    ''' Removes the group sSymbol; an unknown symbol is ignored.
    ''' </summary>
    Public Sub Remove(ByVal sSymbol As String)
        mcolGroups.Remove(sSymbol)
    End Sub

    Public Sub Clear()
        mcolGroups.Clear()
    End Sub

    Public Function Contains(ByVal sSymbol As String) As Boolean
        Return mcolGroups.ContainsKey(sSymbol)
    End Function

    ''' <summary>
    ''' Gives the same answer as Contains.
    ''' </summary>
    Public Function ContainsSymbol(ByVal sSymbol As String) As Boolean
        Return mcolGroups.ContainsKey(sSymbol)
    End Function

    Public Function ContainsName(ByVal sName As String) As Boolean
        ' A linear scan, because names are not keys. Nothing here stops two groups from sharing a
        ' name, so callers test this before naming a group.
        For Each oGroup As CCustomGroup In mcolGroups.Values
            If String.Equals(oGroup.Name, sName, StringComparison.OrdinalIgnoreCase) Then Return True
        Next oGroup
        Return False
    End Function

    Public Function GetEnumerator() As IDictionaryEnumerator
        ' The cast to IDictionary selects the non-generic enumerator. Adding or removing a group
        ' during the walk makes the next MoveNext throw InvalidOperationException.
        Return New CGroupEnumerator(CType(mcolGroups, IDictionary).GetEnumerator())
    End Function

End Class
