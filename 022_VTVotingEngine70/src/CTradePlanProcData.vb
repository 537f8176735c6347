''' <summary>
''' Bundles the working state for one trade plan as public, mutable fields with no logic of its own.
''' The fields cover object references, sorted collections, arrays, flags, levels, record indices
''' and strings, and every caller reads and writes them directly.
''' </summary>
Friend Class CTradePlanProcData
	Public oTradePlan As VTBase70.ITradePlan
	Public oCurrentStep As VTBase70.ITradeStep
	Public oCurrentCondition As VTBase70.ITradeCondition
	Public oDP As VTBase70.CNSDPBase
	Public oOTDP As VTBase70.IOTDP
	Public oStrategyOrder As VTBase70.COrderStrategy
    ''' <summary>
    ''' Both sorted lists start as Nothing and must be created before use. A key can appear only
    ''' once (adding a duplicate throws ArgumentException), and enumeration runs in ascending key
    ''' order.
    ''' </summary>
    Public colPositions As SortedList(Of Integer, CTradePlanPosition)
    Public colOptionData As SortedList(Of Integer, VTBase70.IOptionContract)
    Public tCommissions As VTBase70.TypeTradeCommissions
    ''' <summary>
    ''' Arrays start as Nothing until allocated. Numeric fields start at zero and flags at False.
    ''' </summary>
    Public aoPositions() As VTBase70.CPositionInfo
	Public bAnyOpenPosition As Boolean
	Public bCancelledEntry As Boolean
	Public bOrderTimedOut As Boolean
	Public bExpired As Boolean
	Public bLossStop As Boolean
	Public bPositionStop As Boolean
    Public bDirection As Boolean
    Public dCurrentVirtualLevel As Double
	Public dCurrentOrderLevel As Double
	Public dMarketStopPrice As Double
    Public anShortScore() As Short
    Public anLongScore() As Short
	Public nPrevStep As Integer
	Public nUnderlyerLegID As Integer
	Public nTimedOutRec As Integer
    Public nSigRec As Integer
    Public nVirtualExecutedRec As Integer
    Public nVirtualExitCode As Integer
    Public nOrderExecutedRec As Integer
	Public nNextStep As Integer
	Public nStartRec As Integer
	Public nEndRec As Integer
	Public nRec As Integer
	Public nPlotEndRec As Integer
	Public nNumBarsPerYear As Integer
	Public nNumPlanOrders As Integer
	Public nFinalExitRec As Integer
	Public nFinalExitCode As Integer
	Public fEntryValue As Single
	Public sCondition As String
	Public sUniqueID As String
	Public sStrategyName As String
End Class
