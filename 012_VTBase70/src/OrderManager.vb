Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
''' <summary>
''' No Guid is declared, unlike the other interfaces in this namespace.
''' </summary>
Public Interface IOrderClassInfo
    ' Information about the underlying order class.  Only used in mulit-order classes
    ' and specifically used to track synthetic options at this point
    ' Item number in the order class
    ' zero means out of a class.
    Property LegID() As Integer

    ' Definition of the lef wrt to underlying option class.
    Property OrderClass() As IOrder.enuOrderClass

    ' These are partic.ular to options
    Property OptionExpiration() As Integer
    Property OptionITM() As Boolean
    Property OptionOffsetAmount() As Single

    Property OptionContract() As IOption

    ' What percent of the order is this leg/spread
    Property QuantityPercent() As Single
    Property IsLong() As Boolean     ' not a synthetic for sure
    Property IsLeg() As Boolean      ' not part of a spread for sure. This was part of _DirectEdge attirbutes
End Interface


<Guid("994B6772-A994-4CCB-A71E-FDE5F51151BA")>
Public Interface IOrderCollection

#Region "IOrderCollection interface"
    ' IOrderCollection methods
    Sub ClearOrders()
    Sub RemoveOrder(ByVal sOrderNumber As String)
    Function ContainsOrder(ByVal sOrderNumber As String) As Boolean
    Function ContainsOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function ContainsOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    ''' <summary>
    ''' The lookup key is passed alongside the order. RemoveOrder, ContainsOrder and the default
    ''' property all use this sOrderNumber string.
    ''' </summary>
    Sub AddOrder(ByVal sOrderNumber As String, ByVal oOrder As IOrder)
    Function OrdersByAccount(ByVal sAccountName As String) As Generic.List(Of IOrder)
    ''' <summary>
    ''' Finds an order by its Token, which is a separate string from the order number.
    ''' </summary>
    Function OrderByToken(ByVal sOrderToken As String) As IOrder
    Overloads Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Generic.List(Of IOrder)
    ''' <summary>
    ''' This overload leaves out exchange and symbol type and matches on account, symbol and
    ''' country only.
    ''' </summary>
    Overloads Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String) As Generic.List(Of IOrder)
    Function OrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Generic.List(Of IOrder)
    ''' <summary>
    ''' Fills aoOrders ByRef as a plain array for COM clients, so read it only after the call
    ''' returns.
    ''' </summary>
    Function OrdersVB6(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef aoOrders As IOrder()) As Integer
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols As String(), ByRef asCountries As String(), ByRef asExchanges As String(), ByRef anSymbolTypes As enuSymbolType()) As Integer
    Default Property Order(ByVal sOrderNumber As String) As IOrder
    ReadOnly Property Orders() As Generic.List(Of IOrder)
    ReadOnly Property NumOrders() As Integer
#End Region
End Interface


<Guid("D24B4498-5397-4331-BD4B-5B898C12797C")>
Public Interface IOrderHistoryList

#Region "IOrderHistoryList interface"
    ' IOrderHistoryList methods
    Sub ClearOrders()
    Function AddOrder(ByVal oOrderHist As IOrder) As Integer
    Sub RemoveOrder(ByVal oOrderHist As IOrder)
    Sub RemoveOrderAt(ByVal nIndex As Integer)
    Function IndexOfOrder(ByVal oOrderHist As IOrder) As Integer
    ''' <summary>
    ''' Looks an order up by its number. The default property below looks orders up by position
    ''' in the list.
    ''' </summary>
    Function GetOrderByNumber(ByVal sOrderNumber As String) As IOrder
    Function OrdersByAccount(ByVal sAccountNumber As String) As Generic.List(Of IOrder)

    ' IOrderHistoryList properties
    Default Property Order(ByVal nIndex As Integer) As IOrder
    ReadOnly Property Orders() As Generic.List(Of IOrder)
    ReadOnly Property NumOrders() As Integer
#End Region
End Interface
