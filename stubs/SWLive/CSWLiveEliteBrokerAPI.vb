' A stand-in for the SWLive Elite Broker server and its client API (CSWLiveEliteBrokerAPI), which
' cannot be had here: an in-process broker. It keeps the accounts, orders and positions in memory,
' fills market orders at the last price of the program's data (the daily bars the data manager
' holds), keeps stop and limit orders working until a trade of the feed reaches them, and tells the
' client through its callbacks. Connect records the server address the client read from its
' settings; there is no network.
Option Strict On
Option Explicit On

Imports SWLiveBase
Imports VTBase70
Imports VTBrokerageUtility70

Public Class CSWLiveEliteBrokerAPI
    Implements IDisposable

    ''' <summary>
    ''' The country of the symbols the server trades when an order names none.
    ''' </summary>
    Private Const SERVER_COUNTRY As String = "US"
    Private Const PROGRESS_COMPLETE As Integer = 100

    ''' <summary>
    ''' Hands the feed's trades of the symbols with working orders to the server.
    ''' </summary>
    Private Class CTickWatch
        Implements IOTDataNotifyTicks

        Private ReadOnly moServer As CSWLiveEliteBrokerAPI

        Public Sub New(ByVal oServer As CSWLiveEliteBrokerAPI)
            moServer = oServer
        End Sub

        Public Sub NotifyTrades(ByVal oRTData As IOTRTData, ByRef afTicks() As Single, ByRef adTimes() As Date) Implements IOTDataNotifyTicks.NotifyTrades
            If afTicks Is Nothing OrElse afTicks.Length = 0 Then Exit Sub
            moServer.PriceReached(oRTData.Symbol, afTicks(afTicks.Length - 1))
        End Sub

        Public ReadOnly Property Name() As String Implements IOTDataNotifyTicks.Name
            Get
                Return "SWLive Elite Broker"
            End Get
        End Property
    End Class

    Private ReadOnly moClient As ISWLiveEliteBrokerAPIClient
    Private ReadOnly moOTUtility As IOTUtility
    Private ReadOnly moDataManager As IDataManager
    Private ReadOnly moTickWatch As CTickWatch
    Private ReadOnly moLock As New Object

    Private ReadOnly mcolAccounts As New Dictionary(Of Long, CSWLiveEliteAccount)
    Private ReadOnly mcolOpenOrders As New Dictionary(Of Long, CSWLiveEliteOrder)
    Private ReadOnly mcolHistOrders As New List(Of CSWLiveEliteOrder)
    ''' <summary>
    ''' Keyed by account ID and symbol (PositionKey).
    ''' </summary>
    Private ReadOnly mcolOpenPositions As New Dictionary(Of String, CSWLiveElitePosition)
    Private ReadOnly mcolHistPositions As New List(Of CSWLiveElitePosition)
    ''' <summary>
    ''' Tokens given out by GetOrderToken and not yet used by an order.
    ''' </summary>
    Private ReadOnly mcolTokens As New HashSet(Of String)
    ''' <summary>
    ''' The exchange of each symbol ordered, for the data lookups.
    ''' </summary>
    Private ReadOnly mcolExchanges As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Private mnLastID As Long
    Private msAddress As String
    Private msUserID As String
    Private mbConnected As Boolean

    ''' <summary>
    ''' oOTUtility resolves the symbols ordered, oDataManager gives their prices and trades.
    ''' </summary>
    Public Sub New(ByVal oClient As ISWLiveEliteBrokerAPIClient, ByVal oOTUtility As IOTUtility, ByVal oDataManager As IDataManager)
        moClient = oClient
        moOTUtility = oOTUtility
        moDataManager = oDataManager
        moTickWatch = New CTickWatch(Me)
    End Sub

    Public ReadOnly Property Connected() As Boolean
        Get
            Return mbConnected
        End Get
    End Property

    Public Function Connect(ByVal sAddress As String, ByVal sUserID As String, ByVal sPassword As String) As Boolean
        If String.IsNullOrEmpty(sAddress) Then Return Fail("No Elite Broker server address is set.")
        If String.IsNullOrEmpty(sUserID) OrElse String.IsNullOrEmpty(sPassword) Then Return Fail("A user ID and password are needed to log on.")

        msAddress = sAddress
        msUserID = sUserID
        mbConnected = True
        If Not moDataManager Is Nothing Then moDataManager.AddNotifyTicks(moTickWatch)
        moClient.Status(String.Format("{0} logged on at {1}", msUserID, msAddress))
        moClient.OperationInvoke(New Action(AddressOf moClient.Connected))
        Return True
    End Function

    Public Sub Disconnect()
        If Not mbConnected Then Exit Sub
        mbConnected = False
        If Not moDataManager Is Nothing Then moDataManager.RemoveNotifyTicks(moTickWatch)
        moClient.OperationInvoke(New Action(Of String)(AddressOf moClient.Disconnected), String.Format("Logged off from {0}", msAddress))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Disconnect()
    End Sub

#Region " Loads "

    Public Function GetAccounts() As Boolean
        If Not mbConnected Then Return NotConnected()
        Dim aoAccounts() As ISWLiveEliteAccount
        SyncLock moLock
            aoAccounts = mcolAccounts.Values.Select(Function(o) CType(o.Clone, ISWLiveEliteAccount)).ToArray
        End SyncLock
        moClient.GetAccountsProgress(PROGRESS_COMPLETE, aoAccounts, True)
        Return True
    End Function

    Public Function GetOpenOrders() As Boolean
        If Not mbConnected Then Return NotConnected()
        Dim aoOrders() As ISWLiveEliteOrder
        SyncLock moLock
            aoOrders = mcolOpenOrders.Values.Select(Function(o) CType(o.Clone, ISWLiveEliteOrder)).ToArray
        End SyncLock
        moClient.GetOpenOrdersProgress(PROGRESS_COMPLETE, aoOrders, True)
        Return True
    End Function

    Public Function GetHistoricalOrders() As Boolean
        If Not mbConnected Then Return NotConnected()
        Dim aoOrders() As ISWLiveEliteOrder
        SyncLock moLock
            aoOrders = mcolHistOrders.Select(Function(o) CType(o.Clone, ISWLiveEliteOrder)).ToArray
        End SyncLock
        moClient.GetHistoricalOrdersProgress(PROGRESS_COMPLETE, aoOrders, True)
        Return True
    End Function

    Public Function GetOpenPositions() As Boolean
        If Not mbConnected Then Return NotConnected()
        Dim aoPositions() As ISWLiveElitePosition
        SyncLock moLock
            aoPositions = mcolOpenPositions.Values.Select(Function(o) CType(o.Clone, ISWLiveElitePosition)).ToArray
        End SyncLock
        moClient.GetOpenPositionsProgress(PROGRESS_COMPLETE, aoPositions, True)
        Return True
    End Function

    Public Function GetHistoricalPositions() As Boolean
        If Not mbConnected Then Return NotConnected()
        Dim aoPositions() As ISWLiveElitePosition
        SyncLock moLock
            aoPositions = mcolHistPositions.Select(Function(o) CType(o.Clone, ISWLiveElitePosition)).ToArray
        End SyncLock
        moClient.GetHistoricalPositionsProgress(PROGRESS_COMPLETE, aoPositions, True)
        Return True
    End Function

#End Region

#Region " Accounts "

    ''' <summary>
    ''' Opens an account with the name, margin and cash given and fills in its ID, equity and
    ''' buying power. The name must be new.
    ''' </summary>
    Public Function CreateAccount(ByVal oAccount As ISWLiveEliteAccount) As Boolean
        If Not mbConnected Then Return NotConnected()
        If String.IsNullOrEmpty(oAccount.AccountName) Then Return Fail("An account needs a name.")

        SyncLock moLock
            If mcolAccounts.Values.Any(Function(o) String.Equals(o.AccountName, oAccount.AccountName, StringComparison.OrdinalIgnoreCase)) Then
                Return Fail(String.Format("An account named '{0}' exists already.", oAccount.AccountName))
            End If

            Dim oNew As New CSWLiveEliteAccount With {.ID = NextID(), .AccountName = oAccount.AccountName, .Margin = oAccount.Margin, .CurrentCash = oAccount.CurrentCash}
            mcolAccounts.Add(oNew.ID, oNew)
            Revalue(oNew)

            oAccount.ID = oNew.ID
            oAccount.CurrentEquity = oNew.CurrentEquity
            oAccount.CurrentBP = oNew.CurrentBP
            oAccount.LongPositionsValue = oNew.LongPositionsValue
            oAccount.ShortPositionsValue = oNew.ShortPositionsValue
        End SyncLock
        Return True
    End Function

    ''' <summary>
    ''' Closes the account: its working orders are cancelled and its positions dropped.
    ''' </summary>
    Public Function DeleteAccount(ByVal nAccountID As Long) As Boolean
        If Not mbConnected Then Return NotConnected()

        SyncLock moLock
            Dim oAccount As CSWLiveEliteAccount = Nothing
            If Not mcolAccounts.TryGetValue(nAccountID, oAccount) Then Return Fail(String.Format("There is no account {0}.", nAccountID))

            For Each oOrder As CSWLiveEliteOrder In mcolOpenOrders.Values.Where(Function(o) o.AccountID = nAccountID).ToList
                EndOrder(oOrder, IOrder.enuOrderEvent.enuOrderCanceled)
            Next
            For Each sKey As String In mcolOpenPositions.Where(Function(o) o.Key.StartsWith(nAccountID & "|")).Select(Function(o) o.Key).ToList
                mcolOpenPositions.Remove(sKey)
            Next
            mcolAccounts.Remove(nAccountID)
            moClient.OperationInvoke(New Action(Of ISWLiveEliteAccount)(AddressOf moClient.AccountRemoved), oAccount.Clone)
        End SyncLock
        Return True
    End Function

#End Region

#Region " Orders "

    Public Function GetOrderToken(ByRef sOrderToken As String) As Boolean
        If Not mbConnected Then Return NotConnected()
        sOrderToken = Guid.NewGuid.ToString("N")
        SyncLock moLock
            mcolTokens.Add(sOrderToken)
        End SyncLock
        Return True
    End Function

    ''' <summary>
    ''' Takes an order under a token from GetOrderToken. A market order fills at once at the last
    ''' price; a stop or limit order fills at once when the last price has reached it, else it
    ''' works until a trade reaches it.
    ''' </summary>
    Public Function PlaceOrder(ByVal oOrder As ISWLiveEliteOrder) As Boolean
        If Not mbConnected Then Return NotConnected()

        SyncLock moLock
            Dim oAccount As CSWLiveEliteAccount = Nothing
            Dim oSymbol As INSSymbol = Nothing
            Dim sCountry As String = If(String.IsNullOrEmpty(oOrder.SymbolObject.Country), SERVER_COUNTRY, oOrder.SymbolObject.Country)

            If Not mcolTokens.Contains(If(oOrder.OrderToken, "")) Then Return Fail("The order's token was not given out or is used already.")
            If Not mcolAccounts.TryGetValue(oOrder.AccountID, oAccount) Then Return Fail(String.Format("There is no account {0}.", oOrder.AccountID))
            If oOrder.OrderQuantity <= 0 Then Return Fail("The quantity must be above zero.")
            If Not moOTUtility.GetSymbolInfo(oOrder.SymbolObject.Symbol, sCountry, oSymbol) OrElse oSymbol Is Nothing Then
                Return Fail(String.Format("The symbol '{0}' is not traded here.", oOrder.SymbolObject.Symbol))
            End If
            mcolExchanges(oSymbol.Symbol) = oSymbol.Exchange

            Dim dPrice As Double = LastPrice(oSymbol.Symbol, oSymbol.Country, oSymbol.SymbolType)
            If COrderUtils.IsMarketOrder(oOrder.OrderType) AndAlso dPrice <= 0 Then
                Return Fail(String.Format("There is no price for '{0}' to fill the order at.", oSymbol.Symbol))
            End If
            mcolTokens.Remove(oOrder.OrderToken)

            Dim oNew As CSWLiveEliteOrder = CopyOrder(oOrder)
            oNew.ID = NextID()
            oNew.AccountName = oAccount.AccountName
            oNew.OrderDate = Now
            oNew.SymbolObject = New CSWLiveSymbol With {.Symbol = oSymbol.Symbol, .Country = oSymbol.Country, .SymbolType = oSymbol.SymbolType}
            oNew.OrderEvent = IOrder.enuOrderEvent.enuOrderAcknowleged
            TellOrder(oNew)
            ' Every order works before it fills, so the client sees it among its open orders first.
            oNew.OrderEvent = IOrder.enuOrderEvent.enuOrderLive
            mcolOpenOrders.Add(oNew.ID, oNew)
            TellOrder(oNew)

            If dPrice > 0 AndAlso Reached(oNew, dPrice) Then
                Fill(oNew, dPrice)
            ElseIf Not moDataManager Is Nothing Then
                moDataManager.NotifyTicks(oSymbol.Symbol, oSymbol.Country, oSymbol.Exchange, oSymbol.SymbolType, moTickWatch)
            End If
        End SyncLock
        Return True
    End Function

    Public Function CancelOrder(ByVal nOrderID As Long) As Boolean
        If Not mbConnected Then Return NotConnected()

        SyncLock moLock
            Dim oOrder As CSWLiveEliteOrder = Nothing
            If Not mcolOpenOrders.TryGetValue(nOrderID, oOrder) Then Return Fail(String.Format("Order {0} is not working.", nOrderID))
            EndOrder(oOrder, IOrder.enuOrderEvent.enuOrderCanceled)
        End SyncLock
        Return True
    End Function

    ''' <summary>
    ''' Cancels every working order of the account.
    ''' </summary>
    Public Function CancelOrders(ByVal nAccountID As Long) As Boolean
        If Not mbConnected Then Return NotConnected()

        SyncLock moLock
            If Not mcolAccounts.ContainsKey(nAccountID) Then Return Fail(String.Format("There is no account {0}.", nAccountID))
            For Each oOrder As CSWLiveEliteOrder In mcolOpenOrders.Values.Where(Function(o) o.AccountID = nAccountID).ToList
                EndOrder(oOrder, IOrder.enuOrderEvent.enuOrderCanceled)
            Next
        End SyncLock
        Return True
    End Function

    ''' <summary>
    ''' Gives a working order new stop and limit prices; a quantity of 0 keeps the quantity, and
    ''' the trigger time counts only with bTimeTrigger. The order fills at once when the last price
    ''' has reached its new prices.
    ''' </summary>
    Public Function ReplaceOrder(ByVal nOrderID As Long, ByVal dStopPrice As Double, ByVal dLimitPrice As Double, ByVal fQuantity As Single, ByVal bTimeTrigger As Boolean, ByVal dTriggerTime As Date) As Boolean
        If Not mbConnected Then Return NotConnected()

        SyncLock moLock
            Dim oOrder As CSWLiveEliteOrder = Nothing
            If Not mcolOpenOrders.TryGetValue(nOrderID, oOrder) Then Return Fail(String.Format("Order {0} is not working.", nOrderID))

            oOrder.OrderStopPrice = dStopPrice
            oOrder.OrderLimitPrice = dLimitPrice
            If fQuantity > 0 Then oOrder.OrderQuantity = fQuantity
            If bTimeTrigger Then oOrder.OrderTriggerTime = dTriggerTime
            TellOrder(oOrder)

            Dim dPrice As Double = LastPrice(oOrder.SymbolObject.Symbol, oOrder.SymbolObject.Country, oOrder.SymbolObject.SymbolType)
            If dPrice > 0 AndAlso Reached(oOrder, dPrice) Then Fill(oOrder, dPrice)
        End SyncLock
        Return True
    End Function

#End Region

#Region " Private "

    ''' <summary>
    ''' A trade of the symbol at dPrice: the working orders it reaches fill at that price.
    ''' </summary>
    Private Sub PriceReached(ByVal sSymbol As String, ByVal dPrice As Double)
        If Not mbConnected OrElse dPrice <= 0 Then Exit Sub

        SyncLock moLock
            For Each oOrder As CSWLiveEliteOrder In mcolOpenOrders.Values.ToList
                If String.Equals(oOrder.SymbolObject.Symbol, sSymbol, StringComparison.OrdinalIgnoreCase) AndAlso Reached(oOrder, dPrice) Then
                    Fill(oOrder, dPrice)
                End If
            Next
        End SyncLock
    End Sub

    ''' <summary>
    ''' Whether an order fills at dPrice: a market order always; a stop order once the price is at
    ''' or through its stop (up for a buy, down for a sale); a limit order while the price is at or
    ''' better than its limit; a stop limit order needs both.
    ''' </summary>
    Private Shared Function Reached(ByVal oOrder As CSWLiveEliteOrder, ByVal dPrice As Double) As Boolean
        Dim bBuy As Boolean = CBrokerUtility.ToPositionQuantity(1, oOrder.OrderAction) > 0

        If COrderUtils.IsMarketOrder(oOrder.OrderType) Then Return True
        If COrderUtils.IsStopOrder(oOrder.OrderType) Then
            If bBuy AndAlso dPrice < oOrder.OrderStopPrice Then Return False
            If Not bBuy AndAlso dPrice > oOrder.OrderStopPrice Then Return False
        End If
        If COrderUtils.IsLimitOrder(oOrder.OrderType) AndAlso oOrder.OrderLimitPrice > 0 Then
            If bBuy AndAlso dPrice > oOrder.OrderLimitPrice Then Return False
            If Not bBuy AndAlso dPrice < oOrder.OrderLimitPrice Then Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Fills the order at dPrice: the cash pays for it, the account's position in the symbol takes
    ''' it (at the average price while it grows; the profit of the part it closes is realized), a
    ''' position brought to nothing goes to the history.
    ''' </summary>
    Private Sub Fill(ByVal oOrder As CSWLiveEliteOrder, ByVal dPrice As Double)
        Dim oAccount As CSWLiveEliteAccount = mcolAccounts(oOrder.AccountID)
        Dim fSigned As Single = CBrokerUtility.ToPositionQuantity(oOrder.OrderQuantity, oOrder.OrderAction)
        Dim sKey As String = PositionKey(oOrder.AccountID, oOrder.SymbolObject.Symbol)
        Dim oPosition As CSWLiveElitePosition = Nothing

        oOrder.OrderExecutionDate = Now
        oOrder.OrderExecutionPrice = dPrice
        oOrder.OrderTotal = fSigned * dPrice
        oAccount.CurrentCash -= oOrder.OrderTotal

        If Not mcolOpenPositions.TryGetValue(sKey, oPosition) Then
            oPosition = New CSWLiveElitePosition With {.AccountName = oAccount.AccountName, .SymbolObject = oOrder.SymbolObject,
                                                       .Periodicity = oOrder.Periodicity, .Compression = oOrder.Compression, .EntryDate = Now}
            mcolOpenPositions.Add(sKey, oPosition)
        End If

        Dim fBefore As Single = oPosition.CloseableQuantity
        Dim fAfter As Single = fBefore + fSigned
        If fBefore = 0 OrElse Math.Sign(fBefore) = Math.Sign(fSigned) Then
            oPosition.EntryPrice = (oPosition.EntryPrice * Math.Abs(fBefore) + dPrice * Math.Abs(fSigned)) / Math.Abs(fAfter)
        Else
            oPosition.RealizedPL += (dPrice - oPosition.EntryPrice) * Math.Min(Math.Abs(fSigned), Math.Abs(fBefore)) * Math.Sign(fBefore)
            If fAfter <> 0 AndAlso Math.Sign(fAfter) <> Math.Sign(fBefore) Then
                oPosition.EntryPrice = dPrice
                oPosition.EntryDate = Now
            End If
        End If
        oPosition.CloseableQuantity = fAfter
        oPosition.LastPrice = dPrice
        oPosition.CurrentPL = (dPrice - oPosition.EntryPrice) * fAfter
        oPosition.Transactions.Add(oOrder.Clone)
        If fAfter = 0 Then
            oPosition.ExitDate = Now
            oPosition.ExitPrice = dPrice
            mcolOpenPositions.Remove(sKey)
            mcolHistPositions.Add(oPosition)
        End If

        EndOrder(oOrder, IOrder.enuOrderEvent.enuOrderExecuted)
        Revalue(oAccount)
        moClient.OperationInvoke(New Action(Of ISWLiveElitePosition)(AddressOf moClient.PositionUpdated), oPosition.Clone)
        moClient.OperationInvoke(New Action(Of ISWLiveEliteAccount)(AddressOf moClient.AccountUpdated), oAccount.Clone)
    End Sub

    ''' <summary>
    ''' The order leaves the working orders with its final event and goes to the history; the
    ''' feed's trades of its symbol stop when no order works on it.
    ''' </summary>
    Private Sub EndOrder(ByVal oOrder As CSWLiveEliteOrder, ByVal nEvent As IOrder.enuOrderEvent)
        oOrder.OrderEvent = nEvent
        mcolOpenOrders.Remove(oOrder.ID)
        mcolHistOrders.Add(oOrder)
        TellOrder(oOrder)

        With oOrder.SymbolObject
            If Not moDataManager Is Nothing AndAlso mcolExchanges.ContainsKey(.Symbol) AndAlso
               Not mcolOpenOrders.Values.Any(Function(o) String.Equals(o.SymbolObject.Symbol, .Symbol, StringComparison.OrdinalIgnoreCase)) Then
                moDataManager.UnNotifyTicks(.Symbol, .Country, mcolExchanges(.Symbol), .SymbolType, moTickWatch)
            End If
        End With
    End Sub

    ''' <summary>
    ''' The account's positions valued at their last prices: equity is cash plus longs less shorts;
    ''' buying power is the equity times the leverage its margin gives (margin is the part of a
    ''' position's value the account puts up; 0, or 1 and above, gives none) less what the
    ''' positions take.
    ''' </summary>
    Private Sub Revalue(ByVal oAccount As CSWLiveEliteAccount)
        Dim dLong As Double
        Dim dShort As Double

        For Each oPosition As CSWLiveElitePosition In mcolOpenPositions.Values
            If oPosition.AccountName = oAccount.AccountName Then
                If oPosition.CloseableQuantity > 0 Then dLong += oPosition.CloseableQuantity * oPosition.LastPrice
                If oPosition.CloseableQuantity < 0 Then dShort -= oPosition.CloseableQuantity * oPosition.LastPrice
            End If
        Next
        oAccount.LongPositionsValue = dLong
        oAccount.ShortPositionsValue = dShort
        oAccount.CurrentEquity = oAccount.CurrentCash + dLong - dShort
        oAccount.CurrentBP = oAccount.CurrentEquity * If(oAccount.Margin > 0 AndAlso oAccount.Margin < 1, 1 / oAccount.Margin, 1) - dLong - dShort
    End Sub

    ''' <summary>
    ''' The close of the symbol's last daily bar in the program's data; 0 when it has none.
    ''' </summary>
    Private Function LastPrice(ByVal sSymbol As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Double
        Dim sExchange As String = Nothing
        If moDataManager Is Nothing OrElse Not mcolExchanges.TryGetValue(sSymbol, sExchange) Then Return 0

        Dim oDP As CNSDPBase = moDataManager.GetDP(sSymbol, sCountry, sExchange, nSymbolType, enuPeriodicity.enuPeriodDaily, 1)
        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return 0
        Return oDP.Close(oDP.NumRec - 1)
    End Function

    Private Sub TellOrder(ByVal oOrder As CSWLiveEliteOrder)
        moClient.OperationInvoke(New Action(Of ISWLiveEliteOrder)(AddressOf moClient.OrderUpdated), oOrder.Clone)
    End Sub

    Private Shared Function CopyOrder(ByVal oOrder As ISWLiveEliteOrder) As CSWLiveEliteOrder
        Return New CSWLiveEliteOrder With {.OrderToken = oOrder.OrderToken, .AccountID = oOrder.AccountID, .Periodicity = oOrder.Periodicity,
                                           .Compression = oOrder.Compression, .OrderAction = oOrder.OrderAction, .OrderType = oOrder.OrderType,
                                           .OrderTIF = oOrder.OrderTIF, .OrderQuantity = oOrder.OrderQuantity, .OrderStopPrice = oOrder.OrderStopPrice,
                                           .OrderLimitPrice = oOrder.OrderLimitPrice, .OrderTrailOffset = oOrder.OrderTrailOffset,
                                           .OrderTriggerTime = oOrder.OrderTriggerTime, .OrderMessage = oOrder.OrderMessage}
    End Function

    Private Shared Function PositionKey(ByVal nAccountID As Long, ByVal sSymbol As String) As String
        Return nAccountID & "|" & sSymbol.ToUpperInvariant
    End Function

    Private Function NextID() As Long
        mnLastID += 1
        Return mnLastID
    End Function

    Private Function NotConnected() As Boolean
        Return Fail("Not connected to the Elite Broker server.")
    End Function

    ''' <summary>
    ''' Tells the client why the call fails; False.
    ''' </summary>
    Private Function Fail(ByVal sError As String) As Boolean
        moClient.Error(sError)
        Return False
    End Function

#End Region

End Class
