' Implements the trade plan manager's interface and event handlers for validating plans, adapting
' their orders to the broker, building position info, running the Option Chain and Option Finder
' windows, keeping chart chevron plots, and reacting to the template manager and template editor.
' Plans read from the database pass through TranslatePlan before they are edited, and spread plans
' are reshaped by CreateSpreadPlan and then re-legged. moOptionFinder and its UpdatingGraph flag
' are shared by ShowOptionFinder, UpdateOptionFinder and CloseOptionFinder, so a graph swap does
' not close the finder. mcolTradePlanPlots holds one plot per chart ID. ChartPlot creates or
' reuses a plot, DrawIntoBuffers fills it, DrawBuffers shows it and DestroyPlot releases it.
Imports System.Runtime.InteropServices
Imports VTBase70.modLocalize


Partial Public Class CTradePlanManager
    Implements VTBase70.ITradePlanManager
    Implements VTBase70.IOrderEventsNotify
    Implements VTBase70.IPositionEventsNotify
    Implements VTBase70.IOTDataNotifyTicks
    Implements VTBase70.INSAnalyzeNotify

    'All variables below here deal with plots on the Tradelist window.

    ''' <summary>
    ''' Validates a trade plan for execution.
    ''' </summary>
    ''' <param name="oTradePlan"></param>
    ''' <param name="oOrderSupport"></param>
    ''' <param name="bRequireBrokerStop"></param>
    ''' <param name="bValidateQuantity"></param>
    ''' <param name="nError"></param>
    ''' <param name="sError"></param>
    ''' <returns></returns>
    Private Function ValidateTradePlan(oTradePlan As VTBase70.ITradePlan,
                                       oOrderSupport As VTBase70.IOrderSupport,
                                       bRequireBrokerStop As Boolean,
                                       bValidateQuantity As Boolean,
                                       ByRef nError As VTBase70.ITradePlan.enuValidationError,
                                       ByRef sError As String) As Boolean Implements VTBase70.ITradePlanManager.ValidateTradePlan
        Dim oDP As VTBase70.CNSDPBase
        Dim oValidatePlan As VTBase70.ITradePlan

        ' Reset first so the caller always gets a defined code. Each failing stage below sets or
        ' overwrites nError before it returns False.
        nError = VTBase70.ITradePlan.enuValidationError.enuNoError

        ' Paper-based clients skip the symbol lookup. Every other client must pass ValidateSymbol
        ' before the plan itself is checked.
        If moClient.PaperBased = False Then
            If Not ValidateSymbol(oTradePlan, moClient, nError, sError) Then
                Return False
            End If
        End If

        ' The checks run in a fixed order: symbol, the plan's own rules, the client's rules, then
        ' the data-based check. The first one that fails returns False, and sError holds that
        ' stage's message.
        If Not oTradePlan.Validate(oOrderSupport, False, bRequireBrokerStop, nError, sError) Then Return False

        ' The client reports only a message, so the failure is given the general enuTradePlanError
        ' code here.
        If Not moClient.ValidateTradePlan(oTradePlan, sError) Then
            nError = VTBase70.ITradePlan.enuValidationError.enuTradePlanError
            Return False
        End If

        ' The data-based check runs only for symbols that are not in moActiveCache. A cached
        ' symbol returns True once the client check has passed.
        If Not moActiveCache.Contains(oTradePlan.Symbol, oTradePlan.Country, oTradePlan.Exchange, oTradePlan.SymbolType) Then
            'Need to get data to properly validate.  If plan
            'is invalidated due to invalid prices, DP will be
            'destroyed when PC is.
            oDP = moDataManager.GetDP(oTradePlan.Symbol,
                                      oTradePlan.Country,
                                      oTradePlan.Exchange,
                                      oTradePlan.SymbolType,
                                      oTradePlan.Periodicity,
                                      oTradePlan.Compression)

            If Not oDP Is Nothing AndAlso oDP.NumRec > 0 Then
                ' ValidateForExecution is run on a clone built with mcolAllStops and moOTUtility,
                ' not on oTradePlan itself.
                oValidatePlan = oTradePlan.Clone(mcolAllStops, moOTUtility)

                If Not oValidatePlan.ValidateForExecution(oOrderSupport, oDP, moOTUtility.IndicatorLib(), moOTUtility.Mode, bValidateQuantity, nError, sError) Then
                    ' Any code set by ValidateForExecution is replaced with enuTradePlanError. Its
                    ' sError text is kept.
                    nError = VTBase70.ITradePlan.enuValidationError.enuTradePlanError
                    Return False
                End If
            Else
                'This should never happen, but just in case it does.
                nError = VTBase70.ITradePlan.enuValidationError.enuTradePlanError
                ' Reached when GetDP returns Nothing or the data has no records. The localized
                ' message names the symbol.
                sError = TL("Could not obtain data for validation!  Please ensure you have data for symbol '%1'.", oTradePlan.Symbol)
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' The plan is changed in place: only the TIF of some orders is rewritten, and the reference is
    ''' never replaced.
    ''' </summary>
    Private Sub TranslatePlan(ByRef oTradePlan As VTBase70.ITradePlan) Implements VTBase70.ITradePlanManager.TranslatePlan
        Dim oOrderSupport As VTBase70.IOrderSupport

        ' With no client there is no order support to test against, so the plan is left as it is.
        If moClient Is Nothing Then Return

        oOrderSupport = moClient.OrderSupport()

        For Each oStep As VTBase70.ITradeStep In oTradePlan.Steps
            For Each oCondition As VTBase70.ITradeCondition In oStep.Conditions
                ' Only conditions of a defined kind carry orders that are adapted here.
                If oCondition.ConditionType <> VTBase70.ITradeCondition.enuConditionType.enuUndefined Then
                    For Each oOrder As VTBase70.ITradePlanOrder In oCondition.Orders()
                        Dim bFractionalResult As Boolean
                        Dim sUnitsOnOTB() As String
                        Dim nOrderActions() As VTBase70.IOrder.enuOrderAction
                        Dim nOrderClass As VTBase70.enuSymbolType
                        Dim nValidTIFs() As VTBase70.IOrder.enuTimeInForce

                        ' Stock/future and spread orders are tested under the plan's own symbol
                        ' type. Every other order class is tested as an option.
                        If oOrder.OrderClass = VTBase70.IOrder.enuOrderClass.enuStockFuture OrElse
                                oOrder.OrderClass = VTBase70.IOrder.enuOrderClass.enuSpread Then
                            nOrderClass = oTradePlan.SymbolType
                        Else
                            nOrderClass = VTBase70.enuSymbolType.enuSymbolTypeOption
                        End If

                        ' Only orders whose type the broker supports but whose TIF it rejects are
                        ' changed. Orders of an unsupported type keep their TIF.
                        If oOrderSupport.IsOrderTypeSupported(nOrderClass, oOrder.OrderType) AndAlso Not oOrderSupport.IsOrderTIFSupported(nOrderClass, oOrder.OrderType, oOrder.OrderTIF) Then
                            ' GetOrderTypeSupport fills the arrays by reference. Only nValidTIFs
                            ' is used, and its first entry becomes the order's new TIF.
                            oOrderSupport.GetOrderTypeSupport(nOrderClass, oOrder.OrderType, nOrderActions, sUnitsOnOTB, nValidTIFs, bFractionalResult)
                            'Update the tif to a value that's supported by the broker
                            oOrder.OrderTIF = nValidTIFs(0)
                        End If
                    Next
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Builds a list of position info; details about the current position
    ''' that's open from a trade.
    ''' </summary>
    ''' <param name="oTradePlan"></param>
    ''' <returns></returns>
    Private Function GetPositionInfo(oTradePlan As VTBase70.ITradePlan, oDP As VTBase70.CNSDPBase) As VTBase70.CPositionInfo() Implements VTBase70.ITradePlanManager.GetPositionInfo
        ' Returns Nothing, never an empty array, when the plan has no steps, there is no data, the
        ' data is not current, the start bar has no bar before it, or no leg produces a result.
        Dim oExpectedLegs As Dictionary(Of Integer, VTBase70.IOrderClassInfo)
        Dim dDate As Date
        Dim nNewQuantity As Single
        Dim nCurrentBar As Integer
        Dim nBar As Integer
        Dim nCurPrice As Double
        Dim oTradeStep As VTBase70.ITradeStep
        Dim oListInfo As System.Collections.Generic.List(Of VTBase70.CPositionInfo) = New List(Of VTBase70.CPositionInfo)
        Dim aReturn() As VTBase70.CPositionInfo
        Dim oResult As VTBase70.CPositionInfo

        If oTradePlan.NumSteps > 0 AndAlso oDP Is Nothing = False AndAlso oDP.NumRec > 0 Then
            ' nCurrentBar, dDate and nCurPrice are filled by reference. A negative bar means the
            ' data is not current. nCurPrice is later replaced for each leg.
            moDataManager.GetLastBarInfo(oDP, nCurrentBar, dDate, nCurPrice)

            If nCurrentBar < 0 Then
                'Data is not current
                Return Nothing
            End If

            If oTradePlan.TemplateTarget = VTBase70.ITradePlanTemplate.enuTemplateTarget.enuOptions Then
                ' The quantity is floored at 100 for options templates and at 1 for everything
                ' else. For example, InitialQuantity 0 on an options plan gives 100, and 250 stays
                ' 250.
                nNewQuantity = System.Math.Max(oTradePlan.InitialQuantity, 100.0!)
            Else
                nNewQuantity = System.Math.Max(oTradePlan.InitialQuantity, 1.0!)
            End If

            ' Only the plan's current step is examined.
            oTradeStep = oTradePlan.Steps(oTradePlan.CurrentStep)

            If oTradeStep.Started = True Then
                nBar = VTBrokerageUtility70.COrderUtils.FindRecordByDate(oDP, oTradeStep.StartDate)
            Else
                nBar = nCurrentBar
            End If

            If nBar < 0 Then nBar = nCurrentBar

            ' A bar must exist before nBar, so a step anchored at record 0 yields Nothing.
            If nBar - 1 < 0 Then Return Nothing
            oExpectedLegs = oTradePlan.GetExpectedLegs(oTradePlan.CurrentStep, oDP, nBar)

            For Each oLeg As VTBase70.IOrderClassInfo In oExpectedLegs.Values
                ' Legs with a zero quantity percent add no position.
                If oLeg.QuantityPercent = 0 Then Continue For

                ' Each leg is priced at the plan's most recent order level for that leg on the
                ' current bar, not at the last bar's price.
                nCurPrice = oTradePlan.GetRecentOrderLevel(oLeg.LegID, oDP, nCurrentBar)
                oResult = CreatePositionInfo(oLeg, oDP, nBar, nCurrentBar, nCurPrice, nNewQuantity)
                ' Legs for which CreatePositionInfo returns Nothing are dropped.
                If oResult Is Nothing = False Then oListInfo.Add(oResult)
            Next
        End If

        If oListInfo.Count > 0 Then
            ' The upper bound is Count - 1, so three results give an array with indices 0 to 2.
            ReDim aReturn(oListInfo.Count - 1)
            oListInfo.CopyTo(aReturn)
        End If

        Return aReturn
    End Function


    ''' <summary>
    ''' Opens a new chain window at the last record. oWindowInfo is set only when Initialize
    ''' succeeds; otherwise it keeps the caller's value.
    ''' </summary>
    Public Sub ShowOptionChain(oDp As VTBase70.COTDPBase, ByRef oWindowInfo As VTBase70.IWindowInfo) Implements VTBase70.ITradePlanManager.ShowOptionChain
        Dim oOptionChain As frmOptionChain
        Dim wiWindowInfo As VTBase70.IWindowInfo
        Dim sScratch As String = String.Empty

        ' The When filter runs FilterNativeException, which also fills sScratch with native
        ' details. Only exceptions it accepts are caught and logged; others propagate.
        Try
            oOptionChain = New frmOptionChain
            moOTUtility.MainWindowDetails(wiWindowInfo)
            If oOptionChain.Initialize(oDp, oDp.NumRec - 1, False, wiWindowInfo) = True Then
                oOptionChain.Show()
                oOptionChain.BringToFront()
                oWindowInfo = oOptionChain
            End If
        Catch ex As System.Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sScratch) = True
            VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sScratch, False)
        End Try
    End Sub


    Private Function ShowOptionFinder(oDP As VTBase70.CNSDPBase, oGraph As VTBase70.IOTGraph) As Boolean Implements VTBase70.ITradePlanManager.ShowOptionFinder
        ' Without data there is nothing to show, so no window or graph is touched.
        If oDP Is Nothing OrElse oDP.NumRec <= 0 Then Return False

        ' Optionable symbols go to a live options refresh. Any other symbol has its graph deleted
        ' and gets a message.
        If oDP.SupportsOptions Then
            'Option Finder relies upon the symbol type to retrieve proper data.  Options do not support 'non-real-time' data so
            'getting a snapshot is ill-advised.
            If Not oGraph Is Nothing Then
                ' Options data is refreshed only when a graph is supplied. On failure that graph
                ' is deleted, the user is told, and False is returned.
                If Not UpdateOptionsData(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType) Then
                    With oDP
                        moOTUtility.DeleteGraph(.Symbol, .Country, .Exchange, .SymbolType, .Periodicity, .Compression, oGraph)
                    End With

                    MsgBox(TL("Options data could not be updated for '%1', please try again later.", oDP.Symbol), MsgBoxStyle.Information, TL("Option Finder Error"))
                    Return False
                End If
            End If

            ' A finder already open on the same symbol, periodicity and compression is reused
            ' instead of launching another one.
            If Not moOptionFinder Is Nothing AndAlso moOptionFinder.SymbolPCMatch(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression) Then
                'The idea here is to refresh the current Option Finder graph and delete the
                'original passed to avoid unnecessary plots and set the updatingGraph flag
                'so the original graph isn't wiped because we're deleting a plot that no
                'longer matches the current symbol.  This causes problems for EOD data
                'since each graph is a unique object instead of being the same one with the
                'same params.
                If Not moOptionFinder.Graph Is Nothing Then
                    ' UpdatingGraph makes CloseOptionFinder return early, so deleting the finder's
                    ' old graph cannot close the finder itself.
                    moOptionFinder.UpdatingGraph = True
                    Try
                        moOTUtility.DeleteGraph(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression, moOptionFinder.Graph)
                    Finally
                        ' Reset in Finally so a failing delete cannot leave CloseOptionFinder
                        ' blocked for good.
                        moOptionFinder.UpdatingGraph = False
                    End Try
                End If

                ' moOptionFinder is set on this path, so UpdateOptionFinder attaches the new graph
                ' and does not call back into ShowOptionFinder.
                Return UpdateOptionFinder(oDP, oGraph)
            Else
                ' With no matching finder open, a new one is launched for this data and graph.
                LaunchOptionFinder(oDP, oGraph, "", 100)
            End If
        Else
            'Option finder must have been launched without options in base symbol
            'list or the symbol changed to one without options.
            With oDP
                moOTUtility.DeleteGraph(.Symbol, .Country, .Exchange, .SymbolType, .Periodicity, .Compression, oGraph)
            End With
            MsgBox(TL("You cannot use Option Finder on a non-optionable symbol."), MsgBoxStyle.Information, TL("Option Finder Error"))
            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' Updates the Option Finder plots to reflect the current info.
    ''' </summary>
    ''' <returns></returns>
    Private Function UpdateOptionFinder(oDP As VTBase70.CNSDPBase, oGraph As VTBase70.IOTGraph) As Boolean Implements VTBase70.ITradePlanManager.UpdateOptionFinder
        ' An open finder only gets the new graph and is brought forward.
        If Not moOptionFinder Is Nothing Then
            moOptionFinder.BringToFront()
            moOptionFinder.Graph = oGraph
            Return True
        End If

        ' With no finder open, ShowOptionFinder takes its launch path, because its match test
        ' needs moOptionFinder. The two methods therefore do not loop.
        Return ShowOptionFinder(oDP, oGraph)
    End Function


    Private Sub CloseOptionFinder(sSymbol As String, sCountry As String, sExchange As String, nSymbolType As VTBase70.enuSymbolType) Implements VTBase70.ITradePlanManager.CloseOptionFinder
        ' Ignored while a graph swap is in progress. Otherwise the finder is closed only when its
        ' symbol matches.
        If Not moOptionFinder Is Nothing AndAlso moOptionFinder.UpdatingGraph = False Then
            If moOptionFinder.SymbolMatch(sSymbol, sCountry, sExchange, nSymbolType) Then
                moOptionFinder.Close()
                ' Cleared so the next ShowOptionFinder launches a fresh finder.
                moOptionFinder = Nothing
            End If
        End If
    End Sub

    Private Function TradeIDs() As List(Of Long) Implements VTBase70.ITradePlanManager.TradeIDs
        ' InitTrades runs first so mcolSWLiveTrades is filled. ToList returns a new list, so
        ' callers changing it do not change the collection.
        InitTrades()
        Return mcolSWLiveTrades.Values.ToList
    End Function

    Private Sub CreateSpreadPlan(oTradePlan As VTBase70.ITradePlan, bTemplateStyle As Boolean) Implements VTBase70.ITradePlanManager.CreateSpreadPlan
        Dim oClonedEntryOrder As VTBase70.ITradePlanOrder
        Dim oEntryOrder As VTBase70.ITradePlanOrder
        Dim oSpreadOrder As VTBase70.ITradePlanOrder

        ' Only spread templates are reshaped. Plans with any other target return unchanged and are
        ' not re-legged.
        If oTradePlan.TemplateTarget <> VTBase70.ITradePlanTemplate.enuTemplateTarget.enuSpreads Then Return

        ' Template style turns each condition's first enuSpreadA order into a single enuSpread
        ' order and drops every other order in that condition. Conditions with no enuSpreadA order
        ' are untouched.
        If bTemplateStyle Then
            For Each oStep As VTBase70.ITradeStep In oTradePlan.Steps
                For Each oCondition As VTBase70.ITradeCondition In oStep.Conditions
                    ' The loop walks OrdersCopy while Orders itself is cleared and refilled.
                    For Each oOrder As VTBase70.ITradePlanOrder In oCondition.OrdersCopy
                        If oOrder.OrderClass = VTBase70.IOrder.enuOrderClass.enuSpreadA Then
                            oEntryOrder = oOrder.Clone
                            oEntryOrder.OrderClass = VTBase70.IOrder.enuOrderClass.enuSpread
                            oCondition.Orders.Clear()
                            oCondition.Orders.Add(oEntryOrder)
                            Exit For
                        End If
                    Next
                Next
            Next
        Else
            ' Trading style splits each enuSpread order into an enuSpreadA entry clone and an
            ' enuSpreadB clone with the opposite action. The original order is removed.
            For Each oStep As VTBase70.ITradeStep In oTradePlan.Steps
                For Each oCondition As VTBase70.ITradeCondition In oStep.Conditions
                    For Each oOrder As VTBase70.ITradePlanOrder In oCondition.OrdersCopy
                        If oOrder.OrderClass = VTBase70.IOrder.enuOrderClass.enuSpread Then
                            oClonedEntryOrder = oOrder.Clone 'This gets added as a one time order
                            oSpreadOrder = oOrder.Clone 'This gets transformed into the exit order
                            'Identify both orders as mirrors of each other
                            oClonedEntryOrder.OrderClass = VTBase70.IOrder.enuOrderClass.enuSpreadA
                            oSpreadOrder.OrderClass = VTBase70.IOrder.enuOrderClass.enuSpreadB

                            ' Actions are mirrored Buy to Sell, Sell to Buy, SellShort to Cover
                            ' and Cover to SellShort. For example, a Buy spread becomes SpreadA
                            ' Buy plus SpreadB Sell. Any other action leaves SpreadB with the
                            ' cloned action.
                            Select Case oClonedEntryOrder.OrderAction
                                Case VTBase70.IOrder.enuOrderAction.enuBuy
                                    oSpreadOrder.OrderAction = VTBase70.IOrder.enuOrderAction.enuSell
                                Case VTBase70.IOrder.enuOrderAction.enuCover
                                    oSpreadOrder.OrderAction = VTBase70.IOrder.enuOrderAction.enuSellShort
                                Case VTBase70.IOrder.enuOrderAction.enuSellShort
                                    oSpreadOrder.OrderAction = VTBase70.IOrder.enuOrderAction.enuCover
                                Case VTBase70.IOrder.enuOrderAction.enuSell
                                    oSpreadOrder.OrderAction = VTBase70.IOrder.enuOrderAction.enuBuy
                            End Select
                            oCondition.Orders.Remove(oOrder)
                            oCondition.Orders.Add(oClonedEntryOrder)
                            oCondition.Orders.Add(oSpreadOrder)
                        End If
                    Next
                Next
            Next
        End If

        ' Legs are re-identified after either path, including when no order was changed.
        oTradePlan.IdentifyLegs()
    End Sub

    Private WriteOnly Property BrokerageDB() As Object Implements VTBase70.ITradePlanManager.BrokerageDB
        Set(value As Object)
            moBrokerageDB = value
        End Set
    End Property

    Private ReadOnly Property DefaultTemplate() As String Implements VTBase70.ITradePlanManager.DefaultTemplate
        Get
            Return msDefaultTemplate
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing for an unknown chart ID. Unlike ChartPlot, it never creates a plot.
    ''' </summary>
    Private ReadOnly Property GraphObject(sChartID As String) As VTBase70.CGraphBase Implements VTBase70.ITradePlanManager.GraphObject
        Get
            If mcolTradePlanPlots.Contains(sChartID) = True Then
                Return mcolTradePlanPlots.Item(sChartID)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' The chart's chevron plot, made on the chart's first call and given the chart's picture and
    ''' data each time; one plot a chart ID.
    ''' </summary>
    Private Function ChartPlot(ByVal sChartID As String, ByVal oPicture As VTBase70.IOTPicture, ByVal oDP As VTBase70.CNSDPBase) As CTradePlanPlotManager
        Dim oPlot As CTradePlanPlotManager

        If mcolTradePlanPlots.Contains(sChartID) Then
            oPlot = mcolTradePlanPlots.Item(sChartID)
        Else
            oPlot = New CTradePlanPlotManager(Me, moDataManager, moOTUtility)
            mcolTradePlanPlots.Add(sChartID, oPlot)
        End If
        ' Initialize runs on every call, including right after creation. TryCast passes Nothing
        ' when the picture is not a graph manager.
        oPlot.Initialize(oPicture, TryCast(oPicture, VTBase70.IOTGraphManager), oDP)
        Return oPlot
    End Function

    Private Function ChevronAreaWidth(sChartID As String, oPicture As VTBase70.IOTPicture, oDP As VTBase70.CNSDPBase) As Integer Implements VTBase70.ITradePlanManager.ChevronAreaWidth
        ' Returns 0 while disposing or without data, and then does not create a plot for the
        ' chart.
        If mbDisposing OrElse oDP Is Nothing Then Return 0
        Return ChartPlot(sChartID, oPicture, oDP).ChevronAreaWidth()
    End Function

    ''' <summary>
    ''' Fills the chart's chevron buffers over all its bars; DrawBuffers shows them.
    ''' </summary>
    Private Sub DrawIntoBuffers(oDP As VTBase70.CNSDPBase, oPlot As VTBase70.CSystemPlotBase, sChartID As String) Implements VTBase70.ITradePlanManager.DrawIntoBuffers
        If mbDisposing OrElse oDP Is Nothing OrElse oPlot Is Nothing Then Exit Sub
        ' Draws every record from 0 to NumRec - 1 into the plot's buffers, creating the chart's
        ' plot first if it has none.
        ChartPlot(sChartID, oPlot.Picture, oDP).Draw(0, 0, 0, 0, 0, oDP.NumRec - 1)
    End Sub

    Private Sub DrawBuffers(sChartID As String) Implements VTBase70.ITradePlanManager.DrawBuffers
        ' Charts without a plot are skipped, so nothing shows until DrawIntoBuffers or
        ' ChevronAreaWidth has created one.
        If mcolTradePlanPlots IsNot Nothing AndAlso mcolTradePlanPlots.Contains(sChartID) Then
            CType(mcolTradePlanPlots.Item(sChartID), CTradePlanPlotManager).DrawBuffers()
        End If
    End Sub

    ''' <summary>
    ''' Called when the chart closes: its plot releases its buffers and is forgotten.
    ''' </summary>
    Private Sub DestroyPlot(sChartID As String) Implements VTBase70.ITradePlanManager.DestroyPlot
        If mcolTradePlanPlots IsNot Nothing AndAlso mcolTradePlanPlots.Contains(sChartID) Then
            ' Terminate runs before the entry is removed so the plot's buffers are released while
            ' it is still reachable.
            CType(mcolTradePlanPlots.Item(sChartID), CTradePlanPlotManager).Terminate()
            mcolTradePlanPlots.Remove(sChartID)
        End If
    End Sub

    Private ReadOnly Property FulcrumManager() As VTBase70.IFulcrumManager Implements VTBase70.ITradePlanManager.FulcrumManager
        Get
            Return Me.moFulcrumManager
        End Get
    End Property

    Private Sub moTemplateManager_OnCloneTradePlan(oSourcePlan As VTBase70.ITradePlan, ByRef oClone As VTBase70.ITradePlan) Handles moTemplateManager.OnCloneTradePlan
        Dim sScratch As String = String.Empty

        Try
            ' The clone is returned through the ByRef argument. If a filtered exception is caught,
            ' oClone keeps whatever the caller passed in.
            oClone = oSourcePlan.Clone(mcolAllStops, moOTUtility)
        Catch ex As System.Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sScratch) = True
            VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sScratch, True)
        End Try
    End Sub

    Private Sub moTemplateManager_OnDefaultTemplateChanged(sDefault As String) Handles moTemplateManager.OnDefaultTemplateChanged
        Dim oINI As VTUtility70.CIni
        Dim sScratch As String = String.Empty

        Try
            ' A Nothing name is ignored, so neither the stored default nor msDefaultTemplate
            ' changes.
            If Not sDefault Is Nothing Then
                'save this off to db for later
                oINI = New VTUtility70.CIni(VTBrokerageUtility70.CDBUtils.BrokerageDBPath, VTBrokerageUtility70.CDBUtils.INITableName)
                Try
                    ' Saved under the "TradePlans" section first. If the save throws,
                    ' msDefaultTemplate keeps its old value.
                    oINI.SaveData("TradePlans", INI_ITEM_DEFAULT_PLAN, sDefault)
                Finally
                    oINI.Dispose()
                End Try

                msDefaultTemplate = sDefault
            End If
        Catch ex As System.Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sScratch) = True
            VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sScratch, True)
        End Try
    End Sub

    Private Sub moTemplateManager_OnLoadTemplate(sTemplate As String) Handles moTemplateManager.OnLoadTemplate
        Dim oTemplate As VTBase70.ITradePlanTemplate
        Dim sScratch As String = String.Empty

        Try
            ' A template is shared by all symbol types, so both plans have their symbol type set
            ' before editing.
            oTemplate = TradePlanTemplate(sTemplate)

            'For both of these below 'readyness' of template will be validated before
            'db call is made so they should be populated.
            If Not moTradePlanSetup Is Nothing Then
                'templates exist within single db across all symbol types so this is the
                'best way to ensure proper symbol type and target for current template
                oTemplate.LongPlan.SymbolType = moTradePlanSetup.SymbolType
                ' The short plan always takes the long plan's type, which comes from the open
                ' setup window.
                oTemplate.ShortPlan.SymbolType = oTemplate.LongPlan.SymbolType
            Else
                ' Without a setup window the type follows the target: stocks/futures become stock,
                ' options become option, and any other target becomes stock spread.
                If oTemplate.Target = VTBase70.ITradePlanTemplate.enuTemplateTarget.enuStocksFutures Then
                    oTemplate.LongPlan.SymbolType = VTBase70.enuSymbolType.enuSymbolTypeStock
                    oTemplate.ShortPlan.SymbolType = VTBase70.enuSymbolType.enuSymbolTypeStock
                ElseIf oTemplate.Target = VTBase70.ITradePlanTemplate.enuTemplateTarget.enuOptions Then
                    oTemplate.LongPlan.SymbolType = VTBase70.enuSymbolType.enuSymbolTypeOption
                    oTemplate.ShortPlan.SymbolType = VTBase70.enuSymbolType.enuSymbolTypeOption
                Else
                    oTemplate.LongPlan.SymbolType = VTBase70.enuSymbolType.enuSymbolTypeStockSpread
                    oTemplate.ShortPlan.SymbolType = VTBase70.enuSymbolType.enuSymbolTypeStockSpread
                End If
            End If

            'Since templates are persisted in database via plan definitions, they
            'must be 'translated' after retrieval.
            TranslatePlan(oTemplate.LongPlan)
            ' Both plans are translated so their TIFs fit the broker before the manager edits the
            ' template.
            TranslatePlan(oTemplate.ShortPlan)

            moTemplateManager.EditTemplate(oTemplate, oTemplate.CopyLong)
        Catch ex As System.Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sScratch) = True
            VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sScratch, True)
        End Try
    End Sub

    Private Sub moTemplateManager_OnRemoveTemplate(nTarget As VTBase70.ITradePlanTemplate.enuTemplateTarget, sName As String) Handles moTemplateManager.OnRemoveTemplate
        Dim sScratch As String = String.Empty

        Try
            ' The template is deleted from storage first, then from the setup window's list if
            ' that window is open.
            DeleteTemplate(sName)
            If Not moTradePlanSetup Is Nothing Then moTradePlanSetup.RemoveTemplate(nTarget, sName)
        Catch ex As System.Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sScratch) = True
            VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sScratch, True)
        End Try
    End Sub

    Private Sub moTemplateManager_OnTemplateCreated(ByRef oTradePlan As VTBase70.ITradePlan) Handles moTemplateManager.OnTemplateCreated
        Dim sScratch As String = String.Empty

        Try
            ' Newly created plans get the same broker TIF adjustment as loaded ones.
            TranslatePlan(oTradePlan)
        Catch ex As System.Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sScratch) = True
            VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sScratch, True)
        End Try
    End Sub

    Private Sub moTemplateManager_SessionClosed() Handles moTemplateManager.OnSessionClosed
        Dim sScratch As String = String.Empty

        Try
            ' The event can arrive after the manager was already cleared, so the handler stops
            ' there.
            If moTemplateManager Is Nothing Then Exit Sub

            ' The editor is shut down only when the manager was not opened for strategy editing.
            ' StrategyEdit is read before the manager is shut down.
            If Not moTemplateManager.StrategyEdit Then
                moTemplateEditor.Shutdown()
                moTemplateEditor = Nothing
            End If

            moTemplateManager.Shutdown()
            ' Cleared after Shutdown so later handlers see that no manager is open.
            moTemplateManager = Nothing
        Catch ex As System.Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sScratch) = True
            VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sScratch, True)
        End Try
    End Sub

    Private Sub moTemplateEditor_OnSaveTemplate(oTemplate As VTBase70.ITradePlanTemplate) Handles moTemplateEditor.OnSaveTemplate
        Dim sScratch As String = String.Empty

        Try
            SaveNewTemplate(oTemplate)
        Catch ex As System.Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sScratch) = True
            VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sScratch, True)
        End Try
    End Sub

    Private Sub moTemplateEditor_OnSaveAsTemplate() Handles moTemplateEditor.OnSaveAsTemplate
        Dim dlgTemplate As frmTemplate
        Dim aTemplates As List(Of VTBase70.ITradePlanTemplate)
        Dim eEntryType As VTBase70.ITradePlan.enuEntryType
        Dim eResult As System.Windows.Forms.DialogResult
        Dim oTemplate As VTBase70.ITradePlanTemplate
        Dim sScratch As String = String.Empty

        Try
            dlgTemplate = New frmTemplate
            ' The name dialog is modal and owned by moTradePlanEditor. Nothing is saved unless the
            ' user confirms with OK.
            eResult = dlgTemplate.ShowDialog(moTradePlanEditor)

            If eResult = Windows.Forms.DialogResult.OK Then
                ' The template and entry type come from the editor. The dialog then supplies the
                ' new name before the template is saved.
                moTemplateEditor.GetValues(oTemplate, eEntryType)
                dlgTemplate.GetValues(oTemplate.TemplateName)
                SaveNewTemplate(oTemplate)


                ' The list is reloaded after the save so the manager sees the new template.
                aTemplates = Templates()

                'If tradeplan setup is present update it
                If Not moTradePlanSetup Is Nothing Then moTradePlanSetup.AddTemplate(oTemplate)

                'Update templates in manager
                If Not moTemplateManager Is Nothing Then moTemplateManager.UpdateTemplateList(aTemplates, msDefaultTemplate)
                'Update templates in the editor combo box and set active to this template
                moTemplateEditor.AddTemplate(oTemplate)
            End If
        Catch ex As System.Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sScratch) = True
            VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sScratch, True)
        Finally
            ' The dialog is disposed in Finally, so it is released on OK, on cancel and when an
            ' exception is logged.
            If Not dlgTemplate Is Nothing Then dlgTemplate.Dispose()
        End Try
    End Sub

    Private Sub moTemplateEditor_OnUpdateTemplate() Handles moTemplateEditor.OnUpdateTemplate
        Dim eEntryType As VTBase70.ITradePlan.enuEntryType
        Dim oTemplate As VTBase70.ITradePlanTemplate
        Dim sScratch As String = String.Empty

        Try
            ' The editor's current template is saved first, and any open manager's row is
            ' refreshed after the save.
            moTemplateEditor.GetValues(oTemplate, eEntryType)
            UpdateTemplate(oTemplate)

            'If manager present update current item template data
            If moTemplateManager Is Nothing = False Then moTemplateManager.UpdateTemplateData(oTemplate)

            'In some cases, mainly option strategies, the template name is changed as part of the related spread
            'plan differences.  The name is changed but isn't reflected in the setup screen that is used by the
            'trading part of the app.  The idea to address this issue is to update the newly revised spread plan
            'to the setup screen if visible.  This presently only happens with an option strategy and may need
            'adjusting.
            If Not moTradePlanSetup Is Nothing Then
                Dim oSpreadPlan As VTBase70.ITradePlan

                ' Only the side the setup window is showing, long or short, is rebuilt and sent
                ' back to it.
                If moTradePlanSetup.IsLong Then
                    oSpreadPlan = oTemplate.LongPlan
                Else
                    oSpreadPlan = oTemplate.ShortPlan
                End If

                ' Trading style splits spread orders into mirrored SpreadA and SpreadB legs before
                ' the plan reaches the setup window.
                Me.CreateSpreadPlan(oSpreadPlan, False)
                moTradePlanSetup.SetupTradePlan(oSpreadPlan, False, oTemplate.CopyLong, False)
            End If
        Catch ex As System.Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sScratch) = True
            VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sScratch, True)
        End Try
    End Sub

    Private Sub moTemplateEditor_OnLoadTemplate(sTemplate As String) Handles moTemplateEditor.OnLoadTemplate
        Dim eEntryType As VTBase70.ITradePlan.enuEntryType
        Dim oTemplate As VTBase70.ITradePlanTemplate
        Dim sScratch As String = String.Empty

        Try
            ' Read first to obtain eEntryType. The template it returns is replaced by the stored
            ' one on the next line.
            moTemplateEditor.GetValues(oTemplate, eEntryType)
            oTemplate = TradePlanTemplate(sTemplate)

            'Since templates are persisted in database via plan definitions, they
            'must be 'translated' after retrieval.
            TranslatePlan(oTemplate.LongPlan)
            ' Both plans are translated after retrieval so their TIFs fit the broker before
            ' editing.
            TranslatePlan(oTemplate.ShortPlan)

            'Must reset target if new template is created since type of tradeplan is
            'determined when new template is made (eg most recent on Option Chain is "Option Strategy"
            'so the new target will be possibly becoming an IF Template.  The target on the editor is
            'set to this for quick selection / clicking purposes.
            If moTemplateEditor.NewTemplate Then oTemplate.Target = moTemplateEditor.TemplateTarget
            ' For a new template the editor's own target replaces the stored one, so the editor
            ' opens with the target it already shows.
            moTemplateEditor.EditTemplate(oTemplate, 0, 0, moTemplateEditor.NewTemplate, eEntryType, moTemplateEditor.IsDialog, False)
        Catch ex As System.Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sScratch) = True
            VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sScratch, True)
        End Try
    End Sub

    Private Sub moTemplateEditor_OnManageTemplates() Handles moTemplateEditor.OnManageTemplates
        Dim sTemplates As List(Of String)
        Dim oTemplates As List(Of VTBase70.ITradePlanTemplate)
        Dim wiWindowInfo As VTBase70.IWindowInfo
        Dim sScratch As String = String.Empty

        Try
            sTemplates = New List(Of String)()
            ' No manager window is opened while this object is being disposed.
            If mbDisposing Then Exit Sub

            oTemplates = Templates()

            moOTUtility.MainWindowDetails(wiWindowInfo)
            moTemplateManager = New frmTemplateManager
            moTemplateManager.StartPosition = Windows.Forms.FormStartPosition.CenterScreen
            ' The manager is parented to the main window's handle, centered on screen, and filled
            ' with the current templates and default before it is shown modally.
            moTemplateManager.Initialize(Nothing, True, wiWindowInfo.Handle)
            moTemplateManager.UpdateTemplateList(oTemplates, msDefaultTemplate)
            moTemplateManager.ShowDialog()

            'Attempt to update editor particularly since templates may have been renamed
            sTemplates = TemplateNames()
            moTemplateEditor.UpdateTemplateList(sTemplates)
        Catch ex As System.Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sScratch) = True
            VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sScratch, True)
        End Try
    End Sub


End Class
