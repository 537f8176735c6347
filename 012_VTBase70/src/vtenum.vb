' Declares the enumerations shared across the program: chart drawing and text layout, signals and
' stops, real-time status and statistics, symbols, reports, task requirements and script types.
' Every enum except enuSpreadOperation, enuSymPairRatioMethod, enuScaleBoundaries and
' enuUserScales carries a Guid, so it keeps a fixed identity when exposed to COM. Some enums are
' bit flags that are combined with Or and tested with And. The others are ordinals whose unlisted
' values follow declaration order, so inserting a member renumbers every later one.
Imports System
Imports Microsoft.VisualBasic

<System.Runtime.InteropServices.Guid("6E013470-A404-4E08-8AFE-C762BAF1A6C7")> _
  Public Enum enuPitchforkProp
    enuLinePropLineWidth = 0
    enuLinePropLineColor = 1
    enuLinePropLinetyle = 2
    enuLinePropDate1 = 3
    enuLinePropDate2 = 4
    enuLinePropDate3 = 5
    enuLinePropPrice1 = 6
    enuLinePropPrice2 = 7
    enuLinePropPrice3 = 8
    enuLinePropTag = 9
End Enum

<System.Runtime.InteropServices.Guid("11380753-9BAA-4F41-B610-1D8C4A9E5346")> _
Public Enum enuPivotPointType
    ''' <summary>
    ''' enuAny is a separate value (2), not Peak Or Valley (0 Or 1 = 1), so a match on either kind
    ''' must test enuAny explicitly.
    ''' </summary>
    enuPeak = 0
    enuValley = 1
    enuAny = 2
End Enum

<System.Runtime.InteropServices.Guid("085246C3-18CF-40CA-AFD4-F0DB0965DEA9")> _
Public Enum enuPlaceOrderResult

    'Basic result types
    enuPlaceOrderResultSuccess = 0
    ''' <summary>
    ''' Success is the only zero, so any nonzero result, including the pending states 8 to 10, is
    ''' not a plain success.
    ''' </summary>
    enuPlaceOrderResultUnknownError = 1
    enuPlaceOrderResultUnknownSymbol = 2

    'General server failures
    enuPlaceOrderResultNotEnoughMoney = 3
    enuPlaceOrderResultInvalidOrder = 4
    enuPlaceOrderResultCantShort = 5

    'Order failed - no tick
    enuPlaceOrderResultNotUpTick = 6

    'More specific IB order errors
    enuPlaceOrderResultRejected = 7
    enuPlaceOrderResultPendingSubmit = 8
    enuPlaceOrderResultPendingCancel = 9
    enuPlaceOrderResultPreSubmitted = 10

End Enum
<System.Runtime.InteropServices.Guid("F0F2F524-1123-41B4-8B7A-04DD00522AD7")> _
Public Enum enuPlotScale
    enuPlotScaleCustom = 0
    enuPlotScalePrice = 1
    enuPlotScaleVolume = 2

End Enum

<System.Runtime.InteropServices.Guid("CD3969E8-2812-4AF5-A797-5A9DC7E6EFAC")> _
Public Enum enuPlotType
    ''' <summary>
    ''' Zero is None, so a default-initialised enuPlotType means no plot type.
    ''' </summary>
    enuPlotTypeNone = 0
    enuPlotTypeSystem = 1
    enuPlotTypeIndicator = 2
    enuPlotTypeFilter = 3
    enuPlotTypeStops = 4
    enuPlotTypePatterns = 5
    enuPlotTypeTradePlans = 6
    enuPlotTypeMeasurement = 7
    ''' <summary>
    ''' enuNumPlotTypes equals the count of the real types 0 through 7, so it works as an array size
    ''' or as an exclusive loop bound. A new plot type needs it raised.
    ''' </summary>
    enuNumPlotTypes = 8
End Enum

<System.Runtime.InteropServices.Guid("D2F7F869-C349-4FFA-9101-63CC20061BF2")> _
Public Enum enuPortSimCompareField
    ''' <summary>
    ''' enuNone and enuStart are both 0, and enuStrategy and enuEnd are both 16. A loop from
    ''' enuStart To enuEnd therefore visits all 17 values, the first of which is enuNone. Because
    ''' names share values, ToString on 0 or 16 may return either name.
    ''' </summary>
    enuNone = 0
    enuStart = 0
    enuLongShort = 1
    enuSymbol = 2
    enuExchange = 3
    enuAdvisor = 4
    enuBTHR = 5
    enuBTAPR = 6
    enuBTNumLongs = 7
    enuBTNumShorts = 8
    enuBTNumTrades = 9
    enuBTNumProfitableLongs = 10
    enuBTNumProfitableShorts = 11
    enuBTNumProfitableTrades = 12
    enuBTNetProfit = 13
    enuBTAvgProfitPerTrade = 14
    enuBTNumDaysInTrade = 15
    enuStrategy = 16
    ''' <summary>
    ''' A new compare field must take 17, and enuEnd must move with it, or loops bounded by enuEnd
    ''' will skip the new field.
    ''' </summary>
    enuEnd = 16
End Enum

<System.Runtime.InteropServices.Guid("C0E8E9FD-4A00-4807-9BEF-957E424D7024")> _
Public Enum enuPositionUnit
    enuDollars = 0
    enuShares = 1
End Enum

<System.Runtime.InteropServices.Guid("8200F5E4-8FB4-43DC-B9A5-A8E4526EF915")> _
Public Enum enuPrice
    ''' <summary>
    ''' No member is 0, and invalid is -1, so a default-initialised enuPrice matches no named
    ''' member.
    ''' </summary>
    enuInvalid = -1
    enuOpen = 1
    enuHigh = 2
    enuLow = 3
    enuClose = 4
    enuVolume = 5
    enuOpenInterest = 6
End Enum

<System.Runtime.InteropServices.Guid("EB993F5A-87E2-4DED-A83A-01FAFF20ECF7")> _
Public Enum enuPriceScalePosition
    ''' <summary>
    ''' Zero is the right side, so a default value puts the price scale on the right.
    ''' </summary>
    enuPriceScaleRight = 0
    enuPriceScaleLeft = 1
End Enum

<System.Runtime.InteropServices.Guid("1EF80332-C809-4D52-BF0A-F8A8290D8AFD")> _
Public Enum enuPriceUnit
    enuPriceUnitNone = 0
    enuPriceUnitATR = 1
    enuPriceUnitPercent = 2
    enuPriceUnitPoints = 3
    enuPriceUnitCurrencyPercent = 4
    enuPriceUnitDollars = 5
End Enum
<System.Runtime.InteropServices.Guid("9A07815E-5C01-4EC6-902A-62B69B9C039B")> _
Public Enum enuPriority
    ''' <summary>
    ''' The numeric order (High 0 to System 3) does not follow the names' urgency, so comparisons
    ''' must be by member, not by size.
    ''' </summary>
    enuPriorityHigh = 0
    enuPriorityNormal = 1
    enuPriorityLow = 2
    enuPrioritySystem = 3
End Enum

<System.Runtime.InteropServices.Guid("9F0B0C62-5779-4C8D-977F-B453F31D5D83")> _
Public Enum enuProcessRequire
    ''' <summary>
    ''' The values are bit flags. The four requirement bits are 1, 2, 4 and 8, and ALL = (1 &lt;&lt;
    ''' 4) - 1 = 15 sets exactly those four. ALL excludes the option bits from AllowDuringExiting
    ''' (16) upward, so n Or ALL leaves any options in n as they are.
    ''' </summary>
    None = 0
    NotInDataEvent = 1 << 0
    NotInAnalysisEvent = 1 << 1
    SameProfile = 1 << 2
    SameMode = 1 << 3
    ALL = (1 << 4) - 1

    AllowDuringExiting = (1 << 4)             'Allows the task to proceed while VT2007 is in the process of exiting.
    AllowOnlyOnce = (1 << 5)                  'The system only allows one task in the queue at a time. All subsequent "AllowOnlyOnce" tasks are dropped.
    EmptyCallstack = (1 << 6)                 'StartProcess only. Proceeds only if there are no tasks in the queue. Used for Write Chart Data to DB (Manual Data Update).
    ''' <summary>
    ''' NoUserInteraction is 128 and AlwaysRunThroughTheQueue is 256, each its own bit, so both can
    ''' be combined with the requirement bits.
    ''' </summary>
    NoUserInteraction = (1 << 7)
    AlwaysRunThroughTheQueue = (1 << 8)
End Enum
<System.Runtime.InteropServices.Guid("3E165A30-00EB-42C0-ABFF-8B2C5E930289")> _
Public Enum enuProfileMode
    ''' <summary>
    ''' Invalid is -1, so the default 0 is enuEOD, a valid mode.
    ''' </summary>
    enuInvalid = -1

    enuEOD = 0
    enuRT = 1
    enuTest = 2
End Enum
<System.Runtime.InteropServices.Guid("B91EBD50-43FD-4ED5-8061-22D01F2BBAF6")> _
Public Enum enuProfileType
    ''' <summary>
    ''' As with enuProfileMode, 0 is a valid value (enuStocks), and only -1 marks an unset type.
    ''' </summary>
    enuInvalid = -1

    enuStocks = 0
    enuFutures = 1
    enuFunds = 2
End Enum
<System.Runtime.InteropServices.Guid("EFDC2E80-EF31-44B0-8198-88A4F47BCD7D")> _
Public Enum enuRTStartup
    enuAlways = 0
    enuRTProfile = 1
    enuManual = 2
End Enum

<System.Runtime.InteropServices.Guid("78DBADE0-B9C6-40A2-A80F-B19E9B343788")> _
Public Enum enuRTStatistic
    ''' <summary>
    ''' The statistics run from 1 to 22 with no 0 member.
    ''' </summary>
    enuRTOpen = 1
    enuRTHigh = 2
    enuRTLow = 3
    enuRTLast = 4
    enuRTPrevClose = 5
    enuRTBid = 6
    enuRTAsk = 7
    enuRTVolume = 8
    enuRTOpenInt = 9
    enuRTTradeSize = 10
    enuRTBidSize = 11
    enuRTAskSize = 12
    enuRTBidExchange = 13
    enuRTAskExchange = 14
    enuRTTradeTime = 15
    enuRT52WeekHigh = 16
    enuRT52WeekLow = 17
    enuRTNet = 18
    enuRTNetPct = 19
    enuRTBidIndicator = 20
    enuRTBidTime = 21
    enuRTAskTime = 22
End Enum

<System.Runtime.InteropServices.Guid("28E3DB36-5262-4BBC-877F-1BBC39F3D177")> _
Public Enum enuRTStatusCode
    ''' <summary>
    ''' Failure is -1 and not initialised is 0, so only values of 1 or more report a reached state.
    ''' A default enuRTStatusCode reads as not initialised.
    ''' </summary>
    enuRTFailure = -1
    enuRTNotInitialized = 0
    enuRTSuccess = 1
    enuRTServerClosed = 2
    enuRTLogoff = 3
    enuRTLogonFailed = 4    'Password is incorrect
    enuRTLogonOK = 5
    enuRTMaxConnectionsReached = 6
    enuRTUserNotFound = 7
    enuRTPasswordNotFound = 8
    enuRTSymbolNotFound = 9
    enuRTTimeout = 10
    enuRTConnectFailed = 11
    enuRTInitializePending = 12
    enuRTDisconnected = 13
    enuRTReconnecting = 14
End Enum
<System.Runtime.InteropServices.Guid("31F43C97-89A1-4BB6-BC78-60121832E8F6")> _
Public Enum enuRecalcChart
    ''' <summary>
    ''' These are bit flags. enuRecalcChartAll (&amp;H3) is SystemPlot (&amp;H1) Or Refresh
    ''' (&amp;H2), so (n And enuRecalcChartSystemPlot) &lt;&gt; 0 holds for both SystemPlot and All.
    ''' </summary>
    enuRecalcChartSystemPlot = &H1              'Signals / Trendlines / etc
    enuRecalcChartRefresh = &H2                 'Scalechanges / Matching Scale / etc
    enuRecalcChartAll = &H3
End Enum

<System.Runtime.InteropServices.Guid("1F4C94A1-BFB7-4777-824F-5E1594E96196")> _
Public Enum enuReleaseType
    ALPHARELEASE = 0
    ''' <summary>
    ''' The members after ALPHARELEASE take implicit values, BETARELEASE 1 through EVALRELEASE 5.
    ''' </summary>
    BETARELEASE
    AUTOBUILD
    PRERELEASE
    OFFICIALRELEASE
    EVALRELEASE
End Enum
<System.Runtime.InteropServices.Guid("E2B7B76B-0DB5-4C38-A640-2504D4A3E4C2")> _
Public Enum enuReportTypes
    ''' <summary>
    ''' Values are implicit, 0 to 21, following list order. Inserting or reordering members
    ''' renumbers every later report type.
    ''' </summary>
    enuStrategyPerformanceDetail
    enuSymbolPerformanceDetail
    enuStrategyPerformanceSummary
    enuSymbolPerformanceSummary
    enuStrategyPortfolioSimulation
    enuSymbolPortfolioSimulation
    enuVoteLineSummary
    enuVoteLineReport
    enuSystemsSummary
    enuSystemsPerformance
    enuGARuleSummary
    enuPortfolioAccountSummary
    enuPortfolioOrdersPending
    enuPortfolioOpenPositions
    enuPortfolioClosedPositions
    enuPortfolioTransactionHistory
    enuPortfolioScheduleD
    enuPortfolioEquity
    enuTradeReport
    enuTradesStatsReport
    enuConsensusReport
    enuPortfolioClosedPositionsDetail
End Enum

<System.Runtime.InteropServices.Guid("33D1B63A-EA6F-4958-98A6-13381C370B01")> _
Public Enum enuScanList
    ''' <summary>
    ''' Zero is all symbols, so a default-initialised value scans the whole list.
    ''' </summary>
    enuScanListAll = 0
    enuScanListCurrent = 1
    enuScanListMySymbols = 2
    enuScanListSpecific = 3
    enuScanListFocusList = 4
End Enum

<System.Runtime.InteropServices.Guid("E389BDDF-5D4F-47E6-910C-D87F3948EC6A")> _
Public Enum enuService
    ''' <summary>
    ''' These are bit flags 1, 2 and 4. enuServiceAll = (1 &lt;&lt; 16) - 1 = 65535 sets all 16 low
    ''' bits, so it covers these three and any service later given a bit below 16.
    ''' </summary>
    enuServiceQuotes = 1 << 0
    enuServiceIntraday = 1 << 1
    enuServiceHistorical = 1 << 2
    enuServiceAll = (1 << 16) - 1
End Enum
<System.Runtime.InteropServices.Guid("2FC8213B-08D2-4DB6-9BC7-B0637C46E265")> _
Public Enum enuSignalAlertDirections
    ''' <summary>
    ''' The values are implicit: Both 0, SigLong 1, SigShort 2. They are ordinals, not flags, so
    ''' Both is not SigLong Or SigShort.
    ''' </summary>
    Both
    SigLong
    SigShort
End Enum

<System.Runtime.InteropServices.Guid("EBE02C23-E902-4F3D-922A-DD5261068F15")> _
  Public Enum enuSignals
    ''' <summary>
    ''' Every named bit is a distinct power of two: 1, 2, 4, 8, 16, 32, 64, 512, 1024, 2048, 4096,
    ''' 8192, 16384, 32768 and 65536 to 524288. States therefore combine without colliding. For
    ''' example, enuSignalsLong Or enuSignalsTradingLong = 1 Or 16384 = 16385, and (n And
    ''' enuSignalsTradingLong) &lt;&gt; 0 then detects the trading bit.
    ''' </summary>
    enuSignalsNone = 0
    enuSignalsLong = 1
    enuSignalsShort = 2
    enuSignalsExit = 4
    enuSignalsReinforcingLong = 512
    enuSignalsReinforcingShort = 1024

    ''' <summary>
    ''' &amp;H8000 is a VB.NET Integer literal, so enuSignalsTradingShort is +32768, not a negative
    ''' 16-bit value.
    ''' </summary>
    enuSignalsTradingLong = &H4000
    enuSignalsTradingShort = &H8000
    enuSignalsPendingLong = &H1000
    enuSignalsPendingShort = &H2000


    enuSignalsPendingExit = &H800
    enuSignalsCancelLong = &H8
    enuSignalsCancelShort = &H10

    ''' <summary>
    ''' A buy or sell shown against the trend or latch it follows, not a fresh signal.
    ''' </summary>
    enuSignalsCounterTrendLong = &H20
    enuSignalsCounterTrendShort = &H40
    ''' <summary>
    ''' Reinforcing, Latch and Trend are masks of their Long and Short bits: (n And
    ''' enuSignalsLatch) = enuSignalsLatchLong tests for a long latch.
    ''' </summary>
    enuSignalsReinforcing = enuSignalsReinforcingLong Or enuSignalsReinforcingShort
    enuSignalsLatchLong = &H10000
    enuSignalsLatchShort = &H20000
    enuSignalsLatch = enuSignalsLatchLong Or enuSignalsLatchShort
    enuSignalsTrendLong = &H40000
    enuSignalsTrendShort = &H80000
    enuSignalsTrend = enuSignalsTrendLong Or enuSignalsTrendShort
End Enum

<System.Runtime.InteropServices.Guid("F7297D5A-8476-4511-82AA-9CB992851E8B")> _
Public Enum enuSimulationPeriod
    enuBackTest = 0
    enuForwardTest = 1
    enuBoth = 2
    enuDateRange = 3
End Enum
<System.Runtime.InteropServices.Guid("C21B7D28-E694-4587-BBB9-D74EB5D3CCEA")> _
Public Enum enuSortType
    enuDataSingle = 0
    enuDataInteger = 1
    enuDataString = 2
End Enum

Public Enum enuSpreadOperation
    None
    Addition
    SubtractionAB
    SubtractionBA
    Multiplication
    DivisionAB
    DivisionBA
End Enum
<System.Runtime.InteropServices.Guid("AA506FE4-562E-4491-8626-DC049F0213F3")> _
Public Enum enuStops
    ''' <summary>
    ''' enuStrategyExitType.enuAny is 0, so each Or here leaves the number unchanged: Reversing is
    ''' 16, TrailPivot 224 and GENERATED 448. Every stop is a multiple of 16 with its low four bits
    ''' clear, and EndOfData is &amp;H1F0 = 496. Changing enuAny would shift every stop built from
    ''' it.
    ''' </summary>
    enuStopReversing = (enuStrategyExitType.enuAny Or 16)
    enuStopSystemDefined = (enuStrategyExitType.enuAny Or 32)
    enuStopFixedLoss = (enuStrategyExitType.enuAny Or 48)
    enuStopLossPivot = (enuStrategyExitType.enuAny Or 64)
    enuStopInactivity = (enuStrategyExitType.enuAny Or 80)
    enuStopFixedProfit = (enuStrategyExitType.enuAny Or 96)
    enuStopProfitPivot = (enuStrategyExitType.enuAny Or 112)
    enuStopProfitTrail = (enuStrategyExitType.enuAny Or 128)
    enuStopBreakEven = (enuStrategyExitType.enuAny Or 144)
    enuStopTrailPivot = (enuStrategyExitType.enuAny Or 224)
    ''' <summary>
    ''' The members from NextPivot through NBar (240, 256, 272, 304, 320, 336) are written as plain
    ''' numbers. Their values match the Or-built members because enuAny is 0.
    ''' </summary>
    enuStopNextPivot = 240
    enuStopMovAvgXOver = 256
    enuStop2MovAvgXOver = 272
    enuStopEights = 304
    enuStopUserDefined = 320
    enuStopNBar = 336
    enuStopTimeBoundary = (enuStrategyExitType.enuAny Or 352)
    enuStopOptionExpiration = (enuStrategyExitType.enuAny Or 368)
    enuStopPositionFixedLoss = (enuStrategyExitType.enuAny Or 384)
    enuStopPositionFixedProfit = (enuStrategyExitType.enuAny Or 400)
    enuStopPositionTrailing = (enuStrategyExitType.enuAny Or 416)
    enuStopTRADEPLAN = (enuStrategyExitType.enuAny Or 432)
    enuStopGENERATED = (enuStrategyExitType.enuAny Or 448)
    enuStopEndOfData = (&H1F0)
End Enum

<System.Runtime.InteropServices.Guid("A8D095F4-EB7C-4A26-83D7-69BE90039123")> _
Public Enum enuStrategyExitType
    ''' <summary>
    ''' The values are implicit 0, 1 and 2. enuAny must stay first at 0, because enuStops Ors it
    ''' into its values.
    ''' </summary>
    enuAny
    enuMechanical
    enuNextPivotPoint
    'Add more exit types here
End Enum
<System.Runtime.InteropServices.Guid("D187A064-327C-4D30-8A83-429520C6F8BE")> _
Public Enum enuStrategyOptimizationType
    ''' <summary>
    ''' enuAny is 0 here too, so a default-initialised value means any optimisation type.
    ''' </summary>
    enuAny
    enuNonOptimized
    enuOptimized
End Enum

Public Enum enuSymPairRatioMethod
    ''' <summary>
    ''' The values are fixed from 0 to 4 and do not depend on declaration order.
    ''' </summary>
    PriceRatio = 0
    BetaRatio = 1
    ATRRatio = 2
    SDRRatio = 3
    RefSymbolRatio = 4
End Enum

<System.Runtime.InteropServices.Guid("9E7CD3C4-24F6-45AC-9A61-145F074D69B2")> _
Public Enum enuSymbolClass
    ''' <summary>
    ''' In VB, 2 ^ n yields a Double, which is converted to the enum's Integer, giving 1, 2, 4 and
    ''' 8. These are flags: an optionable ETF is 4 Or 8 = 12, and enuInvalid (0) means no flag is
    ''' set.
    ''' </summary>
    enuInvalid = 0
    enuDefault = 2 ^ 0
    enuGroup = 2 ^ 1
    enuETF = 2 ^ 2
    enuOptionable = 2 ^ 3
End Enum

'/// <exclude />
<System.Runtime.InteropServices.Guid("A9929EDC-67E8-48D4-9662-1F6E0C3C98F6")> _
Public Enum enuSymbolCommand
    'This are only used for the symbol field in vtWorkflow table.
    enuSymbolOnlyProcessIfExistingAsChart = 2 ^ 0   'Only process perform a task on the symbol if it already exists as a chart.
    ''' <summary>
    ''' Each command is its own bit, from 2 ^ 0 = 1 up to 2 ^ 14 = 16384, so several commands
    ''' combine into one field with Or.
    ''' </summary>
    enuInterpretSymbolAsCommand = 2 ^ 1
    enuSymbolCopyDataFields = 2 ^ 2
    enuSymbolDownloadDataOnDemand = 2 ^ 3
    enuSymbolDownloadDataForced = 2 ^ 4         'This is usually not used. There is a function for this.
    enuSymbolAnalyze = 2 ^ 5
    enuSymbolRunStrategies = 2 ^ 6
    enuSymbolRunPatterns = 2 ^ 7
    enuSymbolAnalyzeForceBT = 2 ^ 8
    enuSymbolAnalyzeAsNeeded = 2 ^ 9
    enuSymbolCacheData = 2 ^ 10
    enuSymbolCalculateIndicatorColumns = 2 ^ 11
    enuSymbolCalculateEasyColumns = 2 ^ 12
    enuSymbolUpdateOptionChain = 2 ^ 13
    enuSymbolUpdateOptionModeledData = 2 ^ 14
End Enum

<System.Runtime.InteropServices.Guid("C7DB4CDF-46B9-4DAB-AC41-8FBDDB6D9722")> _
Public Enum enuSymbolSource
    enuPortfolio = 0
    enuSymbolList = 1
    enuSymbol = 2
End Enum

'/// <exclude />
<System.Runtime.InteropServices.Guid("53759BA9-5446-457F-934F-DA1069B47DD8")> _
Public Enum enuSymbolTestPriority
    ''' <summary>
    ''' The values are implicit, enuPriorityChart 0 through enuPriorityBulk 9, so inserting a member
    ''' shifts every later priority.
    ''' </summary>
    enuPriorityChart
    enuPriorityManualTest
    enuPriorityTrain
    enuPriorityBulkChartPendingSignal
    enuPriorityBulkChartOpenTrade
    enuPriorityBulkPendingSignal
    enuPriorityBulkOpenTrade
    enuPriorityBulkChartNoPendingSignal
    enuPriorityBulkNewSignal
    enuPriorityBulk
End Enum

<System.Runtime.InteropServices.Guid("9583769F-D979-482D-BE12-559AC30D75D9")> _
Public Enum enuSymbolType
    ''' <summary>
    ''' No member is 0, so a default-initialised symbol type matches nothing. Unset is -1.
    ''' </summary>
    enuSymbolTypeInvalid = -1
    enuSymbolTypeStock = 1
    enuSymbolTypeGroup = 2
    enuSymbolTypeIndex = 3
    enuSymbolTypeStockSpread = 4
    enuSymbolTypeCommodity = 5
    enuSymbolTypeFuture = 6
    enuSymbolTypeFutureSpread = 7
    enuSymbolTypeFund = 8
    enuSymbolTypeComposite = 9
    enuSymbolTypeOption = 10
    enuSymbolTypeForex = 11
    enuSymbolTypeForexBase = 12
    enuSymbolTypeOptionableEquity = 13
    enuSymbolTypeCash = 14
    enuSymbolTypeBond = 15
    enuSymbolTypeWarrantStock = 16
    enuSymbolTypeWarrantIndex = 17
    enuSymbolTypeWarrantOptionCall = 18
    enuSymbolTypeWarrantOptionPut = 19
    enuSymbolTypeFutureBoxSpread = 20
    enuSymbolTypeBasketIndex = 21
    enuSymbolTypePairTrader = 22
    enuSymbolTypeTreasuryBPS = 23
End Enum

<System.Runtime.InteropServices.Guid("081AA8C0-E37A-4197-9715-8F87D3146BC8")> _
Public Enum enuSystemClass
    ''' <summary>
    ''' Only the first member is explicit, so the later classes are 1 to 4 in list order.
    ''' </summary>
    enuSystemClassOscillator = 0
    enuSystemClassMovingAverage
    enuSystemClassTrend
    enuSystemClassPattern
    enuSystemClassDivergence
End Enum

<System.Runtime.InteropServices.Guid("F119CF24-AFCF-4D58-BFD5-87FFDD061A9C")> _
Public Enum enuSystemPalette
    enuSystemPaletteGreen = 0
    enuSystemPaletteBrightPurple = 1
    enuSystemPaletteDarkRed = 2
    enuSystemPaletteDarkGrey = 3
    enuSystemPaletteBrightRed = 4
    enuSystemPaletteWhite = 5
    enuSystemPaletteBlue = 6
End Enum
<System.Runtime.InteropServices.Guid("DE65AA8E-2716-4051-8168-23237A545648")> _
Public Enum enuSystemPlotType
    ''' <summary>
    ''' None is -1, so the implicit members follow as Full 0, Annotation 1 and Both 2. Both is
    ''' therefore not Full Or Annotation (0 Or 1 = 1).
    ''' </summary>
    enuSystemPlotTypeNone = -1
    enuSystemPlotTypeFull
    enuSystemPlotTypeAnnotation
    enuSystemPlotTypeBoth
End Enum
<System.Runtime.InteropServices.Guid("9C713B4D-FADC-4A6E-B06C-DDCB41A07355")> _
Public Enum enuSystemSignalsMethod
    ''' <summary>
    ''' OFF is the implicit 0, so a default-initialised method is off.
    ''' </summary>
    enuSystemSignalsMethodOFF
    enuSystemSignalsMethodANY
    enuSystemSignalsMethodALL
    enuSystemSignalsMethodPERCENT
End Enum
<System.Runtime.InteropServices.Guid("CCAC30DF-5E03-44b4-8727-26000B05452F")> _
Public Enum enuTargetMethod
    ''' <summary>
    ''' The values are implicit, from enuTargetFibonacci 0 to enuTargetCustom 3.
    ''' </summary>
    enuTargetFibonacci
    enuTargetTirone
    enuTargeFibExtensions
    enuTargetCustom
End Enum
<System.Runtime.InteropServices.Guid("466A5D91-9E5D-49a4-995E-D924083C0402")> _
Public Enum enuTargetMode
    ''' <summary>
    ''' enuNone is 0, so a default-initialised value sets no target mode.
    ''' </summary>
    enuNone
    enuLong
    enuShort
    enuAuto
End Enum
<System.Runtime.InteropServices.Guid("59D92AEC-BC7E-4047-9E97-9B8C41CC7609")> _
Public Enum enuTerm
    ''' <summary>
    ''' None is -1 and Short is 0, so a default-initialised term reads as short, not none.
    ''' </summary>
    enuTermNone = -1
    enuTermShort = 0
    enuTermMedium = 1
    enuTermLong = 2
End Enum

<System.Runtime.InteropServices.Guid("4C9276EA-BF91-43D3-B339-2790D1AF66F5")> _
Public Enum enuTestPeriodType
    enuTestPeriodTypeFloating
    enuTestPeriodTypeFixed
End Enum

<System.Runtime.InteropServices.Guid("E2C73437-F376-4165-B227-FFBD71B6450C")> _
Public Enum enuTextAlign
    ''' <summary>
    ''' The horizontal choices (0, 2, 6) and vertical choices (0, 8, 24) combine with Or: right and
    ''' bottom gives 2 Or 8 = 10. Left, Top and NoUpdateCP are all 0, so they are what remains when
    ''' nothing else is set. Center (6) shares bit 2 with Right (2), so test a masked value for
    ''' equality rather than a single bit.
    ''' </summary>
    enuTextAlignLeft = 0
    enuTextAlignRight = 2
    enuTextAlignCenter = 6
    enuTextAlignTop = 0
    enuTextAlignBottom = 8
    enuTextAlignBaseLine = 24
    enuTextAlignNoUpdateCP = 0
    enuTextAlignUpdateCP = 1
End Enum
<System.Runtime.InteropServices.Guid("6770648B-600B-49D7-8C4A-29123F2C3DC7")> _
Public Enum enuTextFormat
    ''' <summary>
    ''' The combined members are unions of the single ones: LeftBottom 8 = 0 Or 8, RightBottom 10 =
    ''' 2 Or 8, and Center 5 = HCenter 1 Or VCenter 4. Left, Top and LeftTop are all 0. Options from
    ''' WordBreak (16) upward are separate bits that can be Or'd onto any alignment.
    ''' </summary>
    enuTextFormatLeftTop = 0 'ok
    enuTextFormatLeftBottom = 8 'ok
    enuTextFormatLeft = 0
    enuTextFormatTop = 0
    enuTextFormatRightTop = 2 'ok
    enuTextFormatRightBottom = 10 'ok
    enuTextFormatRight = 2
    enuTextFormatBottom = 8
    enuTextFormatHCenter = 1 'ok
    enuTextFormatVCenter = 4 'ok
    enuTextFormatCenter = 5 'ok
    enuTextFormatWordBreak = 16
    enuTextFormatSingleLine = 32
    enuTextFormatExpandTabs = 64
    enuTextFormatTabStop = 128
    enuTextFormatNoClip = 256
    enuTextFormatExternalLeading = 512
    enuTextFormatCalcRect = 1024
    enuTextFormatNoPrefix = 2048
    enuTextFormatPathEllipsis = 16384
    enuTextFormatEndEllipsis = 32768
    enuTextFormatWordEllipsis = 262144
End Enum
<System.Runtime.InteropServices.Guid("B27F0DDC-146A-4883-BDF0-30B8A03588B5")> _
Public Enum enuTrackType
    enuTrackTypeVote
    enuTrackTypeSystem
    enuTrackTypeFilter
End Enum
<System.Runtime.InteropServices.Guid("DBBBE2E5-9312-40CD-924E-D578B8A9E6B4")> _
Public Enum enuTradeTypes
    ''' <summary>
    ''' enuBoth (3) is enuShorts (1) Or enuLongs (2), so And with either side detects it.
    ''' </summary>
    enuShorts = 1
    enuLongs = 2
    enuBoth = 3
End Enum
<System.Runtime.InteropServices.Guid("4BB2F845-E591-4560-9C40-2B7A5924F484")> _
Public Enum enuTrendlineProp As Short
    ''' <summary>
    ''' The underlying type is Short. Only the first value is given, so the rest count up from 100
    ''' to enuGraphPoints at 110, and adding a member before enuGraphPoints renumbers it.
    ''' </summary>
    enuLinePropStyle = 100
    enuLinePropWidth
    enuLinePropColor
    enuLinePropDate1
    enuLinePropDate2
    enuLinePropPrice1
    enuLinePropPrice2
    enuLinePropTag
    enuLinePropAlert
    enuLinePropAlertEnabled
    enuGraphPoints
End Enum

<System.Runtime.InteropServices.Guid("A8ADF287-8275-4527-A03D-68A658A91D00")> _
Public Enum enuUnitType
    ''' <summary>
    ''' Only Price is set, at 1, so Return is 2 and no member is 0.
    ''' </summary>
    enuUnitPrice = 1
    enuUnitReturn
End Enum
<System.Runtime.InteropServices.Guid("4AAD142F-2E4D-4E11-838E-8469459D7B2F")> _
Public Enum enuVBACompileProject
    ''' <summary>
    ''' Invalid is 0 and the values after it are implicit. The "All" kinds take 1 to 8 and the
    ''' individual kinds 9 (Global) to 16 (Setups), so adding a member to the first block shifts
    ''' every individual kind.
    ''' </summary>
    enuCompileInvalid = 0
    'PUBLIC OBJECT TYPES
    enuCompileAll
    enuCompileAllUserDefined
    enuCompileAllUserDefinedGlobal
    enuCompileAllLists
    enuCompileAllStrategies
    enuCompileAllColorCharts
    enuCompileAllTradePlans
    enuCompileAllSetups
    'INDIVIDUAL OBJECT TYPES
    enuCompileGlobal 'Compiles only Outer Loop, User Defined, indicators, and formulas.
    enuCompileOuterloop
    enuCompileUserDefined
    enuCompileLists
    enuCompileStrategies
    enuCompileColorCharts
    enuCompileTradePlans
    enuCompileSetups
End Enum
<System.Runtime.InteropServices.Guid("EB163A1F-271A-472F-98D9-DE25C6AF8632")> _
Public Enum enuVotingStrategy
    ''' <summary>
    ''' Only ClassicOT is explicit (0), and the others follow as 1 to 4.
    ''' </summary>
    enuVotingStrategyClassicOT = 0
    enuVotingStrategySystemsOnly
    enuVotingStrategyARM2R2
    enuVotingStrategyARM2R3
    enuVotingStrategyARM2R4
End Enum
''' <summary>
''' Scales of a chart's picture (IOTPicture.UserScales, GetScaleInfo, DrawScale, YUserToDev) that
''' the overlays of the price plot draw against: the price plot's bars and prices.
''' </summary>
Public Enum enuScaleBoundaries
    enuScaleBoundaryData = 1
End Enum

''' <summary>
''' The strip between the price plot and its price scale where the trade plans' chevrons are drawn;
''' its user scale is the price plot's, so a price has the same height there.
''' </summary>
Public Enum enuUserScales
    enuDataPlusTitleVolma = 57
End Enum

<System.Runtime.InteropServices.Guid("211FE66B-34DD-4DE3-B14F-58910251DFB1")> _
Public Enum enuZOrder
    ''' <summary>
    ''' The implicit values run from Back 0 to FrontFront 3 in list order.
    ''' </summary>
    enuZOrderBack = 0
    enuZOrderMiddle
    enuZOrderFront
    enuZOrderFrontFront
End Enum


'Network
<System.Runtime.InteropServices.Guid("7AEC5021-ABDD-4B6C-B753-FC119A491EE7")> _
Public Enum enumNotifyPriority
    ''' <summary>
    ''' The implicit values make Highest2 2 and Highest1 3, so Highest1 holds the largest number.
    ''' </summary>
    enuLowest
    enuMedium
    enuHighest2
    enuHighest1
End Enum

<System.Runtime.InteropServices.Guid("0E68E577-BF71-4501-B31E-E33296B735B7")> _
Public Enum enumRunType
    ''' <summary>
    ''' FullRun follows as 2, and no member is 0.
    ''' </summary>
    enuPartialRun = 1
    enuFullRun
End Enum
<System.Runtime.InteropServices.Guid("4B050A05-7982-4E0A-8110-FB10F569E274")> _
Public Enum enumShutdownMethod
    ''' <summary>
    ''' The implicit values run from enuFileExit 0 to enuWMCLOSE 5.
    ''' </summary>
    enuFileExit
    enuExitOT
    enuUnload
    enuEnd
    enuExitProcess
    enuWMCLOSE
End Enum

<System.Runtime.InteropServices.Guid("96DF3886-23F7-455E-B494-88DED9CBF4EB")> _
Public Enum enumVBAScriptType
    ''' <summary>
    ''' enuIndicator and enuStartEnum share 1, and enuSetupFunc and enuEndEnum share 13, so a loop
    ''' from enuStartEnum To enuEndEnum covers the 13 script types. enuAny (14) lies outside that
    ''' range. Because these bounds are fixed numbers, a new type needs enuEndEnum and enuAny
    ''' renumbered by hand.
    ''' </summary>
    enuInvalid = 0
    '
    'Start enumeration
    '
    enuIndicator = 1
    enuStartEnum = 1
    enuSystem = 2
    enuStop = 3
    enuFloatFunc = 4
    enuBoolFunc = 5
    enuTechFormula = 6
    enuColorChartsFunc = 7
    enuNamedFormulas = 8
    enuOmniPilot = 9
    enuFilter = 10
    enuTradePlans = 11
    enuMeasurement = 12
    enuSetupFunc = 13
    enuEndEnum = 13
    '
    'End enumeration
    '
    'Must set these values if adding to list
    '
    enuAny = 14
End Enum
