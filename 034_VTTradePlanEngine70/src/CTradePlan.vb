Imports System.IO
Imports VTBase70
Imports VTBrokerageUtility70

''' <summary>
''' A trade plan: the steps a trade of one symbol in one account goes through, each a group of
''' conditions with their orders, and where the trade stands (current step, started, completed).
''' </summary>
Public Class CTradePlan
    Implements ITradePlan

    ''' <summary>
    ''' The template target and options class are written to the binary layout as Int16 and read
    ''' back by casting, so their enum values must stay within Int16 range.
    ''' </summary>
    Private mnTemplateTarget As ITradePlanTemplate.enuTemplateTarget
    Private mnOptionsClass As ITradePlanTemplate.enuOptionsClass
    Private msAccountName As String
    Private msSymbol As String
    Private msCountry As String
    Private msExchange As String
    Private mnSymbolType As enuSymbolType
    Private mnPeriodicity As enuPeriodicity
    ''' <summary>
    ''' The compression goes with the periodicity as the chart timeframe; neither one is written by
    ''' ToBinary, so both must be supplied again to FromBinary.
    ''' </summary>
    Private mnCompression As Short
    ''' <summary>
    ''' Kept only to be copied into clones and into the state built by GetStateInfo; this class does
    ''' not use it in any other way.
    ''' </summary>
    Private msTPExchange As String
    Private mbLongSide As Boolean
    ''' <summary>
    ''' Not part of the binary layout and not compared by CompareTo; only Clone carries it over.
    ''' </summary>
    Private mbCloseAllOnComplete As Boolean
    Private mbStarted As Boolean
    Private mdStartDate As Date
    Private mbCompleted As Boolean
    Private mdCompletedDate As Date
    ''' <summary>
    ''' The processed date is not serialized, so a plan read by FromBinary keeps whatever value it
    ''' held before the read (the Date default on a new instance).
    ''' </summary>
    Private mdProcessedDate As Date
    ''' <summary>
    ''' The base for every order's QuantityPercent: expected leg quantities are percents of this
    ''' value, and ValidateForExecution rejects zero or negative values when quantity checking is
    ''' requested.
    ''' </summary>
    Private mfInitialQuantity As Single
    ''' <summary>
    ''' An index into mlistSteps with no range check on set; GetStateInfo, ValidateCurrentData and
    ''' GetStepSummary treat an out-of-range value as having nothing to show or check.
    ''' </summary>
    Private mnCurrentStep As Integer
    Private mnPreviousStep As Integer
    Private msTradePlanBase As String
    ''' <summary>
    ''' Like mbReProcess below, this flag is only stored here and copied by Clone; it is neither
    ''' serialized nor compared.
    ''' </summary>
    Private mbUpdateInDB As Boolean
    Private mbReProcess As Boolean

    ''' <summary>
    ''' A step's position in this list is its step number, and each condition's NextStep refers to
    ''' that position (0 meaning none), so inserts and removals must go through InsertTradeStep and
    ''' RemoveTradeStep to keep those references valid.
    ''' </summary>
    Private mlistSteps As New List(Of ITradeStep)

    ''' <summary>
    ''' The 2010 PR3L plan layout: template target and options class (Int16), base name, long side,
    ''' state flags and dates, step indexes, initial quantity, then the step count and each step.
    ''' </summary>
    Private Sub ITradePlan_ToBinary(ByVal oWriter As BinaryWriter) Implements ITradePlan.ToBinary

        ' The field order here is the file format: FromBinary reads the same fields in exactly
        ' this order, so adding, removing or reordering a write breaks every file already saved.
        oWriter.Write(CShort(mnTemplateTarget))
        oWriter.Write(CShort(mnOptionsClass))
        ' BinaryWriter cannot write Nothing, so an unset base name is stored as an empty string,
        ' and after a round trip the field is "" rather than Nothing.
        oWriter.Write(If(msTradePlanBase, String.Empty))
        oWriter.Write(mbLongSide)
        oWriter.Write(mbStarted)
        oWriter.Write(mbCompleted)
        ' Dates are stored as OLE Automation doubles, so they come back at the precision of that
        ' format rather than as exact tick values.
        oWriter.Write(mdStartDate.ToOADate)
        oWriter.Write(mdCompletedDate.ToOADate)
        oWriter.Write(mnCurrentStep)
        oWriter.Write(mnPreviousStep)
        oWriter.Write(mfInitialQuantity)
        ' The step count is written ahead of the steps so that FromBinary knows how many step
        ' records to read; each step then writes its own conditions and orders.
        oWriter.Write(mlistSteps.Count)

        ' The steps are written in list order, which keeps their positions and so keeps the
        ' NextStep references valid after reading.
        For Each oStep As ITradeStep In mlistSteps
            oStep.ToBinary(oWriter)
        Next

    End Sub

    ''' <summary>
    ''' Reads what ToBinary wrote; symbol, account and timeframe come from the caller.
    ''' </summary>
    Private Sub ITradePlan_FromBinary(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTPExchange As String, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility, ByVal oReader As BinaryReader) Implements ITradePlan.FromBinary

        Dim nNumSteps As Integer
        Dim oStep As ITradeStep
        Dim i As Integer

        ' Identity and timeframe are not part of the binary record, so they are taken from the
        ' arguments before any bytes are read.
        msAccountName = sAccountName
        msSymbol = sSymbol
        msCountry = sCountry
        msExchange = sExchange
        mnSymbolType = nSymbolType
        mnPeriodicity = nPeriodicity
        mnCompression = nCompression
        msTPExchange = sTPExchange

        mnTemplateTarget = CType(oReader.ReadInt16, ITradePlanTemplate.enuTemplateTarget)
        mnOptionsClass = CType(oReader.ReadInt16, ITradePlanTemplate.enuOptionsClass)
        msTradePlanBase = oReader.ReadString
        mbLongSide = oReader.ReadBoolean
        mbStarted = oReader.ReadBoolean
        mbCompleted = oReader.ReadBoolean
        mdStartDate = Date.FromOADate(oReader.ReadDouble)
        mdCompletedDate = Date.FromOADate(oReader.ReadDouble)
        mnCurrentStep = oReader.ReadInt32
        mnPreviousStep = oReader.ReadInt32
        mfInitialQuantity = oReader.ReadSingle

        ' The list is cleared first so that reading into a plan that is already in use replaces
        ' its steps rather than appending to them.
        mlistSteps.Clear()
        nNumSteps = oReader.ReadInt32
        For i = 0 To nNumSteps - 1
            ' Each step record becomes a new CTradeStep; colStops and oOTUtility are passed on so
            ' that its conditions can build their stops while reading.
            oStep = New CTradeStep
            oStep.FromBinary(oReader, colStops, oOTUtility)
            mlistSteps.Add(oStep)
        Next

    End Sub

    ''' <summary>
    ''' Appends the step at the end without renumbering any NextStep reference; Clone and plan
    ''' building use this, and inserting in the middle has to go through InsertTradeStep.
    ''' </summary>
    Private Sub ITradePlan_AddTradeStep(ByVal oTradeStep As ITradeStep) Implements ITradePlan.AddTradeStep
        mlistSteps.Add(oTradeStep)
    End Sub

    ''' <summary>
    ''' Next-step references to the steps from nIndex on move up by one with them.
    ''' </summary>
    Private Sub ITradePlan_InsertTradeStep(ByVal nIndex As Integer, ByVal oNewStep As ITradeStep) Implements ITradePlan.InsertTradeStep

        ' Because 0 means no next step, references to 0 are never shifted. For example, inserting
        ' at index 2 in a plan with steps 0 to 3 turns NextStep 2 into 3 and 3 into 4, while 0 and
        ' 1 stay as they are.
        For Each oCondition As ITradeCondition In AllConditions()
            If oCondition.NextStep >= nIndex And oCondition.NextStep > 0 Then oCondition.NextStep += 1
        Next
        ' The references are adjusted before the insert, so the new step itself starts with no
        ' condition pointing at it.
        mlistSteps.Insert(nIndex, oNewStep)

    End Sub

    ''' <summary>
    ''' References to the removed step fall back to 0 (none); references to later steps move down
    ''' by one.
    ''' </summary>
    Private Sub ITradePlan_RemoveTradeStep(ByVal nIndex As Integer) Implements ITradePlan.RemoveTradeStep

        ' An out-of-range index does nothing, leaving both the list and all references untouched.
        If nIndex < 0 Or nIndex >= mlistSteps.Count Then Exit Sub

        ' The step is removed first, so its own conditions are gone before the references are
        ' walked and are never renumbered. Example: removing step 2 of 5 sets NextStep 2 to 0,
        ' turns 3 into 2 and 4 into 3, and leaves 1 unchanged.
        mlistSteps.RemoveAt(nIndex)
        For Each oCondition As ITradeCondition In AllConditions()
            If oCondition.NextStep = nIndex Then
                oCondition.NextStep = 0
            ElseIf oCondition.NextStep > nIndex Then
                oCondition.NextStep -= 1
            End If
        Next

    End Sub

    ''' <summary>
    ''' The orders of a leg in plan order: all of them with bAll, else those submitted (bSubmitted)
    ''' or executed (bExecuted).
    ''' </summary>
    Private Function ITradePlan_LegOrders(ByVal nLegID As Integer, ByVal bAll As Boolean, ByVal bSubmitted As Boolean, ByVal bExecuted As Boolean) As List(Of ITradePlanOrder) Implements ITradePlan.LegOrders

        ' The orders come from AllOrders, so they appear in step, then condition, then order
        ' sequence.
        Dim listOrders As New List(Of ITradePlanOrder)

        For Each oOrder As ITradePlanOrder In AllOrders()
            ' With bAll False, both bSubmitted and bExecuted may be set, and then an order
            ' qualifies if it is either submitted or filled. With all three False, the result is
            ' always an empty list.
            If oOrder.LegID = nLegID AndAlso (bAll OrElse (bSubmitted And oOrder.OrderSubmitted) OrElse (bExecuted And oOrder.OrderFilled)) Then
                listOrders.Add(oOrder)
            End If
        Next
        Return listOrders

    End Function

    ''' <summary>
    ''' The first order of the leg and its step, condition and order indexes; Nothing and -1 each
    ''' when the leg has no order.
    ''' </summary>
    Private Function ITradePlan_FirstOrder(ByVal nLegID As Integer, ByRef nStepIndex As Integer, ByRef nConditionIndex As Integer, ByRef nOrderIndex As Integer) As ITradePlanOrder Implements ITradePlan.FirstOrder

        ' i, j and k walk steps, then conditions within a step (the step's default indexer), then
        ' orders within a condition, so the first match is the earliest position in plan order.
        Dim i, j, k As Integer

        For i = 0 To mlistSteps.Count - 1
            For j = 0 To mlistSteps(i).NumConditions - 1
                For k = 0 To mlistSteps(i)(j).Orders.Count - 1
                    If mlistSteps(i)(j).Orders(k).LegID = nLegID Then
                        nStepIndex = i
                        nConditionIndex = j
                        nOrderIndex = k
                        Return mlistSteps(i)(j).Orders(k)
                    End If
                Next
            Next
        Next

        ' All three ByRef indexes are set to -1 on a miss, so callers can test any one of them
        ' instead of checking for Nothing.
        nStepIndex = -1
        nConditionIndex = -1
        nOrderIndex = -1
        Return Nothing

    End Function

    ''' <summary>
    ''' True when the order at that place is the first order of its leg.
    ''' </summary>
    Private Function ITradePlan_FirstOrderInLeg(ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer) As Boolean Implements ITradePlan.FirstOrderInLeg

        Dim nFirstStep, nFirstCondition, nFirstOrder As Integer

        ' The order at the given place is itself in the searched leg, so FirstOrder always finds a
        ' match here; invalid indexes fail in this lookup before the search starts.
        ITradePlan_FirstOrder(mlistSteps(nStep)(nCondition).Orders(nOrder).LegID, nFirstStep, nFirstCondition, nFirstOrder)
        ' Example: if the leg's first order is at step 0, condition 1, order 0, then only that
        ' exact triple returns True, and a later order of the same leg at step 2, condition 0,
        ' order 0 returns False.
        Return nFirstStep = nStep And nFirstCondition = nCondition And nFirstOrder = nOrder

    End Function

    ''' <summary>
    ''' Numbers the legs from 0 in the order the instruments first appear: orders of the same
    ''' class (and, for options, the same contract choice) share a leg.
    ''' </summary>
    Private Sub ITradePlan_IdentifyLegs() Implements ITradePlan.IdentifyLegs

        ' Maps each instrument key to its leg number; new keys take the current count, so numbers
        ' run 0, 1, 2 with no gaps.
        Dim colLegs As New Dictionary(Of String, Integer)
        Dim sKey As String

        For Each oOrder As ITradePlanOrder In AllOrders()
            sKey = LegKey(oOrder)
            ' Example: orders stock, call A, stock, put B get legs 0, 1, 0 and 2, because the
            ' second stock order reuses the key seen first.
            If Not colLegs.ContainsKey(sKey) Then colLegs.Add(sKey, colLegs.Count)
            ' Every order's LegID is overwritten, so earlier leg numbers (and anything keyed by
            ' them, such as ApplySpreadRatio's leg 0) follow the current order sequence after this
            ' call.
            oOrder.LegID = colLegs(sKey)
        Next

    End Sub

    ''' <summary>
    ''' The leg of the plan's orders for the same instrument as oTPOrder; -1 when none.
    ''' </summary>
    Private Function ITradePlan_GetLegID(ByVal oTPOrder As ITradePlanOrder) As Integer Implements ITradePlan.GetLegID

        ' The key is computed from the argument's instrument settings, so the argument need not
        ' belong to this plan.
        Dim sKey As String = LegKey(oTPOrder)

        For Each oOrder As ITradePlanOrder In AllOrders()
            ' This returns the stored LegID of the first matching order, so it is only meaningful
            ' after IdentifyLegs has numbered the plan's orders.
            If LegKey(oOrder) = sKey Then Return oOrder.LegID
        Next
        Return -1

    End Function

    ''' <summary>
    ''' Writes the reference directly with no range check on either index or the new value; Validate
    ''' later rejects next steps that point backward or past the end.
    ''' </summary>
    Private Sub ITradePlan_UpdateNextStep(ByVal nStepIndex As Integer, ByVal nConditionIndex As Integer, ByVal nNextStep As Integer) Implements ITradePlan.UpdateNextStep
        mlistSteps(nStepIndex)(nConditionIndex).NextStep = nNextStep
    End Sub

    ''' <summary>
    ''' How many conditions lead to step nNextStep.
    ''' </summary>
    Private Function ITradePlan_GetReferenceCount(ByVal nNextStep As Integer) As Integer Implements ITradePlan.GetReferenceCount

        Dim nCount As Integer

        For Each oCondition As ITradeCondition In AllConditions()
            ' Because 0 means no next step, a count for 0 also includes every condition that leads
            ' nowhere.
            If oCondition.NextStep = nNextStep Then nCount += 1
        Next
        Return nCount

    End Function

    ''' <summary>
    ''' The leg of the plan's stock or future orders; -1 for a plan of options only.
    ''' </summary>
    Private Function ITradePlan_UnderlyerLegID() As Integer Implements ITradePlan.UnderlyerLegID

        For Each oOrder As ITradePlanOrder In AllOrders()
            ' The first stock or future order in plan order decides the result; option orders are
            ' skipped, which lets GetStateInfo detect a plan that has only options.
            If oOrder.OrderClass = IOrder.enuOrderClass.enuStockFuture Then Return oOrder.LegID
        Next
        Return -1

    End Function

    ''' <summary>
    ''' The step's conditions, each as its virtual and its orders in short hand, joined by "; ".
    ''' </summary>
    Private Function ITradePlan_GetStepSummary(ByVal nStep As Integer) As String Implements ITradePlan.GetStepSummary

        Dim listParts As New List(Of String)
        Dim sPart As String

        ' Out-of-range steps give an empty summary instead of throwing.
        If nStep < 0 Or nStep >= mlistSteps.Count Then Return String.Empty

        For Each oCondition As ITradeCondition In mlistSteps(nStep).Conditions
            sPart = oCondition.ConditionSummary()
            If oCondition.Orders.Count > 0 Then
                ' Example: a condition summary "X" with orders gives "X: " followed by the orders
                ' summary; an empty summary gives the orders text alone, with no leading colon.
                sPart = If(String.IsNullOrEmpty(sPart), "", sPart & ": ") & oCondition.OrdersSummary(False, mfInitialQuantity, Nothing, -1, True)
            End If
            ' A condition with no summary and no orders adds nothing, so it leaves no empty item
            ' between the "; " separators.
            If Not String.IsNullOrEmpty(sPart) Then listParts.Add(sPart)
        Next
        Return String.Join("; ", listParts.ToArray)

    End Function

    ''' <summary>
    ''' The legs the plan holds once the orders of steps 0 to nStep are filled, each with its net
    ''' percent of the initial quantity (buys and covers add, sells and short sales take away) and,
    ''' with oDP, the option contract picked at nRec.
    ''' </summary>
    Private Function ITradePlan_GetExpectedLegs(ByVal nStep As Integer, ByVal oDP As CNSDPBase, ByVal nRec As Integer) As Dictionary(Of Integer, IOrderClassInfo) Implements ITradePlan.GetExpectedLegs

        ' Keyed by LegID, so each leg appears once however many orders it has in the covered
        ' steps.
        Dim colLegs As New Dictionary(Of Integer, IOrderClassInfo)
        Dim oInfo As IOrderClassInfo
        Dim i As Integer

        ' nStep is capped at the last step; a negative nStep runs no loop and returns an empty
        ' dictionary.
        For i = 0 To Math.Min(nStep, mlistSteps.Count - 1)
            For Each oCondition As ITradeCondition In mlistSteps(i).Conditions
                For Each oOrder As ITradePlanOrder In oCondition.Orders
                    ' The instrument details come from the first order met for each leg; later
                    ' orders of the same leg are not consulted for them.
                    If Not colLegs.ContainsKey(oOrder.LegID) Then
                        oInfo = New COrderClassInfo
                        oInfo.LegID = oOrder.LegID
                        oInfo.OrderClass = oOrder.OrderClass
                        oInfo.OptionExpiration = oOrder.OptionExpiration
                        oInfo.OptionITM = oOrder.OptionITM
                        oInfo.OptionOffsetAmount = oOrder.OptionOffsetAmount
                        ' The contract is resolved through the order with the given data and
                        ' record, so the same leg can yield different contracts at different
                        ' records.
                        oInfo.OptionContract = oOrder.GetOptionContract(oDP, nRec)
                        oInfo.IsLeg = True
                        colLegs.Add(oOrder.LegID, oInfo)
                    End If
                Next
            Next
        Next

        ' This second pass runs after all legs are collected; each leg's percent comes from a
        ' separate scan over the same steps.
        For Each oInfo In colLegs.Values
            oInfo.QuantityPercent = ITradePlan_GetExpectedLegQuantity(oInfo.LegID, nStep)
            ' A net of exactly zero counts as long. Example: buy 100 in step 0 and sell 100 in
            ' step 1 give 0 at nStep 1, so the leg is reported as long.
            oInfo.IsLong = oInfo.QuantityPercent >= 0
        Next

        Return colLegs

    End Function

    ''' <summary>
    ''' The net percent of the initial quantity the leg holds once steps 0 to nStep are filled.
    ''' </summary>
    Private Function ITradePlan_GetExpectedLegQuantity(ByVal nLegID As Integer, ByVal nStep As Integer) As Single Implements ITradePlan.GetExpectedLegQuantity

        ' Starts at 0, so a leg with no orders in the covered steps returns 0.
        Dim fPercent As Single
        Dim i As Integer

        For i = 0 To Math.Min(nStep, mlistSteps.Count - 1)
            For Each oCondition As ITradeCondition In mlistSteps(i).Conditions
                ' Only this leg's orders are visited; each adds or subtracts its QuantityPercent,
                ' whether or not it was actually filled.
                For Each oOrder As ITradePlanOrder In oCondition.LegOrders(nLegID)
                    Select Case oOrder.OrderAction
                        Case IOrder.enuOrderAction.enuBuy, IOrder.enuOrderAction.enuCover
                            fPercent += oOrder.QuantityPercent
                        ' Example: sell short 100 in step 0 and cover 40 in step 1 give -100 + 40
                        ' = -60 at nStep 1. Actions other than these four leave the total
                        ' unchanged.
                        Case IOrder.enuOrderAction.enuSell, IOrder.enuOrderAction.enuSellShort
                            fPercent -= oOrder.QuantityPercent
                    End Select
                Next
            Next
        Next
        Return fPercent

    End Function

    ''' <summary>
    ''' A copy with its own steps, conditions and orders; stops are made anew from colStops.
    ''' </summary>
    Private Function ITradePlan_Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradePlan Implements ITradePlan.Clone

        ' The copy is set up through the interface, so every setter used here must remain writable
        ' on ITradePlan.
        Dim oPlan As ITradePlan = New CTradePlan

        oPlan.TemplateTarget = mnTemplateTarget
        oPlan.OptionsClass = mnOptionsClass
        oPlan.AccountName = msAccountName
        oPlan.Symbol = msSymbol
        oPlan.Country = msCountry
        oPlan.Exchange = msExchange
        oPlan.SymbolType = mnSymbolType
        oPlan.Periodicity = mnPeriodicity
        oPlan.Compression = mnCompression
        oPlan.TPExchange = msTPExchange
        oPlan.LongSide = mbLongSide
        oPlan.CloseAllOnComplete = mbCloseAllOnComplete
        oPlan.Started = mbStarted
        oPlan.StartDate = mdStartDate
        oPlan.Completed = mbCompleted
        oPlan.CompletedDate = mdCompletedDate
        oPlan.ProcessedDate = mdProcessedDate
        oPlan.InitialQuantity = mfInitialQuantity
        oPlan.CurrentStep = mnCurrentStep
        oPlan.PreviousStep = mnPreviousStep
        oPlan.TradePlanBase = msTradePlanBase
        ' Unlike ToBinary, the clone also carries the account, timeframe, processed date and these
        ' two flags.
        oPlan.UpdateInDB = mbUpdateInDB
        oPlan.ReProcess = mbReProcess

        ' Each step is cloned rather than shared, and the clones are added in the same order, so
        ' NextStep references stay valid in the copy.
        For Each oStep As ITradeStep In mlistSteps
            oPlan.AddTradeStep(oStep.Clone(colStops, oOTUtility))
        Next

        Return oPlan

    End Function

    ''' <summary>
    ''' Compares the argument against this plan: target, options class, base name, state, dates,
    ''' step indexes, initial quantity, then the steps pairwise. 0 when equal.
    ''' </summary>
    Private Function ITradePlan_CompareTo(ByVal oTradePlan As ITradePlan, ByVal bInvertVBAFormulae As Boolean) As Integer Implements ITradePlan.CompareTo

        ' The long side, close-all flag, identity, timeframe, processed date and the two flags are
        ' not part of the comparison, so plans that differ only in those compare equal.
        Dim aoMine() As Object = New Object() {CInt(mnTemplateTarget), CInt(mnOptionsClass), If(msTradePlanBase, ""), mbStarted, mbCompleted, mdStartDate.ToOADate, mdCompletedDate.ToOADate, mnCurrentStep, mnPreviousStep, mfInitialQuantity, mlistSteps.Count}
        Dim aoTheirs() As Object
        Dim i As Integer

        With oTradePlan
            ' The other plan's values come first in each Compare call below, so a positive result
            ' means the argument is the greater one.
            aoTheirs = New Object() {CInt(.TemplateTarget), CInt(.OptionsClass), If(.TradePlanBase, ""), .Started, .Completed, .StartDate.ToOADate, .CompletedDate.ToOADate, .CurrentStep, .PreviousStep, .InitialQuantity, .NumSteps}
        End With

        For i = 0 To aoMine.Length - 1
            ' Comparer.Default compares the boxed values in the same type on each side; the base
            ' name is normalised to "" on both sides, so Nothing and an empty name compare equal.
            ITradePlan_CompareTo = Comparer.Default.Compare(aoTheirs(i), aoMine(i))
            If ITradePlan_CompareTo <> 0 Then Return ITradePlan_CompareTo
        Next

        ' The step counts have already been found equal by this point, so indexing the other
        ' plan's steps by this plan's count stays in range.
        For i = 0 To mlistSteps.Count - 1
            ' The step comparison also passes the argument first, keeping the same sign convention
            ' as above; bInvertVBAFormulae is handed to each step.
            ITradePlan_CompareTo = oTradePlan.Steps(i).CompareTo(mlistSteps(i), bInvertVBAFormulae)
            If ITradePlan_CompareTo <> 0 Then Return ITradePlan_CompareTo
        Next

        Return 0

    End Function

    ''' <summary>
    ''' The plan's state at nEndRec for the chart and windows: the record each step started on,
    ''' the levels of the current step's virtuals (a compiled stop is run from the step's entry
    ''' record) and the prices of its orders (from their offsets at nEndRec).
    ''' </summary>
    Private Function ITradePlan_GetStateInfo(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal aoPositions() As CPositionInfo, ByVal bEditMode As Boolean, ByVal fAdjusterValue As Single, _
                               ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nEndRec As Integer, ByVal dEndDate As Date, ByVal dLastClose As Double) As ITradePlan.TypeTradePlanState Implements ITradePlan.GetStateInfo

        Dim tState As ITradePlan.TypeTradePlanState
        Dim tVirtual As ITradePlan.TypeTradePlanStateVirtual
        Dim tOrder As ITradePlan.TypeTradePlanStateOrder
        Dim oCondition As ITradeCondition
        Dim oOrder As ITradePlanOrder
        Dim nEntryRec, nExitRec, nExitCode As Integer
        Dim dCurrentLevel, dNextLevel, dEntryLevel As Double
        Dim bActive, bDirection As Boolean
        Dim fThreshold As Single
        Dim i, j, k As Integer

        tState.tSymbolInfo.sSymbol = msSymbol
        tState.tSymbolInfo.sCountry = msCountry
        tState.tSymbolInfo.sExchange = msExchange
        tState.tSymbolInfo.nSymbolType = mnSymbolType
        tState.nPeriodicity = mnPeriodicity
        tState.nCompression = mnCompression
        tState.bLong = mbLongSide
        tState.aoPositions = aoPositions
        ' A missing or empty position array means no position; the same value is copied to
        ' bPosition.
        tState.bInPosition = aoPositions IsNot Nothing AndAlso aoPositions.Length > 0
        tState.bPosition = tState.bInPosition
        ' An empty plan is not treated as options-only; it takes at least one order and no stock
        ' or future leg.
        tState.bOptionsOnly = ITradePlan_UnderlyerLegID() < 0 And AllOrders.Count > 0
        tState.bCompleted = mbCompleted
        ' Active only between start and completion.
        tState.bActive = mbStarted And Not mbCompleted
        tState.bEditMode = bEditMode
        tState.sTPExchange = msTPExchange
        tState.nCurrentStep = nCurrentStep

        ' Every step gets a record slot, -1 when there is no data or the step has not started, so
        ' anStepRecs can be indexed by step number.
        For i = 0 To mlistSteps.Count - 1
            If oDP IsNot Nothing AndAlso oDP.NumRec > 0 AndAlso mlistSteps(i).Started Then
                tState.AddStepRecord(COrderUtils.FindRecordByDate(oDP, mlistSteps(i).StartDate))
            Else
                tState.AddStepRecord(-1)
            End If
        Next

        ' With the current step out of range, the caller still gets the symbol info and step
        ' records, but no virtuals or orders.
        If nCurrentStep < 0 Or nCurrentStep >= mlistSteps.Count Then Return tState

        nEntryRec = tState.anStepRecs(nCurrentStep)
        ' A current step with no known start record is measured from nEndRec instead.
        If nEntryRec < 0 Then nEntryRec = nEndRec
        ' The entry level is the last fill price of the underlying leg. For an options-only plan
        ' the leg is -1, no order matches it, and the close at nEndRec (or 0) is used.
        dEntryLevel = ITradePlan_GetRecentOrderLevel(ITradePlan_UnderlyerLegID(), oDP, nEndRec)

        For j = 0 To mlistSteps(nCurrentStep).NumConditions - 1
            oCondition = mlistSteps(nCurrentStep)(j)

            If oCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Or oCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
                tVirtual = New ITradePlan.TypeTradePlanStateVirtual
                tVirtual.nStepIndex = nCurrentStep
                tVirtual.nConditionIndex = j
                tVirtual.sAbbreviation = oCondition.ConditionSummary()
                ' The condition's stored levels are the starting values, and for conditions that
                ' are not stops or lack data they are the values reported.
                dCurrentLevel = oCondition.CurrentLevel
                dNextLevel = oCondition.NextLevel
                ' The stop is run only when there is data, a valid end record and a compiled stop;
                ' otherwise the stop type flags keep their defaults.
                If oDP IsNot Nothing AndAlso nEndRec >= 0 AndAlso oCondition.Stop IsNot Nothing AndAlso oCondition.Stop.Compiled Then
                    ' nExitRec starts at nEndRec before it goes to TestStop together with the
                    ' entry record and level worked out above.
                    nExitRec = nEndRec
                    oCondition.TestStop(oDP, oIndicatorLib, mbLongSide, nEntryRec, dEntryLevel, Nothing, Nothing, aoPositions, nExitRec, dCurrentLevel, dNextLevel, bActive, fThreshold, nExitCode, bDirection)
                    tVirtual.bLossType = oCondition.Stop.StopLossType
                    tVirtual.bPriceBased = Not oCondition.Stop.PositionBased
                End If
                tVirtual.fCurrentLevel = CSng(dCurrentLevel)
                tVirtual.fNextLevel = CSng(dNextLevel)
                tVirtual.fCurrentThreshold = fThreshold
                ' The same threshold fills both the current and the next threshold.
                tVirtual.fNextThreshold = fThreshold
                tVirtual.bActive = bActive
                tState.AddVirtual(tVirtual)
            End If

            For k = 0 To oCondition.Orders.Count - 1
                oOrder = oCondition.Orders(k)
                tOrder = New ITradePlan.TypeTradePlanStateOrder
                ' The abbreviation reflects whether there is a position and is priced against the
                ' data at nEndRec.
                tOrder.sAbbreviation = oOrder.OrderSummary(tState.bInPosition, mfInitialQuantity, oDP, nEndRec, True)
                tOrder.nOrderType = oOrder.OrderType
                tOrder.nStepIndex = nCurrentStep
                tOrder.nConditionIndex = j
                tOrder.nOrderIndex = k
                tOrder.bSubmitted = oOrder.OrderSubmitted
                tOrder.bPriceBased = COrderUtils.IsAdjustable(oOrder.OrderType)
                ' Only orders of step 0 are marked as entry orders.
                tOrder.bEntry = (nCurrentStep = 0)
                ' Without data or a valid end record, the stop and limit levels are left at 0.
                If oDP IsNot Nothing AndAlso nEndRec >= 0 Then
                    If COrderUtils.IsStopOrder(oOrder.OrderType) Then
                        ' The stop level uses the stop offset plus the order's adjusted offset. An
                        ' order type that counts as both stop and limit gets both levels.
                        tOrder.fStopLevel = CSng(OrderLevel(oOrder, oDP, nEndRec, oOrder.StopOffset + oOrder.AdjustedOffset, oOrder.StopOffsetDirection, oOrder.StopOffsetUnit, dEntryLevel, oCondition.CurrentLevel))
                    End If
                    If COrderUtils.IsLimitOrder(oOrder.OrderType) Then
                        tOrder.fLimitLevel = CSng(OrderLevel(oOrder, oDP, nEndRec, oOrder.LimitOffset + oOrder.AdjustedOffset, oOrder.LimitOffsetDirection, oOrder.LimitOffsetUnit, dEntryLevel, oCondition.CurrentLevel))
                    End If
                End If
                tState.AddOrder(tOrder)
            Next
        Next

        Return tState

    End Function

    ''' <summary>
    ''' The order's submitted price once placed, else the price its offset gives at nRec (a
    ''' virtual-level offset takes the condition's current level).
    ''' </summary>
    Private Function OrderLevel(ByVal oOrder As ITradePlanOrder, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal dOffset As Double, ByVal nDirection As IOrder.enuOffsetDirection, ByVal nUnit As IOrder.enuOffsetUnit, ByVal dEntryLevel As Double, ByVal dVirtualLevel As Double) As Double

        ' A placed order shows its actual price; a submitted price of 0 counts as not set, and the
        ' offset is then worked out.
        If oOrder.OrderSubmitted AndAlso oOrder.SubmittedPrice > 0 Then Return oOrder.SubmittedPrice
        ' A virtual-level offset ignores dOffset and the direction, and returns the level passed
        ' in, which GetStateInfo takes from the condition's current level.
        If nUnit = IOrder.enuOffsetUnit.enuOffsetVirtualLevel Then Return dVirtualLevel
        ' Otherwise the price is computed from the bar at nRec, the order's ATR periods, the
        ' offset and direction, and the entry level.
        Return COrderUtils.GetPriceFromOffset(oDP, nRec, oOrder.ATRPeriods, dOffset, nDirection, nUnit, dEntryLevel, True)

    End Function

    ''' <summary>
    ''' The leg's filled order executed last; Nothing when none is filled.
    ''' </summary>
    Private Function ITradePlan_LastExecutedOrder(ByVal nLegID As Integer) As ITradePlanOrder Implements ITradePlan.LastExecutedOrder

        Dim oLast As ITradePlanOrder = Nothing

        ' Only filled orders of the leg are considered, taken in plan order.
        For Each oOrder As ITradePlanOrder In ITradePlan_LegOrders(nLegID, False, False, True)
            ' With >=, ties on execution date go to the later order in plan order. Example: two
            ' fills at the same time in steps 1 and 3 return the one in step 3.
            If oLast Is Nothing OrElse oOrder.DateExecuted >= oLast.DateExecuted Then oLast = oOrder
        Next
        Return oLast

    End Function

    ''' <summary>
    ''' The price the leg was last filled at; before any fill, the close at nEndRec (0 without
    ''' data).
    ''' </summary>
    Private Function ITradePlan_GetRecentOrderLevel(ByVal nLegID As Integer, ByVal oDP As CNSDPBase, ByVal nEndRec As Integer) As Double Implements ITradePlan.GetRecentOrderLevel

        Dim oOrder As ITradePlanOrder = ITradePlan_LastExecutedOrder(nLegID)

        If oOrder IsNot Nothing Then Return oOrder.ExecutedPrice
        ' Out-of-range records and missing data fall through to 0 rather than throwing.
        If oDP IsNot Nothing AndAlso nEndRec >= 0 AndAlso nEndRec < oDP.NumRec Then Return oDP.Close(nEndRec)
        Return 0

    End Function

    ''' <summary>
    ''' Turns the plan to the side of nEntryAction: with a short entry (sell short) buys become
    ''' short sales and sells covers, with a buy the reverse, and the offsets change sides (above
    ''' and below).
    ''' </summary>
    Private Sub ITradePlan_SetDirection(ByVal nEntryAction As IOrder.enuOrderAction) Implements ITradePlan.SetDirection

        ' Only a buy means long; every other action, not just sell short, turns the plan short.
        Dim bLong As Boolean = (nEntryAction = IOrder.enuOrderAction.enuBuy)

        ' Calling again with the same side changes nothing, so orders are not flipped back by a
        ' repeated call.
        If bLong = mbLongSide Then Exit Sub
        ' Setting LongSide directly only changes this flag; this method is the one that also turns
        ' the orders over.
        mbLongSide = bLong

        For Each oOrder As ITradePlanOrder In AllOrders()
            Select Case oOrder.OrderAction
                ' Actions are swapped in pairs, buy with sell short and sell with cover, so two
                ' opposite calls restore the original actions.
                Case IOrder.enuOrderAction.enuBuy : oOrder.OrderAction = IOrder.enuOrderAction.enuSellShort
                Case IOrder.enuOrderAction.enuSellShort : oOrder.OrderAction = IOrder.enuOrderAction.enuBuy
                Case IOrder.enuOrderAction.enuSell : oOrder.OrderAction = IOrder.enuOrderAction.enuCover
                Case IOrder.enuOrderAction.enuCover : oOrder.OrderAction = IOrder.enuOrderAction.enuSell
            End Select
            ' Both offset directions are flipped on every order, whatever its order type.
            oOrder.StopOffsetDirection = OppositeDirection(oOrder.StopOffsetDirection)
            oOrder.LimitOffsetDirection = OppositeDirection(oOrder.LimitOffsetDirection)
        Next

    End Sub

    ''' <summary>
    ''' Maps an offset direction to its mirror for the other side: close, high/low, prior fill,
    ''' prior close and prior high/low each swap above and below. Above open maps to below open, and
    ''' below open or any unlisted value maps to above open.
    ''' </summary>
    Private Shared Function OppositeDirection(ByVal nDirection As IOrder.enuOffsetDirection) As IOrder.enuOffsetDirection
        Select Case nDirection
            Case IOrder.enuOffsetDirection.enuAboveClose : Return IOrder.enuOffsetDirection.enuBelowClose
            Case IOrder.enuOffsetDirection.enuBelowClose : Return IOrder.enuOffsetDirection.enuAboveClose
            Case IOrder.enuOffsetDirection.enuAboveHigh : Return IOrder.enuOffsetDirection.enuBelowLow
            Case IOrder.enuOffsetDirection.enuBelowLow : Return IOrder.enuOffsetDirection.enuAboveHigh
            Case IOrder.enuOffsetDirection.enuAbovePriorFill : Return IOrder.enuOffsetDirection.enuBelowPriorFill
            Case IOrder.enuOffsetDirection.enuBelowPriorFill : Return IOrder.enuOffsetDirection.enuAbovePriorFill
            Case IOrder.enuOffsetDirection.enuAboveClosePrior : Return IOrder.enuOffsetDirection.enuBelowClosePrior
            Case IOrder.enuOffsetDirection.enuBelowClosePrior : Return IOrder.enuOffsetDirection.enuAboveClosePrior
            Case IOrder.enuOffsetDirection.enuAboveHighPrior : Return IOrder.enuOffsetDirection.enuBelowLowPrior
            Case IOrder.enuOffsetDirection.enuBelowLowPrior : Return IOrder.enuOffsetDirection.enuAboveHighPrior
            Case IOrder.enuOffsetDirection.enuAboveOpen : Return IOrder.enuOffsetDirection.enuBelowOpen
            Case Else : Return IOrder.enuOffsetDirection.enuAboveOpen
        End Select
    End Function

    ''' <summary>
    ''' Makes the stop of each stop condition that has its saved settings but no stop, from
    ''' colStops. False when a stop cannot be made.
    ''' </summary>
    Private Function ITradePlan_EnsureConditions(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As Boolean Implements ITradePlan.EnsureConditions

        Dim tStopInfo As ITradeCondition.TypeStopInfo
        Dim oStop As CStopBase
        Dim bAllMade As Boolean = True
        Dim i As Integer

        ' Conditions that already hold a stop, are not stop virtuals, or have no saved stop name
        ' are skipped untouched.
        For Each oCondition As ITradeCondition In AllConditions()
            tStopInfo = oCondition.StopInfo
            If oCondition.Stop Is Nothing AndAlso oCondition.VirtualType = ITradeCondition.enuVirtualType.enuStop AndAlso Not String.IsNullOrEmpty(tStopInfo.sName) Then
                oStop = Nothing
                ' colStops is looked up by the saved stop name, and its entry is handed to
                ' CreateStop as a string.
                If colStops IsNot Nothing AndAlso oOTUtility IsNot Nothing AndAlso colStops.ContainsKey(tStopInfo.sName) Then
                    oStop = oOTUtility.CreateStop(CStr(colStops(tStopInfo.sName)))
                End If
                ' A failure is recorded but the loop carries on, so the other conditions still get
                ' their stops and the caller learns only that at least one failed.
                If oStop Is Nothing OrElse Not oStop.Compiled Then
                    bAllMade = False
                Else
                    ' Parameters are copied by position, and only where the saved name at that
                    ' position matches the stop's parameter name, ignoring case; unmatched
                    ' positions keep the new stop's own values.
                    For i = 0 To tStopInfo.nNumParams - 1
                        If StrComp(tStopInfo.asParamNames(i), oStop.ParameterName(i), CompareMethod.Text) = 0 Then oStop.ParameterValue(i) = tStopInfo.afParamValues(i)
                    Next
                    oStop.EntryCalcOption = tStopInfo.nEntryCalcOption
                    oStop.UseClosePrice = tStopInfo.bUseClosePrice
                    oStop.Unit = tStopInfo.nUnit
                    ' The stop is attached only after its settings are applied, so a condition
                    ' never holds a stop that is half set up.
                    oCondition.Stop = oStop
                End If
            End If
        Next
        Return bAllMade

    End Function

    ''' <summary>
    ''' A plan needs steps; each step must pass its own check and each condition ValidateCondition.
    ''' </summary>
    Private Function ITradePlan_Validate(ByVal oOrderSupport As IOrderSupport, ByVal bOmniPilot As Boolean, ByVal bRequireBrokerStop As Boolean, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean Implements ITradePlan.Validate

        ' Without order support the plan is checked as not paper-based.
        Dim bPaperBased As Boolean = oOrderSupport IsNot Nothing AndAlso oOrderSupport.PaperBased
        Dim i, j As Integer

        If mlistSteps.Count = 0 Then
            nError = ITradePlan.enuValidationError.enuNoStepsError
            sError = modLocalize.TL("The trade plan has no steps.")
            Return False
        End If

        For i = 0 To mlistSteps.Count - 1
            ' Each step checks itself first, with its index and the step count; the first failure
            ' ends validation with the step's message already in sError.
            If Not mlistSteps(i).Validate(i, mlistSteps.Count, bPaperBased, bOmniPilot, bRequireBrokerStop, msSymbol, msExchange, sError) Then
                nError = ITradePlan.enuValidationError.enuTradePlanError
                Return False
            End If
            For j = 0 To mlistSteps(i).NumConditions - 1
                ' ValidateCondition sets nError and sError itself, so they are passed straight
                ' through.
                If Not ITradePlan_ValidateCondition(mnSymbolType, i, j, oOrderSupport, nError, sError) Then Return False
            Next
        Next

        ' Reached only when every step and condition passed.
        nError = ITradePlan.enuValidationError.enuNoError
        Return True

    End Function

    ''' <summary>
    ''' The condition's own check (enuConditionError, or enuNextStepError for its next step), then
    ''' each order's check and whether the order support has the order's type and action for the
    ''' symbol type (options for call and put orders) (enuOrderError).
    ''' </summary>
    Private Function ITradePlan_ValidateCondition(ByVal nUnderlyerSymbolType As enuSymbolType, ByVal nStepIndex As Integer, ByVal nConditionIndex As Integer, ByVal oOrderSupport As IOrderSupport, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean Implements ITradePlan.ValidateCondition

        Dim oCondition As ITradeCondition = mlistSteps(nStepIndex)(nConditionIndex)
        Dim nSymbolType As enuSymbolType

        If Not oCondition.ValidateCondition(nStepIndex, nConditionIndex, mlistSteps.Count, sError) Then
            ' Example: in a 4-step plan, a condition in step 2 whose next step is 1 (backward) or
            ' 4 (past the end) gets enuNextStepError, while a next step of 0 (none) or an
            ' undefined condition type gets enuConditionError.
            nError = If(oCondition.ConditionType = ITradeCondition.enuConditionType.enuUndefined, ITradePlan.enuValidationError.enuConditionError, If(oCondition.NextStep >= mlistSteps.Count Or (oCondition.NextStep <= nStepIndex And oCondition.NextStep <> 0), ITradePlan.enuValidationError.enuNextStepError, ITradePlan.enuValidationError.enuConditionError))
            Return False
        End If

        ' Orders are checked in order, and the first failure stops the check with its message.
        For Each oOrder As ITradePlanOrder In oCondition.Orders
            If Not oOrder.ValidateOrder(nStepIndex, nConditionIndex, mlistSteps.Count, sError) Then
                nError = ITradePlan.enuValidationError.enuOrderError
                Return False
            End If
            ' The support check is skipped when there is no order support or the underlying symbol
            ' type is invalid.
            If oOrderSupport IsNot Nothing AndAlso nUnderlyerSymbolType <> enuSymbolType.enuSymbolTypeInvalid Then
                ' Call and put orders are checked as options, and all other classes as the plan's
                ' underlying symbol type.
                nSymbolType = If(oOrder.OrderClass = IOrder.enuOrderClass.enuCall Or oOrder.OrderClass = IOrder.enuOrderClass.enuPut, enuSymbolType.enuSymbolTypeOption, nUnderlyerSymbolType)
                If Not oOrderSupport.IsOrderTypeSupported(nSymbolType, oOrder.OrderType) OrElse Not oOrderSupport.IsOrderActionSupported(nSymbolType, oOrder.OrderType, oOrder.OrderAction) Then
                    ' Condition and step numbers in the message are 1-based, while the indexes in
                    ' the code are 0-based.
                    sError = modLocalize.TL("The order type or action of an order of condition (%1) in step (%2) is not supported.", nConditionIndex + 1, nStepIndex + 1)
                    nError = ITradePlan.enuValidationError.enuOrderError
                    Return False
                End If
            End If
        Next

        nError = ITradePlan.enuValidationError.enuNoError
        Return True

    End Function

    ''' <summary>
    ''' Validate, then what a run needs: data to trade on and, with bValidateQuantity, a quantity.
    ''' </summary>
    Private Function ITradePlan_ValidateForExecution(ByVal oOrderSupport As IOrderSupport, ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal nMode As enuMode, ByVal bValidateQuantity As Boolean, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean Implements ITradePlan.ValidateForExecution

        ' The structural check always runs with the OmniPilot and broker-stop requirements off.
        If Not ITradePlan_Validate(oOrderSupport, False, False, nError, sError) Then Return False

        ' Data is needed even when the quantity is not checked.
        If oDP Is Nothing OrElse oDP.NumRec = 0 Then
            nError = ITradePlan.enuValidationError.enuTradePlanError
            sError = modLocalize.TL("There is no data for %1.", msSymbol)
            Return False
        End If

        ' Example: with bValidateQuantity False, an initial quantity of 0 is accepted.
        If bValidateQuantity And mfInitialQuantity <= 0 Then
            nError = ITradePlan.enuValidationError.enuTradePlanError
            sError = modLocalize.TL("The trade plan has no quantity.")
            Return False
        End If

        nError = ITradePlan.enuValidationError.enuNoError
        Return True

    End Function

    ''' <summary>
    ''' False when a condition of the current step needs current data (offset orders, stops on
    ''' another entry option) and oDP has none.
    ''' </summary>
    Private Function ITradePlan_ValidateCurrentData(ByVal oDP As CNSDPBase, ByVal oOTUtility As IOTUtility) As Boolean Implements ITradePlan.ValidateCurrentData

        ' An out-of-range current step has no conditions to check and passes.
        If mnCurrentStep < 0 Or mnCurrentStep >= mlistSteps.Count Then Return True
        For Each oCondition As ITradeCondition In mlistSteps(mnCurrentStep).Conditions
            If Not ITradePlan_ValidateCurrentData(oDP, oOTUtility, oCondition) Then Return False
        Next
        Return True

    End Function

    Private Function ITradePlan_ValidateCurrentData(ByVal oDP As CNSDPBase, ByVal oOTUtility As IOTUtility, ByVal oCondition As ITradeCondition) As Boolean Implements ITradePlan.ValidateCurrentData
        ' True when the condition needs no current data, or when oDP exists and holds at least one
        ' record.
        Return Not oCondition.NeedsCurrentData() OrElse (oDP IsNot Nothing AndAlso oDP.NumRec > 0)
    End Function

    ''' <summary>
    ''' True as soon as any condition or order in the plan is being adjusted; it checks conditions
    ''' before orders.
    ''' </summary>
    Private Function ITradePlan_IsBeingAdjusted() As Boolean Implements ITradePlan.IsBeingAdjusted

        For Each oCondition As ITradeCondition In AllConditions()
            If oCondition.Adjusting Then Return True
        Next
        For Each oOrder As ITradePlanOrder In AllOrders()
            If oOrder.Adjusting Then Return True
        Next
        Return False

    End Function

    Private Sub ITradePlan_InvertVBA() Implements ITradePlan.InvertVBA

        ' Each condition's rule is replaced with the inverted formula computed by the VBA
        ' utilities.
        For Each oCondition As ITradeCondition In AllConditions()
            oCondition.VBARule = VTVBA70.CVBAUtils.InvertVBAFormula(oCondition.VBARule)
        Next

    End Sub

    ''' <summary>
    ''' Every order of the leg, whether submitted or filled, is given the same contract object.
    ''' </summary>
    Private Sub ITradePlan_SetOptionContractForLeg(ByVal oOption As IOption, ByVal nLegID As Integer) Implements ITradePlan.SetOptionContractForLeg

        For Each oOrder As ITradePlanOrder In ITradePlan_LegOrders(nLegID, True, False, False)
            oOrder.OptionContract = oOption
        Next

    End Sub

    ''' <summary>
    ''' Gives every order of the source order's leg the source's instrument: class and option
    ''' choice and contract.
    ''' </summary>
    Private Sub ITradePlan_CopyLegInfo(ByVal oTPOrderSource As ITradePlanOrder) Implements ITradePlan.CopyLegInfo

        ' The leg is the source's current LegID, so the source must already be numbered into the
        ' right leg.
        For Each oOrder As ITradePlanOrder In ITradePlan_LegOrders(oTPOrderSource.LegID, True, False, False)
            ' The source is skipped by reference; other orders keep their own LegID, quantities
            ' and actions.
            If oOrder IsNot oTPOrderSource Then
                oOrder.OrderClass = oTPOrderSource.OrderClass
                oOrder.OptionRoll = oTPOrderSource.OptionRoll
                oOrder.OptionExpiration = oTPOrderSource.OptionExpiration
                oOrder.OptionITM = oTPOrderSource.OptionITM
                oOrder.OptionOffset = oTPOrderSource.OptionOffset
                oOrder.OptionOffsetAmount = oTPOrderSource.OptionOffsetAmount
                oOrder.OptionContract = oTPOrderSource.OptionContract
            End If
        Next

    End Sub

    ''' <summary>
    ''' Scales the quantities of every leg but the first (leg 0) by fRatio.
    ''' </summary>
    Private Sub ITradePlan_ApplySpreadRatio(ByVal fRatio As Single) Implements ITradePlan.ApplySpreadRatio

        ' The scaling compounds on repeated calls. Example: with fRatio 2, a leg-1 order of
        ' quantity 10 and 50 percent becomes 20 and 100 percent, and a second call makes it 40 and
        ' 200 percent.
        For Each oOrder As ITradePlanOrder In AllOrders()
            If oOrder.LegID > 0 Then
                oOrder.Quantity = oOrder.Quantity * fRatio
                oOrder.QuantityPercent = oOrder.QuantityPercent * fRatio
            End If
        Next

    End Sub

    Private ReadOnly Property ITradePlan_NumSteps() As Integer Implements ITradePlan.NumSteps
        Get
            Return mlistSteps.Count
        End Get
    End Property

    Private ReadOnly Property ITradePlan_Steps() As List(Of ITradeStep) Implements ITradePlan.Steps
        Get
            ' This returns the live list, so changes made through it skip the NextStep renumbering
            ' done by InsertTradeStep and RemoveTradeStep.
            Return mlistSteps
        End Get
    End Property

    Private ReadOnly Property ITradePlan_StepByIndex(ByVal nIndex As Integer) As ITradeStep Implements ITradePlan.StepByIndex
        Get
            ' An out-of-range index throws from the List indexer.
            Return mlistSteps(nIndex)
        End Get
    End Property

    ''' <summary>
    ''' A new flat list in step, then condition, order is built on each call, so callers iterate a
    ''' snapshot of the conditions present at the time of the call.
    ''' </summary>
    Private Function AllConditions() As List(Of ITradeCondition)
        Dim listConditions As New List(Of ITradeCondition)
        For Each oStep As ITradeStep In mlistSteps
            listConditions.AddRange(oStep.Conditions)
        Next
        Return listConditions
    End Function

    ''' <summary>
    ''' Orders are collected condition by condition from AllConditions, so plan order is kept, and
    ''' leg numbering and the first-order searches rely on that order.
    ''' </summary>
    Private Function AllOrders() As List(Of ITradePlanOrder)
        Dim listOrders As New List(Of ITradePlanOrder)
        For Each oCondition As ITradeCondition In AllConditions()
            listOrders.AddRange(oCondition.Orders)
        Next
        Return listOrders
    End Function

    ''' <summary>
    ''' What makes two orders the same instrument: the class and, for calls and puts, the contract
    ''' choice (expiration, roll, in the money, offset).
    ''' </summary>
    Private Shared Function LegKey(ByVal oOrder As ITradePlanOrder) As String
        ' Only calls and puts include the option settings; for every other class the option fields
        ' are ignored, so all stock or future orders share one key.
        If oOrder.OrderClass = IOrder.enuOrderClass.enuCall Or oOrder.OrderClass = IOrder.enuOrderClass.enuPut Then
            Return String.Join("|", New String() {CStr(CInt(oOrder.OrderClass)), CStr(oOrder.OptionExpiration), CStr(oOrder.OptionRoll), CStr(oOrder.OptionITM), CStr(CInt(oOrder.OptionOffset)), CStr(oOrder.OptionOffsetAmount)})
        End If
        Return CStr(CInt(oOrder.OrderClass))
    End Function

    ''' <summary>
    ''' Stored as is; ToBinary narrows it to Int16.
    ''' </summary>
    Private Property ITradePlan_TemplateTarget() As ITradePlanTemplate.enuTemplateTarget Implements ITradePlan.TemplateTarget
        Get
            Return mnTemplateTarget
        End Get
        Set(ByVal Value As ITradePlanTemplate.enuTemplateTarget)
            mnTemplateTarget = Value
        End Set
    End Property

    Private Property ITradePlan_OptionsClass() As ITradePlanTemplate.enuOptionsClass Implements ITradePlan.OptionsClass
        Get
            Return mnOptionsClass
        End Get
        Set(ByVal Value As ITradePlanTemplate.enuOptionsClass)
            mnOptionsClass = Value
        End Set
    End Property

    Private Property ITradePlan_AccountName() As String Implements ITradePlan.AccountName
        Get
            Return msAccountName
        End Get
        Set(ByVal Value As String)
            msAccountName = Value
        End Set
    End Property

    Private Property ITradePlan_Symbol() As String Implements ITradePlan.Symbol
        Get
            Return msSymbol
        End Get
        Set(ByVal Value As String)
            msSymbol = Value
        End Set
    End Property

    Private Property ITradePlan_Country() As String Implements ITradePlan.Country
        Get
            Return msCountry
        End Get
        Set(ByVal Value As String)
            msCountry = Value
        End Set
    End Property

    Private Property ITradePlan_Exchange() As String Implements ITradePlan.Exchange
        Get
            Return msExchange
        End Get
        Set(ByVal Value As String)
            msExchange = Value
        End Set
    End Property

    Private Property ITradePlan_SymbolType() As enuSymbolType Implements ITradePlan.SymbolType
        Get
            Return mnSymbolType
        End Get
        Set(ByVal Value As enuSymbolType)
            mnSymbolType = Value
        End Set
    End Property

    Private Property ITradePlan_Periodicity() As enuPeriodicity Implements ITradePlan.Periodicity
        Get
            Return mnPeriodicity
        End Get
        Set(ByVal Value As enuPeriodicity)
            mnPeriodicity = Value
        End Set
    End Property

    Private Property ITradePlan_Compression() As Short Implements ITradePlan.Compression
        Get
            Return mnCompression
        End Get
        Set(ByVal Value As Short)
            mnCompression = Value
        End Set
    End Property

    Private Property ITradePlan_TPExchange() As String Implements ITradePlan.TPExchange
        Get
            Return msTPExchange
        End Get
        Set(ByVal Value As String)
            msTPExchange = Value
        End Set
    End Property

    ''' <summary>
    ''' Changing this flips only the flag; SetDirection is what also swaps order actions and
    ''' offsets.
    ''' </summary>
    Private Property ITradePlan_LongSide() As Boolean Implements ITradePlan.LongSide
        Get
            Return mbLongSide
        End Get
        Set(ByVal Value As Boolean)
            mbLongSide = Value
        End Set
    End Property

    Private Property ITradePlan_CloseAllOnComplete() As Boolean Implements ITradePlan.CloseAllOnComplete
        Get
            Return mbCloseAllOnComplete
        End Get
        Set(ByVal Value As Boolean)
            mbCloseAllOnComplete = Value
        End Set
    End Property

    Private Property ITradePlan_Started() As Boolean Implements ITradePlan.Started
        Get
            Return mbStarted
        End Get
        Set(ByVal Value As Boolean)
            mbStarted = Value
        End Set
    End Property

    Private Property ITradePlan_StartDate() As Date Implements ITradePlan.StartDate
        Get
            Return mdStartDate
        End Get
        Set(ByVal Value As Date)
            mdStartDate = Value
        End Set
    End Property

    Private Property ITradePlan_Completed() As Boolean Implements ITradePlan.Completed
        Get
            Return mbCompleted
        End Get
        Set(ByVal Value As Boolean)
            mbCompleted = Value
        End Set
    End Property

    Private Property ITradePlan_CompletedDate() As Date Implements ITradePlan.CompletedDate
        Get
            Return mdCompletedDate
        End Get
        Set(ByVal Value As Date)
            mdCompletedDate = Value
        End Set
    End Property

    Private Property ITradePlan_ProcessedDate() As Date Implements ITradePlan.ProcessedDate
        Get
            Return mdProcessedDate
        End Get
        Set(ByVal Value As Date)
            mdProcessedDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Used as the base for QuantityPercent in summaries and order abbreviations.
    ''' </summary>
    Private Property ITradePlan_InitialQuantity() As Single Implements ITradePlan.InitialQuantity
        Get
            Return mfInitialQuantity
        End Get
        Set(ByVal Value As Single)
            mfInitialQuantity = Value
        End Set
    End Property

    ''' <summary>
    ''' No range check: any value is accepted, and GetStateInfo receives its current step as a
    ''' separate argument.
    ''' </summary>
    Private Property ITradePlan_CurrentStep() As Integer Implements ITradePlan.CurrentStep
        Get
            Return mnCurrentStep
        End Get
        Set(ByVal Value As Integer)
            mnCurrentStep = Value
        End Set
    End Property

    Private Property ITradePlan_PreviousStep() As Integer Implements ITradePlan.PreviousStep
        Get
            Return mnPreviousStep
        End Get
        Set(ByVal Value As Integer)
            mnPreviousStep = Value
        End Set
    End Property

    ''' <summary>
    ''' May hold Nothing in memory, but ToBinary and CompareTo both treat Nothing as "".
    ''' </summary>
    Private Property ITradePlan_TradePlanBase() As String Implements ITradePlan.TradePlanBase
        Get
            Return msTradePlanBase
        End Get
        Set(ByVal Value As String)
            msTradePlanBase = Value
        End Set
    End Property

    Private Property ITradePlan_UpdateInDB() As Boolean Implements ITradePlan.UpdateInDB
        Get
            Return mbUpdateInDB
        End Get
        Set(ByVal Value As Boolean)
            mbUpdateInDB = Value
        End Set
    End Property

    Private Property ITradePlan_ReProcess() As Boolean Implements ITradePlan.ReProcess
        Get
            Return mbReProcess
        End Get
        Set(ByVal Value As Boolean)
            mbReProcess = Value
        End Set
    End Property

End Class
