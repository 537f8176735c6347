' Declares the brokerage facade: broker and account listing and defaults, account creation,
' deletion and reset, trade plan creation and closing, and queries for orders, positions, trade
' plans and their counts. Most calls name a broker and an account, and per-symbol calls add the
' symbol, country, exchange and symbol type key. Each call that takes sError returns Boolean and
' can place a message in that ByRef string for the caller to read.
Imports System.Runtime.InteropServices

<Guid("1A240F9A-62BF-46A0-9CA9-AD5C70037134")> Public Interface INSBrokerage
	''' <summary>
	''' The array is ByRef so the implementation can allocate or resize it and the caller receives
	''' the new array; the other list-returning calls below follow the same pattern.
	''' </summary>
	Function BrokerList(ByRef asBrokers() As String) As Integer
	Function SetDefaultBroker(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean
	Function BrokerageDBPath() As String
	Function Connected(ByVal sBroker As String) As Boolean
	''' <summary>
	''' The three close calls widen in scope: one symbol, every plan in one account, then every
	''' plan.
	''' </summary>
	Function CloseTradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
	Function CloseAllTradePlansInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
	Function CloseAllTradePlans(ByRef sError As String) As Boolean
	Function CreateTradePlan(ByVal sBroker As String, _
	  ByVal sTemplate As String, _
	  ByVal sAccountName As String, _
	  ByVal sSymbol As String, _
	  ByVal sCountry As String, _
	  ByVal nOrderAction As IOrder.enuOrderAction, _
	  ByVal fQuantity As Single, _
	  ByRef sError As String) As Boolean
	''' <summary>
	''' Same parameters as CreateTradePlan except that fQuantity is absent.
	''' </summary>
	Function CreateTradePlanEx(ByVal sBroker As String, _
	  ByVal sTemplate As String, _
	  ByVal sAccountName As String, _
	  ByVal sSymbol As String, _
	  ByVal sCountry As String, _
	  ByVal nOrderAction As IOrder.enuOrderAction, _
	  ByRef sError As String) As Boolean
	Function Account(ByVal sBroker As String, ByVal sAccountName As String) As IAccount
	''' <summary>
	''' tCommissions is ByRef, so the implementation can replace the ICommissions object the caller
	''' holds.
	''' </summary>
	Function AddAccount(ByVal sBroker As String, _
	  ByVal sAccountName As String, _
	  ByVal sAccountNumber As String, _
	  ByVal dCash As Double, _
	  ByRef tCommissions As ICommissions, _
	  ByVal dMargin As Double, _
	  ByVal bDefaultAccount As Boolean, _
	  ByRef sError As String) As Boolean
	Function DeleteAccount(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean
	Function ResetAccount(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean
	Function OpenOrders(ByVal sBroker As String, _
	  ByVal sAccountName As String, _
	  ByVal sSymbol As String, _
	  ByVal sCountry As String, _
	  ByVal sExchange As String, _
	  ByVal nSymbolType As enuSymbolType, _
	  ByRef aoOpenOrders() As IOrder) As Integer
	''' <summary>
	''' Returns the IPositionManager for one symbol key in one broker account, rather than a list.
	''' </summary>
	Function OpenPosition(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IPositionManager
	Function ActiveTradeplan(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
	Function ActiveTradeplanSymbols(ByVal sBroker As String, _
	  ByVal sAccountName As String, _
	  ByRef asSymbols() As String, _
	  ByRef asCountries() As String, _
	  ByRef asExchanges() As String, _
	  ByRef anSymbolTypes() As enuSymbolType) As Integer
	Function AccountNames(ByVal sBroker As String, ByRef asAccountNames() As String) As Integer
	Function OpenPositionSymbols(ByVal sBroker As String, _
	  ByVal sAccountName As String, _
	  ByRef asSymbols() As String, _
	  ByRef asCountries() As String, _
	  ByRef asExchanges() As String, _
	  ByRef anSymbolTypes() As enuSymbolType) As Integer
	Function OpenOrderSymbols(ByVal sBroker As String, _
	  ByVal sAccountName As String, _
	  ByRef asSymbols() As String, _
	  ByRef asCountries() As String, _
	  ByRef asExchanges() As String, _
	  ByRef anSymbolTypes() As enuSymbolType) As Integer
	''' <summary>
	''' The Num* counts take only broker and account, with no symbol parameters, so none of them can
	''' be narrowed to one symbol.
	''' </summary>
	Function NumActiveTradeplans(ByVal sBroker As String, ByVal sAccountName As String) As Integer
	Function NumOpenPositions(ByVal sBroker As String, ByVal sAccountName As String) As Integer
	Function NumOpenOrders(ByVal sBroker As String, ByVal sAccountName As String) As Integer
	Function NumPositionsLong(ByVal sBroker As String, ByVal sAccountName As String) As Integer
	Function NumPositionsActive(ByVal sBroker As String, ByVal sAccountName As String) As Integer
	Function NumPositionsPending(ByVal sBroker As String, ByVal sAccountName As String) As Integer
	Function DefaultAccount(ByVal sBroker As String) As String
	Function DefaultRoute(ByVal sBroker As String) As String
	Sub ShowPositions(ByVal sBroker As String)
	''' <summary>
	''' Takes periodicity and compression besides the symbol key, unlike ActiveTradeplan, and
	''' returns the state structure rather than an ITradePlan object.
	''' </summary>
	Function TradeplanState(ByVal sBroker As String, _
	  ByVal sAccountName As String, _
	  ByVal sSymbol As String, _
	  ByVal sCountry As String, _
	  ByVal sExchange As String, _
	  ByVal nSymbolType As enuSymbolType, _
	  ByVal nPeriodicity As enuPeriodicity, _
	  ByVal nCompression As Short) As ITradePlan.TypeTradePlanState
	''' <summary>
	''' Read-only here, so callers cannot assign the current broker through this interface.
	''' </summary>
	ReadOnly Property CurrentBroker() As String
End Interface
