' Runs trade plans at the broker. SetupTradePlan binds a plan to a symbol's data and bar setting,
' or ApplyTradePlanToPosition builds one from a position already held. StartTradePlan puts the
' plan into moActiveCache, and ProcessPlan advances it by testing the current step's conditions
' and handing each order to ProcessOrder, which places, re-prices or replaces it through moClient.
' After the start, ProcessPlan runs through ProcessSymbolPlan on each new bar (ProcessTradePlans),
' on trades (NotifyTrades, marshalled through moThreadSych when needed) and on analysis votes
' (NotifyVote), while broker order and position events go to UpdateTradePlanFromOrder and
' UpdateTradePlanFromPosition. moActiveCache, keyed by symbol, country, exchange and symbol type,
' is the state these paths share. Options such as the default quantity are read from the brokerage
' INI table through a CIni that each reader opens and disposes itself.
Option Strict Off
Option Explicit On

Imports VTUtility70.modUtility
Imports stdole
Imports VTBase70.modMain
Imports VTBase70.modLocalize
Imports VTBase70
Imports VTBrokerageUtility70
Imports VTBrokerageUI70
Imports VTVBA70
Imports VTBase70.IOrder.enuOrderAction
Imports C1.Win.C1TrueDBGrid
Imports VTUtility70

Partial Public Class CTradePlanManager
	Implements ITradePlanManager, IOrderEventsNotify, IPositionEventsNotify, IOTDataNotifyTicks, INSAnalyzeNotify
	
    ''' <summary>
    ''' Places, re-prices or converts one plan order. It returns True when the order is already
    ''' filled, a market-TTO order has just been marked, a replace went out or is already pending, a
    ''' submitted order needs no replace, or moClient.PlaceOrder accepted a new order. It returns
    ''' False without client or data, for an out-of-range nStepStartRec, without an option contract,
    ''' for a fixed order already submitted, for a submitted order no longer open at the broker, or
    ''' after a failed cancel or placement.
    ''' </summary>
    Private Function ProcessOrder(ByVal sAccountName As String, ByVal fInitialQuantity As Single, ByVal nStepStartRec As Integer, ByVal dRecentOrderLevel As Double, ByVal dCurrentClose As Double, ByVal nCurrentRec As Integer, ByVal bLossType As Boolean, ByVal bCancelExisting As Boolean, ByVal nNextStep As Integer, ByVal oTPOrder As ITradePlanOrder, ByVal oDP As CNSDPBase) As Boolean

        Dim eOrderAction() As IOrder.enuOrderAction
        Dim eOrderTIF() As IOrder.enuTimeInForce
        Dim sOrderRoute() As String
        Dim bSymbolOverride As Boolean
        Dim oOption As IOption
        Dim nPriorOrderEvent As IOrder.enuOrderEvent
        Dim order As IBrokerClient.TypePlaceOrderDetails
        Dim sSymbol As String
        Dim eSymbolType As enuSymbolType
        Dim oPosMgr As IPositionManager
        Dim oPos As IPosition
        Dim oOrder As IOrder
        Dim oCIni As CIni
        Dim bIgnorePaperWarnings As Boolean

        ' Every early Exit Function below therefore reports False unless it has set the result
        ' first.
        ProcessOrder = False

        If moClient Is Nothing Then Exit Function
        If oDP Is Nothing OrElse oDP.NumRec <= 0 Then Exit Function

        'check if Order is filled or triggered for symbol override...
        If oTPOrder.OrderFilled Then
            ' A filled order needs nothing more and counts as done.
            ProcessOrder = True
            Exit Function
        ElseIf oTPOrder.OrderSubmitted Then
            ' A submitted order goes on only if its level can move (virtual-dependent or an
            ' adjustable type) or it is a market-TTO order; any other submitted order keeps its
            ' broker price and the call returns False.
            If Not (COrderUtils.IsVirtualDependent(oTPOrder) OrElse COrderUtils.IsAdjustable(oTPOrder.OrderType) OrElse oTPOrder.OrderType = IOrder.enuOrderType.enuMarketTTO) Then Exit Function
        End If

        '-----------verify that the processing record, analysis record and last record
        '-----------are valid or return true and exit.............(state: possibly recoverable)
        If (nStepStartRec < 0 Or nStepStartRec > oDP.NumRec - 1) Then Exit Function

        ' A market-TTO order is not sent on its first visit: it is only marked submitted with the
        ' current bar's date, and a later bar turns it into a plain market order in the submitted
        ' branch further down.
        If (oTPOrder.OrderType = IOrder.enuOrderType.enuMarketTTO) AndAlso Not oTPOrder.OrderSubmitted Then
            oTPOrder.OrderSubmitted = True
            oTPOrder.DateSubmitted = oDP.Date(nCurrentRec)
            Return True
        End If

        ' Option orders resolve their contract once, from the data at nCurrentRec, and keep it on
        ' the order, so later calls reuse that contract even after the underlying price moves;
        ' without a contract no order goes out.
        If oTPOrder.OrderClass = IOrder.enuOrderClass.enuCall OrElse oTPOrder.OrderClass = IOrder.enuOrderClass.enuPut Then
            If oTPOrder.OptionContract Is Nothing Then
                oOption = oTPOrder.GetOptionContract(oDP, nCurrentRec)
                If Not oOption Is Nothing Then
                    oTPOrder.OptionContract = oOption
                Else
                    Exit Function 'Params.NotAvailable or error obtaining symbol
                End If
            Else
                oOption = oTPOrder.OptionContract
            End If
        End If

        ' The traded symbol and the position manager follow the order class: legs A and B of a
        ' spread use the pair's first and second data, while options trade their own contract but
        ' look up positions under the underlying symbol of oDP. Case Else reads oOption, which the
        ' block above sets for calls and puts.
        Select Case oTPOrder.OrderClass

            Case IOrder.enuOrderClass.enuStockFuture

                sSymbol = oDP.Symbol
                eSymbolType = oDP.SymbolType
                oPosMgr = moClient.OpenPositionCollection.Position(sAccountName, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)

            Case IOrder.enuOrderClass.enuSpreadA

                sSymbol = oDP.PairDP1.Symbol
                eSymbolType = oDP.PairDP1.SymbolType
                oPosMgr = moClient.OpenPositionCollection.Position(sAccountName, oDP.PairDP1.Symbol, oDP.PairDP1.Country, oDP.PairDP1.Exchange, oDP.PairDP1.SymbolType)

            Case IOrder.enuOrderClass.enuSpreadB

                sSymbol = oDP.PairDP2.Symbol
                eSymbolType = oDP.PairDP2.SymbolType
                oPosMgr = moClient.OpenPositionCollection.Position(sAccountName, oDP.PairDP2.Symbol, oDP.PairDP2.Country, oDP.PairDP2.Exchange, oDP.PairDP2.SymbolType)

            Case Else

                sSymbol = oOption.Symbol
                eSymbolType = enuSymbolType.enuSymbolTypeOption
                oPosMgr = moClient.OpenPositionCollection.Position(sAccountName, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)

        End Select

        ' For calls and puts the request carries the underlying symbol, with the contract in
        ' OptionContract; other classes send the symbol chosen above.
        bSymbolOverride = (oTPOrder.OrderClass = IOrder.enuOrderClass.enuCall OrElse oTPOrder.OrderClass = IOrder.enuOrderClass.enuPut)

        If bSymbolOverride Then
            order.sSymbol = oDP.Symbol
        Else
            order.sSymbol = sSymbol
        End If
        order.sAccountName = sAccountName
        order.OptionContract = oOption
        order.nPeriodicity = oDP.Periodicity
        order.nCompression = oDP.Compression
        order.nOrderAction = oTPOrder.OrderAction
        order.nOrderType = oTPOrder.OrderType
        order.nOrderTIF = oTPOrder.OrderTIF
        order.sOrderRoute = oTPOrder.OrderRoute
        order.bStopLoss = bLossType
        order.bAllOrNone = oTPOrder.AllorNone
        order.bTimeTrigger = oTPOrder.TriggerAtTime
        order.dTriggerTime = oTPOrder.TriggerTime

        ' GetOrderLevels works out the request's price levels into order from the plan order, the
        ' step's start record, the recent order level and the current close; both the replace path
        ' and the place path below use them.
        COrderUtils.GetOrderLevels(oTPOrder, oDP, nStepStartRec, dRecentOrderLevel, dCurrentClose, order)

        'Order is submitted and just replace...
        If oTPOrder.OrderSubmitted Then
            ' A submitted order is replaced only while the broker still lists it as open. A
            ' market-TTO order skips that check because the marking step above sent nothing to the
            ' broker. A listed order that is gone returns False.
            If (oTPOrder.OrderType = IOrder.enuOrderType.enuMarketTTO OrElse moClient.OpenOrderCollection.ContainsOrder(oTPOrder.OrderNumber)) Then
                ' COrderUtils.ReplaceOrder decides whether the new levels call for a replace; when
                ' a replace is already pending the event stays enuOrderReplacePlaced and no second
                ' request is sent.
                If COrderUtils.ReplaceOrder(oTPOrder, order, oDP.TickSize, dCurrentClose) Then
                    If oTPOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderReplacePlaced Then
                        ProcessOrder = True
                        Exit Function
                    Else
                        'save previous event for restoring if replacement fails....
                        nPriorOrderEvent = oTPOrder.OrderEvent
                        ' The event becomes enuOrderReplacePlaced before the broker call. If
                        ' moClient.ReplaceOrder reports failure it returns to the saved value, and
                        ' the result is True either way.
                        oTPOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderReplacePlaced
                        'if replace fails after submission reset to previous state
                        If Not moClient.ReplaceOrder(oTPOrder.OrderNumber, order, Nothing) Then
                            oTPOrder.OrderEvent = nPriorOrderEvent
                        End If
                        ProcessOrder = True
                        Exit Function
                    End If
                Else
                    If (oTPOrder.OrderType = IOrder.enuOrderType.enuMarketTTO) Then
                        ' On a bar later than the marking bar, the TTO order becomes a market
                        ' order. It takes the first time in force the broker supports for market
                        ' orders on this symbol type, gets the bar's open as its stop price and
                        ' falls through to be placed as new; on the marking bar nothing is sent.
                        If oDP.Date(nCurrentRec) > oTPOrder.DateSubmitted Then
                            Call moClient.OrderSupport.GetOrderTypeSupport(oDP.SymbolType, IOrder.enuOrderType.enuMarket, eOrderAction, sOrderRoute, eOrderTIF, False)
                            oTPOrder.OrderType = IOrder.enuOrderType.enuMarket
                            oTPOrder.OrderTIF = eOrderTIF(0)
                            oTPOrder.OrderSubmitted = False
                            order.nOrderType = IOrder.enuOrderType.enuMarket
                            order.nOrderTIF = oTPOrder.OrderTIF
                            order.dStopPrice = oDP.Open(nCurrentRec)
                        Else
                            Return True
                        End If
                    Else
                        ' A submitted order whose levels need no replace is left working.
                        Return True
                    End If
                End If
            Else
                Return False
            End If
        End If

        'Order doesn't exist must place new order...

        If Not order.OptionContract Is Nothing Then
            ' Quantity is a percentage of the plan's initial quantity, truncated by Fix and, for
            ' options, divided by the contract unit: 1,000 at 25% gives 250 shares, or Fix(250 /
            ' 100) = 2 contracts with a unit of 100.
            order.fQuantity = Fix(fInitialQuantity * (oTPOrder.QuantityPercent / 100) / order.OptionContract.Unit)
        Else
            order.fQuantity = Fix(fInitialQuantity * (oTPOrder.QuantityPercent / 100))
        End If

        ' A NextStep of 0 ends the plan in ProcessPlan, so the size is set to the open position's
        ' absolute quantity, e.g. 80 for a position of -80 when the percentage gave 50. Without an
        ' open position the computed size stands.
        If nNextStep = 0 AndAlso Not oPosMgr Is Nothing Then
            oPos = oPosMgr.Position(sSymbol, eSymbolType)
            If Not oPos Is Nothing AndAlso order.fQuantity <> Math.Abs(oPos.AggregateQuantity) Then
                order.fQuantity = Math.Abs(oPos.AggregateQuantity)
            End If
        End If

        ' For orders with fixed levels, the computed stop and limit prices are stored back as
        ' absolute offsets (unit None), the form EnsureActualPriceUnit treats as an actual price,
        ' so the order keeps those levels on later calls.
        If Not COrderUtils.IsVirtualDependent(oTPOrder) Then

            If COrderUtils.IsStopOrder(oTPOrder.OrderType) Then
                oTPOrder.StopOffsetUnit = IOrder.enuOffsetUnit.enuOffsetUnitNone
                oTPOrder.StopOffset = order.dStopPrice
            End If
            If COrderUtils.IsLimitOrder(oTPOrder.OrderType) Then
                oTPOrder.LimitOffsetUnit = IOrder.enuOffsetUnit.enuOffsetUnitNone
                oTPOrder.LimitOffset = order.dLimitPrice
            End If

        End If

        ' bCancelExisting first clears the account's orders on this symbol, and a failed cancel
        ' places nothing; both callers here pass False.
        If bCancelExisting Then
            If Not moClient.CancelOrders(sAccountName, sSymbol, oDP.Country, oDP.Exchange, eSymbolType, "") Then
                ProcessOrder = False
                Exit Function
            End If
        End If

        ' The progress text is shown only during the broker call and is cleared right after it,
        ' whatever the outcome.
        goProcess.ProcessMajor = TL("Placing '%1' order for '%2'.", COrderUtils.OrderTypeToString(order.nOrderType), order.sSymbol)
        ' OrderSubmitted takes PlaceOrder's result. The token is read from msOrderToken of the
        ' concrete CTradePlanOrder, so DirectCast throws InvalidCastException for any other
        ' ITradePlanOrder implementation.
        oTPOrder.OrderSubmitted = moClient.PlaceOrder(order, DirectCast(oTPOrder, CTradePlanOrder).msOrderToken)
        goProcess.ProcessMajor = ""

        ' OrderError marks a failed placement, and ProcessPlan skips orders that carry it.
        oTPOrder.OrderError = Not oTPOrder.OrderSubmitted

        If oTPOrder.OrderError Then
            CLogUtils.LogIt(String.Format("{0}, {1}: Trade Plan order failed (Action: {2}, Type: {3}, TIF: {4}, Quantity: {5}, Token: {6})", oDP.Symbol, oDP.Exchange, COrderUtils.OrderActionToString(oTPOrder.OrderAction), COrderUtils.OrderTypeToString(oTPOrder.OrderType), COrderUtils.OrderTIFToString(oTPOrder.OrderTIF), order.fQuantity, oTPOrder.OrderToken), CLogUtils.enuLogFrequency.EveryTime)
            ' A COrder copy of the failed request is built only to report it through
            ' moOTUtility.OrderSubmissionError.
            oOrder = New COrder
            oOrder.Symbol = oDP.Symbol
            oOrder.Country = oDP.Country
            oOrder.Exchange = oDP.Exchange
            oOrder.SymbolType = oDP.SymbolType
            oOrder.OptionContract = order.OptionContract
            oOrder.Periodicity = order.nPeriodicity
            oOrder.Compression = order.nCompression
            oOrder.OrderAction = order.nOrderAction
            oOrder.OrderType = order.nOrderType
            oOrder.TimeInForce = order.nOrderTIF
            oOrder.Route = order.sOrderRoute
            oOrder.StopPrice = order.dStopPrice
            oOrder.LimitPrice = order.dLimitPrice
            oOrder.TrailOffset = order.dTrailOffset
            moOTUtility.OrderSubmissionError(oOrder, TL("Processing order for '%1' failed for reason: '%2'.", oDP.Symbol, oTPOrder.OrderToken))
            ' Only paper clients can suppress the alert, through the ignore-paper-warnings option;
            ' for any other client bIgnorePaperWarnings stays False and the alert is shown.
            If moClient.PaperBased Then
                oCIni = New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
                bIgnorePaperWarnings = oCIni.LoadData(INI_SECTION_OPTIONS, INI_ITEM_IGNORE_PAPER_WARNINGS, False)
                oCIni.Dispose()
            End If
            If Not bIgnorePaperWarnings Then
                With New frmAlert
                    .ShowAlert(TL("Processing Order Failed!"), TL("Processing Trade Plan Order for '%1' failed for reason: '%2'.", oDP.Symbol, oTPOrder.OrderToken), 60)
                End With
            End If
        Else
            CLogUtils.LogIt(String.Format("{0}, {1}: Trade Plan order submitted (Action: {2}, Type: {3}, TIF: {4}, Quantity: {5}, Token: {6})", oDP.Symbol, oDP.Exchange, COrderUtils.OrderActionToString(oTPOrder.OrderAction), COrderUtils.OrderTypeToString(oTPOrder.OrderType), COrderUtils.OrderTIFToString(oTPOrder.OrderTIF), order.fQuantity, oTPOrder.OrderToken), CLogUtils.enuLogFrequency.EveryTime)
        End If
        ProcessOrder = oTPOrder.OrderSubmitted

    End Function
	
    ''' <summary>
    ''' Clears the broker identity, prices and submit and fill state of a plan order, so ProcessPlan
    ''' places it again when its step is revisited; both dates return to 1/1/1970.
    ''' </summary>
    Private Sub ResetOrder(ByVal oOrder As ITradePlanOrder)

        oOrder.OrderToken = ""
        oOrder.OrderNumber = ""
        oOrder.SubmittedPrice = 0
        oOrder.ExecutedPrice = 0
        oOrder.OrderFilled = False
        oOrder.OrderSubmitted = False
        oOrder.DateSubmitted = #1/1/1970#
        oOrder.DateExecuted = #1/1/1970#

    End Sub

	''' <summary>
	''' Puts an adjusted level back into the offset from AdjustedOffset: stop and trailing orders
	''' take it in every case, limit orders only when bStopPrice is False, so an order whose type
	''' counts as both limit and stop keeps its limit offset when bStopPrice is True.
	''' </summary>
	Private Sub RevertAdjustedLevels(ByVal oOrder As ITradePlanOrder, ByVal bStopPrice As Boolean)

        If COrderUtils.IsLimitOrder(oOrder.OrderType) And Not bStopPrice Then
            oOrder.LimitOffset = oOrder.AdjustedOffset
        End If
        If COrderUtils.IsStopOrder(oOrder.OrderType) OrElse COrderUtils.IsTrailingOrder(oOrder.OrderType) Then
            oOrder.StopOffset = oOrder.AdjustedOffset
        End If

    End Sub
	
    ''' <summary>
    ''' Prepares a new plan for oDP before it is started. It copies the symbol and bar setting,
    ''' builds spread legs, applies the stop-market option, translates the plan, picks the default
    ''' account, applies a dragged entry price and fills unset price levels. nCurrentRec returns the
    ''' last bar's record and nOrderAction the side chosen by dragging.
    ''' </summary>
    Private Sub SetupTradePlan(ByVal oTradePlan As ITradePlan, ByVal oDP As CNSDPBase, ByVal bDragging As Boolean, ByVal dEntryPrice As Double, ByRef nOrderAction As IOrder.enuOrderAction, ByRef nCurrentRec As Integer)

        Dim bStopMarkConvert As Boolean
        Dim dLastClose As Double
        Dim dLastDate As Date
        Dim oCIni As CIni
        Dim oCondition As ITradeCondition
        Dim oOrder As ITradePlanOrder

        ' An empty plan or empty data is left unchanged.
        If oTradePlan Is Nothing OrElse oTradePlan.NumSteps <= 0 OrElse oDP Is Nothing OrElse oDP.NumRec <= 0 Then Exit Sub

        With oTradePlan
            .Symbol = oDP.Symbol
            .Country = oDP.Country
            .Exchange = oDP.Exchange
            .SymbolType = oDP.SymbolType
            .Periodicity = oDP.Periodicity
            .Compression = oDP.Compression
            .TPExchange = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).Exchange
        End With

        ' CreateSpreadPlan runs before the last-bar check, so the spread setup happens even when
        ' no bar is found.
        CreateSpreadPlan(oTradePlan, False)

        moDataManager.GetLastBarInfo(oDP, nCurrentRec, dLastDate, dLastClose)

        ' Without a last bar the plan keeps its symbol settings, but none of the later steps run:
        ' no conversion, translation, account, entry price or initial quantity.
        If nCurrentRec < 0 Then Exit Sub

        'Check if we need to replace Stop Loss Limit with Stop Market...
        oCIni = New CIni(CDBUtils.BrokerageDBPath(), CDBUtils.INITableName())
        bStopMarkConvert = oCIni.LoadData(INI_SECTION_OPTIONS, INI_ITEM_STOP_MARKET_CONVERT, False)
        oCIni.Dispose()
        ' The conversion touches only a first step with exactly one condition, which must be
        ' virtual and hold exactly one order; that order becomes a stop-market order.
        If bStopMarkConvert Then
            If oTradePlan.Steps(0).NumConditions = 1 Then
                oCondition = oTradePlan.Steps(0).Conditions(0)
                If oCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual AndAlso oCondition.Orders.Count = 1 Then
                    oOrder = oCondition.Orders(0)
                    oOrder.OrderType = IOrder.enuOrderType.enuStopMarket
                End If
            End If
        End If

        ' TranslatePlan runs after the conversion, so it sees the stop-market type.
        TranslatePlan(oTradePlan)

        ' The default account is taken only when the client has one; otherwise AccountName keeps
        ' its value.
        If Not moClient Is Nothing AndAlso Not moClient.DefaultAccount Is Nothing Then
            oTradePlan.AccountName = moClient.DefaultAccount.AccountName
        End If

        ' oOrder is set only in the conversion branch, so a dragged entry applies only when that
        ' option is on and that single order exists. Above the last close a stop order buys and a
        ' limit order sells at the entry; below it the sides swap; at the close nothing changes.
        ' E.g. close 50, entry 52: buy stop at 52.
        If Not oOrder Is Nothing Then
            If bDragging Then
                If dEntryPrice > dLastClose Then
                    'Go long (or Sell to Close/ Cover).....
                    If COrderUtils.IsStopOrder(oOrder.OrderType) Then
                        nOrderAction = IOrder.enuOrderAction.enuBuy
                        oOrder.StopOffset = dEntryPrice
                        oOrder.StopOffsetUnit = IOrder.enuOffsetUnit.enuOffsetUnitNone
                    ElseIf COrderUtils.IsLimitOrder(oOrder.OrderType) Then
                        nOrderAction = IOrder.enuOrderAction.enuSell
                        oOrder.LimitOffset = dEntryPrice
                        oOrder.LimitOffsetUnit = IOrder.enuOffsetUnit.enuOffsetUnitNone
                    End If
                ElseIf dEntryPrice < dLastClose Then
                    If COrderUtils.IsStopOrder(oOrder.OrderType) Then
                        'Go short (or Sell to Open/Buy to Open).....
                        nOrderAction = IOrder.enuOrderAction.enuSell
                        oOrder.StopOffset = dEntryPrice
                        oOrder.StopOffsetUnit = IOrder.enuOffsetUnit.enuOffsetUnitNone
                    ElseIf COrderUtils.IsLimitOrder(oOrder.OrderType) Then
                        nOrderAction = IOrder.enuOrderAction.enuBuy
                        oOrder.LimitOffset = dEntryPrice
                        oOrder.LimitOffsetUnit = IOrder.enuOffsetUnit.enuOffsetUnitNone
                    End If
                End If
            End If
        End If
        'set unset actual price levels to the last close
        Call EnsureActualPriceUnit(oTradePlan, dLastClose)

        oCIni = New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
        ' InitialQuantity comes from the Default Quantity item of the Trade Plan Settings section,
        ' with 100 passed as the default.
        oTradePlan.InitialQuantity = oCIni.LoadData("Trade Plan Settings", "Default Quantity", 100.0F)
        oCIni.Dispose()

    End Sub
	
	''' <summary>
	''' Starts a plan, or takes over a running one when bLiveEdit marks an edit of it, as
	''' moActiveCache decides. The plan is then cached, a trade update is sent, its VBA is compiled,
	''' tick notices are requested and ProcessPlan runs once at the last close.
	''' </summary>
	Private Sub StartTradePlan(ByVal oTradePlan As ITradePlan, ByVal bLiveEdit As Boolean)

        Dim dtLastDate As Date
        Dim dLastClose As Double
        Dim nLongTradeID As Long
        Dim nRecent As Short
        Dim nCurrentRec As Integer
        Dim nTemplateTarget As ITradePlanTemplate.enuTemplateTarget
        Dim sError As String
        Dim ePeriod As enuPeriodicity
        Dim bOverwrite As Boolean

        Dim oDP As CNSDPBase

        Dim sCacheSymbol As String
        Dim sCacheCountry As String
        Dim sCacheExchange As String
        Dim eCacheSymbolType As enuSymbolType
        Dim oCacheTP As ITradePlan

        With oTradePlan
            sCacheSymbol = .Symbol
            sCacheCountry = .Country
            sCacheExchange = .Exchange
            eCacheSymbolType = .SymbolType
            ePeriod = .Periodicity
            nRecent = .Compression
        End With

        ' A cached plan for the same symbol is the running one being edited. The edit replaces it
        ' only if that plan is still on the same step and not completed; the edit then inherits
        ' its StartDate and is saved, and the old entry is removed so the Add below holds the
        ' edit.
        If moActiveCache.Contains(sCacheSymbol, sCacheCountry, sCacheExchange, eCacheSymbolType) Then

            oCacheTP = moActiveCache.GetPlan(sCacheSymbol, sCacheCountry, sCacheExchange, eCacheSymbolType)

            If oCacheTP.CurrentStep = oTradePlan.CurrentStep And Not oCacheTP.Completed Then

                oTradePlan.Started = True
                oTradePlan.StartDate = oCacheTP.StartDate
                UpdateTradePlan(moClient.Name, oTradePlan)
                moActiveCache.Remove(sCacheSymbol, sCacheCountry, sCacheExchange, eCacheSymbolType)

            Else

                MsgBox(TL("The trade plan you were editing has advanced while changes were being made.") & vbCrLf & TL("The changes you have made cannot be saved due to the advance made."), MsgBoxStyle.ApplicationModal + MsgBoxStyle.OkOnly + MsgBoxStyle.Information, TL("Trade Plan Submission Failure"))
                Exit Sub
            End If
        Else
            ' With no cached plan, a live edit is dropped, which the message treats as the plan
            ' having completed; a fresh start begins unstarted.
            If bLiveEdit Then
                MsgBox(TL("The trade plan you were editing has completed while changes were being made.") & vbCrLf & TL("The changes you have made cannot be submitted."), MsgBoxStyle.ApplicationModal + MsgBoxStyle.OkOnly + MsgBoxStyle.Information, TL("Trade Plan Submission Failure"))
                Exit Sub
            End If
            oTradePlan.Started = False
        End If


        ' The plan is cached before processing, so trade, bar and vote notices find it from here
        ' on.
        moActiveCache.Add(sCacheSymbol, sCacheCountry, sCacheExchange, eCacheSymbolType, oTradePlan)
        nTemplateTarget = oTradePlan.TemplateTarget

        ' When no trade ID exists (negative), the update is sent with the new-trade flag set.
        nLongTradeID = GetTradeID(oTradePlan.AccountName, oTradePlan.Symbol, oTradePlan.Country, oTradePlan.Exchange, oTradePlan.SymbolType)
        TransmitTradeUpdate(oTradePlan.AccountName, oTradePlan.Symbol, oTradePlan.Country, oTradePlan.Exchange, oTradePlan.SymbolType, Nothing, Nothing, (nLongTradeID < 0))

        ' A VBA compile error is only reported; the plan still starts.
        If Not CVBAUtils.CompilePlan(moOTUtility.Mode, oTradePlan, sError) Then MsgBox(TL("A compiler error was encountered with your VBA Script: '%1'", sError), MsgBoxStyle.Information, TL("VBA Compiler Error"))

        oTradePlan.Started = True

        ' Registers this manager for trades of the symbol, which then arrive in NotifyTrades.
        moDataManager.NotifyTicks(sCacheSymbol, sCacheCountry, sCacheExchange, eCacheSymbolType, CType(Me, IOTDataNotifyTicks))
        oDP = moDataManager.GetDP(sCacheSymbol, sCacheCountry, sCacheExchange, eCacheSymbolType, ePeriod, nRecent)

        Call moDataManager.GetLastBarInfo(oDP, nCurrentRec, dtLastDate, dLastClose)

        CLogUtils.LogIt(String.Format("{0}, {1}: Trade Plan Started", sCacheSymbol, sCacheExchange), CLogUtils.enuLogFrequency.EveryTime)

        ' The first pass runs at once at the last bar's close, without waiting for the next bar or
        ' trade.
        ProcessPlan(oTradePlan, oDP, dLastClose)

    End Sub
	
    ''' <summary>
    ''' Places orders outside the plan's steps at the last bar: the current record is the step
    ''' start, with no recent order level, no stop-loss flag, no cancel and a next step of 1, so
    ''' their size is not matched to the open position. ProcessOrder's results are not checked.
    ''' </summary>
    Private Sub SubmitExternalOrders(ByVal oTradePlan As ITradePlan, ByVal listExternalOrders As List(Of ITradePlanOrder))

        Dim dtLastDate As Date
        Dim oOrder As ITradePlanOrder
        Dim dLastClose As Double
        Dim oDP As CNSDPBase
        Dim nCurrentRec As Integer

        ' A missing or empty list, or missing data, places nothing.
        If listExternalOrders Is Nothing OrElse listExternalOrders.Count <= 0 Then Exit Sub

        oDP = moDataManager.GetDP(oTradePlan.Symbol, oTradePlan.Country, oTradePlan.Exchange, oTradePlan.SymbolType, oTradePlan.Periodicity, oTradePlan.Compression)

        If oDP Is Nothing OrElse oDP.NumRec <= 0 Then Exit Sub

        Call moDataManager.GetLastBarInfo(oDP, nCurrentRec, dtLastDate, dLastClose)

        For Each oOrder In listExternalOrders
            ProcessOrder(oTradePlan.AccountName, oTradePlan.InitialQuantity, nCurrentRec, 0, dLastClose, nCurrentRec, False, False, 1, oOrder, oDP)
        Next

    End Sub
	
    ''' <summary>
    ''' Gives every stop or limit order that uses actual prices (offset unit None) but has no
    ''' positive level the last close, e.g. a stop offset of 0 becomes 101.25 when the last close is
    ''' 101.25; set levels and relative offsets stay as they are. Both checks run, so a type counted
    ''' as both stop and limit can have both levels filled.
    ''' </summary>
    Private Sub EnsureActualPriceUnit(ByRef oTradePlan As ITradePlan, ByVal dLastClose As Double)

        Dim oOrder As ITradePlanOrder
        Dim oCondition As ITradeCondition
        Dim oStep As ITradeStep

        For Each oStep In oTradePlan.Steps
            For Each oCondition In oStep.Conditions
                For Each oOrder In oCondition.Orders
                    If COrderUtils.IsStopOrder(oOrder.OrderType) AndAlso oOrder.StopOffsetUnit = IOrder.enuOffsetUnit.enuOffsetUnitNone AndAlso oOrder.StopOffset <= 0 Then oOrder.StopOffset = dLastClose
                    If COrderUtils.IsLimitOrder(oOrder.OrderType) AndAlso oOrder.LimitOffsetUnit = IOrder.enuOffsetUnit.enuOffsetUnitNone AndAlso oOrder.LimitOffset <= 0 Then oOrder.LimitOffset = dLastClose
                Next
            Next
        Next

    End Sub
	
	''' <summary>
	''' Builds a running plan from the plan's template for a position already held, provided no plan
	''' for the symbol is cached and the plan has not started. The long or short template plan is
	''' taken, step 0 is recorded as done with filled market orders matching the positions, and the
	''' plan goes on at step 1. oTradePlan is replaced through ByRef and bApplied set True;
	''' otherwise both keep their values.
	''' </summary>
	Private Sub ApplyTradePlanToPosition(ByVal oDP As CNSDPBase, ByRef oTradePlan As ITradePlan, ByRef bApplied As Boolean)

        Dim dtTradeStartDate As Date
        Dim fQty As Single
        Dim fMaxQty As Single
        Dim nRecent As Short
        Dim nLegNum As Integer
        Dim ePeriod As enuPeriodicity
        Dim nLastRec As Integer
        Dim oErrorCondition As ITradeCondition
        Dim oErrorStep As ITradeStep
        Dim oPosMgr As IPositionManager
        Dim oPos As IPosition
        Dim oTemplate As ITradePlanTemplate
        Dim oErrorOrder As ITradePlanOrder

        If oTradePlan Is Nothing OrElse oTradePlan.NumSteps <= 0 Then Exit Sub

        ' A cached plan is already running for the symbol, so the position is left to it.
        If moActiveCache.Contains(oTradePlan.Symbol, oTradePlan.Country, oTradePlan.Exchange, oTradePlan.SymbolType) Then Exit Sub

        ' The trade start date is the date of the record GetLastRec finds; without a record
        ' nothing is applied.
        nLastRec = CTradePlanUtils.GetLastRec(oDP)

        If nLastRec < 0 Then Exit Sub

        dtTradeStartDate = oDP.Date(nLastRec)

        If Not oTradePlan.Started Then
            oPosMgr = moClient.OpenPositionCollection.Position(oTradePlan.AccountName, oTradePlan.Symbol, oTradePlan.Country, oTradePlan.Exchange, oTradePlan.SymbolType)
            If Not oPosMgr Is Nothing AndAlso oPosMgr.NumActive > 0 Then
                ePeriod = oTradePlan.Periodicity
                nRecent = oTradePlan.Compression
                oTemplate = TradePlanTemplate(oTradePlan.TradePlanBase)

                ' fMaxQty is the largest absolute position size, options counted in underlying
                ' units: 300 shares and -2 contracts of unit 100 give 300 and 200, so 300. It
                ' becomes the plan's initial quantity and the base of every leg's percentage.
                For Each oPos In oPosMgr.Positions
                    fQty = Math.Abs(oPos.AggregateQuantity)
                    If fQty = 0 Then Continue For
                    If oPos.SymbolType = enuSymbolType.enuSymbolTypeOption Then fQty *= oPos.OptionContract.Unit
                    If fQty > fMaxQty Then
                        fMaxQty = fQty
                    End If
                Next

                ' With only zero-size positions there is nothing to apply.
                If fMaxQty = 0 Then Exit Sub

                ' The side with the larger absolute position value picks the template's long plan;
                ' a tie takes the short plan.
                If Math.Abs(oPosMgr.LongPositionsValue(moOTUtility, moDataManager)) > Math.Abs(oPosMgr.ShortPositionsValue(moOTUtility, moDataManager)) Then
                    oTradePlan = oTemplate.LongPlan
                Else
                    oTradePlan = oTemplate.ShortPlan
                End If

                ' The template plan takes the position's identity and the original plan's bar
                ' setting, and starts at step 1 with the last bar's date.
                With oTradePlan
                    .AccountName = oPosMgr.AccountName
                    .Symbol = oPosMgr.Symbol
                    .Country = oPosMgr.Country
                    .Exchange = oPosMgr.Exchange
                    .SymbolType = oPosMgr.SymbolType
                    .Periodicity = ePeriod
                    .Compression = nRecent
                    .TPExchange = oDP.TradePeriod(ePeriod, nRecent).Exchange
                    .CurrentStep = 1
                    .InitialQuantity = fMaxQty
                    .Started = True
                    .StartDate = dtTradeStartDate
                End With

                With oTradePlan.Steps(0)
                    .Started = True
                    .StartDate = dtTradeStartDate
                    .Completed = True
                    .CompletedDate = dtTradeStartDate
                End With

                ' Condition 0 of step 0 is rebuilt from the positions after its old orders are
                ' cleared, so the template's first step must have a condition.
                With oTradePlan.Steps(0).Conditions(0)

                    .Orders.Clear()

                    For Each oPos In oPosMgr.Positions

                        fQty = oPos.AggregateQuantity

                        If fQty = 0 Then Continue For

                        oErrorOrder = New CTradePlanOrder

                        If oPos.SymbolType = enuSymbolType.enuSymbolTypeOption Then
                            oErrorOrder.OrderClass = TIIf(oPos.OptionContract.Call, IOrder.enuOrderClass.enuCall, IOrder.enuOrderClass.enuPut)
                            oErrorOrder.OptionContract = oPos.OptionContract
                        Else
                            oErrorOrder.OrderClass = IOrder.enuOrderClass.enuStockFuture
                        End If

                        ' A negative aggregate or closeable quantity makes the leg a sell.
                        If oPos.AggregateQuantity < 0 Or oPos.CloseableQuantity < 0 Then
                            oErrorOrder.OrderAction = IOrder.enuOrderAction.enuSell
                        Else
                            oErrorOrder.OrderAction = IOrder.enuOrderAction.enuBuy
                        End If

                        ' The percentage is relative to fMaxQty in underlying units: with fMaxQty
                        ' 300, 300 shares give 100% and -2 contracts of unit 100 give about
                        ' 66.67%.
                        If oPos.SymbolType = enuSymbolType.enuSymbolTypeOption Then
                            oErrorOrder.QuantityPercent = Math.Abs(fQty * oPos.OptionContract.Unit / fMaxQty * 100)
                        Else
                            oErrorOrder.QuantityPercent = Math.Abs(fQty / fMaxQty * 100)
                        End If
                        oErrorOrder.Quantity = Math.Abs(fQty)
                        ' Each leg is recorded as a market order already submitted and filled at
                        ' the position's entry price on the start date, so ProcessOrder returns at
                        ' once for it.
                        oErrorOrder.OrderType = IOrder.enuOrderType.enuMarket
                        oErrorOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderExecuted
                        oErrorOrder.OrderRoute = COrderUtils.DefaultRoute
                        oErrorOrder.OrderSubmitted = True
                        oErrorOrder.DateSubmitted = dtTradeStartDate
                        oErrorOrder.OrderFilled = True
                        oErrorOrder.DateExecuted = dtTradeStartDate
                        oErrorOrder.ExecutedPrice = oPos.EntryPrice
                        ' LegIDs count from 0 in position order, and CopyLegInfo runs after the
                        ' order joins the condition.
                        oErrorOrder.LegID = nLegNum

                        .Orders.Add(oErrorOrder)
                        Call oTradePlan.CopyLegInfo(oErrorOrder)
                        nLegNum += 1
                    Next
                End With

                ' Marking condition 0 satisfied records step 0 as met; IdentifyLegs and
                ' TranslatePlan then run on the rebuilt plan.
                oTradePlan.Steps(0).Conditions(0).Satisfied = True
                oTradePlan.Steps(0).Conditions(0).DateSatisfied = dtTradeStartDate

                oTradePlan.IdentifyLegs()

                Call TranslatePlan(oTradePlan)

                bApplied = True

            End If
        End If

    End Sub
    ''' <summary>
    ''' When oRS is on a record, loads the template stored in its TradePlanData field with no symbol
    ''' details, stock type and daily bars, then writes it straight back through TemplateToBinary
    ''' between Edit and Update, so the field holds what TemplateToBinary produces. The reader is
    ''' closed after the update; at EOF nothing happens.
    ''' </summary>
    Private Sub EnsureTemplate(ByVal oRS As dao.Recordset, ByVal sTemplateName As String)
        If oRS.EOF = False Then
            Dim oT As ITradePlanTemplate
            Dim br As System.IO.BinaryReader

            oT = New CTradePlanTemplate

            br = CDBUtils.ReadBinaryData(oRS.Fields("TradePlanData"))

            oT.FromBinary("", "", "", "", enuSymbolType.enuSymbolTypeStock, enuPeriodicity.enuPeriodDaily, 0, "", mcolAllStops, moOTUtility, br)

            oRS.Edit()
            TemplateToBinary(oT, oRS.Fields("TradePlanData"))
            oRS.Update()

            br.Close()
            br = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Advances a started plan at the last bar. The current step's conditions are tested in order:
    ''' an order condition places its orders at once and is met when one of them fills; a virtual
    ''' condition is met when its stop is hit at dLastClose (or its VBA rule holds) and then places
    ''' its orders (orders riding the stop's level are placed at once), and when it has orders it is
    ''' met once one of them fills. The first met condition completes the step, the step's other
    ''' working orders are cancelled and the condition's NextStep starts and is processed at once;
    ''' a NextStep of 0 (the only earlier step a condition may name) or outside the plan completes it.
    ''' </summary>
    Private Sub ProcessPlan(ByVal oTradePlan As ITradePlan, ByVal oDP As CNSDPBase, ByVal dLastClose As Double)

        Dim nCurrentRec As Integer
        Dim dLastDate As Date
        Dim dBarClose As Double
        Dim nStepStartRec As Integer
        Dim dRecentOrderLevel As Double
        Dim aoPositions() As CPositionInfo
        Dim oStep As ITradeStep
        Dim oCondition As ITradeCondition
        Dim oMetCondition As ITradeCondition
        Dim oTPOrder As ITradePlanOrder
        Dim nCondition As Integer
        Dim bVirtual As Boolean
        Dim bHit As Boolean
        Dim nExitRec As Integer
        Dim dCurrentLevel As Double
        Dim dNextLevel As Double
        Dim fThreshold As Single
        Dim bActive As Boolean
        Dim nActiveBar As Integer
        Dim sError As String = String.Empty
        Dim nPass As Integer

        ' Nothing runs while the manager is being disposed or has no client, for a plan that is
        ' not running, or without data.
        If mbDisposing OrElse moClient Is Nothing Then Exit Sub
        If oTradePlan Is Nothing OrElse Not oTradePlan.Started OrElse oTradePlan.Completed OrElse oTradePlan.NumSteps <= 0 Then Exit Sub
        If oDP Is Nothing OrElse oDP.NumRec <= 0 Then Exit Sub

        moDataManager.GetLastBarInfo(oDP, nCurrentRec, dLastDate, dBarClose)
        If nCurrentRec < 0 Then Exit Sub
        ' A dLastClose of 0 or less, as bar and vote notices pass, becomes the last bar's close;
        ' trades pass their last price.
        If dLastClose <= 0 Then dLastClose = dBarClose

        ' Each pass completes a step at most, so a plan looping back to a step met on the same price
        ' stops after as many passes as it has steps.
        For nPass = 1 To oTradePlan.NumSteps
            ' Steps are indexed directly by CurrentStep.
            oStep = oTradePlan.Steps(oTradePlan.CurrentStep)
            ' A step seen for the first time gets a start date from DetermineStepStartDate for the
            ' trading period and the last bar's date; a revisited step is reset below so that it
            ' gets a new one.
            If Not oStep.Started Then
                oStep.Started = True
                oStep.StartDate = DetermineStepStartDate(oDP.TradePeriod(oDP.Periodicity, oDP.Compression), dLastDate)
            End If
            ' The step's start record anchors the levels; if its date is not found, the current
            ' record is used.
            nStepStartRec = COrderUtils.FindRecordByDate(oDP, oStep.StartDate)
            If nStepStartRec < 0 Then nStepStartRec = nCurrentRec
            dRecentOrderLevel = oTradePlan.GetRecentOrderLevel(oTradePlan.UnderlyerLegID, oDP, nCurrentRec)
            aoPositions = GetPositionInfo(oTradePlan, oDP)
            oMetCondition = Nothing

            For nCondition = 0 To oStep.NumConditions - 1
                oCondition = oStep.Conditions(nCondition)
                bVirtual = (oCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual OrElse
                            oCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth)

                ' A virtual condition is tested only until it is met; ConditionMet then stays
                ' True, even if price moves back, until the step is reset. The stop test is used
                ' when a stop is set, otherwise the VBA rule; with neither, testing does not meet
                ' it.
                If bVirtual AndAlso Not oCondition.ConditionMet Then
                    bHit = False
                    If oCondition.Stop IsNot Nothing Then
                        ' TestTickStop tests at dLastClose and, among other outputs, returns the
                        ' stop's current and next levels, which are kept on the condition for
                        ' orders riding the stop.
                        bHit = oCondition.TestTickStop(oDP, moOTUtility.IndicatorLib, oTradePlan.LongSide, nStepStartRec, dRecentOrderLevel,
                                                       dLastClose, Nothing, Nothing, aoPositions, nExitRec, dCurrentLevel, dNextLevel,
                                                       fThreshold, bActive, nActiveBar)
                        oCondition.CurrentLevel = dCurrentLevel
                        oCondition.NextLevel = dNextLevel
                    ElseIf Len(oCondition.VBARule) > 0 Then
                        bHit = oCondition.TestVBA(oDP, moOTUtility.IndicatorLib, moOTUtility.Mode, oTradePlan.CurrentStep, nCondition,
                                                  nStepStartRec, Nothing, Nothing, nExitRec)
                    End If
                    oCondition.ConditionMet = bHit
                End If

                ' Orders go out once their condition allows it; ProcessOrder leaves filled and
                ' fixed submitted orders as they are and re-prices the others.
                For Each oTPOrder In oCondition.Orders
                    ' Orders riding the stop take its current level as their price.
                    If oCondition.CurrentLevel > 0 Then
                        If oTPOrder.StopOffsetUnit = IOrder.enuOffsetUnit.enuOffsetVirtualLevel Then oTPOrder.StopOffset = oCondition.CurrentLevel
                        If oTPOrder.LimitOffsetUnit = IOrder.enuOffsetUnit.enuOffsetVirtualLevel Then oTPOrder.LimitOffset = oCondition.CurrentLevel
                    End If
                    ' Order conditions, which are not virtual, send their orders at once; virtual
                    ' ones wait until they are met, except for virtual-dependent orders. bVirtual
                    ' goes in as bLossType and NextStep as nNextStep, so a NextStep of 0 sizes the
                    ' orders to the open position.
                    If Not bVirtual OrElse oCondition.ConditionMet OrElse COrderUtils.IsVirtualDependent(oTPOrder) Then
                        If Not oTPOrder.OrderError Then
                            ProcessOrder(oTradePlan.AccountName, oTradePlan.InitialQuantity, nStepStartRec, dRecentOrderLevel, dLastClose,
                                         nCurrentRec, bVirtual, False, oCondition.NextStep, oTPOrder, oDP)
                        End If
                    End If
                Next

                ' A virtual condition without orders is met when it is hit; otherwise a condition
                ' is met once it has an executed order. The first met condition ends the scan, so
                ' later conditions are neither tested nor placed in this pass.
                If (bVirtual AndAlso oCondition.ConditionMet AndAlso oCondition.Orders.Count = 0) OrElse
                   oCondition.ExecutedOrders.Count > 0 Then
                    oMetCondition = oCondition
                    Exit For
                End If
            Next

            ' With no condition met, the plan stays on this step and only the processed date is
            ' saved.
            If oMetCondition Is Nothing Then Exit For

            oMetCondition.Satisfied = True
            oMetCondition.DateSatisfied = dLastDate
            oStep.Completed = True
            oStep.CompletedDate = dLastDate
            ' The step's other conditions lose their working orders.
            For Each oCondition In oStep.Conditions
                If oCondition IsNot oMetCondition Then
                    For Each oTPOrder In oCondition.Orders
                        ' Only orders that reached the broker and are not filled are cancelled; an
                        ' error left in sError does not stop the step from completing.
                        If oTPOrder.OrderSubmitted AndAlso Not oTPOrder.OrderFilled AndAlso Len(oTPOrder.OrderNumber) > 0 Then
                            moClient.CancelOrder(oTPOrder.OrderNumber, sError)
                        End If
                    Next
                End If
            Next
            CLogUtils.LogIt(String.Format("{0}, {1}: Trade Plan step {2} completed, next step {3}", oTradePlan.Symbol, oTradePlan.Exchange,
                                          oTradePlan.CurrentStep, oMetCondition.NextStep), CLogUtils.enuLogFrequency.EveryTime)

            oTradePlan.PreviousStep = oTradePlan.CurrentStep
            ' The plan completes when NextStep is 0 or less, past the last step, or the current
            ' step itself: with 3 steps at step 1, NextStep 2 moves on while 3 or 1 completes.
            ' Completion returns without the save at the end of this method.
            If oMetCondition.NextStep <= 0 OrElse oMetCondition.NextStep >= oTradePlan.NumSteps OrElse
               oMetCondition.NextStep = oTradePlan.CurrentStep Then
                CompleteTradePlan(oTradePlan, Nothing, dLastDate, False)
                Exit Sub
            End If
            oTradePlan.CurrentStep = oMetCondition.NextStep
            ' A step the plan comes back to starts afresh, with its orders to be placed again.
            oStep = oTradePlan.Steps(oTradePlan.CurrentStep)
            ' Only a step already started is reset; a fresh step is set up by the next pass.
            If oStep.Started Then
                oStep.Started = False
                oStep.Completed = False
                For Each oCondition In oStep.Conditions
                    oCondition.ConditionMet = False
                    oCondition.Satisfied = False
                    For Each oTPOrder In oCondition.Orders
                        ResetOrder(oTPOrder)
                    Next
                Next
            End If
        Next

        ' The processed date and the plan are saved under the client's name after each run that
        ' does not complete the plan.
        oTradePlan.ProcessedDate = dLastDate
        UpdateTradePlan(moClient.Name, oTradePlan)

    End Sub

    ''' <summary>
    ''' A new bar of the periodicity and compression: each running plan on that bar setting is
    ''' advanced at the bar's close.
    ''' </summary>
    Private Sub ProcessTradePlans(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements ITradePlanManager.ProcessTradePlans
        Dim oTradePlan As ITradePlan

        ' Nothing runs while disposing or before the cache exists.
        If mbDisposing OrElse moActiveCache Is Nothing Then Exit Sub
        For Each oTradePlan In moActiveCache.CachedPlans
            If oTradePlan.Periodicity = nPeriodicity AndAlso oTradePlan.Compression = nCompression Then
                ' A price of 0 makes ProcessPlan use the last close.
                ProcessSymbolPlan(oTradePlan, 0)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Advances the plan on its own data at fPrice, or at its last close when fPrice is 0.
    ''' </summary>
    Private Sub ProcessSymbolPlan(ByVal oTradePlan As ITradePlan, ByVal fPrice As Double)
        Dim oDP As CNSDPBase

        ' Plans that are not running are skipped; missing data makes ProcessPlan return without
        ' change.
        If Not oTradePlan.Started OrElse oTradePlan.Completed Then Exit Sub
        oDP = moDataManager.GetDP(oTradePlan.Symbol, oTradePlan.Country, oTradePlan.Exchange, oTradePlan.SymbolType, oTradePlan.Periodicity, oTradePlan.Compression)
        ProcessPlan(oTradePlan, oDP, fPrice)
    End Sub

    ''' <summary>
    ''' Trades of a symbol: its running plan is advanced at the last traded price, on the thread of
    ''' moThreadSych when the trades come on another.
    ''' </summary>
    Private Sub NotifyTrades(ByVal oRTData As IOTRTData, ByRef afTicks() As Single, ByRef adTimes() As Date) Implements IOTDataNotifyTicks.NotifyTrades
        Dim oTradePlan As ITradePlan

        If mbDisposing OrElse moActiveCache Is Nothing OrElse oRTData Is Nothing Then Exit Sub
        ' Empty tick batches are ignored, and from any other batch only the last tick is used.
        If afTicks Is Nothing OrElse afTicks.Length = 0 Then Exit Sub
        ' The plan is found by symbol alone, whatever its bar setting.
        oTradePlan = moActiveCache.GetPlan(oRTData.Symbol, oRTData.Country, oRTData.Exchange, oRTData.SymbolType)
        If oTradePlan Is Nothing Then Exit Sub
        ' BeginInvoke queues the call and returns at once, so the plan advances later on
        ' moThreadSych's thread; the tick is passed as a Double to match ProcessSymbolPlan.
        If moThreadSych IsNot Nothing AndAlso moThreadSych.InvokeRequired Then
            moThreadSych.BeginInvoke(New Action(Of ITradePlan, Double)(AddressOf ProcessSymbolPlan), oTradePlan, CDbl(afTicks(afTicks.Length - 1)))
        Else
            ProcessSymbolPlan(oTradePlan, afTicks(afTicks.Length - 1))
        End If
    End Sub

    ''' <summary>
    ''' A new vote for a symbol's bar setting: its running plan on that setting is advanced, so
    ''' conditions reading signals see the vote.
    ''' </summary>
    Private Sub NotifyVote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType,
                           ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByVal sStrategy As String,
                           ByVal nCurrentSignal As Int32, ByVal nCurrentAdv As Short, ByVal nPreviousSignal As Int32, ByVal nPreviousAdv As Short,
                           ByVal nCurrentSignalOP As Int32, ByVal nPreviousSignalOP As Int32) Implements INSAnalyzeNotify.NotifyVote
        Dim oTradePlan As ITradePlan

        If mbDisposing OrElse moActiveCache Is Nothing Then Exit Sub
        oTradePlan = moActiveCache.GetPlan(sSymbol, sCountry, sExchange, nSymbolType)
        ' Votes for another bar setting of the symbol leave the plan alone.
        If oTradePlan IsNot Nothing AndAlso oTradePlan.Periodicity = nPeriodicity AndAlso oTradePlan.Compression = nCompression Then
            ProcessSymbolPlan(oTradePlan, 0)
        End If
    End Sub

    ''' <summary>
    ''' No plan condition reads candle patterns, so pattern notices change no plan.
    ''' </summary>
    Private Sub NotifyPattern(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType,
                              ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String,
                              ByRef tPatternInfo() As TypePatternInfo) Implements INSAnalyzeNotify.NotifyPattern
    End Sub

    ''' <summary>
    ''' One name serves all four notification interfaces.
    ''' </summary>
    Private ReadOnly Property Name() As String Implements IOrderEventsNotify.Name, IPositionEventsNotify.Name, IOTDataNotifyTicks.Name, INSAnalyzeNotify.Name
        Get
            Return "Trade Plan Manager"
        End Get
    End Property

    ''' <summary>
    ''' Every change of a working order reaches the plan that placed it (UpdateTradePlanFromOrder
    ''' finds it by token or number); a fill advances the plan.
    ''' </summary>
    Private Sub OrderChanged(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderSubmitted, IOrderEventsNotify.OrderAcknowledged,
                                                                 IOrderEventsNotify.OrderExecuted, IOrderEventsNotify.OrderExecuting,
                                                                 IOrderEventsNotify.OrderReplacePlaced, IOrderEventsNotify.OrderReplaceRejected,
                                                                 IOrderEventsNotify.OrderRemoved
        ' Events that arrive before the cache exists are dropped.
        If moActiveCache Is Nothing Then Exit Sub
        UpdateTradePlanFromOrder(oOrder)
    End Sub

    Private Sub OrderSubmissionError(ByVal oOrder As IOrder, ByVal sError As String) Implements IOrderEventsNotify.OrderSubmissionError
        ' Submission errors go through the same plan update as other order changes.
        If moActiveCache Is Nothing Then Exit Sub
        UpdateTradePlanFromOrder(oOrder)
    End Sub

    ''' <summary>
    ''' Orders moved to the history no longer work, so they change no plan.
    ''' </summary>
    Private Sub OrderHistoryChanged(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderHistoryAdded, IOrderEventsNotify.OrderHistoryRemoved
    End Sub

    Private Sub PositionChanged(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionAdded, IPositionEventsNotify.PositionUpdated
        If moActiveCache Is Nothing Then Exit Sub
        ' False marks an added or updated position; PositionRemoved passes True.
        UpdateTradePlanFromPosition(oPosition, False)
    End Sub

    Private Sub PositionRemoved(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionRemoved
        If moActiveCache Is Nothing Then Exit Sub
        UpdateTradePlanFromPosition(oPosition, True)
    End Sub

    ''' <summary>
    ''' Closed positions in the history belong to finished plans; they change no plan.
    ''' </summary>
    Private Sub PositionHistoryChanged(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionHistoryAdded,
                                                                             IPositionEventsNotify.PositionHistoryRemoved,
                                                                             IPositionEventsNotify.PositionHistoryUpdated
    End Sub

End Class
