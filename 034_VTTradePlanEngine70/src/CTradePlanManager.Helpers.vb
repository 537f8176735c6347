Option Strict Off
Option Explicit On

Imports System.Timers
Imports System.Threading
Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTBase70.CBase
Imports VTBrokerageUtility70
Imports VTReportingEngine70
Imports VTUtility70
Imports VTUtility70.modUtilityMain
Imports VTUtility70.modOptionsUtils
Imports VTBrokerageUI70

Partial Public Class CTradePlanManager
    Implements ITradePlanManager
    Implements IOrderEventsNotify
    Implements IPositionEventsNotify
    Implements IOTDataNotifyTicks
    Implements INSAnalyzeNotify

#Region "Object Declarations"

#End Region

#Region "Timer Callbacks"
    ''' <summary>
    ''' Fires on a timer thread, so plan updates are not run here. The work is queued onto the
    ''' moThreadSych form's thread instead.
    ''' </summary>
    Private Sub moUpdateDBTimer_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles moUpdateDBTimer.Elapsed
        Dim sException As String = String.Empty
        Dim fpDelegate As del_Empty

        Try

            ' Skip ticks that arrive while the manager is being disposed, so no update is queued
            ' onto a form that is going away.
            If mbDisposing Then Exit Sub

            fpDelegate = AddressOf EnsurePlansAreUpdated
            ' BeginInvoke returns without waiting, so this handler never blocks on
            ' EnsurePlansAreUpdated.
            moThreadSych.BeginInvoke(fpDelegate)


        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sException)

            ' FilterNativeException runs in the When clause before the stack unwinds, and fills
            ' sException with the native details appended here. If the filter returns False, the
            ' exception is not caught here.
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & ControlChars.NewLine & ControlChars.NewLine & _
                                     "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sException, True)
        End Try

    End Sub

#End Region

#Region "Validations"
    ''' <summary>
    ''' Only Forex symbols are checked; every other symbol type passes. The symbol's rate code and
    ''' contributor must match the broker settings. On success nError stays enuNoError and sError stays
    ''' empty.
    ''' </summary>
    Private Function ValidateSymbol(ByVal oTradePlan As ITradePlan, ByVal oClient As IBrokerClient, _
                                    ByRef nError As ITradePlan.enuValidationError, _
                                    ByRef sError As String) As Boolean

        Dim sBaseSymbol As String = Nothing, sQuoteSymbol As String = Nothing, sContributor As String = Nothing, sRateCode As String = Nothing

        nError = ITradePlan.enuValidationError.enuNoError
        sError = ""

        If oTradePlan.SymbolType <> enuSymbolType.enuSymbolTypeForex Then Return True

        If Not moVendorUtils.ParseForexSymbol(oTradePlan.Symbol, sBaseSymbol, sQuoteSymbol, sContributor, sRateCode) Then
            nError = ITradePlan.enuValidationError.enuTradePlanError
            sError = TL("Invalid Forex symbol.")
            Return False
        End If

        ' Only if the rate code wasn't explicity specified
        If sRateCode = "" Then sRateCode = "Default"
        ' A blank contributor, like a blank rate code, is compared as "Default", so a symbol
        ' without one only passes when the broker setting is also "Default".
        If sContributor = "" Then sContributor = "Default"

        ' Make sure we have the right rate code and contributor
        If String.Compare(sRateCode, oClient.ForexSpotCode, True) <> 0 Then
            nError = ITradePlan.enuValidationError.enuTradePlanError
            sError = TL("You can't trade this Spot/Forward rate code. Please use the Spot/Forward rate code that is specified in the broker settings (%1)", oClient.ForexSpotCode)
            Return False
        End If
        ' The comparison ignores case, so "default" matches a broker setting of "Default".
        If String.Compare(sContributor, oClient.ForexContributor, True) <> 0 Then
            nError = ITradePlan.enuValidationError.enuTradePlanError
            sError = TL("You can't trade this Forex contributor. Please use the Forex contributor that is specified in the broker settings (%1)", oClient.ForexContributor)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Picks the date a plan step counts from. In simulation, and for intraday periodicity, this is
    ''' always the last data date. For daily or longer bars it moves to the next trade date once
    ''' that bar has closed.
    ''' </summary>
    Private Function DetermineStepStartDate(ByVal oTradePeriod As INSTradePeriodPC, ByVal dDataEndDate As Date) As Date
        Dim dNow As Date = Now, dValidStartDate As Date

        ' When in simulation, we need to take the last date available as the start date
        If moOTUtility.SimMode Then
            Return dDataEndDate
        End If

        ' Only daily-or-longer bars wait for the close. If MakeCloseDate gives 16:00, a check at
        ' 16:10 keeps dDataEndDate and a check at 16:20 moves to NextTradeDate.
        If oTradePeriod.Periodicity >= enuPeriodicity.enuPeriodDaily Then
            If dNow >= oTradePeriod.MakeCloseDate(dDataEndDate).AddMinutes(15) Then
                dValidStartDate = oTradePeriod.NextTradeDate(dDataEndDate)
            Else
                dValidStartDate = dDataEndDate
            End If
        Else
            dValidStartDate = dDataEndDate
        End If

        Return dValidStartDate
    End Function

    ''' <summary>
    ''' Builds one leg's position from the plan data. Returns Nothing for an option leg with no
    ''' contract, or whose contract is not in oDP's option data. Quantity is the leg's percent of
    ''' fInitialQuantity, e.g. 1000 * 50 / 100 = 500.
    ''' </summary>
    Private Function CreatePositionInfo(ByVal oLegInfo As IOrderClassInfo, ByVal oDP As CNSDPBase, ByVal nStepStartRec As Integer, ByVal nEndRec As Integer, _
                                       ByVal dEntryPrice As Double, ByVal fInitialQuantity As Single) As CPositionInfo

        Dim oPositionInfo As CPositionInfo, oDPTick As CNSDPBase
        Dim oOptionContract As IOptionContract

        If oLegInfo.OrderClass = IOrder.enuOrderClass.enuCall OrElse oLegInfo.OrderClass = IOrder.enuOrderClass.enuPut Then

            If oLegInfo.OptionContract IsNot Nothing Then

                ' Get proper option object
                oOptionContract = oDP.OptionData.GetOptionContract(oLegInfo.OptionContract.Symbol)

                If oOptionContract IsNot Nothing Then
                    ' Option positions are built on a daily, compression 1 tick data source. oDP
                    ' is reused only when it already has that shape.
                    If oDP.Periodicity <> enuPeriodicity.enuPeriodDaily OrElse oDP.Compression <> 1 Then
                        oDPTick = oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, enuPeriodicity.enuPeriodDaily, 1)
                    Else
                        oDPTick = oDP
                    End If

                    oPositionInfo = New CPositionInfo(oDPTick, False)

                    '  Set the position information
                    oPositionInfo.LegID = oLegInfo.LegID
                    oPositionInfo.Symbol = oLegInfo.OptionContract.Symbol
                    oPositionInfo.Country = oDP.Country
                    oPositionInfo.Exchange = "CTradeplanManager.CreatePositionInfo: Unknown exchange"
                    oPositionInfo.SymbolType = enuSymbolType.enuSymbolTypeOption
                    oPositionInfo.EntryPrice = dEntryPrice
                    oPositionInfo.Bid = oOptionContract.Bid
                    oPositionInfo.Ask = oOptionContract.Ask
                    oPositionInfo.Volume = oOptionContract.PrevVolume
                    oPositionInfo.IVActual = oOptionContract.IV
                    oPositionInfo.OrderClass = oLegInfo.OrderClass
                    oPositionInfo.OptionITM = oLegInfo.OptionITM
                    oPositionInfo.OptionExpiration = oLegInfo.OptionExpiration
                    oPositionInfo.OptionOffsetAmount = oLegInfo.OptionOffsetAmount
                    oPositionInfo.Contract = oLegInfo.OptionContract


                    ' QuantityPercent is a percentage, so 25 gives a quarter of fInitialQuantity.
                    oPositionInfo.Quantity = fInitialQuantity * (oLegInfo.QuantityPercent / 100)

                    ' At this point in creating in position we need to figure out the stock price at which this option was purchased.
                    ' We need the current stock price because the contract value is still unknown for non-step positions (and also because the stock price will change based on the contract value)
                    If dEntryPrice <> 0 Then
                        ' The position value, quantity times entry price, is turned back into the
                        ' underlying's price at the step start record. That price is written into
                        ' StockPriceAtEntry.
                        PositionValueToPrice(CSng(oPositionInfo.Quantity * dEntryPrice), _
                                             New CPositionInfo() {oPositionInfo}, oDP, nStepStartRec, oDP.Close(nStepStartRec), True, _
                                             oPositionInfo.StockPriceAtEntry, False)
                    Else
                        ' With no entry price yet, the underlying's close at nEndRec stands in as
                        ' the entry stock price.
                        oPositionInfo.StockPriceAtEntry = oDP.Close(nEndRec)
                    End If

                End If

            End If
        Else
            ' A stock leg gets no data source. Its entry price is also its stock price at entry,
            ' because the position is the underlying itself.
            oPositionInfo = New CPositionInfo(Nothing, False)

            ' Set the position information
            oPositionInfo.LegID = oLegInfo.LegID
            oPositionInfo.OrderClass = oLegInfo.OrderClass
            oPositionInfo.Symbol = oDP.Symbol
            oPositionInfo.Country = oDP.Country
            oPositionInfo.Exchange = oDP.Exchange
            oPositionInfo.SymbolType = oDP.SymbolType
            oPositionInfo.EntryPrice = dEntryPrice
            oPositionInfo.StockPriceAtEntry = dEntryPrice
            oPositionInfo.Quantity = fInitialQuantity * (oLegInfo.QuantityPercent / 100)

        End If

        Return oPositionInfo
    End Function

#End Region

#Region "Plan execution"
    ''' <summary>
    ''' Only one option finder exists at a time; any open one is closed and replaced.
    ''' </summary>
    Private Sub LaunchOptionFinder(oDP As CNSDPBase, ByVal oGraph As IOTGraph, ByVal sSelectedTemplate As String, ByVal fInitialQuantity As Single)

        ' The Finally block restores the cursor even if the finder fails to open or run.
        goMouse.Busy()

        Try
            ' Clear any completed Trade Plan waiting to be removed (this includes its associated orders).
            With oDP

                ' Completed plans for this symbol are cleared first, so the new finder does not
                ' meet their leftover orders.
                ClearCompletedPlan(.Symbol, .Country, .Exchange, .SymbolType)

            End With

            ' Launch manually or after step 1 completion.
            If moOptionFinder IsNot Nothing Then
                moOptionFinder.Close()
                moOptionFinder = Nothing
            End If

            moOptionFinder = New frmOptionFinder
            moOptionFinder.Initialize(Me, moOTUtility, oDP, oGraph, sSelectedTemplate, fInitialQuantity)

            If moTradePlanSetup IsNot Nothing Then
                ' With the setup form as owner, the finder stays above it and minimizes with it.
                moOptionFinder.Show(moTradePlanSetup)
            Else
                moOptionFinder.Show()
            End If

            ' RunFinder runs only after Show, so the search starts with the form already visible.
            moOptionFinder.RunFinder()

        Finally
            goMouse.Done()
        End Try

    End Sub

    ''' <summary>
    ''' Returns an empty state when no finder is open or it has no profit/loss stats. Otherwise the
    ''' state carries the finder's curves, positions and commissions, marked as in edit mode and not
    ''' completed.
    ''' </summary>
    Private Function GetOptionFinderState(ByVal oTradePlan As ITradePlan) As ITradePlan.TypeTradePlanState
        Dim dCurrentStep As Integer = 0, oPositions() As CPositionInfo, fCommissions As Single
        Dim fStockPriceProfitNow As Single, fStockPriceLossNow As Single
        Dim udtState As ITradePlan.TypeTradePlanState

        If moOptionFinder Is Nothing Then Return udtState

        ' Symbol and country are in Type TradePlanState  variable
        If moOptionFinder.GetProfitLossStats(fStockPriceProfitNow, fStockPriceLossNow, fCommissions, oPositions) = True Then

            udtState.AddStepRecord(moOptionFinder.CurrentRecord)
            udtState.aoPositions = oPositions
            udtState.bProfitCurve = True
            udtState.bLossCurve = True
            udtState.fProfitCurve = fStockPriceProfitNow
            udtState.fLossCurve = fStockPriceLossNow
            udtState.fCurveCommissions = fCommissions

            ' Add the Loss Type target value; The trade plan will do the rest of the work adding in all the other values
            udtState.AddVirtual(New ITradePlan.TypeTradePlanStateVirtual With {.bPriceBased = True, .bActive = True, .bLossType = True, .bHideFlag = True, _
                                                                               .sAbbreviation = TL("LT"), .nStepIndex = dCurrentStep, .nConditionIndex = 0, _
                                                                               .fCurrentLevel = fStockPriceLossNow, _
                                                                               .fNextLevel = fStockPriceLossNow})

            udtState.nPeriodicity = oTradePlan.Periodicity
            udtState.nCompression = oTradePlan.Compression
            udtState.sTPExchange = oTradePlan.Exchange

            udtState.bCompleted = False
            udtState.bEditMode = True
            udtState.bLong = oTradePlan.LongSide

        End If

        Return udtState
    End Function

#End Region

#Region "Option Utils"
    ''' <summary>
    ''' Without the options module this reports success and does nothing, so callers carry on.
    ''' Exceptions from the update are logged and reported as failure.
    ''' </summary>
    Private Function UpdateOptionsData(ByVal sSymbol As String, ByVal sCountry As String, _
               ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
        If goSecurity.AuthorizedOptionsModule Then
            Try
                Return goGlobals.goOptionsDataManager.UpdateOptionable(sSymbol, sCountry, sExchange, nSymbolType, True, True)
            Catch ex As Exception
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace, False)
                Return False
            End Try
        Else
            Return True
        End If

    End Function

#End Region

#Region "ITraderoom"
    ''' <summary>
    ''' With no positions, the data's symbol type chooses the templates. Option-capable symbols get
    ''' Options and Stock names merged and sorted. Once positions exist, any option position limits
    ''' the list to Options templates, whatever the symbol supports.
    ''' </summary>
    Private Function GetProperTemplateNames(ByVal oDP As CNSDPBase, ByVal oPositionMgr As IPositionManager) As List(Of String)

        If (oPositionMgr Is Nothing) OrElse (oPositionMgr.NumPositions = 0) Then
            If (oDP.SymbolType = enuSymbolType.enuSymbolTypeStockSpread) OrElse oDP.SymbolType = enuSymbolType.enuSymbolTypePairTrader Then
                Return TemplateNames(ITradePlanTemplate.enuTemplateTarget.enuSpreads)
            ElseIf oDP.SupportsOptions Then
                Dim slTarget As List(Of String) = TemplateNames(ITradePlanTemplate.enuTemplateTarget.enuOptions)
                slTarget.AddRange(TemplateNames(ITradePlanTemplate.enuTemplateTarget.enuStocksFutures))
                slTarget.Sort()
                Return slTarget
            Else
                Return TemplateNames(ITradePlanTemplate.enuTemplateTarget.enuStocksFutures)
            End If
        Else
            If oPositionMgr.NumPositionsByType(enuSymbolType.enuSymbolTypeOption) > 0 Then
                Return TemplateNames(ITradePlanTemplate.enuTemplateTarget.enuOptions)
            Else
                If (oDP.SymbolType = enuSymbolType.enuSymbolTypeStockSpread) OrElse (oDP.SymbolType = enuSymbolType.enuSymbolTypePairTrader) Then
                    Return TemplateNames(ITradePlanTemplate.enuTemplateTarget.enuSpreads)
                Else
                    Return TemplateNames(ITradePlanTemplate.enuTemplateTarget.enuStocksFutures)
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns False at the first failing broker call, with sError from that call. Steps already
    ''' done, such as cancelled orders or a closed first leg, are not undone.
    ''' </summary>
    Private Function CloseAllPlanPositions(ByVal oTradePlan As ITradePlan, _
                                            ByRef sError As String) As Boolean

        If oTradePlan.TemplateTarget = ITradePlanTemplate.enuTemplateTarget.enuSpreads Then
            ' We are dealing with a Pairs trade plan
            Dim oSpreadDP As CNSDPBase, oPositionMgrPair1 As IPositionManager = Nothing, oPositionMgrPair2 As IPositionManager = Nothing
            ' A pairs plan works on its two legs, PairDP1 and PairDP2, taken from the spread data
            ' at the plan's own periodicity and compression.
            Dim sAccountName As String, sSymbol As String, sCountry As String, sExchange As String

            With oTradePlan
                sAccountName = .AccountName
                sSymbol = .Symbol
                sCountry = .Country
                sExchange = .Exchange
                Dim nSymbolType As enuSymbolType = .SymbolType, nPeriodicity As enuPeriodicity = .Periodicity
                Dim nCompression As Short = .Compression

                oSpreadDP = moDataManager.GetDP(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)
                If oSpreadDP Is Nothing Then
                    sError = "Data could not be obtained."
                    Return False
                End If

                ' Obtain the IPosition manager for each symbol.
                If (moClient.OpenOrderCollection.ContainsOrdersByUnderlyer(sAccountName, oSpreadDP.PairDP1.Symbol, oSpreadDP.PairDP1.Country, _
                                                                          oSpreadDP.PairDP1.Exchange, oSpreadDP.PairDP1.SymbolType) = False) AndAlso _
                    (moClient.OpenPositionCollection.ContainsPosition(sAccountName, oSpreadDP.PairDP1.Symbol, oSpreadDP.PairDP1.Country, _
                                                                      oSpreadDP.PairDP1.Exchange, oSpreadDP.PairDP1.SymbolType) = True) Then

                    ' The leg's position manager is only fetched when that leg has no open orders.
                    ' A leg with orders stays Nothing, but still counts as inactive in the
                    ' completion test below.
                    oPositionMgrPair1 = moClient.OpenPositionCollection.Position(sAccountName, oSpreadDP.PairDP1.Symbol, oSpreadDP.PairDP1.Country, _
                                                                          oSpreadDP.PairDP1.Exchange, oSpreadDP.PairDP1.SymbolType)
                End If
                If (moClient.OpenOrderCollection.ContainsOrdersByUnderlyer(sAccountName, oSpreadDP.PairDP2.Symbol, oSpreadDP.PairDP2.Country, _
                                                                          oSpreadDP.PairDP2.Exchange, oSpreadDP.PairDP2.SymbolType) = False) AndAlso _
                    (moClient.OpenPositionCollection.ContainsPosition(sAccountName, oSpreadDP.PairDP2.Symbol, oSpreadDP.PairDP2.Country, _
                                                                      oSpreadDP.PairDP2.Exchange, oSpreadDP.PairDP2.SymbolType) = True) Then

                    oPositionMgrPair2 = moClient.OpenPositionCollection.Position(sAccountName, oSpreadDP.PairDP2.Symbol, oSpreadDP.PairDP2.Country, _
                                                                          oSpreadDP.PairDP2.Exchange, oSpreadDP.PairDP2.SymbolType)
                End If

                ' At this moment, there is no orders whether active and pending for a specific pairs trade
                ' plan we should be able to complete this pairs trade plan.
                If (oPositionMgrPair1 Is Nothing OrElse (oPositionMgrPair1.NumActive <= 0 AndAlso oPositionMgrPair1.NumPending <= 0)) AndAlso _
                    (oPositionMgrPair2 Is Nothing OrElse (oPositionMgrPair2.NumActive <= 0 AndAlso oPositionMgrPair2.NumPending <= 0)) Then
                    ' Complete the current trade plan because this trade plan has no orders whether active and pending and this trade should be completed.
                    CompleteTradePlan(oTradePlan, Nothing, Now, True)
                End If

                ' Start closing all positions for the current pairs trade plan
                If Not moClient.SafeToClosePosition(oSpreadDP.PairDP1.Symbol, oSpreadDP.PairDP1.Country, oSpreadDP.PairDP1.Exchange, _
                                                    oSpreadDP.PairDP1.SymbolType, nPeriodicity, nCompression, sError) Then
                    ' Both legs are checked with SafeToClosePosition before any order is
                    ' cancelled. If the second leg fails, the first leg's orders are still
                    ' untouched.
                    Return False
                End If

                If Not moClient.SafeToClosePosition(oSpreadDP.PairDP2.Symbol, oSpreadDP.PairDP2.Country, oSpreadDP.PairDP2.Exchange, _
                                                    oSpreadDP.PairDP2.SymbolType, nPeriodicity, nCompression, sError) Then
                    Return False
                End If

                ' Clear all orders for each symbol.
                If Not moClient.CancelOrdersByUnderlyer(sAccountName, oSpreadDP.PairDP1.Symbol, oSpreadDP.PairDP1.Country, _
                                                oSpreadDP.PairDP1.Exchange, oSpreadDP.PairDP1.SymbolType, sError) Then
                    ' Orders are cancelled before positions are closed.
                    Return False
                End If

                If Not moClient.CancelOrdersByUnderlyer(sAccountName, oSpreadDP.PairDP2.Symbol, oSpreadDP.PairDP2.Country, _
                                             oSpreadDP.PairDP2.Exchange, oSpreadDP.PairDP2.SymbolType, sError) Then
                    Return False
                End If

                ' A leg is closed only if it still has a position, so a leg that is already flat
                ' is not an error.
                If moClient.OpenPositionCollection.ContainsPosition(sAccountName, oSpreadDP.PairDP1.Symbol, oSpreadDP.PairDP1.Country, _
                                                                    oSpreadDP.PairDP1.Exchange, oSpreadDP.PairDP1.SymbolType) Then
                    If moClient.ClosePosition(sAccountName, oSpreadDP.PairDP1.Symbol, oSpreadDP.PairDP1.Country, oSpreadDP.PairDP1.Exchange, _
                                          oSpreadDP.PairDP1.SymbolType, False, sError) = False Then
                        Return False
                    End If
                End If

                If moClient.OpenPositionCollection.ContainsPosition(sAccountName, oSpreadDP.PairDP2.Symbol, oSpreadDP.PairDP2.Country, _
                                                                    oSpreadDP.PairDP2.Exchange, oSpreadDP.PairDP2.SymbolType) Then
                    If moClient.ClosePosition(sAccountName, oSpreadDP.PairDP2.Symbol, oSpreadDP.PairDP2.Country, oSpreadDP.PairDP2.Exchange, _
                                            oSpreadDP.PairDP2.SymbolType, False, sError) = False Then
                        Return False
                    End If
                End If

            End With

        Else
            With oTradePlan
                ' At this moment, there is no orders whether active and pending for a specific trade
                ' plan we should be able to complete this stock/option trade plan.

                If moClient.OpenOrderCollection.ContainsOrdersByUnderlyer(.AccountName, .Symbol, .Country, .Exchange, .SymbolType) = False Then
                    Dim oPositionMgr As IPositionManager = Nothing

                    If moClient.OpenPositionCollection.ContainsPosition(.AccountName, .Symbol, .Country, .Exchange, .SymbolType) = True Then
                        oPositionMgr = moClient.OpenPositionCollection.Position(.AccountName, .Symbol, .Country, .Exchange, .SymbolType)
                    End If

                    If oPositionMgr Is Nothing OrElse (oPositionMgr.NumActive <= 0 AndAlso oPositionMgr.NumPending <= 0) Then
                        ' Complete the current trade plan because this trade plan has no orders whether active and pending and this trade should be completed.
                        CompleteTradePlan(oTradePlan, Nothing, Now, True)
                    End If
                End If

                If Not moClient.SafeToClosePosition(.Symbol, .Country, .Exchange, .SymbolType, .Periodicity, .Compression, sError) Then
                    Return False
                End If

                If Not moClient.CancelOrdersByUnderlyer(.AccountName, .Symbol, .Country, _
                                                        .Exchange, .SymbolType, sError) Then ' Clear all orders for this symbol.
                    Return False
                End If

                If moClient.OpenPositionCollection.ContainsPosition(.AccountName, .Symbol, .Country, .Exchange, .SymbolType) Then
                    If moClient.ClosePosition(.AccountName, .Symbol, .Country, .Exchange, .SymbolType, False, sError) = False Then
                        Return False
                    End If
                End If
            End With
        End If

        Return True
    End Function

    ''' <summary>
    ''' Spread and synthetic symbols recurse into their two legs, using daily, compression 1 data.
    ''' Other symbols are closed in every connected account that holds them. Returns True without
    ''' closing anything when the client is missing or disconnected.
    ''' </summary>
    Private Function CloseSymbolPositions(ByVal sSymbol As String, ByVal sCountry As String, _
                                            ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                                            ByRef sError As String) As Boolean
        Dim bSuccess As Boolean = True

        If nSymbolType = enuSymbolType.enuSymbolTypeStockSpread OrElse nSymbolType = enuSymbolType.enuSymbolTypePairTrader Then
            ' We are dealing with a pairs trade plan.
            Dim oSpreadDP As CNSDPBase
            oSpreadDP = moDataManager.GetDP(sSymbol, _
                                           sCountry, _
                                           sExchange, _
                                           nSymbolType, _
                                           enuPeriodicity.enuPeriodDaily, 1)
            If oSpreadDP Is Nothing Then
                sError = "Data could not be obtained."
                Return False
            End If

            ' Close pairs trade having the same symbol for each pairs trade plan.
            If Not CloseSymbolPositions(oSpreadDP.PairDP1.Symbol, oSpreadDP.PairDP1.Country, oSpreadDP.PairDP1.Exchange, _
                oSpreadDP.PairDP1.SymbolType, sError) OrElse Not CloseSymbolPositions(oSpreadDP.PairDP2.Symbol, oSpreadDP.PairDP2.Country, _
                oSpreadDP.PairDP2.Exchange, oSpreadDP.PairDP2.SymbolType, sError) Then
                ' OrElse stops at the first leg that fails, so the second leg is not closed in
                ' that case.
                Return False
            Else
                Return True
            End If

        Else
            ' Go through all accounts (should only be one in single-account mode)
            If moClient IsNot Nothing AndAlso moClient.Connected Then
                For Each oAccount As IAccount In moClient.AccountCollection.Accounts
                    If moClient.OpenPositionCollection.ContainsPosition(oAccount.AccountName, sSymbol, sCountry, sExchange, nSymbolType) Then
                        ' And, not AndAlso, is used so every account is still closed after one
                        ' fails. sError keeps the message from the last call.
                        bSuccess = bSuccess And moClient.ClosePosition(oAccount.AccountName, sSymbol, sCountry, sExchange, nSymbolType, False, sError)
                    End If
                Next
            End If

            Return bSuccess
        End If

    End Function

    ''' <summary>
    ''' A plan is viable when its symbol has open orders, a nonzero position, or, for paper brokers,
    ''' open confirmations. A pair is viable only when both legs are. If the legs can't be resolved,
    ''' it is not viable.
    ''' </summary>
    Private Function IsPlanViable(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, _
                            ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
        Dim bIsPaper As Boolean
        Dim bHasOrders As Boolean
        Dim bIsPosition As Boolean
        Dim oPositionMgr As IPositionManager

        If nSymbolType = enuSymbolType.enuSymbolTypeStockSpread OrElse nSymbolType = enuSymbolType.enuSymbolTypePairTrader Then
            Dim slPairSymbols As List(Of String) = SpreadSymbols(sSymbol, sCountry, sExchange, nSymbolType)
            Dim oLongInfo As INSSymbol = Nothing, oShortInfo As INSSymbol = Nothing

            ' Get long Symbol to trade (SymbolInfo(0))
            If slPairSymbols.Count > 0 Then
                moOTUtility.GetSymbolInfo(slPairSymbols(0), moClient.Country, oLongInfo)

                ' Get short Symbol to trade (SymbolInfo(1))
                moOTUtility.GetSymbolInfo(slPairSymbols(1), moClient.Country, oShortInfo)

                If (oLongInfo IsNot Nothing) AndAlso (oShortInfo IsNot Nothing) Then
                    If Not IsPlanViable(sAccountName, oLongInfo.Symbol, oLongInfo.Country, oLongInfo.Exchange, oLongInfo.SymbolType) OrElse _
                        Not IsPlanViable(sAccountName, oShortInfo.Symbol, oShortInfo.Country, oShortInfo.Exchange, oShortInfo.SymbolType) Then
                        Return False
                    Else
                        Return True
                    End If
                End If
            End If

        Else
            If moClient.OpenPositionCollection.ContainsPosition(sAccountName, sSymbol, sCountry, sExchange, nSymbolType) Then
                oPositionMgr = moClient.OpenPositionCollection.Position(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
            End If

            ' Take into account paper orders and positions
            If moClient.PaperBased Then
                ' Paper brokers hold simulated fills as confirmations, so these count as activity
                ' too.
                bIsPaper = moClient.OpenConfirmationCollection.ContainsOrdersByUnderlyer(sAccountName, sSymbol, _
                                                                                sCountry, sExchange, nSymbolType)
            End If

            bHasOrders = moClient.OpenOrderCollection.ContainsOrdersByUnderlyer(sAccountName, sSymbol, _
                                                                                sCountry, sExchange, nSymbolType)

            bIsPosition = Not (oPositionMgr Is Nothing) AndAlso oPositionMgr.NumPositions > 0

        End If

        If Not bIsPaper AndAlso Not bHasOrders AndAlso Not bIsPosition Then Return False

        ' We have an executor or Plan has an open position, allow execution of trade.
        Return True
    End Function

    ' Check to see if the plan positions are not out of sync only if we are restarting the trade plan manager, in this case the trade room will always restarted.
    Private Function PositionMatchesTP(ByVal oTradePlan As ITradePlan, ByRef bPositionExists As Boolean, ByRef bQuantityMatches As Boolean, ByRef bMissingSymbols As Boolean) As Boolean

        Dim oPos As IPosition
        Dim fExpectedQuantity As Single, fCloseableQuantity As Single
        Dim oExpectedLegs As Dictionary(Of Integer, IOrderClassInfo)
        Dim oLegInfo As IOrderClassInfo, oPosMgr As IPositionManager

        If oTradePlan.CurrentStep = 0 Then Return True

        bPositionExists = True
        bQuantityMatches = True

        If oTradePlan.TemplateTarget = ITradePlanTemplate.enuTemplateTarget.enuSpreads Then
            ' Get the long and short symbols for this Pairs trade plan.
            Dim slPairSymbols As List(Of String) = SpreadSymbols(oTradePlan.Symbol, oTradePlan.Country, oTradePlan.Exchange, oTradePlan.SymbolType)
            Dim oLongInfo As INSSymbol = Nothing, oShortInfo As INSSymbol = Nothing

            ' Get long Symbol to trade (SymbolInfo(0))
            If slPairSymbols.Count > 0 Then
                moOTUtility.GetSymbolInfo(slPairSymbols(0), moClient.Country, oLongInfo)

                ' Get short Symbol to trade (SymbolInfo(1))
                moOTUtility.GetSymbolInfo(slPairSymbols(1), moClient.Country, oShortInfo)
            End If

            ' Check if one of the symbols that are part of the pairs trade
            ' are missing or option finder cannot find the option.
            If oLongInfo Is Nothing OrElse oShortInfo Is Nothing Then
                bMissingSymbols = True
                Return False
            End If

            ' Each expected leg of the current step is looked up in the broker positions of the
            ' pair's matching symbol.
            oExpectedLegs = oTradePlan.GetExpectedLegs(oTradePlan.CurrentStep, Nothing, -1)
            For Each oLegInfo In oExpectedLegs.Values

                If oLegInfo.OrderClass = IOrder.enuOrderClass.enuSpreadA Then
                    oPosMgr = moClient.OpenPositionCollection.Position(oTradePlan.AccountName, oLongInfo.Symbol, oLongInfo.Country, oLongInfo.Exchange, oLongInfo.SymbolType)
                    If oPosMgr IsNot Nothing Then oPos = oPosMgr.Position(oLongInfo.Symbol, oLongInfo.SymbolType)
                Else
                    oPosMgr = moClient.OpenPositionCollection.Position(oTradePlan.AccountName, oShortInfo.Symbol, oShortInfo.Country, oShortInfo.Exchange, oShortInfo.SymbolType)
                    If oPosMgr IsNot Nothing Then oPos = oPosMgr.Position(oShortInfo.Symbol, oShortInfo.SymbolType)
                End If

                ' Obtain the quantity of open position; This value is expected to be an equity value
                If (oPos IsNot Nothing) Then
                    fCloseableQuantity = Math.Abs(oPos.AggregateQuantity)
                    ' When the aggregate quantity is zero, the closeable quantity is used instead.
                    ' The sign is dropped, so short and long sizes compare alike.
                    If fCloseableQuantity = 0 Then fCloseableQuantity = Math.Abs(oPos.CloseableQuantity)

                    ' Obtain the expected position quantity
                    fExpectedQuantity = Math.Abs(Fix(oTradePlan.InitialQuantity * (oTradePlan.GetExpectedLegQuantity(oLegInfo.LegID, oTradePlan.CurrentStep) / 100)))

                    ' Translate expected quantity into contracts if we're checking an option position
                    If oPos.SymbolType = enuSymbolType.enuSymbolTypeOption Then
                        ' Expected quantity is in shares; dividing by the contract unit gives
                        ' contracts. For example, 1000 * 50 / 100 = 500 shares, and with a unit of
                        ' 100 that is 5 contracts. Fix truncates first, so 333.3 becomes 333.
                        fExpectedQuantity = fExpectedQuantity / oPos.OptionContract.Unit
                    End If

                    ' Indicate a mismatch on position quantity
                    bQuantityMatches = (fCloseableQuantity = fExpectedQuantity)
                    If Not bQuantityMatches Then Return False

                Else
                    bPositionExists = False
                    Return False
                End If

                ' Release objects (drop references)
                oPosMgr = Nothing
                oPos = Nothing
            Next

        Else
            ' With no position manager for the plan symbol, no legs are checked and the result is
            ' True.
            oPosMgr = moClient.OpenPositionCollection.Position(oTradePlan.AccountName, oTradePlan.Symbol, oTradePlan.Country, oTradePlan.Exchange, oTradePlan.SymbolType)
            If oPosMgr IsNot Nothing Then
                'Since the returned opposition manager has matched from a list symbol / country / exchange / symbol type
                ' we now know if it is a stock position
                oExpectedLegs = oTradePlan.GetExpectedLegs(oTradePlan.CurrentStep, Nothing, -1)
                For Each oLegInfo In oExpectedLegs.Values

                    'If it's part of an option leg look for it. It may or may not exist, depending on
                    'the value of the paramater
                    If oLegInfo.OptionContract Is Nothing Then
                        oPos = oPosMgr.Position(oTradePlan.Symbol, oTradePlan.SymbolType)
                    Else
                        oPos = oPosMgr.Position(oLegInfo.OptionContract.Symbol, enuSymbolType.enuSymbolTypeOption)
                    End If

                    ' Obtain the quantity of open position; This value is expected to be an equity value
                    If (oPos IsNot Nothing) Then
                        fCloseableQuantity = Math.Abs(oPos.AggregateQuantity)
                        If fCloseableQuantity = 0 Then fCloseableQuantity = Math.Abs(oPos.CloseableQuantity)

                        ' Obtain the expected position quantity
                        fExpectedQuantity = Math.Abs(Fix(oTradePlan.InitialQuantity * (oTradePlan.GetExpectedLegQuantity(oLegInfo.LegID, oTradePlan.CurrentStep) / 100)))

                        ' Translate expected quantity into contracts if we're checking an option position
                        If oPos.SymbolType = enuSymbolType.enuSymbolTypeOption Then
                            fExpectedQuantity = fExpectedQuantity / oPos.OptionContract.Unit
                        End If

                        ' Indicate a mismatch on position quantity
                        bQuantityMatches = (fCloseableQuantity = fExpectedQuantity)
                        If Not bQuantityMatches Then Return False

                    Else
                        bPositionExists = False
                        Return False
                    End If
                Next

            End If

        End If

        Return True
    End Function

#End Region
#Region "Data Utils"
    ''' <summary>
    ''' The DAO engine opening and creating the template, profile and strategy databases.
    ''' </summary>
    Private Shared Function goDBEngine() As dao.DBEngine
        Return New dao.DBEngine
    End Function

    ''' <summary>
    ''' True when the table of oDB has the field: a query of the field alone runs.
    ''' </summary>
    Private Shared Function DAOFieldExists(ByVal oDB As dao.Database, ByVal sTable As String, ByVal sField As String) As Boolean
        Try
            oDB.OpenRecordset("Select [" & sField & "] From [" & sTable & "] Where False", dao.RecordsetTypeEnum.dbOpenForwardOnly, dao.RecordsetOptionEnum.dbReadOnly).Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The two leg symbols of a spread or pair symbol, read off its daily data (first PairDP1,
    ''' then PairDP2); empty when the symbol has no data.
    ''' </summary>
    Private Function SpreadSymbols(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of String)
        Dim colSymbols As New List(Of String)
        Dim oSpreadDP As CNSDPBase = moDataManager.GetDP(sSymbol, sCountry, sExchange, nSymbolType, enuPeriodicity.enuPeriodDaily, 1)

        If oSpreadDP IsNot Nothing AndAlso oSpreadDP.PairDP1 IsNot Nothing AndAlso oSpreadDP.PairDP2 IsNot Nothing Then
            colSymbols.Add(oSpreadDP.PairDP1.Symbol)
            colSymbols.Add(oSpreadDP.PairDP2.Symbol)
        End If
        Return colSymbols
    End Function
#End Region

    ''' <summary>
    ''' Delegate with no parameters, used to queue EnsurePlansAreUpdated through BeginInvoke.
    ''' </summary>
    Private Delegate Sub del_Empty()

End Class
