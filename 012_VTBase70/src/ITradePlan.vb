' Declares the COM-visible contract for a trade plan: an ordered list of trade steps, each located
' by step, condition and order indexes, plus the symbol, account and lifecycle properties around
' that list, and nested structures that carry a snapshot of its state. Persistence is split in
' two: ToBinary takes only a writer, while FromBinary must also be handed the symbol identity,
' stop collection and utility object. GetStateInfo returns a TypeTradePlanState, whose Add methods
' append step records, virtuals, orders and fulcrums one at a time. Each Add keeps its array sized
' exactly to its matching count.
Imports System.Runtime.InteropServices

''' <summary>
''' The Guid attributes here and on the nested types give COM clients a fixed identity, so changing
''' one changes the identity those clients see.
''' </summary>
<Guid("CABF81D9-25BE-414A-A9AE-095815C2E0DE")> Public Interface ITradePlan
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    ''' <summary>
    ''' The reader supplies only what ToBinary wrote, while the account, symbol, periodicity and
    ''' exchange values come in as arguments. So a caller must already know these values before it
    ''' can restore a plan.
    ''' </summary>
    Sub FromBinary(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTPExchange As String, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility, ByVal oReader As System.IO.BinaryReader)
    Sub AddTradeStep(ByVal oTradeStep As ITradeStep)
    Sub InsertTradeStep(ByVal nIndex As Integer, ByVal oNewStep As ITradeStep)
    Sub RemoveTradeStep(ByVal nIndex As Integer)
    Function LegOrders(ByVal nLegID As Integer, ByVal bAll As Boolean, ByVal bSubmitted As Boolean, ByVal bExecuted As Boolean) As List(Of ITradePlanOrder)
    ''' <summary>
    ''' The step, condition and order indexes are ByRef, so along with the returned order the caller
    ''' gets back where that order sits in the plan.
    ''' </summary>
    Function FirstOrder(ByVal nLegID As Integer, ByRef nStepIndex As Integer, ByRef nConditionIndex As Integer, ByRef nOrderIndex As Integer) As ITradePlanOrder
    Function FirstOrderInLeg(ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer) As Boolean
    Sub IdentifyLegs()
    Function GetLegID(ByVal oTPOrder As ITradePlanOrder) As Integer
    Sub UpdateNextStep(ByVal nStepIndex As Integer, ByVal nConditionIndex As Integer, ByVal nNextStep As Integer)
    Function GetReferenceCount(ByVal nNextStep As Integer) As Integer
    Function UnderlyerLegID() As Integer
    Function GetStepSummary(ByVal nStep As Integer) As String
    Function GetExpectedLegs(ByVal nStep As Integer, ByVal oDP As CNSDPBase, ByVal nRec As Integer) As Dictionary(Of Integer, IOrderClassInfo)
    Function GetExpectedLegQuantity(ByVal nLegID As Integer, ByVal nStep As Integer) As Single

    ''' <summary>
    ''' Clone, EnsureConditions and FromBinary all take the same stop collection and utility object,
    ''' so a caller that reloads or copies a plan has to keep both at hand.
    ''' </summary>
    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradePlan
    Function CompareTo(ByVal oTradePlan As ITradePlan, ByVal bInvertVBAFormulae As Boolean) As Integer
    Function GetStateInfo(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal aoPositions() As CPositionInfo, ByVal bEditMode As Boolean, ByVal fAdjusterValue As Single, _
                               ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nEndRec As Integer, ByVal dEndDate As Date, ByVal dLastClose As Double) As TypeTradePlanState
    Function LastExecutedOrder(ByVal nLegID As Integer) As ITradePlanOrder
    Function GetRecentOrderLevel(ByVal nLegID As Integer, ByVal oDP As CNSDPBase, ByVal nEndRec As Integer) As Double
    Sub SetDirection(ByVal nEntryAction As IOrder.enuOrderAction)
    Function EnsureConditions(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As Boolean
    ''' <summary>
    ''' Failure is reported three ways: the Boolean result, the category in nError and the text in
    ''' sError. The two ByRef values can therefore be read only after the call returns.
    ''' </summary>
    Function Validate(ByVal oOrderSupport As IOrderSupport, ByVal bOmniPilot As Boolean, ByVal bRequireBrokerStop As Boolean, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean
    Function ValidateCondition(ByVal nUnderlyerSymbolType As enuSymbolType, ByVal nStepIndex As Integer, ByVal nConditionIndex As Integer, ByVal oOrderSupport As IOrderSupport, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean
    Function ValidateForExecution(ByVal oOrderSupport As IOrderSupport, ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal nMode As enuMode, ByVal bValidateQuantity As Boolean, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean
    Function ValidateCurrentData(ByVal oDP As CNSDPBase, ByVal oOTUtility As IOTUtility) As Boolean
    ''' <summary>
    ''' This overload adds a single condition argument next to the two used by the overload above.
    ''' </summary>
    Function ValidateCurrentData(ByVal oDP As CNSDPBase, ByVal oOTUtility As IOTUtility, ByVal oCondition As ITradeCondition) As Boolean
    Function IsBeingAdjusted() As Boolean
    Sub InvertVBA()
    Sub SetOptionContractForLeg(ByVal oOption As IOption, ByVal nLegID As Integer)
    Sub CopyLegInfo(ByVal oTPOrderSource As ITradePlanOrder)
    Sub ApplySpreadRatio(ByVal fRatio As Single)

    Property TemplateTarget() As ITradePlanTemplate.enuTemplateTarget
    Property OptionsClass() As ITradePlanTemplate.enuOptionsClass
    Property AccountName() As String        'Set/Get account name to submit/monitor this trade plan from
    Property Symbol() As String             'Set/Get symbol code
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property Periodicity() As enuPeriodicity
    Property Compression() As Short
    Property TPExchange() As String         'exchange to use for trading
    Property LongSide() As Boolean
    Property CloseAllOnComplete() As Boolean
    Property Started() As Boolean
    Property StartDate() As Date
    Property Completed() As Boolean
    Property CompletedDate() As Date
    Property ProcessedDate() As Date
    Property InitialQuantity() As Single

    Property CurrentStep() As Integer
    Property PreviousStep() As Integer
    ReadOnly Property NumSteps() As Integer
    ReadOnly Property Steps() As List(Of ITradeStep)
    ''' <summary>
    ''' As the Default property, this lets callers write plan(i) to get the step at index i.
    ''' </summary>
    Default ReadOnly Property StepByIndex(ByVal nIndex As Integer) As ITradeStep
    Property TradePlanBase() As String
    Property UpdateInDB() As Boolean
    Property ReProcess() As Boolean

    ''' <summary>
    ''' Flags marked VariantBool marshal as 16-bit VARIANT_BOOL, and BStr strings as COM BSTRs,
    ''' which sets the layout COM clients read.
    ''' </summary>
    <Guid("F372F5C6-74E5-43F3-8CFF-7D3B44031C49")> Structure TypeTradePlanState
        Dim tSymbolInfo As tSymbol
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short
        <MarshalAs(UnmanagedType.VariantBool)> Dim bLong As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bInPosition As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bOptionsOnly As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bFulcrum As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bPosition As Boolean                'a position has been established (maybe partial, multi-symbol position
        'and uses indirect links to locate the relevant position.
        Dim fUnderlyerLevel As Single       'security price at which position was established
        <MarshalAs(UnmanagedType.VariantBool)> Dim bCompleted As Boolean           'trueif step has already completed processing
        <MarshalAs(UnmanagedType.VariantBool)> Dim bActive As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bEditMode As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bProfitCurve As Boolean         'true if profit curve pricing has been completed
        <MarshalAs(UnmanagedType.VariantBool)> Dim bLossCurve As Boolean           'true if loss curve pricing has been completed
        ''' <summary>
        ''' Unlike the flags around it, this field has no VariantBool attribute, so it marshals with
        ''' the default Boolean layout for structure fields.
        ''' </summary>
        Dim bHasSpreadPlan As Boolean
        Dim fProfitCurve As Single          'this and the following three parameters provide important
        Dim fLossCurve As Single            'curve pricing information for multi-leg trade plans
        Dim fCurveCommissions As Single
        <MarshalAs(UnmanagedType.BStr)> Dim sTPExchange As String
        Dim nCurrentStep As Integer
        Dim nNumSteps As Integer

        ''' <summary>
        ''' Each count gives the number of filled slots in the array of the same kind below it.
        ''' Before the first Add the arrays are Nothing, so read them through the counts and not
        ''' through their bounds.
        ''' </summary>
        Dim nNumVirtuals As Integer
        Dim nNumOrders As Integer
        Dim nNumFulcrums As Integer
        Dim anStepRecs() As Integer
        Dim aoPositions() As CPositionInfo
        Dim atVirtuals() As TypeTradePlanStateVirtual
        Dim atOrders() As TypeTradePlanStateOrder
        Dim atFulcrums() As TypeTradePlanStateFulcrum

        ''' <summary>
        ''' ReDim Preserve to upper bound nNumSteps leaves a free slot at index nNumSteps. For
        ''' example, count 0 gives a one-element array, the value goes to index 0, and the count
        ''' becomes 1. The structure is a value type, so calling this on a copy leaves the original
        ''' unchanged.
        ''' </summary>
        Sub AddStepRecord(ByVal nRec As Integer)
            ReDim Preserve anStepRecs(nNumSteps)
            anStepRecs(nNumSteps) = nRec
            nNumSteps = nNumSteps + 1
        End Sub

        ''' <summary>
        ''' Works like AddStepRecord: the array grows by one, tVirtual goes into the last slot, and
        ''' nNumVirtuals is incremented. Each call copies the whole array.
        ''' </summary>
        Sub AddVirtual(ByVal tVirtual As TypeTradePlanStateVirtual)
            ReDim Preserve atVirtuals(nNumVirtuals)
            atVirtuals(nNumVirtuals) = tVirtual
            nNumVirtuals = nNumVirtuals + 1
        End Sub

        ''' <summary>
        ''' Grows atOrders by one and stores tOrder at index nNumOrders before the count moves on,
        ''' so the count always equals the array length.
        ''' </summary>
        Sub AddOrder(ByVal tOrder As TypeTradePlanStateOrder)
            ReDim Preserve atOrders(nNumOrders)
            atOrders(nNumOrders) = tOrder
            nNumOrders = nNumOrders + 1
        End Sub

        ''' <summary>
        ''' Same append pattern for fulcrums, with nNumFulcrums and atFulcrums kept in step.
        ''' </summary>
        Sub AddFulcrum(ByVal tFulcrum As TypeTradePlanStateFulcrum)
            ReDim Preserve atFulcrums(nNumFulcrums)
            atFulcrums(nNumFulcrums) = tFulcrum
            nNumFulcrums = nNumFulcrums + 1
        End Sub
    End Structure


    ''' <summary>
    ''' Each virtual entry is located by its step and condition indexes. It carries current and next
    ''' levels and thresholds.
    ''' </summary>
    <Guid("AC69C52C-7415-4E14-9DC2-6EE9CA013415")> Structure TypeTradePlanStateVirtual
        Dim nStepIndex As Integer
        Dim nConditionIndex As Integer
        <MarshalAs(UnmanagedType.BStr)> Dim sAbbreviation As String
        Dim fCurrentLevel As Single
        Dim fNextLevel As Single
        Dim fCurrentThreshold As Single
        Dim fNextThreshold As Single
        <MarshalAs(UnmanagedType.VariantBool)> Dim bActive As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bLossType As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bPriceBased As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bHideFlag As Boolean
    End Structure

    <Guid("4CA65402-ED0A-48C7-8723-14862623EBD8")> Structure TypeTradePlanStateFulcrum
        Dim nID As Integer
        <MarshalAs(UnmanagedType.VariantBool)> Dim bEditing As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bArmed As Boolean
        Dim nArmedCondition As IFulcrum.enuFulcrumTradeCondition
        Dim nTradeCondition As IFulcrum.enuFulcrumTradeCondition
        Dim fLevel As Single
        Dim fUpperTradingLevel As Single
        Dim fLowerTradingLevel As Single
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short
    End Structure

    ''' <summary>
    ''' Each order entry is located by its step, condition and order indexes, the same three indexes
    ''' that FirstOrder returns.
    ''' </summary>
    <Guid("E8D59C12-250D-47B9-A660-B72CB57C274C")> Structure TypeTradePlanStateOrder
        <MarshalAs(UnmanagedType.BStr)> Dim sAbbreviation As String
        Dim nOrderType As IOrder.enuOrderType
        Dim nStepIndex As Integer
        Dim nConditionIndex As Integer
        Dim nOrderIndex As Integer
        Dim fStopLevel As Single
        Dim fLimitLevel As Single
        <MarshalAs(UnmanagedType.VariantBool)> Dim bSubmitted As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bPriceBased As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bEntry As Boolean
    End Structure

    ''' <summary>
    ''' The values are bit flags, and enuBoth equals enuLongs Or enuShorts, so either side can be
    ''' tested with And.
    ''' </summary>
    <Guid("41B09CE7-2461-489A-8C1D-239B05F25A97")> Enum enuEntryType
        enuLongs = &H1
        enuShorts = &H2
        enuBoth = &H3
    End Enum

    ''' <summary>
    ''' Numbering starts at 1, so a variable of this type that was never assigned holds 0, which
    ''' matches no member.
    ''' </summary>
    <Guid("829163C1-23E6-4374-8985-B3C3CBA4BF81")> Enum enuValidationError
        enuNoError = 1
        enuConditionError = 2
        enuOrderError = 3
        enuNextStepError = 4
        enuNoStepsError = 5
        enuTradePlanError = 6
    End Enum

End Interface
