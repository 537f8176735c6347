' Searches variations of trade plan templates' option legs for combinations that suit a price and
' time target, then scores each one by gain, risk and margin. Find picks the plans for each
' template and direction and snapshots the first step's orders into a CFinderData. It then starts
' a worker thread and pumps UI events until the worker sets Processed. The worker recursively
' shifts each option leg's expiration and strike offsets, checks that the legs keep their starting
' layout, and filters by quotes, target dates and margin; each new combination becomes a result
' scored by CalcGain and then CalcRisk. A cancel flag set from the progress form stops both the
' worker and Find's loops.
Imports System.Threading
Imports System.Drawing
Imports VTBase70
Imports VTBrokerageUtility70
Imports VTUtility70
Imports enuOrderAction = VTBase70.IOrder.enuOrderAction
Imports enuOrderClass = VTBase70.IOrder.enuOrderClass

Partial Friend Class COptionFinder
	
	''' <summary>
	''' Name given to every worker thread that Find starts for a plan.
	''' </summary>
	Private Const THREAD_NAME_FINDER As String = "Example Vendor : Option Finder Thread"
	''' <summary>
	''' Count of target points that CalcGain splits into a lower group of four and an upper group of
	''' four.
	''' </summary>
	Private Const NUM_POINTS_INSIDE_OUTSIDE As Int16 = 8
	''' <summary>
	''' With at least this many graph points, point 1 gives the end of the target range and point
	''' 2's price the upper bound of the short-bias risk scan; with fewer points, only point 0 is
	''' used.
	''' </summary>
	Private Const NUM_POINTS_INSIDE As Int16 = 4
	''' <summary>
	''' Size of the single target point that GetTargetPoints builds from settings when no graph
	''' points are given.
	''' </summary>
	Private Const NUM_POINTS_TARGET As Int16 = 1
	
	Private moTradePlanManager As ITradePlanManager
	''' <summary>
	''' Series the finder runs on; its last record supplies the current close, date, symbol and
	''' option chain.
	''' </summary>
	Private moDPCurrent As COTDPBase
	''' <summary>
	''' Daily series taken from the chart series in the constructor; its last record is the daily
	''' record used for historical option prices and for counting days to expiration.
	''' </summary>
	Private moDailyDP As COTDPBase
	''' <summary>
	''' Set by OnCancel on the UI thread and polled both by Find and by the worker thread's
	''' recursive search.
	''' </summary>
	Private mbCancel As Boolean
	
	''' <summary>
	''' Market view chosen by the caller; GetPlansToRun maps it to the long plan, the short plan,
	''' both or none, depending on the template's options class. The last two members take 3 and 4
	''' implicitly.
	''' </summary>
	Public Enum enuDirection
		enuBullish = 0
		enuBearish = 1
		enuNeutral = 2
		enuNeutralBullish
		enuNeutralBearish
	End Enum
	
	''' <summary>
	''' Result figures a list can be ranked by; within this class only RankByToShortString reads it.
	''' </summary>
	Public Enum enuRankBy
		enuMargin = 0
		enuGainPercent
		enuGainDollar
		enuRiskDollar
		enuRiskPercent
		enuRewardRisk
	End Enum
	
	''' <summary>
	''' State of one search, handed to the worker thread as its start argument and read back by Find
	''' through Processed. TPOrders holds the live orders of the plan's first step, which the search
	''' mutates in place; TPOrderCopies holds clones keyed by LegID that keep each leg's starting
	''' expiration, strike offset and ITM flag.
	''' </summary>
	Private Class CFinderData
		Public Template As ITradePlanTemplate
		Public TradePlan As ITradePlan
		Public TPOrders As List(Of ITradePlanOrder)
		Public TPOrderCopies As Dictionary(Of Integer, ITradePlanOrder)
		''' <summary>
		''' Signatures built by RunProcessed for combinations already turned into results, so a
		''' combination reached by several recursion paths is added only once.
		''' </summary>
		Public ParamsRan As HashSet(Of String)
		''' <summary>
		''' Contract found for a set of order parameters; Reset leaves it alone, so lookups are
		''' shared by every plan and template of one Find call.
		''' </summary>
		Public ContractsCache As Dictionary(Of String, IOptionContract)
		''' <summary>
		''' Positions built by GetPositions, keyed by quantity and the order fields that select a
		''' contract.
		''' </summary>
		Public PositionsCache As Dictionary(Of String, CPositionInfo)
		''' <summary>
		''' Contract of each leg's starting order, filled once when the worker thread begins.
		''' </summary>
		Public BaseContracts As Dictionary(Of Integer, IOptionContract)
		''' <summary>
		''' Contract currently chosen for each leg; a leg's entry is removed whenever its strike or
		''' expiration changes.
		''' </summary>
		Public RunContracts As Dictionary(Of Integer, IOptionContract)
		Public Results As List(Of COptionFinderResult)
		''' <summary>
		''' Target points from the chart, with X as a TBO and Y as a price; the same array goes to
		''' CalcGain and CalcRisk.
		''' </summary>
		Public GraphPoints() As PointF
		Public Direction As enuDirection
		Public Settings As COptionFinderSettings
		Public Processed As Boolean
		''' <summary>
		''' Every option leg must expire on or after these dates; see ValidPositions.
		''' </summary>
		Public TargetStartDate As Date
		Public TargetEndDate As Date
		''' <summary>
		''' Margin of the combination under test, set just before the second PassFilters runs and
		''' then copied into the result.
		''' </summary>
		Public Margin As Double
		''' <summary>
		''' Offsets added to each leg's starting strike and expiration. The minimums are negated, so
		''' with non-negative settings each range lies within -10 to 10.
		''' </summary>
		Public StrikeOffsetMin As Integer
		Public StrikeOffsetMax As Integer
		Public ExpOffsetMin As Integer
		Public ExpOffsetMax As Integer
		''' <summary>
		''' Last records of moDPCurrent and moDailyDP when the search began.
		''' </summary>
		Public CurrentRec As Integer
		Public DailyRec As Integer
		
		Public Sub New()
			TPOrders = New List(Of ITradePlanOrder)
			TPOrderCopies = New Dictionary(Of Integer, ITradePlanOrder)
			ParamsRan = New HashSet(Of String)
			ContractsCache = New Dictionary(Of String, IOptionContract)
			PositionsCache = New Dictionary(Of String, CPositionInfo)
			BaseContracts = New Dictionary(Of Integer, IOptionContract)
			RunContracts = New Dictionary(Of Integer, IOptionContract)
		End Sub
		
		''' <summary>
		''' Clears the per-plan state between plans; ContractsCache, Results and the fields set once
		''' per Find call stay as they are.
		''' </summary>
		Public Sub Reset()
			TPOrders.Clear()
			TPOrderCopies.Clear()
			ParamsRan.Clear()
			PositionsCache.Clear()
			BaseContracts.Clear()
			RunContracts.Clear()
			' Must be False before the next worker starts, because Find's wait loop ends as soon
			' as it reads True.
			Processed = False
		End Sub
	End Class
	
	''' <summary>
	''' The daily series is requested from oDP with enuPeriodDaily and 1, so the gain and risk day
	''' counts are in days whatever the chart's bar size.
	''' </summary>
	Public Sub New(ByVal oTradePlanManager As ITradePlanManager, ByVal oDP As COTDPBase)
		moTradePlanManager = oTradePlanManager
		moDPCurrent = oDP
		moDailyDP = CType(oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, enuPeriodicity.enuPeriodDaily, 1), COTDPBase)
	End Sub
	
	''' <summary>
	''' Short column label for a ranking choice; any value outside enuRankBy yields "UNK".
	''' </summary>
	Friend Shared Function RankByToShortString(ByVal nRankBy As COptionFinder.enuRankBy) As String
		Select Case nRankBy
			Case enuRankBy.enuGainDollar
				Return "$ Gain"
			
			Case enuRankBy.enuGainPercent
				Return "% Gain"
			
			Case enuRankBy.enuMargin
				Return "Margin"
			
			Case enuRankBy.enuRiskDollar
				Return "$ Risk"
			
			Case enuRankBy.enuRiskPercent
				Return "% Risk"
			
			Case enuRankBy.enuRewardRisk
				Return "R:R"
			
			Case Else
				Return "UNK"
		End Select
	End Function
	
	''' <summary>
	''' Returns the results of all templates in one list. The list is empty when listTemplates is
	''' empty or either series has no last record. The Finally block closes the progress form even
	''' if a search throws.
	''' </summary>
	Friend Function Find(ByVal listTemplates As List(Of ITradePlanTemplate), ByVal oSettings As COptionFinderSettings, ByVal aoGraphPoints() As PointF, ByVal nDirection As enuDirection, ByVal fInitialQuantity As Single, ByVal nOFHandle As IntPtr) As List(Of COptionFinderResult)
		Dim aoResultsLookup As Dictionary(Of String, List(Of COptionFinderResult)) = New Dictionary(Of String, List(Of COptionFinderResult))
		Dim aoResults As List(Of COptionFinderResult) = New List(Of COptionFinderResult)
		Dim oPlansToRun As List(Of ITradePlan) = New List(Of ITradePlan)
		Dim oFinder As frmProgress = New frmProgress
		Dim oTemplate As ITradePlanTemplate
		Dim oThread As Thread
		Dim oPlan As ITradePlan
		Dim oStep As ITradeStep
		Dim oCondition As ITradeCondition
		Dim nEnd As Integer
		Dim oFinderData As CFinderData = New CFinderData
		Dim oPartialResults As List(Of COptionFinderResult)
		Dim nStart As Integer
		Dim nIndex As Integer
		Dim oOrder As ITradePlanOrder
		
		If listTemplates.Count <= 0 Then Return aoResults
		
		nStart = CTradePlanUtils.GetLastRec(moDPCurrent)
		nEnd = CTradePlanUtils.GetLastRec(moDailyDP)
		If nStart < 0 OrElse nEnd < 0 Then Return aoResults
		
		' Each bound is capped at 10 steps and the minimums are negated: StrikeMinOffset 3 with
		' StrikeMaxOffset 15 gives strike offsets -3 to 10.
		oFinderData.StrikeOffsetMax = Math.Min(oSettings.StrikeMaxOffset, 10)
		oFinderData.StrikeOffsetMin = 0 - Math.Min(oSettings.StrikeMinOffset, 10)
		oFinderData.ExpOffsetMax = Math.Min(oSettings.ExpMaxOffset, 10)
		oFinderData.ExpOffsetMin = 0 - Math.Min(oSettings.ExpMinOffset, 10)
		
		' Needs at least one graph point, since GetTargetRange reads aoGraphPoints(0) without a
		' check.
		GetTargetRange(oSettings, aoGraphPoints, moDPCurrent, oFinderData.TargetStartDate, oFinderData.TargetEndDate)
		
		oFinderData.CurrentRec = nStart
		oFinderData.DailyRec = nEnd
		oFinderData.Settings = oSettings
		oFinderData.GraphPoints = aoGraphPoints
		
		' The bar runs from 0 to 100 and advances once per template.
		oFinder.Initialize(0, 100, nOFHandle, TL("Option Finder Progress"), True)
		oFinder.Show()
		
		' The handler sets mbCancel, which both this loop and the worker thread check; it is
		' removed again in Finally.
		AddHandler oFinder.OnCancel, AddressOf OnCancel
		
		Try
			For nIndex = 0 To listTemplates.Count - 1
				oTemplate = listTemplates(nIndex)
				oFinderData.Template = oTemplate
				
				' Template names must be distinct, because Dictionary.Add throws on a key already
				' present. The list stored here receives the worker's results through
				' oFinderData.Results.
				aoResultsLookup.Add(oTemplate.TemplateName, New List(Of COptionFinderResult))
				oFinderData.Results = aoResultsLookup(oTemplate.TemplateName)
				
				' Can be empty, for example for a bullish/bearish template with a plain neutral
				' direction; then no worker starts for that template.
				oPlansToRun = GetPlansToRun(nDirection, oTemplate, oSettings.RunAllPlans)
				
				For Each oPlan In oPlansToRun
					oFinder.Message = TL("Finding All Option Positions in '%1'.", oTemplate.TemplateName)
					
					' Only the first step's conditions are searched, and plans without steps are
					' skipped.
					If Not (oPlan Is Nothing) AndAlso oPlan.Steps.Count > 0 Then
						' GetPositions scales each leg's QuantityPercent from this quantity.
						oPlan.InitialQuantity = fInitialQuantity
						oStep = oPlan.Steps(0)
						'Build a copy that we can restore in finderData.
						For Each oCondition In oStep.Conditions
							' A LegID already seen in an earlier condition is skipped, so each leg
							' appears once in TPOrders, and TPOrders and TPOrderCopies hold the
							' same legs.
							For Each oOrder In oCondition.Orders
								If Not oFinderData.TPOrderCopies.ContainsKey(oOrder.LegID) Then
									oFinderData.TPOrderCopies.Add(oOrder.LegID, oOrder.Clone)
									oFinderData.TPOrders.Add(oOrder)
								End If
							Next
						Next
						oFinderData.TradePlan = oPlan
						' The search runs on its own thread while this thread keeps the UI
						' responsive.
						oThread = New Thread(AddressOf FindPositionCombos)
						oThread.Name = THREAD_NAME_FINDER
						oThread.Start(oFinderData)
						
						' Polls every 100 ms and pumps UI events so the progress form can raise
						' OnCancel. The worker sets Processed in a Finally block, so the loop ends
						' even when the search throws.
						Do While oFinderData.Processed = False
							VTProcess70.modMain.goProcess.DoEvents(False)
							Thread.Sleep(100)
						Loop
					End If
					' Runs after every plan, whether or not a worker started, so the next plan
					' begins with empty per-plan collections.
					oFinderData.Reset()
					If mbCancel Then Exit For
				Next
				
				' With 3 templates the bar reads 33, then 67, then 100.
				oFinder.UpdateProgress(CInt((nIndex + 1) * 100 / listTemplates.Count))
				If mbCancel Then Exit For
			Next
			
			'Get ready to go!!!
			oFinder.Message = TL("Saving results.")
			
			' Results found before a cancel are returned as well.
			For Each oPartialResults In aoResultsLookup.Values
				aoResults.AddRange(oPartialResults)
			Next
		Finally
			RemoveHandler oFinder.OnCancel, AddressOf OnCancel
			oFinder.Close()
		End Try
		
		Return aoResults
	End Function
	
	''' <summary>
	''' Recomputes gain, profit level and risk of existing results for new settings or graph points,
	''' pricing at the latest records of both series. Each result's Positions and ValueAtEntry are
	''' reused as they stand. Nothing changes when the list is empty or either series has no
	''' records.
	''' </summary>
	Friend Sub RecalcRisk(ByVal oSettings As COptionFinderSettings, ByVal aoGraphPoints() As PointF, ByVal listResults As List(Of COptionFinderResult))
		Dim aoPositions() As CPositionInfo
		Dim dFirstExpiration As Date
		Dim fErrorAtEntry As Single
		Dim fBidAskSpread As Single
		Dim nStart As Integer
		Dim nEnd As Integer
		Dim oPos As CPositionInfo
		Dim oResult As COptionFinderResult
		
		If listResults Is Nothing OrElse listResults.Count <= 0 Then Exit Sub
		
		nStart = CTradePlanUtils.GetLastRec(moDPCurrent)
		nEnd = CTradePlanUtils.GetLastRec(moDailyDP)
		If nStart < 0 OrElse nEnd < 0 Then Exit Sub
		
		For Each oResult In listResults
			aoPositions = oResult.Positions.ToArray
			
			' Earliest expiration among the option legs; it stays Date.MaxValue when a result
			' holds only stock legs.
			dFirstExpiration = Date.MaxValue
			For Each oPos In aoPositions
				If oPos.SymbolType = enuSymbolType.enuSymbolTypeOption Then
					If oPos.Contract.ExpirationDate.CompareTo(dFirstExpiration) < 0 Then
						dFirstExpiration = oPos.Contract.ExpirationDate
					End If
				End If
			Next
			
			' Unlike BuildResult, which uses the current series' date and close, the entry error
			' here uses the daily series' date and close at its last record.
			fErrorAtEntry = CTradeStats.ErrorAtEntry(aoPositions, nEnd, moDailyDP.Date(nEnd), moDailyDP.Close(nEnd))
			fBidAskSpread = CTradeStats.CalcOptionBidAskSpread(aoPositions)
			
			'Requires binary search, so no Parallel benefit.
			CalcGain(oSettings, aoPositions, aoGraphPoints, dFirstExpiration, nEnd, nStart, fErrorAtEntry, fBidAskSpread, oResult)
			
			' Must follow CalcGain: RewardRisk divides the new GainDollar, and with no graph
			' points the risk scan reads the TargetPoints that CalcGain kept.
			CalcRisk(oSettings, aoPositions, aoGraphPoints, dFirstExpiration, nEnd, nStart, fErrorAtEntry, fBidAskSpread, oResult)
		Next
	End Sub
	
	''' <summary>
	''' Converts the graph's X values, which are TBO positions on oDP, to dates. With four or more
	''' points the range runs from point 0 to point 1; otherwise both dates come from point 0.
	''' </summary>
	Private Shared Sub GetTargetRange(ByVal oSettings As COptionFinderSettings, ByVal aoGraphPoints() As PointF, ByVal oDP As COTDPBase, ByRef dTargetStartDate As Date, ByRef dTargetEndDate As Date)
		dTargetStartDate = oDP.ConvertTBOToDate(aoGraphPoints(0).X, oDP.Periodicity, oDP.Compression)
		
		If aoGraphPoints.Length >= NUM_POINTS_INSIDE Then
			dTargetEndDate = oDP.ConvertTBOToDate(aoGraphPoints(1).X, oDP.Periodicity, oDP.Compression)
		Else
			dTargetEndDate = oDP.ConvertTBOToDate(aoGraphPoints(0).X, oDP.Periodicity, oDP.Compression)
		End If
	End Sub
	
	''' <summary>
	''' For bullish/bearish templates one plan matches the direction: the short plan for either
	''' bearish view, the long plan for either bullish view, and none for plain neutral. Other
	''' templates give both plans for any neutral view, and for plain bullish or bearish only when
	''' bAlwaysRunAll is set. A value outside enuDirection returns Nothing instead of a list.
	''' </summary>
	Private Function GetPlansToRun(ByVal nDirection As enuDirection, ByVal oTemplate As ITradePlanTemplate, ByVal bAlwaysRunAll As Boolean) As List(Of ITradePlan)
		Dim oPlans As List(Of ITradePlan) = New List(Of ITradePlan)
		
		If oTemplate.OptionsClass = ITradePlanTemplate.enuOptionsClass.enuBullishBearish Then
			Select Case nDirection
				Case enuDirection.enuBearish
					oPlans.Add(moTradePlanManager.CloneTradePlan(oTemplate.ShortPlan))
				Case enuDirection.enuBullish
					oPlans.Add(moTradePlanManager.CloneTradePlan(oTemplate.LongPlan))
				Case enuDirection.enuNeutral
					'Don't add any plans for singles, since no neutral plans...
				Case enuDirection.enuNeutralBearish
					oPlans.Add(moTradePlanManager.CloneTradePlan(oTemplate.ShortPlan))
				Case enuDirection.enuNeutralBullish
					oPlans.Add(moTradePlanManager.CloneTradePlan(oTemplate.LongPlan))
				Case Else
					Return Nothing
			End Select
		Else
			Select Case nDirection
				Case enuDirection.enuBearish
					If bAlwaysRunAll Then
						oPlans.Add(moTradePlanManager.CloneTradePlan(oTemplate.LongPlan))
						oPlans.Add(moTradePlanManager.CloneTradePlan(oTemplate.ShortPlan))
					End If
				Case enuDirection.enuBullish
					If bAlwaysRunAll Then
						oPlans.Add(moTradePlanManager.CloneTradePlan(oTemplate.LongPlan))
						oPlans.Add(moTradePlanManager.CloneTradePlan(oTemplate.ShortPlan))
					End If
				Case enuDirection.enuNeutral, enuDirection.enuNeutralBullish, enuDirection.enuNeutralBearish
					oPlans.Add(moTradePlanManager.CloneTradePlan(oTemplate.LongPlan))
					oPlans.Add(moTradePlanManager.CloneTradePlan(oTemplate.ShortPlan))
				Case Else
					Return Nothing
			End Select
		End If
		
		Return oPlans
	End Function
	
	''' <summary>
	''' Thread entry point; oData must be a CFinderData. It fills BaseContracts from the starting
	''' copies of the option legs, then starts the recursion at the first leg with the lowest
	''' expiration and strike offsets.
	''' </summary>
	Private Sub FindPositionCombos(ByVal oData As Object)
		Dim oFinderData As CFinderData = CType(oData, CFinderData)
		Dim oOrder As ITradePlanOrder
		
		Try
			For Each oOrder In oFinderData.TPOrderCopies.Values
				If oOrder.OrderClass <> enuOrderClass.enuStockFuture Then
					oFinderData.BaseContracts.Add(oOrder.LegID, GetContractFromOrder(oOrder, oFinderData, True))
				End If
			Next
			
			FindPositionCombos(oFinderData.ExpOffsetMin, oFinderData.StrikeOffsetMin, 0, oFinderData)
		Finally
			' Set however the search ends, including cancellation or an exception, so that Find's
			' wait loop can exit.
			oFinderData.Processed = True
		End Try
	End Sub
	
	''' <summary>
	''' Depth-first enumeration of leg variations. For each leg from nStartOrder on, every
	''' expiration and strike offset is applied to the live order relative to its copy. The
	''' combination of all legs is then checked, and the call recurses into the later legs, so each
	''' later leg sweeps its full range for every setting of the earlier ones. After its loops, a
	''' leg returns to its starting expiration, strike and ITM state.
	''' </summary>
	Private Sub FindPositionCombos(ByVal nStartExpOffset As Integer, ByVal nStartStrikeOffset As Integer, ByVal nStartOrder As Integer, ByVal oFinderData As CFinderData)
		Dim nOrderIndex As Integer
		Dim nExp As Integer
		Dim nStrike As Integer
		Dim oOptionOrder As ITradePlanOrder
		Dim oOptionOrderCopy As ITradePlanOrder
		Dim aoPositions() As CPositionInfo
		Dim oResult As COptionFinderResult
		Dim sParams As String
		
		For nOrderIndex = nStartOrder To oFinderData.TPOrders.Count - 1
			oOptionOrder = oFinderData.TPOrders(nOrderIndex)
			' Stock or future legs have nothing to vary, so the recursion just moves on to the
			' next leg.
			If oOptionOrder.OrderClass <> enuOrderClass.enuStockFuture Then
				oOptionOrderCopy = oFinderData.TPOrderCopies(oOptionOrder.LegID)
				
				For nExp = nStartExpOffset To oFinderData.ExpOffsetMax
					' Expiration indexes stay within 0 to 10, and offsets that would leave that
					' range are skipped. With a starting index of 1 and offsets -3 to 2, only -1
					' to 2 are tried, giving indexes 0 to 3.
					If nExp < 0 Then
						If (oOptionOrderCopy.OptionExpiration + nExp) < 0 Then Continue For
						oOptionOrder.OptionExpiration = oOptionOrderCopy.OptionExpiration + nExp
					Else
						If (oOptionOrderCopy.OptionExpiration + nExp) > 10 Then Continue For
						oOptionOrder.OptionExpiration = oOptionOrderCopy.OptionExpiration + nExp
					End If
					
					For nStrike = nStartStrikeOffset To oFinderData.StrikeOffsetMax
						' Negative strike offsets either stop at the money or, with AllowCrossATM,
						' cross it. A copy 1 strike away with nStrike -3 gives -2, so OptionITM
						' flips and the offset becomes 2.
						If nStrike < 0 Then
							If oFinderData.Settings.AllowCrossATM Then
								oOptionOrder.OptionOffsetAmount = oOptionOrderCopy.OptionOffsetAmount + nStrike
								If oOptionOrder.OptionOffsetAmount < 0 Then
									oOptionOrder.OptionITM = Not oOptionOrder.OptionITM
									oOptionOrder.OptionOffsetAmount = Math.Abs(oOptionOrder.OptionOffsetAmount)
								End If
							Else
								If (oOptionOrderCopy.OptionOffsetAmount + nStrike) < 0 Then Continue For
								oOptionOrder.OptionOffsetAmount = oOptionOrderCopy.OptionOffsetAmount + nStrike
							End If
						Else
							' Offsets more than 10 strikes from the money are skipped.
							If (oOptionOrderCopy.OptionOffsetAmount + nStrike) > 10 Then Continue For
							oOptionOrder.OptionOffsetAmount = oOptionOrderCopy.OptionOffsetAmount + nStrike
						End If
						
						' GetContractFromOrder answers from RunContracts by LegID first, so this
						' leg's entry must go whenever its strike or expiration changes; otherwise
						' the previous contract would be priced again. Entries of deeper legs are
						' dropped when those legs change, and once they are restored.
						oFinderData.RunContracts.Remove(oOptionOrder.LegID)
						
						' The cheaper checks come first: each leg's quotes against the filters,
						' then the layout of the legs against their starting contracts, beginning
						' from the last leg. Only after these pass are positions built and priced.
						If PassFilters(oFinderData) AndAlso ValidOptionsFlow(oFinderData.TPOrders.Count - 1, oFinderData) Then
							aoPositions = GetPositions(oFinderData)
							
							' This also rejects combinations where a leg had no contract, because
							' GetPositions then returns fewer positions than there are legs.
							If ValidPositions(oFinderData, aoPositions) Then
								' Margin for one unit of the combination, rounded to cents; the
								' margin filter and the result both read it from oFinderData.
								oFinderData.Margin = Math.Round(CTradeStats.Margin(aoPositions, 1), 2)
								
								If PassFilters(oFinderData, aoPositions) Then
									' The signature is recorded only when a result is actually
									' added.
									If Not RunProcessed(oFinderData, sParams) Then
										oResult = BuildResult(oFinderData, aoPositions)
										oFinderData.Results.Add(oResult)
										oFinderData.ParamsRan.Add(sParams)
									End If
								End If
							End If
						End If
						
						'Check for cancellation:
						If mbCancel Then Exit Sub
						
						' Passes the starting offsets, not nExp and nStrike, so that later legs
						' begin their sweep at the lowest offsets.
						FindPositionCombos(nStartExpOffset, nStartStrikeOffset, nOrderIndex + 1, oFinderData)
					Next
					
					'Restore the strike offset before we go through the expiration offsets:
					oOptionOrder.OptionITM = oOptionOrderCopy.OptionITM
					oOptionOrder.OptionOffsetAmount = oOptionOrderCopy.OptionOffsetAmount
				Next
				'Restore the expiration date...
				oOptionOrder.OptionExpiration = oOptionOrderCopy.OptionExpiration
				' Drops the leg's run contract so the next lookup prices its restored starting
				' order rather than its last variation.
				oFinderData.RunContracts.Remove(oOptionOrder.LegID)
			Else
				FindPositionCombos(nStartExpOffset, nStartStrikeOffset, nOrderIndex + 1, oFinderData)
			End If
		Next
	End Sub
	
	''' <summary>
	''' Checks that the legs keep the layout of their starting contracts. For leg nStart and each
	''' earlier option leg, if one base contract expires later than the other, or has the higher
	''' strike, the current contracts must keep that relation, and equal values must stay equal. It
	''' then recurses with nStart - 1. For example, a calendar whose outer leg starts in a later
	''' month fails once a variation makes that leg expire first.
	''' </summary>
	Private Function ValidOptionsFlow(ByVal nStart As Integer, ByVal oFinderData As CFinderData) As Boolean
		Dim oOutsideOrder As ITradePlanOrder
		Dim oOutsideOrderCopy As ITradePlanOrder
		Dim oOutsideContract As IOptionContract
		Dim oOutsideContractBase As IOptionContract
		
		Dim oInsideOrder As ITradePlanOrder
		Dim oInsideOrderCopy As ITradePlanOrder
		Dim oInsideContract As IOptionContract
		Dim oInsideContractBase As IOptionContract
		
		Dim bResult1 As Boolean = True
		Dim bResult2 As Boolean = True
		Dim bResult3 As Boolean = True
		Dim nIndex As Integer
		
		' Index 0 has no earlier leg to compare with, which also ends the recursion.
		If nStart <= 0 OrElse nStart >= oFinderData.TPOrders.Count Then Return True
		
		oOutsideOrder = oFinderData.TPOrders(nStart)
		oOutsideOrderCopy = oFinderData.TPOrderCopies(oOutsideOrder.LegID)
		
		oOutsideContract = GetContractFromOrder(oOutsideOrder, oFinderData, False)
		' The copy reaches BaseContracts, so the comparison is against the leg's starting
		' contract.
		oOutsideContractBase = GetContractFromOrder(oOutsideOrderCopy, oFinderData, True)
		
		bResult1 = ((oOutsideContract IsNot Nothing) AndAlso (oOutsideContractBase IsNot Nothing))
		If Not bResult1 Then Return bResult1
		
		'Valid if the expirations are increasing from starting via the copy contract
		'to the new starting contract with the inner contract target expirations between the two...
		For nIndex = nStart - 1 To 0 Step -1
			oInsideOrder = oFinderData.TPOrders(nIndex)
			
			' Pairs that involve a stock or future leg are not compared.
			If oOutsideOrder.OrderClass <> enuOrderClass.enuStockFuture AndAlso oInsideOrder.OrderClass <> enuOrderClass.enuStockFuture Then
				oInsideOrderCopy = oFinderData.TPOrderCopies(oInsideOrder.LegID)
				
				oInsideContract = GetContractFromOrder(oInsideOrder, oFinderData, False)
				oInsideContractBase = GetContractFromOrder(oInsideOrderCopy, oFinderData, True)
				
				bResult1 = bResult1 AndAlso _
					((oInsideContract IsNot Nothing) AndAlso (oInsideContractBase IsNot Nothing))
				
				If bResult1 Then
					' Strikes are compared only when the expiration relation holds.
					If oOutsideContractBase.Contract.ExpirationDate > oInsideContractBase.Contract.ExpirationDate Then
						bResult2 = (oOutsideContract.Contract.ExpirationDate > oInsideContract.Contract.ExpirationDate)
					ElseIf oOutsideContractBase.Contract.ExpirationDate < oInsideContractBase.Contract.ExpirationDate Then
						'We have to look at all of the other expirations, since the first inner
						'contract could have been an outside one, if we were working with one of the inner ones. I.E.
						'starting with the last expiration index to the first and compare the target expirations,
						'to calculate the percentaage that the starting positions spaced correctly
						bResult2 = (oOutsideContract.Contract.ExpirationDate < oInsideContract.Contract.ExpirationDate)
					Else
						bResult2 = (oOutsideContract.Contract.ExpirationDate = oInsideContract.Contract.ExpirationDate)
					End If
					
					If bResult2 Then
						If oOutsideContractBase.Contract.StrikePrice > oInsideContractBase.Contract.StrikePrice Then
							bResult3 = (oOutsideContract.Contract.StrikePrice > oInsideContract.Contract.StrikePrice)
						ElseIf oOutsideContractBase.Contract.StrikePrice < oInsideContractBase.Contract.StrikePrice Then
							bResult3 = (oOutsideContract.Contract.StrikePrice < oInsideContract.Contract.StrikePrice)
						Else
							bResult3 = (oOutsideContract.Contract.StrikePrice = oInsideContract.Contract.StrikePrice)
						End If
					End If
				End If
			End If
			
			'Fail completely if any part of this fails:
			If Not bResult1 OrElse Not bResult2 OrElse Not bResult3 Then
				Exit For
			End If
		Next
		
		' Every check for this leg passed, so the same test is applied with the next leg inward as
		' the outer leg.
		If bResult1 Then
			If bResult2 Then
				If bResult3 Then
					Return ValidOptionsFlow(nStart - 1, oFinderData)
				End If
			End If
		End If
		
		' This is reached only after a failed check, so it returns False.
		Return Not ((Not bResult1) OrElse (Not bResult2) OrElse (Not bResult3))
	End Function
	
	''' <summary>
	''' Builds one CPositionInfo per leg from the live orders, in TPOrders order. Quantity is
	''' InitialQuantity (at least 100 for option templates, at least 1 otherwise) times
	''' QuantityPercent, made negative for any action other than buy or cover. InitialQuantity 1 on
	''' an option template with 50% on a sell gives -50. A leg without a contract is left out, so
	''' the array can be shorter than TPOrders.
	''' </summary>
	Private Function GetPositions(ByVal oFinderData As CFinderData) As CPositionInfo()
		Dim oPlan As ITradePlan = oFinderData.TradePlan
		Dim oOrder As ITradePlanOrder
		Dim oContract As IOptionContract
		Dim dPrice As Double
		Dim aoPositions As List(Of CPositionInfo) = New List(Of CPositionInfo)
		Dim fInitialQuantity As Single
		Dim fOrderQuantity As Single
		Dim sKey As String
		Dim oPosition As CPositionInfo
		
		If oPlan.TemplateTarget = ITradePlanTemplate.enuTemplateTarget.enuOptions Then
			fInitialQuantity = Math.Max(oPlan.InitialQuantity, 100)
		Else
			fInitialQuantity = Math.Max(oPlan.InitialQuantity, 1)
		End If
		
		For Each oOrder In oFinderData.TPOrders
			If oOrder.OrderAction = enuOrderAction.enuBuy OrElse oOrder.OrderAction = enuOrderAction.enuCover Then
				'Leave as positive, to this is positve.
				fOrderQuantity = fInitialQuantity * (oOrder.QuantityPercent / 100.0!)
			Else
				'Make negative like the CTradeplanEngine does
				fOrderQuantity = fInitialQuantity * ((-oOrder.QuantityPercent) / 100.0!)
			End If
			
			'Get the key:
			sKey = String.Concat(fOrderQuantity.ToString, ";", oOrder.OptionOffsetAmount.ToString, ";", oOrder.OptionITM.ToString, ";", oOrder.OptionOffset.ToString, ";", oOrder.OptionRoll.ToString, ";", oOrder.OptionExpiration.ToString, ";", oOrder.OrderClass.ToString)
			
			' The key holds the quantity and every order field that selects a contract, so a leg
			' repeated unchanged across combinations reuses its position, its price and its stock
			' price at entry.
			If oFinderData.PositionsCache.ContainsKey(sKey) Then
				aoPositions.Add(oFinderData.PositionsCache(sKey))
			Else
				If oOrder.OrderClass <> enuOrderClass.enuStockFuture Then
					oContract = GetContractFromOrder(oOrder, oFinderData, False)
					
					If Not (oContract Is Nothing) Then
						' A real-chain quote dated on the current record gives a tradeable entry:
						' the ask when buying, the bid when selling. Otherwise the option's
						' historical close at the daily record is used.
						If oContract.Contract.IsFromRealChain AndAlso _
							oContract.Date.Date = moDPCurrent.Date(oFinderData.CurrentRec) Then
							
							If oOrder.OrderAction = enuOrderAction.enuBuy OrElse oOrder.OrderAction = enuOrderAction.enuCover Then
								dPrice = oContract.Ask
							Else
								dPrice = oContract.Bid
							End If
						Else
							dPrice = oContract.HistClose(moDailyDP, oFinderData.DailyRec)
						End If
						
						oPosition = New CPositionInfo(moDailyDP, False)
						oPosition.LegID = oOrder.LegID
						oPosition.Symbol = oContract.Contract.Symbol
						oPosition.Country = moDPCurrent.Country
						oPosition.Exchange = "CTradeplanManager.CreatePositionInfo: Unknown exchange"
						oPosition.SymbolType = enuSymbolType.enuSymbolTypeOption
						oPosition.EntryPrice = CSng(dPrice)
						oPosition.Bid = oContract.Bid
						oPosition.Ask = oContract.Ask
						oPosition.Last = oContract.Last
						oPosition.Volume = oContract.PrevVolume
						oPosition.IVActual = oContract.IV
						oPosition.OrderClass = oOrder.OrderClass
						oPosition.OptionITM = oOrder.OptionITM
						oPosition.OptionExpiration = oOrder.OptionExpiration
						oPosition.OptionOffsetAmount = oOrder.OptionOffsetAmount
						oPosition.Contract = oContract.Contract
						oPosition.Quantity = fOrderQuantity
						' With a nonzero price, PositionValueToPrice fills the stock price at
						' entry from the position's value; with a zero price it is simply the
						' current close.
						If dPrice <> 0 Then
							modOptionsUtils.PositionValueToPrice(CSng(oPosition.Quantity * dPrice), New CPositionInfo() {oPosition}, moDailyDP, oFinderData.DailyRec, moDPCurrent.Close(oFinderData.CurrentRec), True, oPosition.StockPriceAtEntry, False)
						Else
							oPosition.StockPriceAtEntry = moDPCurrent.Close(oFinderData.CurrentRec)
						End If
						
						aoPositions.Add(oPosition)
						oFinderData.PositionsCache.Add(sKey, oPosition)
					End If
				Else
					' Stock or future legs enter at the current close of moDPCurrent, which is
					' also their stock price at entry.
					oPosition = New CPositionInfo(Nothing, False)
					oPosition.LegID = oOrder.LegID
					oPosition.OrderClass = oOrder.OrderClass
					oPosition.Symbol = moDPCurrent.Symbol
					oPosition.Country = moDPCurrent.Country
					oPosition.Exchange = moDPCurrent.Exchange
					oPosition.SymbolType = moDPCurrent.SymbolType
					oPosition.Quantity = fOrderQuantity
					oPosition.EntryPrice = moDPCurrent.Close(oFinderData.CurrentRec)
					oPosition.StockPriceAtEntry = oPosition.EntryPrice
					
					aoPositions.Add(oPosition)
					oFinderData.PositionsCache.Add(sKey, oPosition)
				End If
			End If
		Next
		
		Return aoPositions.ToArray
	End Function
	
	''' <summary>
	''' Returns, through sParams, a signature made of each leg's class, ITM flag, expiration and
	''' strike offset in TPOrders order, and reports whether ParamsRan already holds it.
	''' </summary>
	Private Function RunProcessed(ByVal oFinderData As CFinderData, ByRef sParams As String) As Boolean
		Dim oOrder As ITradePlanOrder
		
		sParams = ""
		For Each oOrder In oFinderData.TPOrders
			sParams = String.Concat(sParams, String.Join(";", oOrder.OrderClass.ToString, oOrder.OptionITM.ToString, oOrder.OptionExpiration.ToString, oOrder.OptionOffsetAmount.ToString))
		Next
		
		Return oFinderData.ParamsRan.Contains(sParams)
	End Function
	
	''' <summary>
	''' Every leg must have a position, and every option leg must expire no earlier than the target
	''' start. Unless AllowExpiration is set, it must also expire no earlier than the target end, so
	''' it cannot expire inside the target window.
	''' </summary>
	Private Function ValidPositions(ByVal oFinderData As CFinderData, ByVal aoPositions() As CPositionInfo) As Boolean
		Dim nIndex As Integer
		
		If aoPositions Is Nothing OrElse aoPositions.Length <> oFinderData.TPOrders.Count Then Return False
		
		For nIndex = 0 To aoPositions.Length - 1
			If aoPositions(nIndex).SymbolType = enuSymbolType.enuSymbolTypeOption Then
				If aoPositions(nIndex).Contract.ExpirationDate < oFinderData.TargetStartDate Then Return False
				If Not oFinderData.Settings.AllowExpiration Then
					If aoPositions(nIndex).Contract.ExpirationDate < oFinderData.TargetEndDate Then Return False
				End If
			End If
		Next
		
		Return True
	End Function
	
	''' <summary>
	''' Quote filters that run before any position is built. With ApplyFilters off it always passes.
	''' Otherwise each option leg needs a contract and an IV within range. Outside lab and game
	''' modes, its last price and volume must also be in range, and the bid-ask spreads summed over
	''' all option legs must lie within the spread range. In lab and game modes, the price filter
	''' uses the historical close at the daily record, and there is no volume or spread filter.
	''' </summary>
	Private Function PassFilters(ByVal oFinderData As CFinderData) As Boolean
		Dim bResult As Boolean = True
		Dim fBidAskSpread As Single
		Dim oOrder As ITradePlanOrder
		Dim oContract As IOptionContract
		
		If oFinderData.Settings.ApplyFilters Then
			For Each oOrder In oFinderData.TPOrders
				If oOrder.OrderClass <> enuOrderClass.enuStockFuture Then
					oContract = GetContractFromOrder(oOrder, oFinderData, False)
					bResult = bResult AndAlso (Not (oContract Is Nothing))
					
					If bResult Then
						fBidAskSpread = fBidAskSpread + Math.Abs(oContract.Ask - oContract.Bid)
						
						If goGlobals.Mode <> enuMode.LAB_MODE AndAlso goGlobals.Mode <> enuMode.GAME_MODE Then
							bResult = bResult AndAlso (oContract.Last >= oFinderData.Settings.PriceMin) AndAlso (oContract.Last <= oFinderData.Settings.PriceMax)
							bResult = bResult AndAlso (oContract.Volume >= oFinderData.Settings.VolumeMin) AndAlso (oContract.Volume <= oFinderData.Settings.VolumeMax)
						Else
							bResult = bResult AndAlso (oContract.HistClose(moDailyDP, oFinderData.DailyRec) >= oFinderData.Settings.PriceMin) AndAlso (oContract.HistClose(moDailyDP, oFinderData.DailyRec) <= oFinderData.Settings.PriceMax)
						End If
						
						bResult = bResult AndAlso (oContract.IV >= oFinderData.Settings.IVMin) AndAlso (oContract.IV <= oFinderData.Settings.IVMax)
					End If
				End If
				
				'Fail completely if any part of this fails:
				If Not bResult Then Exit For
			Next
			
			If goGlobals.Mode <> enuMode.LAB_MODE AndAlso goGlobals.Mode <> enuMode.GAME_MODE Then
				bResult = bResult AndAlso (fBidAskSpread >= oFinderData.Settings.BidAskSpreadMin) AndAlso (fBidAskSpread <= oFinderData.Settings.BidAskSpreadMax)
			End If
		End If
		
		Return bResult
	End Function
	
	''' <summary>
	''' Position filters, applied once margin is known. With ApplyFilters off it passes. Otherwise
	''' the first part holds when positions exist and the template is not neutral, or else when
	''' IsNeutralPosition accepts the positions. In addition, the margin must lie within MarginMin
	''' to MarginMax.
	''' </summary>
	Private Function PassFilters(ByVal oFinderData As CFinderData, ByVal aoPositions() As CPositionInfo) As Boolean
		Dim bResult As Boolean = True
		
		If oFinderData.Settings.ApplyFilters Then
			bResult = bResult AndAlso (Not (aoPositions Is Nothing)) AndAlso aoPositions.Length > 0
			
			bResult = (bResult AndAlso oFinderData.Template.OptionsClass <> ITradePlanTemplate.enuOptionsClass.enuNeutral) OrElse IsNeutralPosition(aoPositions, moDailyDP)
			
			bResult = bResult AndAlso (oFinderData.Settings.MarginMin <= oFinderData.Margin) AndAlso (oFinderData.Settings.MarginMax >= oFinderData.Margin)
		End If
		
		Return bResult
	End Function
	
	''' <summary>
	''' Puts the positions into a new result, sets its margin and entry value, then scores it.
	''' CalcGain must run before CalcRisk, for the same reasons as in RecalcRisk.
	''' </summary>
	Private Function BuildResult(ByVal oFinderData As CFinderData, ByVal aoPositions() As CPositionInfo) As COptionFinderResult
		Dim oResult As COptionFinderResult = New COptionFinderResult
		Dim oPos As CPositionInfo
		Dim dFirstExpiration As Date
		Dim fErrorAtEntry As Single
		Dim fBidAskSpread As Single
		
		oResult.Template = oFinderData.Template
		oResult.LongPlan = oFinderData.TradePlan.LongSide
		oResult.DailyRecord = oFinderData.DailyRec
		oResult.CurrentRec = oFinderData.CurrentRec
		
		' The earliest option expiration is the horizon for every valuation in CalcGain and
		' CalcRisk.
		dFirstExpiration = Date.MaxValue
		For Each oPos In aoPositions
			If oPos.SymbolType = enuSymbolType.enuSymbolTypeOption Then
				If oPos.Contract.ExpirationDate.CompareTo(dFirstExpiration) < 0 Then
					dFirstExpiration = oPos.Contract.ExpirationDate
				End If
			End If
			
			oResult.Positions.Add(oPos)
		Next
		
		oResult.Margin = oFinderData.Margin
		
		oResult.ValueAtEntry = CTradeStats.PositionValueAtEntry(aoPositions)
		modOptionsUtils.PositionValueToPrice(CSng(oResult.ValueAtEntry), aoPositions, moDailyDP, oFinderData.DailyRec, moDPCurrent.Close(oFinderData.CurrentRec), True, 0, oResult.IsLongBias)
		
		fErrorAtEntry = CTradeStats.ErrorAtEntry(aoPositions, oFinderData.DailyRec, moDPCurrent.Date(oFinderData.CurrentRec), moDPCurrent.Close(oFinderData.CurrentRec))
		fBidAskSpread = CTradeStats.CalcOptionBidAskSpread(aoPositions)
		CalcGain(oFinderData.Settings, aoPositions, oFinderData.GraphPoints, dFirstExpiration, oFinderData.DailyRec, oFinderData.CurrentRec, fErrorAtEntry, fBidAskSpread, oResult)
		CalcRisk(oFinderData.Settings, aoPositions, oFinderData.GraphPoints, dFirstExpiration, oFinderData.DailyRec, oFinderData.CurrentRec, fErrorAtEntry, fBidAskSpread, oResult)
		
		Return oResult
	End Function
	
	''' <summary>
	''' Values the positions at each target point, capping the point's date at the first expiration,
	''' and averages those values. GainDollar is that average less the entry value. ProfitLevel is
	''' the underlying price at which the positions would be worth the average, or 0 if no such
	''' price is found. Nothing is set when the entry value is zero.
	''' </summary>
	Private Sub CalcGain(ByVal oSettings As COptionFinderSettings, ByVal aoPositions() As CPositionInfo, ByVal aoGraphPoints() As PointF, ByVal dFirstExpiration As Date, ByVal nDailyRec As Integer, ByVal nCurrentRec As Integer, ByVal fErrorAtEntry As Single, ByVal fBidAskSpread As Single, ByVal oResult As COptionFinderResult)
		Dim aoTargetPoints() As PointF
		Dim bSetTarget As Boolean
		Dim bSuccess As Boolean
		Dim fIVMultiplier As Single
		Dim dTargetDate As Date
		Dim nDaysBeforeExpiration As Integer
		Dim fErrorAtDate As Single
		Dim oTS As TimeSpan
		Dim nTotalDays As Integer
		Dim dPosValue As Double
		Dim dTotalTopPoints As Double
		Dim dTotalBottomPoints As Double
		Dim dTotalPoints As Double
		Dim fBasePrice As Single
		Dim fStartPrice As Single
		Dim fEndPrice As Single
		Dim dAverageTotal As Double
		Dim dAverageTop As Double
		Dim dAverageBottom As Double
		Dim nPoint As Integer
		Dim oPoint As PointF
		Dim nPercent As Integer
		
		oTS = dFirstExpiration - moDailyDP.Date(nDailyRec)
		' Days from the daily record to the first expiration, counting both ends: an expiration 9
		' days after the daily record gives 10.
		nTotalDays = oTS.Days + 1
		If oResult.ValueAtEntry = 0 Then Exit Sub
		
		aoTargetPoints = GetTargetPoints(oResult.IsLongBias, moDPCurrent, oSettings, aoGraphPoints, nCurrentRec, bSetTarget)
		
		If aoTargetPoints.Length = NUM_POINTS_INSIDE_OUTSIDE Then
			For nPoint = 0 To aoTargetPoints.Length - 1
				oPoint = aoTargetPoints(nPoint)
				
				dTargetDate = moDPCurrent.ConvertTBOToDate(oPoint.X, moDPCurrent.Periodicity, moDPCurrent.Compression)
				If dTargetDate > dFirstExpiration Then dTargetDate = dFirstExpiration
				oTS = dFirstExpiration - dTargetDate
				nDaysBeforeExpiration = oTS.Days
				
				' The IV change grows with the share of days elapsed while the entry error
				' shrinks. With 10 total days and a target 4 days before expiration, 60% of
				' IVMultiplier and 40% of the entry error apply.
				fIVMultiplier = (oSettings.IVMultiplier * (nTotalDays - nDaysBeforeExpiration) / nTotalDays)
				fErrorAtDate = (fErrorAtEntry * nDaysBeforeExpiration) / nTotalDays
				dPosValue = CTradeStats.PositionValueWithIV(aoPositions, nDailyRec, fIVMultiplier, dTargetDate, oPoint.Y, oSettings.Commissions, fErrorAtDate, fBidAskSpread)
				
				' Points 0 to 3 form the lower group and points 4 to 7 the upper. Each group is
				' averaged and then the two means are averaged, which equals the mean of all
				' eight.
				If nPoint <= 3 Then
					dTotalBottomPoints = dTotalBottomPoints + dPosValue
				Else
					dTotalTopPoints = dTotalTopPoints + dPosValue
				End If
			Next
			
			dAverageBottom = dTotalBottomPoints / 4
			dAverageTop = dTotalTopPoints / 4
			dAverageTotal = (dAverageBottom + dAverageTop) / 2
		Else
			For Each oPoint In aoTargetPoints
				dTargetDate = moDPCurrent.ConvertTBOToDate(oPoint.X, moDPCurrent.Periodicity, moDPCurrent.Compression)
				If dTargetDate > dFirstExpiration Then dTargetDate = dFirstExpiration
				oTS = dFirstExpiration - dTargetDate
				nDaysBeforeExpiration = oTS.Days
				
				fIVMultiplier = (oSettings.IVMultiplier * (nTotalDays - nDaysBeforeExpiration) / nTotalDays)
				fErrorAtDate = (fErrorAtEntry * nDaysBeforeExpiration) / nTotalDays
				dPosValue = CTradeStats.PositionValueWithIV(aoPositions, nDailyRec, fIVMultiplier, dTargetDate, oPoint.Y, oSettings.Commissions, fErrorAtDate, fBidAskSpread)
				dTotalPoints = dTotalPoints + dPosValue
			Next
			
			dAverageTotal = dTotalPoints / aoTargetPoints.Length
		End If
		
		'Set the target points, so the risk values can be properly calculated...
		If bSetTarget Then oResult.TargetPoints = aoTargetPoints
		
		nPercent = 1
		' A first estimate of the price for the average value, or the current close when there is
		' none, centres the binary search.
		If modOptionsUtils.PositionValueToPrice(CSng(dAverageTotal), aoPositions, moDailyDP, nDailyRec, moDPCurrent.Close(nCurrentRec), True, oResult.ProfitLevel) Then
			fBasePrice = oResult.ProfitLevel
		Else
			fBasePrice = moDPCurrent.Close(nCurrentRec)
		End If
		
		' Widens the search window around the base price one step at a time: ±10% first, then
		' ±20%, up to ±90% on the ninth try. A base of 50 gives 45 to 55, then 40 to 60.
		Do
			fStartPrice = fBasePrice * (1 - nPercent / 10.0!)
			fEndPrice = fBasePrice * (1 + nPercent / 10.0!)
			
			bSuccess = CTradeStats.PositionValueToPriceBinSearch(aoPositions, CSng(dAverageTotal), 0, oSettings.Commissions, fErrorAtEntry, fBidAskSpread, nDailyRec, moDPCurrent.TickSize, moDPCurrent.Date(nCurrentRec), fStartPrice, fEndPrice, oResult.ProfitLevel)
			
			nPercent += 1
		Loop While Not bSuccess And nPercent < 10
		
		If Not bSuccess Then
			oResult.ProfitLevel = 0
		End If

		' Gain is the average target value less the entry value, rounded to cents.
		dPosValue = Math.Round(dAverageTotal - oResult.ValueAtEntry, 2)
		' Gain is recorded only when positive, and the percentage is relative to margin; else
		' it is 0.
		If dPosValue > 0 Then
			oResult.GainDollar = dPosValue
			oResult.GainPercent = Math.Round(oResult.GainDollar / oResult.Margin * 100, 2)
		Else
			oResult.GainDollar = 0
			oResult.GainPercent = 0
		End If
	End Sub
	
	''' <summary>
	''' Risk is the lowest position value found, measured against the entry value. It starts from
	''' the value at LossLevel on the current record's date. Unless RiskFixedLoss is set, it also
	''' scans prices between the loss level and the graph's price bound at the graph's dates, or at
	''' the first target point when there is no graph. RewardRisk then follows from gain over risk.
	''' Nothing is set when the entry value is zero.
	''' </summary>
	Private Sub CalcRisk(ByVal oSettings As COptionFinderSettings, ByVal aoPositions() As CPositionInfo, ByVal aoGraphPoints() As PointF, ByVal dFirstExpiration As Date, ByVal nDailyRec As Integer, ByVal nCurrentRec As Integer, ByVal fErrorAtEntry As Single, ByVal fBidAskSpread As Single, ByVal oResult As COptionFinderResult)
		Dim dPosValue As Double
		Dim dTargetDate As Date
		Dim dCalculatedRisk As Double
		Dim dMinPosValue As Double
		Dim dSignificantDate As Date
		Dim nTotalDays As Integer
		Dim nDaysBeforeExpiration As Integer
		Dim fMinPrice As Single
		Dim fMaxPrice As Single
		
		nTotalDays = (dFirstExpiration - moDailyDP.Date(nDailyRec)).Days + 1
		
		If oResult.ValueAtEntry = 0 Then Exit Sub
		
		' The loss level is the configured offset from the current bar's open.
		oResult.LossLevel = CSng(COrderUtils.GetPriceFromOffset(moDPCurrent, nCurrentRec, COrderUtils.DefaultATRPeriods, oSettings.AdjustedLossAmount, oSettings.LossDirection, oSettings.LossUnit, CDbl(moDPCurrent.Close(nCurrentRec)), True))
		
		' Values the position with no IV change and the full entry error, as if the loss level
		' were hit at once.
		dMinPosValue = CTradeStats.PositionValueWithIV(aoPositions, nDailyRec, 0, moDPCurrent.Date(nCurrentRec), oResult.LossLevel, oSettings.Commissions, fErrorAtEntry, fBidAskSpread)
		
		If Not oSettings.RiskFixedLoss Then
			'Go through each graph pt and calculate the risk, writing down the maximum risk per the
			'user's settings...
			If aoGraphPoints IsNot Nothing AndAlso aoGraphPoints.Length > 0 Then
				' With a range of graph points, the scan runs at both the range start (point 0)
				' and the range end (point 1). For a long bias it covers prices from the loss
				' level to point 0's price; for a short bias, from point 2's price to the loss
				' level.
				If aoGraphPoints.Length >= NUM_POINTS_INSIDE Then
					dSignificantDate = moDPCurrent.ConvertTBOToDate(aoGraphPoints(0).X, moDPCurrent.Periodicity, moDPCurrent.Compression)
					dTargetDate = moDPCurrent.ConvertTBOToDate(aoGraphPoints(1).X, moDPCurrent.Periodicity, moDPCurrent.Compression)
					
					If dTargetDate > dFirstExpiration Then dTargetDate = dFirstExpiration
					' Both scans, including the one at the range start, use the day count of the
					' range end.
					nDaysBeforeExpiration = (dFirstExpiration - dTargetDate).Days
					
					fMinPrice = aoGraphPoints(0).Y
					fMaxPrice = aoGraphPoints(2).Y
					
					If oResult.IsLongBias Then
						dPosValue = CalculateMaxRisk(aoPositions, dSignificantDate, dFirstExpiration, nTotalDays, nDaysBeforeExpiration, oSettings.IVMultiplier, oSettings.Commissions, fErrorAtEntry, fBidAskSpread, oResult.LossLevel, fMinPrice, nDailyRec)
					Else
						dPosValue = CalculateMaxRisk(aoPositions, dSignificantDate, dFirstExpiration, nTotalDays, nDaysBeforeExpiration, oSettings.IVMultiplier, oSettings.Commissions, fErrorAtEntry, fBidAskSpread, fMaxPrice, oResult.LossLevel, nDailyRec)
					End If
					If dPosValue < dMinPosValue Then dMinPosValue = dPosValue
					
					If oResult.IsLongBias Then
						dPosValue = CalculateMaxRisk(aoPositions, dTargetDate, dFirstExpiration, nTotalDays, nDaysBeforeExpiration, oSettings.IVMultiplier, oSettings.Commissions, fErrorAtEntry, fBidAskSpread, oResult.LossLevel, fMinPrice, nDailyRec)
					Else
						dPosValue = CalculateMaxRisk(aoPositions, dTargetDate, dFirstExpiration, nTotalDays, nDaysBeforeExpiration, oSettings.IVMultiplier, oSettings.Commissions, fErrorAtEntry, fBidAskSpread, fMaxPrice, oResult.LossLevel, nDailyRec)
					End If
					If dPosValue < dMinPosValue Then dMinPosValue = dPosValue
				Else
					' A single graph point gives one scan at its date, between the loss level and
					' its price.
					dTargetDate = moDPCurrent.ConvertTBOToDate(aoGraphPoints(0).X, moDPCurrent.Periodicity, moDPCurrent.Compression)
					nDaysBeforeExpiration = (dFirstExpiration - dTargetDate).Days
					
					fMinPrice = aoGraphPoints(0).Y
					fMaxPrice = fMinPrice
					
					If oResult.IsLongBias Then
						dPosValue = CalculateMaxRisk(aoPositions, dTargetDate, dFirstExpiration, nTotalDays, nDaysBeforeExpiration, oSettings.IVMultiplier, oSettings.Commissions, fErrorAtEntry, fBidAskSpread, oResult.LossLevel, fMinPrice, nDailyRec)
					Else
						dPosValue = CalculateMaxRisk(aoPositions, dTargetDate, dFirstExpiration, nTotalDays, nDaysBeforeExpiration, oSettings.IVMultiplier, oSettings.Commissions, fErrorAtEntry, fBidAskSpread, fMaxPrice, oResult.LossLevel, nDailyRec)
					End If
					If dPosValue < dMinPosValue Then dMinPosValue = dPosValue
				End If
			Else
				' Without graph points, this relies on the TargetPoints that CalcGain kept on this
				' result.
				dTargetDate = moDPCurrent.ConvertTBOToDate(oResult.TargetPoints(0).X, moDPCurrent.Periodicity, moDPCurrent.Compression)
				nDaysBeforeExpiration = (dFirstExpiration - dTargetDate).Days
				
				fMinPrice = oResult.TargetPoints(0).Y
				fMaxPrice = fMinPrice
				
				If oResult.IsLongBias Then
					dPosValue = CalculateMaxRisk(aoPositions, dTargetDate, dFirstExpiration, nTotalDays, nDaysBeforeExpiration, oSettings.IVMultiplier, oSettings.Commissions, fErrorAtEntry, fBidAskSpread, oResult.LossLevel, fMinPrice, nDailyRec)
				Else
					dPosValue = CalculateMaxRisk(aoPositions, dTargetDate, dFirstExpiration, nTotalDays, nDaysBeforeExpiration, oSettings.IVMultiplier, oSettings.Commissions, fErrorAtEntry, fBidAskSpread, fMaxPrice, oResult.LossLevel, nDailyRec)
				End If
				If dPosValue < dMinPosValue Then dMinPosValue = dPosValue
			End If
		End If
		
		' Risk is recorded only as a loss, a negative amount; RiskPercent is relative to margin.
		' Else it is 0.
		dCalculatedRisk = Math.Round(dMinPosValue - oResult.ValueAtEntry, 2)
		If dCalculatedRisk < 0 Then
			oResult.RiskDollar = dCalculatedRisk
			oResult.RiskPercent = Math.Round(oResult.RiskDollar / oResult.Margin * 100, 2)
		Else
			oResult.RiskDollar = 0
			oResult.RiskPercent = 0
		End If
		
		If oResult.RiskDollar <> 0 Then
			' Both values are taken as magnitudes: a gain of 150 against a risk of -50 gives 3.
			oResult.RewardRisk = Math.Round(Math.Abs(oResult.GainDollar) / Math.Abs(oResult.RiskDollar), 2)
		Else
			oResult.RewardRisk = 0
		End If
	End Sub
	
	''' <summary>
	''' Samples 100 evenly spaced prices from fMinPrice to fMaxPrice, both ends included, and
	''' returns the lowest position value at dDate. The IV multiplier and entry error scale with
	''' elapsed days as in CalcGain. The range can run downward: a minimum above the maximum just
	''' gives a negative step.
	''' </summary>
	Private Shared Function CalculateMaxRisk(ByVal aoPositions() As CPositionInfo, ByVal dDate As Date, ByVal dMinExpiration As Date, ByVal nNumDays As Integer, ByVal nDaysBeforeExpiration As Integer, ByVal fIVMultiplier As Single, ByVal fCommissionsPerContract As Single, ByVal fErrorAtEntry As Single, ByVal fBidAskSpread As Single, ByVal fMinPrice As Single, ByVal fMaxPrice As Single, ByVal nDPRec As Integer) As Single
		Dim fPosValue As Single
		Dim fMinPosValue As Single
		Dim fTargetPrice As Single
		Dim fValueRange As Single
		Dim fErrorAtDate As Single
		Dim nIndex As Integer
		
		fIVMultiplier = (fIVMultiplier * (nNumDays - nDaysBeforeExpiration) / nNumDays)
		fErrorAtDate = (fErrorAtEntry * nDaysBeforeExpiration) / nNumDays
		
		' Dividing by 99 makes index 99 land exactly on fMaxPrice: a range of 40 to 49.9 gives
		' steps of 0.1.
		fValueRange = (fMaxPrice - fMinPrice) / 99
		
		For nIndex = 0 To 99
			fTargetPrice = fMinPrice + (nIndex * fValueRange)
			fPosValue = VTUtility70.CTradeStats.PositionValueWithIV(aoPositions, nDPRec, fIVMultiplier, dDate, fTargetPrice, fCommissionsPerContract, fErrorAtDate, fBidAskSpread)
			If nIndex = 0 OrElse fPosValue < fMinPosValue Then
				fMinPosValue = fPosValue
			End If
		Next
		
		Return fMinPosValue
	End Function
	
	''' <summary>
	''' Looks up an order's contract in three tiers. First BaseContracts by LegID when bUseBaseCache
	''' is set, then the leg's current entry in RunContracts, then ContractsCache by order
	''' parameters; the option data is queried only when all of these miss. A ContractsCache hit or
	''' a fresh lookup is stored in RunContracts under the order's LegID. A Nothing result is cached
	''' as well, so a failed lookup is not repeated.
	''' </summary>
	Private Function GetContractFromOrder(ByVal oTPOrder As ITradePlanOrder, ByVal oFinderData As CFinderData, ByVal bUseBaseCache As Boolean) As IOptionContract
		Dim oContract As IOptionContract
		Dim sKey As String
		
		'If option contract exists in the Base cache, then use it so we
		'always return the starting point of each loop in the recursive function.
		'This isn't as necessarily the best, since it's conceivable to have the
		'user want less conservative flow and allow the user to set the first
		'in the flow, but it's the best we can do WRT usability for now:
		If bUseBaseCache AndAlso oFinderData.BaseContracts.ContainsKey(oTPOrder.LegID) Then Return oFinderData.BaseContracts(oTPOrder.LegID)
		
		'Otherwise if it exists in the run cache, then return that one...
		If oFinderData.RunContracts.ContainsKey(oTPOrder.LegID) Then Return oFinderData.RunContracts(oTPOrder.LegID)
		
		'Otherwise add it to the run cache and return it...
		sKey = String.Join(";", oTPOrder.OptionOffsetAmount.ToString, oTPOrder.OptionITM.ToString, oTPOrder.OptionOffset.ToString, oTPOrder.OptionRoll.ToString, oTPOrder.OptionExpiration.ToString, oTPOrder.OrderClass.ToString)
		
		If oFinderData.ContractsCache.ContainsKey(sKey) Then
			oContract = oFinderData.ContractsCache(sKey)
		Else
			With oTPOrder
				' Chooses the contract by moneyness against the current close, as of the options'
				' now date, with the call flag true only for call orders.
				oContract = moDPCurrent.OptionData.GetContractsByInTheMoney(.OptionOffsetAmount, .OptionITM, .OptionOffset, .OptionRoll, .OptionExpiration, (.OrderClass = enuOrderClass.enuCall), moDPCurrent.Close(oFinderData.CurrentRec), CTradePlanUtils.GetOptionsNowDate, moDPCurrent.Symbol)
			End With
			oFinderData.ContractsCache.Add(sKey, oContract)
		End If
		oFinderData.RunContracts.Add(oTPOrder.LegID, oContract)
		Return oContract
	End Function
	
	''' <summary>
	''' The price targets the positions are measured against, as points of TBO (X) and price (Y).
	''' The chart's target graph gives them when it has points. Without them one target is made from
	''' the settings: PriceTargetAmount (in PriceTargetUnit) above the close of record nCurrentRec,
	''' below it for a short bias, TimeTarget bars later; bSetTarget then tells the caller to keep
	''' it, since nothing else holds it.
	''' </summary>
	Friend Shared Function GetTargetPoints(ByVal bLongBias As Boolean, ByVal oDP As COTDPBase, ByVal oSettings As COptionFinderSettings, ByVal aoGraphPoints() As PointF, ByVal nCurrentRec As Integer, ByRef bSetTarget As Boolean) As PointF()
		Dim aoPoints(NUM_POINTS_TARGET - 1) As PointF
		Dim nDirection As IOrder.enuOffsetDirection
		
		If aoGraphPoints IsNot Nothing AndAlso aoGraphPoints.Length > 0 Then
			bSetTarget = False
			Return aoGraphPoints
		End If
		
		nDirection = CType(IIf(bLongBias, IOrder.enuOffsetDirection.enuAboveClose, IOrder.enuOffsetDirection.enuBelowClose), IOrder.enuOffsetDirection)
		aoPoints(0).X = oDP.ConvertDateToTBO(oDP.Date(nCurrentRec), oDP.Periodicity, oDP.Compression) + oSettings.TimeTarget
		aoPoints(0).Y = CSng(COrderUtils.GetPriceFromOffset(oDP, nCurrentRec, COrderUtils.DefaultATRPeriods, oSettings.PriceTargetAmount, nDirection, oSettings.PriceTargetUnit, oDP.Close(nCurrentRec), True))
		bSetTarget = True
		Return aoPoints
	End Function
	
	''' <summary>
	''' Overload for callers that do not need to know whether the points were built from settings.
	''' </summary>
	Friend Shared Function GetTargetPoints(ByVal bLongBias As Boolean, ByVal oDP As COTDPBase, ByVal oSettings As COptionFinderSettings, ByVal aoGraphPoints() As PointF, ByVal nCurrentRec As Integer) As PointF()
		Dim bSetTarget As Boolean
		
		Return GetTargetPoints(bLongBias, oDP, oSettings, aoGraphPoints, nCurrentRec, bSetTarget)
	End Function
	
	''' <summary>
	''' A position is neutral when its value hardly moves with the underlying on the last record of
	''' oDP: its delta, measured over 1% either side of the close, is below 0.1 per unit of the
	''' underlying held (a long straddle at the money is neutral, a long call is not).
	''' </summary>
	Private Shared Function IsNeutralPosition(ByVal aoPositions() As CPositionInfo, ByVal oDP As COTDPBase) As Boolean
		Const MAX_NEUTRAL_DELTA As Double = 0.1
		Dim nRec As Integer
		Dim fClose As Single
		Dim dDelta As Double
		Dim dUnits As Double
		Dim oPos As CPositionInfo
		
		nRec = CTradePlanUtils.GetLastRec(oDP)
		If aoPositions Is Nothing OrElse aoPositions.Length = 0 OrElse nRec < 0 Then Return False
		fClose = oDP.Close(nRec)
		
		For Each oPos In aoPositions
			dUnits = dUnits + Math.Abs(oPos.Quantity)
		Next
		If dUnits = 0 OrElse fClose <= 0 Then Return False
		
		' Worked example at close 100: position values at 101 and 99 that differ by 4, divided by
		' 2 points, give a delta of 2; with 100 units held that is 0.02 per unit, which counts as
		' neutral.
		dDelta = (CTradeStats.PositionValue(aoPositions, oDP, oDP.Date(nRec), fClose * 1.01!) - CTradeStats.PositionValue(aoPositions, oDP, oDP.Date(nRec), fClose * 0.99!)) / (fClose * 0.02!)
		Return Math.Abs(dDelta) / dUnits < MAX_NEUTRAL_DELTA
	End Function
	
	''' <summary>
	''' Handles the progress form's cancel. The form shows a wait message while the worker leaves
	''' its recursion at the next check, and Find then stops after the current plan.
	''' </summary>
	Private Sub OnCancel(ByVal frmProgress As frmProgress)
		frmProgress.Message = TL("Please wait.")
		mbCancel = True
	End Sub
	
End Class
