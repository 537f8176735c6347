Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' This Guid is the COM interface identity, and COM clients also bind to the order of the
''' members below. Adding, removing or reordering members therefore calls for a new Guid.
''' Implementers must supply CompareTo, since the interface inherits IComparable.
''' </summary>
<Guid("5AACB469-88A2-4B7D-8C0C-8A757271ED09")>
Public Interface IPosition
    Inherits IComparable

#Region "Transaction Types"
    ' This structure is used to define a transaction used in opening/closing positions
    <Guid("9C37A363-BBFA-4E55-B8F8-BB3F1A18E83C")>
    Structure TypePositionTransaction
        ''' <summary>
        ''' Marshaled to COM as a BSTR. Structure fields are laid out in declaration order, so
        ''' reordering them changes the layout COM clients see.
        ''' </summary>
        <MarshalAs(UnmanagedType.BStr)> Dim sOrderNumber As String      ' The order number associated with this transaction
        Dim dTransDate As Date          ' The Transaction Date
        ''' <summary>
        ''' An unset transaction holds enuNoAction, because that member is the enum's zero
        ''' value.
        ''' </summary>
        Dim nOrderAction As IOrder.enuOrderAction    ' BUY or SELL
        Dim nOrderType As IOrder.enuOrderType        ' Order type (market, MIT, etc.)
        ''' <summary>
        ''' Single keeps about 7 significant digits. Whole quantities above 16,777,216 (2^24)
        ''' stop being exact: 16,777,217 is stored as 16,777,216.
        ''' </summary>
        Dim fQuantity As Single         ' The number of shares traded
        Dim dPrice As Double            ' The transaction price
        Dim dCommission As Double       ' Any commissions assesed by the broker for this transaction
        Dim dAmount As Double           ' The amount that was taken from cash for this transaction
    End Structure
#End Region


    ''' <summary>
    ''' FromBinary must read back the same fields, with the same types and in the same order,
    ''' that ToBinary writes. Otherwise every later field is read from the wrong bytes.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    ''' <summary>
    ''' Clone returns a separate IPosition, while CopyProperties overwrites this instance from
    ''' oPositionSource.
    ''' </summary>
    Function Clone() As IPosition
    Sub CopyProperties(ByVal oPositionSource As IPosition)

    ''' <summary>
    ''' The eight values match the TypePositionTransaction fields one for one and in the same
    ''' order.
    ''' </summary>
    Sub AddTransaction(ByVal sOrderNumber As String, ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dAmount As Double)
    ''' <summary>
    ''' Takes the same eight values as AddTransaction, preceded by the number of the transaction
    ''' to replace.
    ''' </summary>
    Sub EditTransaction(ByVal nTransNumber As Integer, ByVal sOrderNumber As String, ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dAmount As Double)
    Sub DeleteTransaction(ByVal nTransNumber As Integer)
    Property AccountName() As String
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property UnderlyerSymbol() As String
    Property UnderlyerCountry() As String
    Property UnderlyerExchange() As String
    Property UnderlyerSymbolType() As enuSymbolType
    Property ManagerID() As String
    Property OptionContract() As IOption
    Property PriceFactor() As Double
    Property Margin() As Double
    Property Advisor() As Integer
    Property Memo() As String
    Property Periodicity() As enuPeriodicity
    Property Compression() As Short
    Property EntryDate() As Date
    Property ExitDate() As Date
    Property EntryPrice() As Double
    Property ExitPrice() As Double
    Property BarEntryDate() As Date
    Property BarExitDate() As Date
    Property LastPrice() As Double
    ''' <summary>
    ''' The quantity properties are Single like fQuantity, so the same 2^24 exactness limit
    ''' applies to them.
    ''' </summary>
    Property AggregateQuantity() As Single
    Property CloseableQuantity() As Single
    Property PendingBuyQuantity() As Single
    Property PendingSellQuantity() As Single
    Property BarsInTrade() As Integer
    Property CurrentPL() As Double
    Property RealizedPL() As Double
    Property CurrentCommission() As Double
    ReadOnly Property NumTransactions() As Integer
    ''' <summary>
    ''' TypePositionTransaction is a value type, so this default property returns a copy.
    ''' Changing fields on the result leaves the position unchanged; use EditTransaction
    ''' instead.
    ''' </summary>
    Default ReadOnly Property Transaction(ByVal nIndex As Integer) As TypePositionTransaction
    ReadOnly Property Transactions() As TypePositionTransaction()
End Interface

''' <summary>
''' Same COM rule as IPosition: this Guid and the member order are part of the contract with COM
''' clients.
''' </summary>
<Guid("6446FB00-D506-4D39-9A55-FDCFD0ED76D8")>
Public Interface IPositionManager
    Inherits IComparable

    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    Function Clone() As IPositionManager
    Sub CopyProperties(ByVal oSource As IPositionManager)

    Sub ClearPositions()
    Sub RemovePosition(ByVal oPosition As IPosition)
    Function ContainsPosition(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As Boolean
    ''' <summary>
    ''' Generic List return types cannot be used from COM clients; only .NET callers can use
    ''' this member.
    ''' </summary>
    Function PositionsByType(ByVal nSymbolType As enuSymbolType) As Generic.List(Of IPosition)
    Sub AddPosition(ByVal oPosition As IPosition)
    Function NumActive() As Integer
    Function NumPending() As Integer

    Function AllPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oDataManager As IDataManager) As Double
    Function LongPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oDataManager As IDataManager) As Double
    Function ShortPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oDataManager As IDataManager) As Double

    ''' <summary>
    ''' Both arrays are passed ByRef, so the implementation may replace them. Read them only
    ''' after the call returns.
    ''' </summary>
    Function GetSymbols(ByRef asSymbols As String(), ByRef anSymbolTypes As enuSymbolType()) As Integer

    Property ID() As String
    Property AccountName() As String
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType

    ''' <summary>
    ''' Positions inside a manager are looked up by symbol and symbol type only. Country and
    ''' exchange are not part of this key.
    ''' </summary>
    Default Property Position(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As IPosition
    ReadOnly Property Positions() As Generic.List(Of IPosition)
    ReadOnly Property NumPositions() As Integer
    ReadOnly Property NumPositionsByType(ByVal nSymbolType As enuSymbolType) As Integer

End Interface

''' <summary>
''' Each callback receives only the position, with no description of what changed, so handlers
''' have to read its current properties.
''' </summary>
<Guid("098A92C5-453F-4867-A510-973917780101")>
Public Interface IPositionEventsNotify
    ' An instance of this interface is used to recieve notifications when portfolio positions are set

    Sub PositionAdded(ByVal oPosition As IPosition)

    Sub PositionRemoved(ByVal oPosition As IPosition)

    Sub PositionUpdated(ByVal oPosition As IPosition)

    Sub PositionHistoryAdded(ByVal oPosition As IPosition)

    Sub PositionHistoryRemoved(ByVal oPosition As IPosition)

    Sub PositionHistoryUpdated(ByVal oPosition As IPosition)

    ReadOnly Property Name() As String

End Interface

''' <summary>
''' Unlike IPositionCollection, managers here are looked up only by sID. No account/symbol
''' overload of Position or ContainsPosition is declared.
''' </summary>
<Guid("0C7BF72E-9907-438E-AEDE-961C1111B9DB")>
Public Interface IPositionHistCollection

#Region "IPositionCollection interface"
    ' IPositionCollection methods
    Sub ClearPositions()
    Sub RemovePosition(ByVal oPosition As IPositionManager)
    Function ContainsPosition(ByVal sID As String) As Boolean
    Function PositionsByAccount(ByVal sAccountName As String) As Generic.List(Of IPositionManager)
    Sub AddPosition(ByVal oPosition As IPositionManager)

    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols As String(), ByRef asCountries As String(), ByRef asExchanges As String(), ByRef anSymbolTypes As enuSymbolType()) As Integer

    Default Property Position(ByVal sID As String) As IPositionManager
    ReadOnly Property Positions() As Generic.List(Of IPositionManager)
    ReadOnly Property SubPositions() As Generic.List(Of IPosition)
    ''' <summary>
    ''' The VB6 members return plain arrays because generic List types cannot be passed to COM
    ''' clients.
    ''' </summary>
    ReadOnly Property SubPositionsVB6() As IPosition()
    ReadOnly Property SubPositionsByAccount(ByVal sAccountName As String) As Generic.List(Of IPosition)
    ReadOnly Property SubPositionsByAccountVB6(ByVal sAccountName As String) As IPosition()

    ReadOnly Property NumPositions() As Integer
    ReadOnly Property NumPositionsByAccount(ByVal sAccountName As String) As Integer
#End Region
End Interface


#Region "IOrder"
''' <summary>
''' Same COM rule as IPosition: changing the Guid or the member order breaks clients built
''' against this interface.
''' </summary>
<Guid("9BB00C68-01FE-4188-A759-68B9FFEBE914")>
Public Interface IOrder
    Inherits IComparable

    ' This interface defines the required properties and methods to be implemented from 
    ' an Order object. 
    ' This Interface was created to separate it from the Order object. it also
    ' acts as a placeholder for the order object designed in the past.

    ' Offset direction for trailing stock positions
    <Guid("5AFA8BC1-FFED-44F6-B84D-65AE30A7B860")>
    Enum enuOffsetDirection
        ''' <summary>
        ''' Members take implicit values from 0 in declaration order (enuAboveClose = 0 through
        ''' enuAboveOpen = 11). Add new members at the end so values already stored or passed
        ''' through COM keep their meaning.
        ''' </summary>
        enuAboveClose
        enuAboveHigh
        enuBelowClose
        enuBelowLow
        enuAbovePriorFill
        enuBelowPriorFill
        enuAboveClosePrior
        enuAboveHighPrior
        enuBelowClosePrior
        enuBelowLowPrior
        enuBelowOpen
        enuAboveOpen
    End Enum

    <Guid("8F85CF77-E7A0-4DA4-93FC-9D584FC376A2")>
    Enum enuOffsetUnit
        ''' <summary>
        ''' enuOffsetUnitNone = 0 is what an offset unit field holds until it is set.
        ''' </summary>
        enuOffsetUnitNone
        enuOffsetUnitATR
        enuOffsetUnitPercent
        enuOffsetUnitPoints
        enuOffsetVirtualLevel
    End Enum

    ' Action to take on the market, used for the Order object
    <Guid("F374D56F-6461-45CA-99DE-76490B4B6FAE")>
    Enum enuOrderAction
        ''' <summary>
        ''' enuNoAction = 0 is the value of an OrderAction that was never set; enuCover is 4.
        ''' </summary>
        enuNoAction
        enuBuy
        enuSell
        enuSellShort
        enuCover
    End Enum

    'Order classes used for multi-leg option orders
    <Guid("E400DFC4-A43B-424C-89C8-BD74EA97A844")>
    Enum enuOrderClass
        ''' <summary>
        ''' enuStockFuture = 0, so an order whose class was never set reads as a stock/future
        ''' order.
        ''' </summary>
        enuStockFuture
        enuCall
        enuPut
        enuSpread
        enuSpreadA
        enuSpreadB
    End Enum


    <Guid("ABD50B20-B6B2-455A-8E48-D5964335571E")>
    Enum enuOrderEvent
        ''' <summary>
        ''' Values run from 0 to 12 in declaration order, which is not lifecycle order.
        ''' enuOrderExecuting is 12 while enuOrderLive is 2, so comparing values does not tell
        ''' how far an order has progressed.
        ''' </summary>
        enuOrderNotSubmitted
        enuOrderAcknowleged
        enuOrderLive
        enuOrderExecuted
        enuOrderCanceled
        enuOrderRejected
        enuOrderEnter
        enuOrderRemoved
        enuOrderPriceUpdate
        enuOrderCancelRejected
        enuOrderReplacePlaced
        enuOrderReplaceRejected
        enuOrderExecuting      ' Precursor to live
    End Enum

    ' Order types
    <Guid("5B524E75-BF1F-46F6-A78E-59207B85FCF8")>
    Enum enuOrderType
        ''' <summary>
        ''' enuNoOrder = 0 is what an unset OrderType holds. The list runs to enuBarOpen = 33,
        ''' and inserting a member shifts every value after it.
        ''' </summary>
        enuNoOrder
        enuAON
        enuCondOrdLimit
        enuCondOrdMarket
        enuDiscretionary
        enuHidden
        enuLimit
        enuLimitClose
        enuLimitOpen
        enuLimitTrail
        enuLimitTTO
        enuMarket
        enuMarketClose
        enuMarketOpen
        enuMarketTrail
        enuMarketTTO
        enuNormal
        enuNOW
        enuPartial
        enuPNP
        enuReserve
        enuReserveDisc
        enuReserveTTO
        enuReservePEG
        enuStopLimit
        enuStopMarket
        enuStopTTO
        enuStopLimitTTO
        enuStopTrail
        enuThru
        enuTrailingStop
        enuTTOOrder
        enuLimitStop
        enuBarOpen
        ''' <summary>
        ''' An entry order sent with its protective stop (at the order's stop level) as one bracket.
        ''' </summary>
        enuBracketEntry
    End Enum

    ' Time in force definitions
    <Guid("01842576-207F-43DF-9964-B5F680699BDD")>
    Enum enuTimeInForce
        ''' <summary>
        ''' enuNone = 0 is the value of a TimeInForce that was never set.
        ''' </summary>
        enuNone
        enuDay
        enuDayNB
        enuDayPlus
        enuGTC
        enuIOC
        enuOPG
    End Enum

    ''' <summary>
    ''' Clone returns a separate IOrder, while CopyProperties overwrites this instance from
    ''' oOrderSource.
    ''' </summary>
    Function Clone() As IOrder
    Sub CopyProperties(ByVal oOrderSource As IOrder)

    ''' <summary>
    ''' FromBinary must read the same fields, types and order that ToBinary writes.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    Property AccountName() As String
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property UnderlyerSymbol() As String
    Property UnderlyerCountry() As String
    Property UnderlyerExchange() As String
    Property UnderlyerSymbolType() As enuSymbolType
    Property OptionContract() As IOption
    Property Periodicity() As enuPeriodicity
    Property Compression() As Short
    Property PriceFactor() As Double
    Property Margin() As Double
    ''' <summary>
    ''' Acknowledged, Submitted and OrderEvent are three separate status properties, and nothing
    ''' here keeps them consistent with each other.
    ''' </summary>
    Property Acknowledged() As Boolean
    Property Submitted() As Boolean
    Property BarSubmittedDate() As Date
    Property BarExecutedDate() As Date
    Property OrderClass() As enuOrderClass
    Property OrderAction() As enuOrderAction
    Property ExecutionDate() As Date
    Property ExecutionPrice() As Double
    Property OrderEvent() As enuOrderEvent
    Property OrderDate() As Date
    ''' <summary>
    ''' OrderNumber and Token are separate strings. IOrderCollection finds orders by number
    ''' through its default property and by token through OrderByToken.
    ''' </summary>
    Property OrderNumber() As String
    Property OrderType() As enuOrderType
    Property LastPrice() As Double
    Property Commission() As Double
    Property TrailOffset() As Double
    ''' <summary>
    ''' The quantities are Single, so values above 16,777,216 lose whole units.
    ''' </summary>
    Property Quantity() As Single
    Property QuantityFilledLast() As Single
    Property QuantityFilled() As Single
    Property QuantityRemaining() As Single
    Property QuantityInPosition() As Single
    Property Replaceable() As Boolean
    Property Route() As String
    Property LimitPrice() As Double
    Property StopPrice() As Double
    Property StopLossType() As Boolean
    Property TimeInForce() As enuTimeInForce
    Property TimeLimit() As Integer
    Property OrderAtTime() As Date
    Property Token() As String
    Property Message() As String

End Interface
#End Region

''' <summary>
''' Declares no members, so implementing it adds no obligations to a class.
''' </summary>
Public Interface IInstrumentOrder
End Interface

''' <summary>
''' Account, Symbol, Country, Exchange, SymbolType and Date form the key that
''' IOrderNotificationCollection uses. Periodicity and Compression are not part of it.
''' </summary>
<Guid("61855A3A-7CFF-429D-B946-B49E4AF3FE7C")>
Public Interface IOrderNotification
    Inherits IComparable

    ' Public interface for the IOrderNotification objects. An IOrderNotification is an object
    ' created for trackng special orders IE: Profit stop, preset loss exit, etc

    Property AccountName() As String
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property Periodicity() As enuPeriodicity
    Property Compression() As Short
    ''' <summary>
    ''' Date is bracketed because it is a Visual Basic keyword.
    ''' </summary>
    Property [Date]() As Date
    Property ProfitStopLevel() As Double
    Property LossStopLevel() As Double
    Property Acknowledged() As Boolean

End Interface

<Guid("97C330C9-BB11-4418-8710-DE26EA935E09")>
Public Interface IOrderNotificationCollection

    ' Public interface for the IOrderNotificationCollection object

#Region "IOrderNotificationCollection interface"
    ' IOrderNotificationCollection methods

    Sub ClearNotifications()
    ''' <summary>
    ''' Remove, Contains and the default property take the six key values one by one, while
    ''' AddNotification takes the whole object.
    ''' </summary>
    Sub RemoveNotification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date)
    Function ContainsNotification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date) As Boolean
    Sub AddNotification(ByVal oNotification As IOrderNotification)
    ''' <summary>
    ''' Returns an array rather than a generic List, so COM clients can use it.
    ''' </summary>
    Function NotificationsByAccount(ByVal sAccountName As String) As IOrderNotification()
    Default Property Notification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date) As IOrderNotification

    ReadOnly Property Notifications() As IOrderNotification()
    ReadOnly Property NumNotifications() As Integer
#End Region
End Interface

''' <summary>
''' Despite the notification name, every callback here receives an IOrder, not an
''' IOrderNotification.
''' </summary>
<Guid("215D94EA-9CEE-4DA1-9263-2C8F6D56EFF9")>
Public Interface IOrderNotificationEventsNotify
    ' An instance of this interface is used to recieve notifications when an order is set

    Sub OrderNotificationSubmitted(ByVal oOrder As IOrder)
    Sub OrderNotificationAcknowledged(ByVal oOrder As IOrder)
    Sub OrderNotificationRemoved(ByVal oOrder As IOrder)

    Sub OrderNotificationHistoryAdded(ByVal oOrder As IOrder)
    Sub OrderNotificationHistoryDeleted(ByVal oOrder As IOrder)

    ReadOnly Property Name() As String

End Interface

''' <summary>
''' OrderSubmissionError is the only callback that carries text in addition to the order.
''' </summary>
<Guid("9C14BAA8-6E77-49F7-8FBD-4D7D765FE187")>
Public Interface IOrderEventsNotify
    ' An instance of this interface is used to recieve notifications when an order is set

    Sub OrderSubmitted(ByVal oOrder As IOrder)
    Sub OrderAcknowledged(ByVal oOrder As IOrder)
    Sub OrderExecuted(ByVal oOrder As IOrder)
    Sub OrderExecuting(ByVal oOrder As IOrder)
    Sub OrderReplacePlaced(ByVal oOrder As IOrder)
    Sub OrderReplaceRejected(ByVal oOrder As IOrder)
    Sub OrderRemoved(ByVal oOrder As IOrder)

    Sub OrderSubmissionError(ByVal oOrder As IOrder, ByVal sError As String)

    Sub OrderHistoryAdded(ByVal oOrder As IOrder)
    Sub OrderHistoryRemoved(ByVal oOrder As IOrder)

    ReadOnly Property Name() As String

End Interface

#Region "IOrderSupport interface"
' IOrderSupport interface

' This interface defines the methods and properties used to support orders
' It is assumed that all accounts are linked to a paper or live data feed.
' This information can be used to determine what paper/live the account points to.

' Accounts are simply linked to a brokers data feed and can be used to advertise what
' order types, time-in-forces and routes that accounts support

' Orders are supported on a per account, per order type, order time-in-force basis.
' The supported order types, order actions and order time-in-force information is
' stored on a per account, per order type basis.

' Interface: IOrderSupport
'   Purpose: This interface defines the properties and methods needed
'            to support accounts, orders linked to the accounts and
'            order types supported by an account that have orders
'            placed on them.

' Interface INFO (After some re-thinking following the addition of a notion of transmission points):
'   With the addition of brokers who allow symbols, order types, time-in-forces and routes
'   to be specified in separate messages it has become apparent that symobl and order type/route/TIF
'   serve two distinct fucntions.  First order type/route/TIF information is restrictive.  Most
'   accounts/transmission points allow any number of symbols to be traded, but these accounts will
'   only trade a subset of the possible order types/routes/time-in-force combinations.  For example
'   a paper account will only support all, but it may not support all time-in-forces and there is little
'   incentive in filling up the order support collection with symbols since order types/routes/tifs are
'   mostly independent of symbol tye.  This is different then transmisiion point support.
'
'   So, with this in mind, account must now reflect a transmission point and the associated transmission
'   point defined by a brokerages device defination.  Brokerages with multiple transmission points will
'   have to register a support object for each transmission point regardless of its broker.  This may seem
'   redundent to earlier implementation of brokerage.  However, it is quite responsible to assume
'   that accounts not only have a broker, but a route as well.  Moving into multiple routes broker will
'   make this assumption true more often than not.
'
'   This interface will temporarity effect all desktop products.

<Guid("79613D19-E3BD-4ACD-B3BA-17F7FE6DCDBB")>
Public Interface IOrderSupport

    ' IOrderSupport methods

    ' The usage context for this method is that oAcctSupport at least does not exist.
    ' The user calling this method has prior knowledge that oAcctSupport does not exist.
    ' AddAccountSupport calls should only wrap the CreateNewAccountSupport() method calls
    Sub AddAccountSupport(ByVal sAccountName As String, ByVal dMargin As Double, ByVal dCurrentEquity As Double, ByVal dCurrentBuyingPower As Double, ByVal dStartingBalance As Double, ByVal dAllocated As Double)

    ' RemoveAccountSupport calls should only wrap the underlying Delete() method calls to remove
    ' an account support object.
    Sub RemoveAccountSupport(ByVal sAccountName As String)

    ' Get Account Support
    Function GetAccountName(ByVal nIndex As Integer) As String
    ''' <summary>
    ''' Passed ByRef, so the implementation may replace the array. Read it only after the call
    ''' returns.
    ''' </summary>
    Function GetAccountNames(ByRef asAccountNames As String()) As Integer
    ''' <summary>
    ''' The five ByRef outputs follow the same order as the AddAccountSupport parameters.
    ''' </summary>
    Sub GetAccountSupport(ByVal sAccountName As String, ByRef dMargin As Double, ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, ByRef dStartingBalance As Double, ByRef dAllocated As Double)
    ''' <summary>
    ''' nIndex ranges over the NumSupportedAccounts entries instead of naming the account.
    ''' </summary>
    Sub GetAccountSupportByIndex(ByVal nIndex As Integer, ByRef dMargin As Double, ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, ByRef dStartingBalance As Double, ByRef dAllocated As Double)

    ' SupportsOrderType = True means that the account connected to the account holder
    ' this property refers to supports placing orders that match the specified order
    ' type
    Function IsAccountSupported(ByVal sAccountName As String) As Boolean

    ' The following four properties/functions used in managing the
    ' order type collection. AddOrderType/RemoveOrderType are used
    ' The AddOrderType method extended from the original scheme
    ' to specify support for order actions, order routes and
    ' time in forces.  In addition the order type supports specifying guarantees
    ' for stop time triggered orders
    Sub AddOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal anOrderActions() As IOrder.enuOrderAction, ByVal asOrderRoutes() As String, ByVal anOrderTIFs() As IOrder.enuTimeInForce, ByVal bAllowTimeTrigger As Boolean)
    ''' <summary>
    ''' Order type support is keyed by the pair of symbol type and order type. No account name
    ''' appears in these calls, so order type support belongs to this support instance as a
    ''' whole.
    ''' </summary>
    Sub RemoveOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType)

    ' SupportsOrderType = True means that the account connected to the account holder
    ' this property refers to supports placing orders that match the specified order
    ' type
    Function IsOrderTypeSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) As Boolean
    ''' <summary>
    ''' Each of these checks takes the same symbol type and order type pair, plus the single
    ''' value being tested.
    ''' </summary>
    Function IsOrderActionSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal nOrderAction As IOrder.enuOrderAction) As Boolean
    Function IsOrderRouteSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal sOrderRoute As String) As Boolean
    Function IsOrderTIFSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal nOrderTIF As IOrder.enuTimeInForce) As Boolean
    Function IsTimeTriggerSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) As Boolean

    Function GetOrderType(ByVal nSymbolType As enuSymbolType, ByVal nIndex As Integer) As IOrder.enuOrderType
    Function GetOrderTypes(ByVal nSymbolType As enuSymbolType, ByRef anOrderTypes As IOrder.enuOrderType()) As Integer
    ''' <summary>
    ''' The ByRef outputs mirror the AddOrderTypeSupport parameters in the same order.
    ''' </summary>
    Sub GetOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByRef anOrderActions() As IOrder.enuOrderAction, ByRef asOrderRoutes() As String, ByRef anOrderTIFs() As IOrder.enuTimeInForce, ByRef bAllowTimeTrigger As Boolean)
    Sub GetOrderTypeSupportByIndex(ByVal nSymbolType As enuSymbolType, ByVal nIndex As Integer, ByRef anOrderActions() As IOrder.enuOrderAction, ByRef asOrderRoutes() As String, ByRef anOrderTIFs() As IOrder.enuTimeInForce, ByRef bAllowTimeTrigger As Boolean)

    ' Account supproet manager
    ReadOnly Property NumSupportedAccounts() As Integer

    ''' <summary>
    ''' As the default property, oSupport(nSymbolType) returns a count, not an order type. Use
    ''' GetOrderType or GetOrderTypes to read the entries.
    ''' </summary>
    Default ReadOnly Property NumSupportedOrderTypes(ByVal nSymbolType As enuSymbolType) As Integer

    ' Property to set/get the name of the default set of account, order type, order action, order time-in-force
    ' supports
    Property DefaultRoute() As String

    ' Property indicating whether this instance of the orders support global class
    ' is based on paper or live data.
    Property PaperBased() As Boolean

    ' Property indicating whether this instance of the orders support global class
    ' is based on all or none execution.
    Property AllorNone() As Boolean

    ' Property indicating the maximum leverage that can be used per transaction for
    ' this instance of the blotter
    Property MaxLeverage() As Single
End Interface
#End Region

#Region "IRoute colletion"

''' <summary>
''' IRoute
''' </summary>
''' <remarks>
''' Interface used to access the Orders Support routes.
''' 
''' InterfaceINFO (May change in the future.  With th advent of device monitoring, we may decide
''' to redefine the routing interface with device specific information.  This info will probably
''' reside in a Device List, class and therefore will not effect this schema.  Any device specific
''' information that should effect order class should be placed in support until future classing
''' changes are needed.
''' </remarks>
<Guid("C9152F81-CF74-4185-ADC2-1BF6E85FFA6B")>
Public Interface IRoute

    ' The following properties are used to confirm
    ' Allowable order types and time-in-force settings
    '
    ' Use these methods for confirming whether this route supports
    ' this Order Type and Time-in-force combination.
    Function IsAllowableOrderType(ByVal nOrderType As IOrder.enuOrderType) As Boolean
    ''' <summary>
    ''' These checks and the Allow* flags below are separate members, and nothing shown keeps
    ''' them in agreement.
    ''' </summary>
    Function IsAllowableTIF(ByVal nTimeInForce As IOrder.enuTimeInForce) As Boolean

    ' The following properties are used to confirm
    ' Allowable Time-in-force settings by a given route.
    ' These properties are here to confirm proper orders to fills
    ' profits for a given fill setting.

    ' Should be AllowIOC for marketable, AllowDay + AllowGTC = AllNonMarketable
    Property AllowDay() As Boolean
    Property AllowDayPlus() As Boolean          'not yet used by smart blotter; to be used in the future.
    Property AllowGTC() As Boolean
    Property AllowIOC() As Boolean

    Property AllowMarket() As Boolean
    Property AllowMOC() As Boolean
    Property AllowMOO() As Boolean

    ''' <summary>
    ''' Restricts the route by symbol type, whereas the other Allow* flags restrict it by order
    ''' type or time in force.
    ''' </summary>
    Property AllowOptions() As Boolean
    Property AllowFutures() As Boolean

    Property AllowPref() As Boolean
    Property AllowReplace() As Boolean

    Property AllowStop() As Boolean
    Property AllowStopLimit() As Boolean  ' add so that route can take care of which type of loss hit you get.

    Property AllowTimeTriggered() As Boolean

    ' Property signifying route supports trailing stops
    Property AllowTrailingStop() As Boolean

    ' Property designating that this is the default route
    Property DefaultRoute() As Boolean

    ' Name of the route
    Property Name() As String
End Interface


'
' IRouteCollection interfce
'
' This interface provides support linking brokerage names to routes.
'
<Guid("C87C949C-57F1-448D-9229-674DB0EEED38")>
Public Interface IRouteCollection

    Sub ClearRoutes()
    Sub RemoveRoute(ByVal sRouteName As String)
    Function ContainsRoute(ByVal sRouteName As String) As Boolean
    ''' <summary>
    ''' The route name is passed separately from oRoute, even though IRoute also has a Name
    ''' property.
    ''' </summary>
    Sub AddRoute(ByVal sRouteName As String, ByVal oRoute As IRoute)

    Default Property Route(ByVal sRouteName As String) As IRoute
    ''' <summary>
    ''' The name DefaultRoute means a different thing on each interface. Here it returns the
    ''' IRoute itself, IRoute.DefaultRoute is a Boolean flag, and IOrderSupport.DefaultRoute is
    ''' a route name string.
    ''' </summary>
    ReadOnly Property DefaultRoute() As IRoute
    ReadOnly Property Routes() As IRoute()
    ReadOnly Property NumRoutes() As Integer

End Interface

#End Region

<Guid("862AAE9B-6AB4-4889-B475-74968948A062")>
Public Interface IRTManagerEvents

    ''' <summary>
    ''' Connection results arrive as enuErrorCode values instead of exceptions.
    ''' </summary>
    Sub OnLogon(ByVal nErrCode As enuErrorCode)
    Sub OnDisconnect(ByVal nErrCode As enuErrorCode)
    Sub OnConnect()
    ''' <summary>
    ''' Symbols are identified by lSymbolHandle here, not by the symbol, country and exchange
    ''' key.
    ''' </summary>
    Sub OnSymbolError(ByVal lSymbolHandle As Integer, ByVal nErrCode As enuErrorCode)
    Sub OnStatusMessage(ByVal sMessage As String)
    Sub OnUserMessage(ByVal sMessage As String)
    Sub OnError(ByVal nErrCode As enuErrorCode, ByVal sErrDesc As String, ByVal sSource As String)
    ''' <summary>
    ''' nNumSeconds is in whole seconds.
    ''' </summary>
    Sub OnTimeSinceLastUpdate(ByVal nNumSeconds As Integer)
    ''' <summary>
    ''' Entry i of each array describes the same bar, and nNumRecs gives how many entries to
    ''' read. Prices are Single: 100000.01 is stored as 100000.0078125, because the spacing
    ''' between representable values near 100000 is 2^-7.
    ''' </summary>
    Sub OnDataChange(ByVal lSymbolHandle As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRecs As Integer, ByVal adDateTime() As Date, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal afOpenInt() As Single, ByVal bEndOfData As Boolean, ByVal bCorrection As Boolean)
    ''' <summary>
    ''' anFields and avValues are parallel arrays. The count is a Short, which caps one call at
    ''' 32,767 fields. Values arrive boxed as Object, so handlers must convert each one
    ''' according to its field.
    ''' </summary>
    Sub OnFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFields As Short, ByVal anFields() As enuField, ByVal avValues() As Object, ByVal bCorrection As Boolean)
    ''' <summary>
    ''' The count here is an Integer, unlike the Short count in OnFieldChange.
    ''' </summary>
    Sub OnMultiFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFieldChanges As Integer, ByVal atFieldChanges() As t_RTFieldChange)
    ''' <summary>
    ''' Identifies the corrected series by the full symbol key plus periodicity and compression,
    ''' not by a symbol handle.
    ''' </summary>
    Sub OnServerCorrection(ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

End Interface
