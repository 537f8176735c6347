Option Strict Off
Option Explicit On

Imports VTBase70

''' <summary>
''' A broker client's portfolio: its position managers (an account's positions on one underlyer),
''' found by account and underlyer or by the manager's ID.
''' </summary>
Public Class CPositionCollection
    Implements IPositionCollection, IPositionHistCollection

    ''' <summary>
    ''' Managers are kept in the order they were added, and a manager that replaces one of the same
    ''' ID keeps that one's place. Positions, GetSymbols and the sub-position lists all follow this
    ''' order.
    ''' </summary>
    Private ReadOnly mcolManagers As New Generic.List(Of IPositionManager)

    Private Shared Function Same(ByVal sFirst As String, ByVal sSecond As String) As Boolean
        ' Matches ordinally without case. Two Nothing values count as equal, but Nothing does not
        ' match an empty string.
        Return String.Equals(sFirst, sSecond, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Function Find(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IPositionManager
        ' Returns the first manager whose account, symbol, country and exchange match without case
        ' and whose symbol type is equal, or Nothing when none does.
        Return mcolManagers.Find(Function(o) Same(o.AccountName, sAccountName) AndAlso Same(o.Symbol, sSymbol) AndAlso Same(o.Country, sCountry) AndAlso Same(o.Exchange, sExchange) AndAlso o.SymbolType = nSymbolType)
    End Function

    Public Sub ClearPositions() Implements IPositionCollection.ClearPositions, IPositionHistCollection.ClearPositions
        mcolManagers.Clear()
    End Sub

    Public Sub RemovePosition(ByVal oPosition As IPositionManager) Implements IPositionCollection.RemovePosition, IPositionHistCollection.RemovePosition
        ' Matches by ID, not by reference, so every manager with that ID is removed; an ID that is
        ' not present removes nothing.
        mcolManagers.RemoveAll(Function(o) o.ID = oPosition.ID)
    End Sub

    Public Function ContainsPosition(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IPositionCollection.ContainsPosition
        Return Not Find(sAccountName, sSymbol, sCountry, sExchange, nSymbolType) Is Nothing
    End Function

    Public Function ContainsPosition(ByVal sID As String) As Boolean Implements IPositionCollection.ContainsPosition, IPositionHistCollection.ContainsPosition
        ' Looks up by ID alone. Unlike the underlyer lookup, it compares with = and does not go
        ' through Same.
        Return mcolManagers.Exists(Function(o) o.ID = sID)
    End Function

    Public Function PositionsByAccount(ByVal sAccountName As String) As Generic.List(Of IPositionManager) Implements IPositionCollection.PositionsByAccount, IPositionHistCollection.PositionsByAccount
        ' Builds a new list on each call. An account with no managers gives an empty list, which
        ' makes NumActive, NumPending and GetSymbols return 0.
        Return mcolManagers.FindAll(Function(o) Same(o.AccountName, sAccountName))
    End Function

    ''' <summary>
    ''' A manager of an ID there is already takes that one's place.
    ''' </summary>
    Public Sub AddPosition(ByVal oPosition As IPositionManager) Implements IPositionCollection.AddPosition, IPositionHistCollection.AddPosition
        ' FindIndex gives -1 when no manager has this ID, and the manager is then appended.
        ' Otherwise it overwrites that slot, so the count does not grow and IDs stay unique.
        ' Managers on the same underlyer with different IDs are both kept.
        Dim nIndex As Integer = mcolManagers.FindIndex(Function(o) o.ID = oPosition.ID)
        If nIndex >= 0 Then mcolManagers(nIndex) = oPosition Else mcolManagers.Add(oPosition)
    End Sub

    Public Function NumActive(ByVal sAccountName As String) As Integer Implements IPositionCollection.NumActive
        ' Sums each manager's own count. For an account whose managers report 2 and 3 active, the
        ' result is 5.
        Return PositionsByAccount(sAccountName).Sum(Function(o) o.NumActive)
    End Function

    Public Function NumPending(ByVal sAccountName As String) As Integer Implements IPositionCollection.NumPending
        Return PositionsByAccount(sAccountName).Sum(Function(o) o.NumPending)
    End Function

    ''' <summary>
    ''' The underlyers the account has positions on; their number.
    ''' </summary>
    Public Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols As String(), ByRef asCountries As String(), ByRef asExchanges As String(), ByRef anSymbolTypes As enuSymbolType()) As Integer Implements IPositionCollection.GetSymbols, IPositionHistCollection.GetSymbols
        Dim colManagers As Generic.List(Of IPositionManager) = PositionsByAccount(sAccountName)
        ' Builds four parallel arrays: index i in each describes the same manager, in collection
        ' order, and each array's length equals the returned count.
        asSymbols = colManagers.Select(Function(o) o.Symbol).ToArray
        asCountries = colManagers.Select(Function(o) o.Country).ToArray
        asExchanges = colManagers.Select(Function(o) o.Exchange).ToArray
        anSymbolTypes = colManagers.Select(Function(o) o.SymbolType).ToArray
        Return colManagers.Count
    End Function

    ''' <summary>
    ''' Nothing when the account has no positions on that underlyer.
    ''' </summary>
    Default Public Property Position(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IPositionManager Implements IPositionCollection.Position
        Get
            Return Find(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
        End Get
        Set(ByVal Value As IPositionManager)
            ' The key arguments are not used. AddPosition stores the value under its own ID,
            ' replacing any manager with that ID.
            AddPosition(Value)
        End Set
    End Property

    Default Public Property Position(ByVal sID As String) As IPositionManager Implements IPositionCollection.Position, IPositionHistCollection.Position
        Get
            Return mcolManagers.Find(Function(o) o.ID = sID)
        End Get
        Set(ByVal Value As IPositionManager)
            ' Stored under Value's own ID, which need not equal sID.
            AddPosition(Value)
        End Set
    End Property

    Public ReadOnly Property Positions() As Generic.List(Of IPositionManager) Implements IPositionCollection.Positions, IPositionHistCollection.Positions
        Get
            ' Returns a copy of the list. Adding or removing on it leaves the collection
            ' unchanged, though the managers in it are the same objects.
            Return New Generic.List(Of IPositionManager)(mcolManagers)
        End Get
    End Property

    ''' <summary>
    ''' The positions of every manager.
    ''' </summary>
    Public ReadOnly Property SubPositions() As Generic.List(Of IPosition) Implements IPositionCollection.SubPositions, IPositionHistCollection.SubPositions
        Get
            ' Flattens in manager order, with each manager's positions kept together. A manager
            ' with no positions adds nothing.
            Return mcolManagers.SelectMany(Function(o) o.Positions).ToList
        End Get
    End Property

    Public ReadOnly Property SubPositionsVB6() As IPosition() Implements IPositionCollection.SubPositionsVB6, IPositionHistCollection.SubPositionsVB6
        Get
            ' Gives an array instead of a generic list, built from a fresh list on each call.
            Return SubPositions.ToArray
        End Get
    End Property

    Public ReadOnly Property SubPositionsByAccount(ByVal sAccountName As String) As Generic.List(Of IPosition) Implements IPositionCollection.SubPositionsByAccount, IPositionHistCollection.SubPositionsByAccount
        Get
            Return PositionsByAccount(sAccountName).SelectMany(Function(o) o.Positions).ToList
        End Get
    End Property

    Public ReadOnly Property SubPositionsByAccountVB6(ByVal sAccountName As String) As IPosition() Implements IPositionCollection.SubPositionsByAccountVB6, IPositionHistCollection.SubPositionsByAccountVB6
        Get
            Return SubPositionsByAccount(sAccountName).ToArray
        End Get
    End Property

    Public ReadOnly Property NumPositions() As Integer Implements IPositionCollection.NumPositions, IPositionHistCollection.NumPositions
        Get
            ' Counts managers, not the individual positions they hold; SubPositions.Count gives
            ' those.
            Return mcolManagers.Count
        End Get
    End Property

    Public ReadOnly Property NumPositionsByAccount(ByVal sAccountName As String) As Integer Implements IPositionCollection.NumPositionsByAccount, IPositionHistCollection.NumPositionsByAccount
        Get
            Return PositionsByAccount(sAccountName).Count
        End Get
    End Property

End Class

''' <summary>
''' A broker client's closed positions: the same collection, used through IPositionHistCollection.
''' </summary>
Public Class CPositionHistCollection
    Inherits CPositionCollection
End Class
