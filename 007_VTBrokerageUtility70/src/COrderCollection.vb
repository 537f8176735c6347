Option Strict Off
Option Explicit On

Imports VTBase70

''' <summary>
''' A broker client's orders by order number (in the order they came), with the lookups by account,
''' symbol and underlyer.
''' </summary>
Public Class COrderCollection
    Implements IOrderCollection

    ''' <summary>
    ''' Orders are kept in the order they arrived, and every lookup scans the whole list. A lookup
    ''' by number matches each order's own OrderNumber, not the number it was added under.
    ''' </summary>
    Private ReadOnly mcolOrders As New Generic.List(Of IOrder)

    Private Function IndexOf(ByVal sOrderNumber As String) As Integer
        ' Returns the first matching index, or -1 when there is none. Order numbers here, and
        ' tokens in OrderByToken, are compared with VB's = operator, while names go through Same.
        Return mcolOrders.FindIndex(Function(o) o.OrderNumber = sOrderNumber)
    End Function

    Private Shared Function Same(ByVal sFirst As String, ByVal sSecond As String) As Boolean
        ' Ordinal and case-blind, so "msft" matches "MSFT". Two Nothing values match each other,
        ' but Nothing does not match "".
        Return String.Equals(sFirst, sSecond, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Sub ClearOrders() Implements IOrderCollection.ClearOrders
        mcolOrders.Clear()
    End Sub

    Public Sub RemoveOrder(ByVal sOrderNumber As String) Implements IOrderCollection.RemoveOrder
        Dim nIndex As Integer = IndexOf(sOrderNumber)
        ' An unknown number leaves the list unchanged, and only the first match is removed.
        If nIndex >= 0 Then mcolOrders.RemoveAt(nIndex)
    End Sub

    Public Function ContainsOrder(ByVal sOrderNumber As String) As Boolean Implements IOrderCollection.ContainsOrder
        Return IndexOf(sOrderNumber) >= 0
    End Function

    Public Function ContainsOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IOrderCollection.ContainsOrders
        ' Builds the full filtered list only to count it, so the cost is that of OrdersBySymbol.
        Return OrdersBySymbol(sAccountName, sSymbol, sCountry, sExchange, nSymbolType).Count > 0
    End Function

    Public Function ContainsOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IOrderCollection.ContainsOrdersByUnderlyer
        ' Same as ContainsOrders, but matches the orders' underlyer fields, so an order on a
        ' derivative of the underlyer counts too.
        Return OrdersByUnderlyer(sAccountName, sSymbol, sCountry, sExchange, nSymbolType).Count > 0
    End Function

    ''' <summary>
    ''' An order of a number there is already takes that one's place.
    ''' </summary>
    Public Sub AddOrder(ByVal sOrderNumber As String, ByVal oOrder As IOrder) Implements IOrderCollection.AddOrder
        Dim nIndex As Integer = IndexOf(sOrderNumber)
        ' A replaced order keeps its slot. For example, with orders A, B and C, adding a new B
        ' puts it second, not last.
        If nIndex >= 0 Then mcolOrders(nIndex) = oOrder Else mcolOrders.Add(oOrder)
    End Sub

    Public Function OrdersByAccount(ByVal sAccountName As String) As Generic.List(Of IOrder) Implements IOrderCollection.OrdersByAccount
        Return mcolOrders.FindAll(Function(o) Same(o.AccountName, sAccountName))
    End Function

    Public Function OrderByToken(ByVal sOrderToken As String) As IOrder Implements IOrderCollection.OrderByToken
        ' Returns Nothing when no order has the token.
        Return mcolOrders.Find(Function(o) o.Token = sOrderToken)
    End Function

    Public Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Generic.List(Of IOrder) Implements IOrderCollection.OrdersBySymbol
        Return mcolOrders.FindAll(Function(o) Same(o.AccountName, sAccountName) AndAlso Same(o.Symbol, sSymbol) AndAlso Same(o.Country, sCountry) AndAlso Same(o.Exchange, sExchange) AndAlso o.SymbolType = nSymbolType)
    End Function

    ''' <summary>
    ''' This overload ignores exchange and symbol type, so it returns the account's orders for the
    ''' symbol on every exchange.
    ''' </summary>
    Public Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String) As Generic.List(Of IOrder) Implements IOrderCollection.OrdersBySymbol
        Return mcolOrders.FindAll(Function(o) Same(o.AccountName, sAccountName) AndAlso Same(o.Symbol, sSymbol) AndAlso Same(o.Country, sCountry))
    End Function

    Public Function OrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Generic.List(Of IOrder) Implements IOrderCollection.OrdersByUnderlyer
        Return mcolOrders.FindAll(Function(o) Same(o.AccountName, sAccountName) AndAlso Same(o.UnderlyerSymbol, sSymbol) AndAlso Same(o.UnderlyerCountry, sCountry) AndAlso Same(o.UnderlyerExchange, sExchange) AndAlso o.UnderlyerSymbolType = nSymbolType)
    End Function

    Public Function OrdersVB6(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef aoOrders As IOrder()) As Integer Implements IOrderCollection.OrdersVB6
        ' Gives VB6-style callers an array copy; it is empty, not Nothing, when no order matches.
        aoOrders = OrdersBySymbol(sAccountName, sSymbol, sCountry, sExchange, nSymbolType).ToArray
        Return aoOrders.Length
    End Function

    ''' <summary>
    ''' The symbols the account has orders in, each once; their number.
    ''' </summary>
    Public Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols As String(), ByRef asCountries As String(), ByRef asExchanges As String(), ByRef anSymbolTypes As enuSymbolType()) As Integer Implements IOrderCollection.GetSymbols
        ' The key joins the four fields with "|" and uppercases them, so spellings that differ
        ' only in case merge. The first order of each group, in list order, supplies the spelling.
        ' For example, orders on "msft" then "MSFT" with the same country, exchange and type yield
        ' one entry, "msft".
        Dim colOrders As Generic.List(Of IOrder) = OrdersByAccount(sAccountName).GroupBy(Function(o) (o.Symbol & "|" & o.Country & "|" & o.Exchange & "|" & o.SymbolType).ToUpperInvariant).Select(Function(g) g.First).ToList
        ' All four arrays come from the same colOrders, so index i describes one symbol in each of
        ' them.
        asSymbols = colOrders.Select(Function(o) o.Symbol).ToArray
        asCountries = colOrders.Select(Function(o) o.Country).ToArray
        asExchanges = colOrders.Select(Function(o) o.Exchange).ToArray
        anSymbolTypes = colOrders.Select(Function(o) o.SymbolType).ToArray
        Return colOrders.Count
    End Function

    ''' <summary>
    ''' Nothing for a number there is none of.
    ''' </summary>
    Default Public Property Order(ByVal sOrderNumber As String) As IOrder Implements IOrderCollection.Order
        Get
            Dim nIndex As Integer = IndexOf(sOrderNumber)
            If nIndex >= 0 Then Return mcolOrders(nIndex)
            Return Nothing
        End Get
        Set(ByVal Value As IOrder)
            ' Assigning through the indexer is AddOrder, so it replaces a matching order or
            ' appends a new one.
            AddOrder(sOrderNumber, Value)
        End Set
    End Property

    Public ReadOnly Property Orders() As Generic.List(Of IOrder) Implements IOrderCollection.Orders
        Get
            ' A new list, so callers can add or remove entries without touching the collection;
            ' the orders in it are the same objects.
            Return New Generic.List(Of IOrder)(mcolOrders)
        End Get
    End Property

    Public ReadOnly Property NumOrders() As Integer Implements IOrderCollection.NumOrders
        Get
            Return mcolOrders.Count
        End Get
    End Property

End Class
