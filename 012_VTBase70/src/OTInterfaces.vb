' Declares the contracts, each identified for COM, behind trade plans. A manager creates, edits,
' serializes, validates, draws and processes plans and templates. A template exposes a long plan
' and a short plan. A step holds a list of conditions, and each condition exposes lists of its
' orders. Conditions, steps, orders and templates share a ToBinary/FromBinary pair plus Clone and
' CompareTo. Conditions, steps and templates need the caller's sorted stop collection and utility
' object to restore or clone. Smaller interfaces cover plan state, cash-flow periods, stop
' descriptions and system stops.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices

#Region "Common Interfaces"

''' <summary>
''' GuidAttribute fixes the COM interface identifier. COM clients bind to interface members by
''' position, so inserting or reordering members changes the layout that existing clients see.
''' </summary>
<Guid("C839BD38-4EA7-411E-A6EE-CB62935904EA")>
Public Interface ITradeCondition

    ''' <summary>
    ''' BinaryWriter writes raw values with no field markers, so FromBinary has to read back exactly
    ''' what this writes, in the same order and with the same types.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    ''' <summary>
    ''' Reading takes the caller's sorted stop collection and utility object, which ToBinary does
    ''' not need. Clone takes the same two, so a condition cannot be restored or copied without that
    ''' context.
    ''' </summary>
    Sub FromBinary(ByVal oReader As BinaryReader, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility)
    ''' <summary>
    ''' Takes the long and short score arrays as Short() parameters, the same pair that TestVBA and
    ''' both TestVBA_Strategy overloads receive.
    ''' </summary>
    Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oSystemPlot As CSystemPlotBase, ByVal oDisplaySettings As INSDisplaySettings, ByVal anLongScore As Short(), ByVal anShortScore As Short())
    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradeCondition
    ''' <summary>
    ''' Takes a VBA-formulae flag along with the other condition. ITradeStep.CompareTo carries the
    ''' same flag, so a step comparison has it available to pass to its conditions.
    ''' </summary>
    Function CompareTo(ByVal oTradeCondition As ITradeCondition, ByVal bInvertVBAFormulae As Boolean) As Integer
    ''' <summary>
    ''' Results also come back through the ByRef exit record, stop levels, active flag, threshold,
    ''' exit code and direction. Passing an expression instead of a variable compiles, but the
    ''' output is discarded. Here bActive comes before fThreshold.
    ''' </summary>
    Function TestStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal dRecentOrderLevel As Double, ByVal anLongAdvisor As Short(), ByVal anShortAdvisor As Short(), ByVal aoPositions As CPositionInfo(), ByRef nExitRec As Integer, ByRef dCurrrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef bActive As Boolean, ByRef fThreshold As Single, ByRef nExitCode As Integer, ByRef bDirection As Boolean) As Boolean
    ''' <summary>
    ''' Adds dCurrentClose and a ByRef nActiveBar, and has no exit-code or direction outputs.
    ''' fThreshold comes before bActive here, the reverse of TestStop, so positional calls cannot be
    ''' copied between the two.
    ''' </summary>
    Function TestTickStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal dRecentOrderLevel As Double, ByVal dCurrentClose As Double, ByVal anLongAdvisor As Short(), ByVal anShortAdvisor As Short(), ByVal aoPositions As CPositionInfo(), ByRef nExitRec As Integer, ByRef dCurrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef fThreshold As Single, ByRef bActive As Boolean, ByRef nActiveBar As Integer) As Boolean
    Function TestVBA(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nMode As enuMode, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal anLongScore As Short(), ByVal anShortScore As Short(), ByRef nExitRec As Integer) As Boolean
    ''' <summary>
    ''' Matches TestVBA's shape but adds a strategy name and a block ID in front. It returns one
    ''' Boolean, with the exit record coming back ByRef.
    ''' </summary>
    Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal anLongScore As Short(), ByVal anShortScore As Short(), ByRef nExitRec As Integer) As Boolean
    ''' <summary>
    ''' Both overloads share their first six parameters and differ in the seventh: an Integer entry
    ''' record there, the long score array here. This form returns a Boolean array and gives back no
    ''' exit record.
    ''' </summary>
    Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal anLongScore As Short(), ByVal anShortScore As Short()) As Boolean()
    Function ConditionSummary() As String
    ''' <summary>
    ''' Has the same parameter list as ITradePlanOrder.OrderSummary, so a condition can pass its
    ''' arguments straight through to each of its orders.
    ''' </summary>
    Function OrdersSummary(ByVal bInTrade As Boolean, ByVal fInitialQuantity As Single, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal bShortHand As Boolean) As String
    ''' <summary>
    ''' Takes the same position arguments as ITradePlanOrder.ValidateOrder and uses the same
    ''' Boolean-plus-ByRef-sError result.
    ''' </summary>
    Function ValidateCondition(ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nTotalSteps As Integer, ByRef sError As String) As Boolean
    Sub RefreshStopInfo()
    Function NeedsCurrentData() As Boolean
    Function HasAdjustableOrders() As Boolean
    ''' <summary>
    ''' Lookup and removal come in number and token pairs, so an order can be found or removed by
    ''' whichever identifier the caller holds, OrderNumber or OrderToken.
    ''' </summary>
    Function OrderByNumber(ByVal sOrderNumber As String) As ITradePlanOrder
    Function OrderByToken(ByVal sOrderNumber As String) As ITradePlanOrder
    Sub RemoveOrderByNumber(ByVal sOrderNumber As String)
    Sub RemoveOrderByToken(ByVal sOrderToken As String)
    Function SubmittedOrders() As List(Of ITradePlanOrder)
    Function ExecutedOrders() As List(Of ITradePlanOrder)
    Function LegOrders(ByVal nLegID As Integer) As List(Of ITradePlanOrder)
    Function Orders() As List(Of ITradePlanOrder)
    ''' <summary>
    ''' List(Of T) is a reference type. Changing a list returned by these methods changes the
    ''' condition's own orders only if the implementation returns its internal list rather than a
    ''' copy.
    ''' </summary>
    Function OrdersCopy() As List(Of ITradePlanOrder)

    ''' <summary>
    ''' An unassigned backing field of this enum holds 0, which is enuUndefined.
    ''' </summary>
    Property ConditionType() As enuConditionType
    Property VirtualType() As enuVirtualType
    Property ConditionMet() As Boolean
    Property Satisfied() As Boolean
    Property DateSatisfied() As Date
    Property DateModified() As Date
    Property PriorDateModified() As Date
    ''' <summary>
    ''' Adjusting and AdjustedOffset appear with the same types on ITradePlanOrder.
    ''' </summary>
    Property Adjusting() As Boolean
    Property AdjustedOffset() As Double
    Property CurrentLevel() As Double
    Property NextLevel() As Double
    ''' <summary>
    ''' Bracketed because Stop is a Visual Basic keyword. Here it is typed CStopBase, while
    ''' ISystemStopInfo's [Stop] is a Double.
    ''' </summary>
    Property [Stop]() As CStopBase
    ''' <summary>
    ''' Returns a structure by value, so callers read it, change the copy and assign the whole value
    ''' back. The array fields inside are still shared references.
    ''' </summary>
    Property StopInfo() As TypeStopInfo
    Property NextStep() As Integer
    Property VBARule() As String
    Property StopAlwaysActive() As Boolean
    Property SimBasedTesting() As Boolean

    ''' <summary>
    ''' In a default-initialized value, sName and both arrays are Nothing and nNumParams is 0. The
    ''' structure does not tie nNumParams to the array lengths, so check both before indexing.
    ''' </summary>
    <Guid("CA31EBE8-7DC6-4343-8B9C-8FFDBD41C816")>
    Structure TypeStopInfo
        Public sName As String
        Public nNumParams As Integer
        ''' <summary>
        ''' Copying the structure copies only the array references, so changing an element through
        ''' one copy shows in every copy.
        ''' </summary>
        Public asParamNames() As String
        Public afParamValues() As Single
        ''' <summary>
        ''' The enum is nested in INSStops, a name distinct from the INSStop interface declared in
        ''' this file.
        ''' </summary>
        Public nEntryCalcOption As INSStops.enuEntryCalcOptions
        Public bUseClosePrice As Boolean
        Public nUnit As enuPriceUnit
    End Structure

    <Guid("545F21F5-E82B-474E-92F9-1FF56CD3F5D7")>
    Enum enuConditionType As Integer
        enuUndefined = 0
        enuVirtual = 1
        enuOrder = 2
        enuBoth = 3
    End Enum

    <Guid("575A062B-FDEC-4BD3-B7A8-246AD688D700")>
    Enum enuVirtualType As Integer
        ''' <summary>
        ''' enuNone is -1, so an unassigned field of this enum holds 0 and reads as enuStop. Assign
        ''' enuNone explicitly to mean "no virtual type".
        ''' </summary>
        enuNone = -1
        enuStop = 0
        enuIndicator = 1
        enuSystem = 2
        enuVBA = 3
    End Enum

End Interface

''' <summary>
''' Inherits IDisposable, so every implementation must provide Dispose, and whoever owns a manager
''' must call it.
''' </summary>
<Guid("A3322CE8-FA92-4978-9A4E-B1776A18D792")>
Public Interface ITradePlanManager
    Inherits IDisposable

    ''' <summary>
    ''' HasActiveTradePlan and TradePlan identify a plan by symbol, country, exchange and symbol
    ''' type only. The ActiveTradePlan lookups also take an account name.
    ''' </summary>
    Function HasActiveTradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function NumActiveTradeplans(ByVal sAccountName As String) As Integer
    ''' <summary>
    ''' The four arrays are ByRef, so the method can assign new arrays to the caller's variables,
    ''' not only fill existing ones.
    ''' </summary>
    Function ActiveTradeplanSymbols(ByVal sAccountName As String, ByRef asSymbols As String(), ByRef asCountries As String(), ByRef asExchanges As String(), ByRef anSymbolTypes As enuSymbolType()) As Integer
    Function ActiveTradePlan(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
    Function ActiveTradePlanClone(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
    Function TradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
    Function TradePlanState(ByVal oDP As CNSDPBase, ByVal fAdjuster As Single) As ITradePlan.TypeTradePlanState
    ''' <summary>
    ''' The four creation methods all return a Boolean with text in a ByRef sError. This one takes
    ''' nOrderAction before sProfile, unlike CreateTradePlanAuto and CreateTradePlanFromFulcrum.
    ''' Those two match parameter for parameter except their last flag (bApplyToPosition versus
    ''' bEdit). CreateTradePlanAutoEx takes no data source, entry record or price.
    ''' </summary>
    Function CreateTradePlan(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal nOrderAction As IOrder.enuOrderAction, ByVal sProfile As String, ByVal bDragging As Boolean, ByRef sError As String) As Boolean
    Function CreateTradePlanAuto(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal sProfile As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByVal bApplyToPosition As Boolean, ByRef sError As String) As Boolean
    Function CreateTradePlanFromFulcrum(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal sProfile As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByVal bEdit As Boolean, ByRef sError As String) As Boolean
    Function CreateTradePlanAutoEx(ByVal sProfile As String, ByVal sTemplate As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByRef sError As String) As Boolean
    Function EditTradePlan(ByVal oDP As CNSDPBase, ByVal dCurrentPrice As Double, ByRef sError As String) As Boolean
    Sub ClearCompletedPlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    ''' <summary>
    ''' Targets one symbol's edit session, while CloseAnyEditSession takes no key.
    ''' </summary>
    Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub CloseAnyEditSession()
    ''' <summary>
    ''' Returns an Integer and may assign a new array to the caller's ByRef variable.
    ''' </summary>
    Function CompletedPlans(ByVal sAccountName As String, ByRef aoTradePlans As ITradePlan()) As Integer
    Function UnapplyTradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Closing comes at three scopes, each reporting through a ByRef sError: all plans, all plans
    ''' in one account, or one symbol's plan.
    ''' </summary>
    Function CloseAllTradePlans(ByRef sError As String) As Boolean
    Function CloseAllTradePlansInAccount(ByVal sAccount As String, ByRef sError As String) As Boolean
    Function CloseTradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    Function EmptyTemplate() As ITradePlanTemplate
    Function CreateTemplate(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget, ByRef sError As String) As Boolean
    ''' <summary>
    ''' The overloads select either a template by name, with error text, or a template object passed
    ''' ByRef, which the editor can replace with a different object in the caller's variable.
    ''' </summary>
    Function EditTemplate(ByVal sTemplate As String, ByVal bFulcrum As Boolean, ByRef sError As String) As Boolean
    Function EditTemplate(ByRef oTemplate As ITradePlanTemplate, ByVal bFulcrum As Boolean) As Boolean
    Function EditTemplate(ByRef oTemplate As ITradePlanTemplate, ByRef nEntryType As ITradePlan.enuEntryType, ByVal sStrategyName As String, ByVal bFulcrum As Boolean, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal bBlockReadOnly As Boolean) As Boolean
    Function SaveTemplate(ByVal oTemplate As ITradePlanTemplate, ByRef sError As String) As Boolean
    Sub CacheTemplates()
    Sub UpdateTemplateInCache(ByVal sTemplateName As String, ByVal oTemplate As ITradePlanTemplate)
    ''' <summary>
    ''' TemplateNames and Templates each have an unfiltered overload and one filtered by
    ''' enuTemplateTarget.
    ''' </summary>
    Function TemplateNames() As List(Of String)
    Function TemplateNames(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget) As List(Of String)
    Function Templates() As List(Of ITradePlanTemplate)
    Function Templates(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget) As List(Of ITradePlanTemplate)
    ''' <summary>
    ''' AdjustOrder and ReplaceOrder take the same arguments. The Replace form adds a Boolean result
    ''' and ByRef error text.
    ''' </summary>
    Sub AdjustOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer, ByVal dLevel As Double, ByVal bStopPrice As Boolean)
    Function ReplaceOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer, ByVal dLevel As Double, ByVal bStopPrice As Boolean, ByRef sError As String) As Boolean
    ''' <summary>
    ''' fThreshold and fStopLevel are ByRef in both AdjustStop and ReplaceStop, so an implementation
    ''' can write values back to the caller.
    ''' </summary>
    Sub AdjustStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal bThreshold As Boolean, ByRef fThreshold As Single, ByRef fStopLevel As Single)
    Function ReplaceStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal bThreshold As Boolean, ByRef fThreshold As Single, ByRef fStopLevel As Single, ByRef sError As String) As Boolean
    Sub ShowStopDetails(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nStopIndex As Integer)
    Function TradePlanTemplate(ByVal sTemplateName As String) As ITradePlanTemplate
    Function TemplateFromBinary(ByVal oBin As BinaryReader) As ITradePlanTemplate
    Function TradePlanFromBinary(ByVal oBin As BinaryReader) As ITradePlan
    ''' <summary>
    ''' Takes a version string that TradePlanFromBinary does not, for reading plan data written in
    ''' an earlier format.
    ''' </summary>
    Function TradePlanFromPriorBinary(ByVal oBin As BinaryReader, ByVal sVersionFrom As String) As ITradePlan
    Function CloneTradePlan(ByVal oTradePlan As ITradePlan) As ITradePlan
    Function CloneTemplate(ByVal oTemplate As ITradePlanTemplate) As ITradePlanTemplate
    Sub RemovePlansByAccount(ByVal sAccountName As String)
    Function ManageTemplates(ByVal bModal As Boolean, ByRef sError As String) As Boolean
    Sub UpdateSDKCollections()
    ''' <summary>
    ''' DrawIntoBuffers, DrawBuffers, DestroyPlot, ChevronAreaWidth and the GraphObject property are
    ''' all keyed by the same sChartID string.
    ''' </summary>
    Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String)
    Sub DrawBuffers(ByVal sChartID As String)
    Sub DestroyPlot(ByVal sChartID As String)
    Sub ProcessTradePlans(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub SynchTradePlans()
    Sub ClearVBAFolder()
    ''' <summary>
    ''' Reports a failure both as an enuValidationError code and as text, both ByRef, the same two
    ''' outputs ITradePlanTemplate.Validate uses.
    ''' </summary>
    Function ValidateTradePlan(ByVal oTradePlan As ITradePlan, ByVal oOrderSupport As IOrderSupport, ByVal bRequireBrokerStop As Boolean, ByVal bValidateQuantity As Boolean, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean
    ''' <summary>
    ''' The plan is ByRef, so the implementation may replace the caller's plan object, not just
    ''' modify it.
    ''' </summary>
    Sub TranslatePlan(ByRef oTradePlan As ITradePlan)
    Function ChevronAreaWidth(ByVal sChartID As String, ByVal oPicture As IOTPicture, ByVal oDP As CNSDPBase) As Integer
    Function GetPositionInfo(ByVal oTradePlan As ITradePlan, ByVal oDP As CNSDPBase) As CPositionInfo()
    Sub ShowOptionChain(ByVal oDP As COTDPBase, ByRef oWindowinfo As IWindowInfo)
    Function ShowOptionFinder(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean
    Function UpdateOptionFinder(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean
    Sub CloseOptionFinder(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Function TradeIDs() As List(Of Long)
    Sub CreateSpreadPlan(ByVal oTradePlan As ITradePlan, ByVal bTemplateStyle As Boolean)

    ''' <summary>
    ''' Write-only and typed Object, so it can be assigned but not read back through the interface.
    ''' With Option Strict Off, its members are reached by late binding.
    ''' </summary>
    WriteOnly Property BrokerageDB() As Object
    ReadOnly Property DefaultTemplate() As String
    ''' <summary>
    ''' The Default property lets callers write manager(sChartID) to get the graph for a chart.
    ''' </summary>
    Default ReadOnly Property GraphObject(ByVal sChartID As String) As CGraphBase
    ReadOnly Property FulcrumManager() As IFulcrumManager

End Interface

''' <summary>
''' Unlike conditions, steps and templates, an order's FromBinary and Clone need no stop collection
''' or utility object.
''' </summary>
<Guid("281959DD-C528-4AE1-95AE-F97D7B9B51B0")>
Public Interface ITradePlanOrder

    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)
    Function OrderSummary(ByVal bInTrade As Boolean, ByVal fInitialQuantity As Single, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal bShortHand As Boolean) As String
    Function Clone() As ITradePlanOrder
    Function CompareTo(ByVal oTPOrder As ITradePlanOrder) As Integer
    Sub CopyOrderDetails(ByVal oTradePlanOrder As ITradePlanOrder)
    Function ValidateOrder(ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nTotalSteps As Integer, ByRef sError As String) As Boolean
    Function GetOptionContract(ByVal oDP As CNSDPBase, ByVal nRec As Integer) As IOption

    Property LegID() As Integer
    Property OrderClass() As IOrder.enuOrderClass
    Property OrderSubmitted() As Boolean
    Property OrderFilled() As Boolean
    Property OrderError() As Boolean
    Property OrderNumber() As String
    Property OrderToken() As String
    Property OrderEvent() As IOrder.enuOrderEvent
    Property OrderAction() As IOrder.enuOrderAction
    Property OrderType() As IOrder.enuOrderType
    Property OrderRoute() As String
    Property OrderTIF() As IOrder.enuTimeInForce
    Property Quantity() As Single
    Property QuantityPercent() As Single
    Property OptionRoll() As Integer
    Property OptionExpiration() As Integer
    Property OptionITM() As Boolean
    Property OptionOffset() As IOptionable.enuMoneyOffset
    Property OptionOffsetAmount() As Single
    Property OptionContract() As IOption
    ''' <summary>
    ''' Stop and limit offsets each pair a direction property and a unit property with the amount
    ''' held in StopOffset or LimitOffset.
    ''' </summary>
    Property StopOffsetDirection() As IOrder.enuOffsetDirection
    Property StopOffsetUnit() As IOrder.enuOffsetUnit
    Property LimitOffsetDirection() As IOrder.enuOffsetDirection
    Property LimitOffsetUnit() As IOrder.enuOffsetUnit
    Property StopOffset() As Double
    Property LimitOffset() As Double
    Property ATRPeriods() As Integer
    Property DateSubmitted() As Date
    Property DateExecuted() As Date
    Property SubmittedPrice() As Double
    Property SubmittedStopPrice() As Double
    Property ExecutedPrice() As Double
    Property TimeLimit() As Integer
    Property Adjusting() As Boolean
    Property AdjustedOffset() As Double
    Property TriggerAtTime() As Boolean
    Property AllorNone() As Boolean
    Property TriggerTime() As Date
    Property StopTriggered() As Boolean

End Interface

''' <summary>
''' Parameter names of the Add methods mirror the read-only indexed properties. AddStop's match
''' StopIndexes, StopSteps, StopAbbrev, StopLevel, PriceBased and StopLossType; AddOrder's match the
''' Order properties; AddStepRecord's matches StepRecs.
''' </summary>
<Guid("9812EDD5-4B45-443C-879D-B6AA6F5A9283")>
Public Interface ITradePlanState

    Sub AddStepRecord(ByVal nRec As Integer)
    ''' <summary>
    ''' fStopLevel is Single, but StopLevel reads back as Double. Widening keeps the Single's binary
    ''' value, so 1.1F reads back as about 1.10000002384186, not 1.1.
    ''' </summary>
    Sub AddStop(ByVal nStopIndex As Integer, ByVal nStopStep As Integer, ByVal sStopAbbrev As String, ByVal fStopLevel As Single, ByVal bPriceBased As Boolean, ByVal bStopLossType As Boolean)
    Sub AddOrder(ByVal nOrderIndex As Integer, ByVal nOrderStep As Integer, ByVal sOrderAbbrev As String, ByVal dOrderLevel As Double, ByVal bOrderError As Boolean, ByVal bOrderLossType As Boolean)
    Sub Terminate()

    Property Periodicity() As enuPeriodicity
    Property Compression() As Short
    Property LastEntryPrice() As Double
    Property LastOrderAbbrev() As String
    Property InitialError() As Boolean
    Property NumSteps() As Integer
    Property NumOrders() As Integer
    Property NumStops() As Integer
    Property IsLong() As Boolean
    Property Active() As Boolean
    Property Exists() As Boolean
    Property EditMode() As Boolean
    Property CurrentStep() As Integer
    Property CurrentCondition() As Integer
    ''' <summary>
    ''' As the Default property, it lets state(i) return the abbreviation of order i.
    ''' </summary>
    Default ReadOnly Property OrderAbbrev(ByVal nIndex As Integer) As String
    ReadOnly Property OrderIndexes(ByVal nIndex As Integer) As Integer
    ReadOnly Property OrderLevel(ByVal nIndex As Integer) As Double
    ReadOnly Property OrderLossType(ByVal nIndex As Integer) As Boolean
    ReadOnly Property OrderError(ByVal nIndex As Integer) As Boolean
    ReadOnly Property StopAbbrev(ByVal nIndex As Integer) As String
    ReadOnly Property StopIndexes(ByVal nIndex As Integer) As Integer
    ReadOnly Property StopLevel(ByVal nIndex As Integer) As Double
    ReadOnly Property StopLossType(ByVal nIndex As Integer) As Boolean
    ReadOnly Property PriceBased(ByVal nIndex As Integer) As Boolean
    ReadOnly Property StepRecs(ByVal nIndex As Integer) As Integer
    ReadOnly Property OrderSteps(ByVal nIndex As Integer) As Integer
    ReadOnly Property StopSteps(ByVal nIndex As Integer) As Integer

End Interface

<Guid("5561A9FD-1BBF-45BD-9C67-718CA5E1D5E7")>
Public Interface ITradePlanTemplate

    Sub ToBinary(ByVal oWriter As BinaryWriter)
    ''' <summary>
    ''' The reader comes last. The parameters before it are SetTradeInfo's trade context minus
    ''' fInitialQuantity, plus the stop collection and utility object, so a template is bound to its
    ''' trade context while it is read.
    ''' </summary>
    Sub FromBinary(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTPExchange As String, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility, ByVal oReader As BinaryReader)
    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradePlanTemplate
    Function CompareTo(ByVal oTemplate As ITradePlanTemplate) As Integer
    Sub SetTradeInfo(ByVal sAccountName As String, ByVal fInitialQuantity As Single, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTPExchange As String)
    Function Validate(ByVal oOrderSupport As IOrderSupport, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Unlike Validate, this needs no IOrderSupport, yet it reports through the same error code and
    ''' text pair.
    ''' </summary>
    Function ValidateForStrategies(ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean

    Property TemplateName() As String
    Property Target() As enuTemplateTarget
    Property OptionsClass() As enuOptionsClass
    ''' <summary>
    ''' A template carries separate LongPlan and ShortPlan objects, with CopyLong as a Boolean flag
    ''' beside them.
    ''' </summary>
    Property CopyLong() As Boolean
    Property LongPlan() As ITradePlan
    Property ShortPlan() As ITradePlan

    <Guid("802AE080-3D9D-494C-95B7-6A6FFDB1D216")>
    Enum enuOptionsClass As Integer
        enuBullishBearish = 0
        enuNeutral = 1
    End Enum

    <Guid("68732221-1CD1-4DD1-89EA-5E3C39432DE6")>
    Enum enuTemplateTarget As Integer
        enuStocksFutures = 0
        enuOptions = 1
        enuSpreads = 2
    End Enum

End Interface

''' <summary>
''' Unlike most interfaces above, it carries no Guid attribute, so no fixed COM identifier is
''' declared for it.
''' </summary>
Public Interface ICFlowPeriod

#Region "CashFlow"

    Enum TypeCFlowMethodBeginningBalance
        enuInitial = 0
        enuPrevious_Available = 1
        enuPrevious_Budgeted = 2
    End Enum

    'Is CashManagement
    Property IsCashManagement() As Boolean
    'CashFlow Account Parameters
    Property CFlowCashFlowAcctRec() As Integer
    ''' <summary>
    ''' The three balances are indexed by an account record and can be read or written per record.
    ''' </summary>
    Property CFlowAcctBalAvail(ByVal nCFlowAcctRec As Integer) As Double
    Property CFlowAcctBalBud(ByVal nCFlowAcctRec As Integer) As Double
    Property CFlowAcctBalRoll(ByVal nCFlowAcctRec As Integer) As Double

    Property CFlowIncludeBalance() As Boolean

    Property CFlowDiscretionary() As Double

    Property CFlowRollOpen() As Double

    Property CFlowProceedsAll() As Double
    Property CFlowProceedsLoan() As Double

    ''' <summary>
    ''' These totals have no setters, so they cannot be changed through the interface.
    ''' </summary>
    ReadOnly Property CFlowMoneyIn() As Double
    ReadOnly Property CFlowMoneyOut() As Double

    ReadOnly Property CFlowNet() As Double

    Property CFlowMethodBeginningBalance() As TypeCFlowMethodBeginningBalance


    'CashFlow Borrowing Parameters
    Property CFlowBorrowingRec(ByVal nIndex As Integer) As Integer

    ''' <summary>
    ''' Borrowing, income/expense and routine income/expense entries are indexed properties that
    ''' share an nIndex within each group, and each group has its own non-indexed SubtotalCash.
    ''' </summary>
    Property CFlowBorrowingRate(ByVal nIndex As Integer) As Double
    Property CFlowBorrowingCash(ByVal nIndex As Integer) As Double

    Property CFlowBorrowingSubtotalCash() As Double

    'CashFlow Income/Expense Parameters
    Property CFlowIncomeExpenseRec(ByVal nIndex As Integer) As Integer
    Property CFlowIncomeExpenseCash(ByVal nIndex As Integer) As Double
    Property CFlowIncomeExpenseCheck(ByVal nIndex As Integer) As Integer
    Property CFlowIncomeExpenseName(ByVal nIndex As Integer) As String

    Property CFlowIncomeExpenseSubtotalCash() As Double

    'CashFlow Routine Income/Expense Parameters
    Property CFlowRoutineIncomeExpenseRec(ByVal nIndex As Integer) As Integer
    Property CFlowRoutineIncomeExpenseCash(ByVal nIndex As Integer) As Double
    Property CFlowRoutineIncomeExpenseName(ByVal nIndex As Integer) As String

    Property CFlowRoutineIncomeExpenseSubtotalCash() As Double

    ReadOnly Property CFlowDaysRemaining() As Integer

    ReadOnly Property CFlowDirection() As Short 'If >0 then CashDraw, <=0 then CashBuild

#End Region

End Interface
Public Interface INSStop
#Region "Stops"

    Function InputFields() As String
    Function InputTooltips() As String
    Function DefaultValues() As String
    Function Config() As String
#End Region
End Interface

Public Interface IStopInfoBase

#Region "StopInfoBase"


    Sub ShowStopDetails(ByVal nStopIndex As Integer)

#End Region

End Interface
Public Interface ISystemStopInfo

#Region "SystemStopInfo"


    ''' <summary>
    ''' Values are implicit (0 to 3 in declared order), so inserting a member renumbers the later
    ''' ones and changes the meaning of any stored integer.
    ''' </summary>
    Enum SystemType
        OmniTrend
        OmniSwing
        VelocityTrend
        VelocitySwing
    End Enum

    Property TrendSwing() As SystemType
    ''' <summary>
    ''' Bracketed because Stop is a Visual Basic keyword.
    ''' </summary>
    Property [Stop]() As Double
    Property Weight() As Integer
    ''' <summary>
    ''' A function separate from the settable Weight, so the default value is available without
    ''' changing the current weight.
    ''' </summary>
    Function DefaultWeight() As Integer

#End Region

End Interface

<Guid("00654975-7893-4721-9609-37D5C7BD6490")>
Public Interface ITradeStep
#Region "Step Functions"

    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility)
    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradeStep
    ''' <summary>
    ''' The VBA-formulae flag matches the one on ITradeCondition.CompareTo, so a step comparison can
    ''' pass it through to each condition.
    ''' </summary>
    Function CompareTo(ByVal oTradeStep As ITradeStep, ByVal bInvertVBAFormulae As Boolean) As Integer
    Sub AddCondition(ByVal oCondition As ITradeCondition)
    ''' <summary>
    ''' Conditions can be removed by object or by position. Removing by index shifts the positions
    ''' of later conditions in a List(Of T).
    ''' </summary>
    Sub RemoveCondition(ByVal oCondition As ITradeCondition)
    Sub RemoveConditionByIndex(ByVal nIndex As Integer)
    Sub RemoveAllConditions()
    Function HasFilledOrder() As Boolean
    Function HasSubmittedOrder() As Boolean
    Function Validate(ByVal nCurrentStep As Integer, ByVal nTotalSteps As Integer, ByVal bPaperBased As Boolean, ByVal bOmniPilot As Boolean, ByVal bRequireBrokerStop As Boolean, ByVal sSymbol As String, ByVal sExchange As String, ByRef sError As String) As Boolean

    ReadOnly Property NumConditions() As Integer
    ReadOnly Property Conditions() As List(Of ITradeCondition)
    ''' <summary>
    ''' As the Default property, it lets step(i) return the condition at index i.
    ''' </summary>
    Default ReadOnly Property ConditionByIndex(ByVal nIndex As Integer) As ITradeCondition
    Property Started() As Boolean
    Property Completed() As Boolean
    Property StartDate() As Date
    Property CompletedDate() As Date

#End Region

End Interface
Public Interface ITradeStepsTab
#Region "Step Transforms"

    Sub CavalryCharge(ByVal sChartID As String)

#End Region

End Interface
Public Interface ISubTradeSystem

#Region "Subsystem Interface"

    Function GRMACD(ByVal nArrayNumber As Integer, ByVal nArrayNumber2 As Integer, ByVal nArrayOrder As Integer, ByVal nFullLength As Integer, ByVal nShortLength As Integer, ByVal nRate As Single, ByVal nPeriod As Integer, ByVal nConfirmParams As Integer, ByVal nPriceSource As Integer) As Integer


#End Region


End Interface
#End Region
