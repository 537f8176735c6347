Option Strict Off
Option Explicit On

''' <summary>
''' Periods not based on time are negative (range -2, volume -1) and ticks are zero. Calendar
''' periods run from minutes (1) up to yearly (6) in order of length. enuPeriodInvalid and
''' enuPeriodAll sit well outside that span.
''' </summary>
<System.Runtime.InteropServices.Guid("3A46D759-4BFE-4B48-845F-6EEC40420A94")> _
Public Enum enuPeriodicity
    enuPeriodInvalid = -100
    enuPeriodNoChange = -99
    enuPeriodRange = -2
    enuPeriodVolume = -1
    enuPeriodTicks = 0
    enuPeriodMinutes = 1
    enuPeriodDaily = 2
    enuPeriodWeekly = 3
    enuPeriodMonthly = 4
    enuPeriodQuarterly = 5
    enuPeriodYearly = 6
    enuPeriodAll = 255
End Enum

''' <summary>
''' The sixteen values match the Windows binary raster operation codes in name and number, from
''' black (1) to white (16). Drawing the same shape twice with enuDrawXorPen restores the original
''' pixels.
''' </summary>
<System.Runtime.InteropServices.Guid("4B81FF88-3A04-4BFC-B492-8814B286054C")> _
Public Enum enuPCDDrawMode
    enuDrawBlack = 1
    enuDrawNotMergePen = 2
    enuDrawMaskNotPen = 3
    enuDrawNotCopyPen = 4
    enuDrawMaskPenNot = 5
    enuDrawNot = 6
    enuDrawXorPen = 7
    enuDrawNotMaskPen = 8
    enuDrawMaskPen = 9
    enuDrawNotXorPen = 10
    enuDrawNop = 11
    enuDrawMergeNotPen = 12
    enuDrawCopyPen = 13
    enuDrawMergePenNot = 14
    enuDrawMergePen = 15
    enuDrawWhite = 16
End Enum

<System.Runtime.InteropServices.Guid("7EA2C028-199F-47E6-9417-94027A438354")> _
Public Enum enuDeleteData
    enuDeleteNRecords
    enuDeletePastDate
    enuDeleteAll
End Enum

''' <summary>
''' Volatility is set to 1 and each later member takes the previous value plus one, so DynamicTarget
''' is 12. Inserting a member in the middle renumbers everything after it. No member is 0.
''' </summary>
<System.Runtime.InteropServices.Guid("7AE4F97C-3CB5-435F-B1CD-8A9E5A760EE0")> _
Public Enum enuDPCalculationType
    enuDPCalculationTypeVolatility = 1
    enuDPCalculationTypeTrendLines
    enuDPCalculationTypePivotPoints
    enuDPCalculationTypeMedian
    enuDPCalculationTypeSimpleMovAvg
    enuDPCalculationTypeCOTNetLongData
    enuDPCalculationTypePointAndFigure
    enuDPCalculationSWLevels
    enuDPCalculationEquityCurve
    enuDPCalculationOptionPLCurve
    enuDPCalculationWildersPivots
    enuDPCalculationDynamicTarget
End Enum

<System.Runtime.InteropServices.Guid("D1D3B71D-0F92-49BE-B3B1-463A10A6DE50")> _
Public Enum enuDirection
    enuDirectionDown
    enuDirectionUp
End Enum

''' <summary>
''' Numbered from 0 (pointer) to 34. The order differs from enuPCDGraphMode and enuGraphType:
''' enuDrawLine is 3, enuGraphModeLine is 1 and enuGraphTypeLine is 2, so a value cannot be cast
''' from one of these enums to another.
''' </summary>
<System.Runtime.InteropServices.Guid("A48302E3-3913-4F7C-80AB-89BF6A0923B3")> _
Public Enum enuDrawCommand
    enuDrawPointer
    enuDrawSupport
    enuDrawRay
    enuDrawLine
    enuDrawSegment
    enuDrawAlert
    enuDrawEights
    enuDrawFibonacciRetracement
    enuDrawRewardRisk
    enuDrawText
    enuDrawLongSignal
    enuDrawShortSignal
    enuDrawReinforcingLongSignal
    enuDrawReinforcingShortSignal
    enuDrawDelete
    enuDrawPriceMagnet
    enuDrawProp
    enuDrawPublish
    enuDrawFulcrum
    enuRegressionChannel
    enuPitchfork
    enuFibonacciArc
    enuGannFan
    enuTironeLevels
    enuDrawCycleLines
    enuDrawFibonacciExt
    enuDrawArc
    enuDrawEllipse
    enuDrawRectangle
    enuDrawParallelLines
    enuDrawVLine
    enuDrawArrow
    enuDrawTarget
    enuDrawInRange
    enuDrawOutRange
End Enum

Public Enum enuFilledPriceType
    FilledWithClose
    FilledWithOpen
    FilledWithStop
    FilledWithLimit
End Enum

<System.Runtime.InteropServices.Guid("B94BCCFD-EF7C-44A6-A06C-872C3E20709B")> _
Public Enum enuFillStyle
    enuFillStyleTransparent = 1
    enuFillStyleOpaque = 2
End Enum

''' <summary>
''' Single-bit flags combined with Or. For example, GRID_FOCUS Or GRID_WATCH is &amp;H11.
''' </summary>
<System.Runtime.InteropServices.Guid("5082BE3D-CF8F-4C1F-BEE4-111F39F9E54C")> _
Public Enum enuFLGrid
    GRID_FOCUS = &H1
    GRID_EASY = &H2
    GRID_USER = &H4
    GRID_WORDEN = &H8
    GRID_WATCH = &H10
    GRID_GROUP = &H20
End Enum

''' <summary>
''' NUMBER_IMPORT_TYPES takes 3, the count of real types 0 to 2, only while new types are added
''' before it. enuImportInvalid (-1) is not counted.
''' </summary>
<System.Runtime.InteropServices.Guid("1FF8C83A-FE21-4370-B488-718FA3A8E702")> _
Public Enum enuImportType
    enuImportInvalid = -1
    enuImportTypeExcel = 0
    enuImportTypeMDB
    enuImportTypeText
    NUMBER_IMPORT_TYPES
End Enum

<System.Runtime.InteropServices.Guid("1837F443-90AD-4532-B398-C8AE78238179")> _
Public Enum enuIndicatorType
    'NOTE: VB.ENUM entries must be unique even if they
    '      have different namespace
    enuIndicatorTypeUnknown = 0
    enuIndicatorTypePriceBased
    enuIndicatorTypePriceEnvelope
    enuIndicatorTypeZeroBased
    enuIndicatorTypeOscillator
    enuIndicatorTypeLevel
    enuIndicatorTypeAccumulation
    enuIndicatorTypeCustomFilter
    enuIndicatorTypeVolumeBased
End Enum

''' <summary>
''' Bit masks that combine, so Shift and Ctrl held together give 3.
''' </summary>
<System.Runtime.InteropServices.Guid("B2395F96-B3F7-451F-93B9-42159453BEF2")> _
Public Enum enuKeyMasks
    enuShiftMask = 1
    enuCtrlMask = 2
    enuAltMask = 4
End Enum

<System.Runtime.InteropServices.Guid("ECC6B5EC-47CF-4CD3-B7C4-34EE9A4542FD")> _
Public Enum enuListRunOptions
    enuCurrentList = 1
    enuAllListsInProfile
End Enum

<System.Runtime.InteropServices.Guid("8F86969C-3039-4171-810D-C14D07BECD4D")> _
Public Enum enuNeuralNetworkPass
    enuAnalyze
    enuCollectDataInitialize
    enuCollectData
    enuCollectDataFinalize
    enuTrain
    enuTrainPerSymbol
End Enum

<System.Runtime.InteropServices.Guid("BA0F793E-5F37-4A4D-AE0A-55967E6E40EE")> _
Public Enum enuGroupVotingMethod
    enuMajority = 1
    enuAll
    enuPercentage
End Enum

<System.Runtime.InteropServices.Guid("1AEF80EF-BD59-406C-AF33-9A3341AF1706")> _
Public Enum enuDataChangedType
    enuRTData_SeizeDPUsage = 1
    enuRTData_DPChanged
    enuRTData_ReduceBarsPC
    enuRTData_StatusChanged
    enuRTData_StatusChangedPC
End Enum

<System.Runtime.InteropServices.Guid("35F7799E-D3B8-4EA1-B2FA-87540905ABCB")> _
Public Enum enuDPConfirmation
    enuDPConfirmationTimeFrame
    enuDPConfirmationIndex
    enuDPConfirmationSector
    enuDPConfirmationGroup
    enuDPConfirmationSubGroup
End Enum

''' <summary>
''' Zero is enuInvalid, so an unset value reads as invalid rather than as one of the methods.
''' </summary>
<System.Runtime.InteropServices.Guid("01E86C52-54A5-4b38-9701-69EFA4D7DE9B")> _
Public Enum enuHigherTimeframesMethod
    enuInvalid = 0
    enuAlign = 1
    enuUsePreviousBar = 2
    enuUseCurrentBar = 3
End Enum

<System.Runtime.InteropServices.Guid("D43527F0-29B4-4E30-A0D4-8B34B10635C2")> _
Public Enum enuLockType
    enuLockSymbolCurrent    ' Symbol set is only the current symbol
    enuLockSymbolSector     ' current symbols Sector
    enuLockSymbolGroup      ' current symbols Group
    enuLockSymbolSubGroup   ' current symbols SubGroup
    enuLockSymbolIndex      ' Symbol set = Index.
    enuLockSymbolSymbol     ' A manually entered list of symbols
    enuLockScale            ' The chart's price scale is locked
End Enum

''' <summary>
''' Buy is 1 and the rest follow, so enuOrderTransactionsNone is 5, not 0. A zero value matches no
''' member.
''' </summary>
<System.Runtime.InteropServices.Guid("32C0F3F5-14B6-4B11-934E-9691ACD13DBB")> _
Public Enum enuOrderTransactions 'Enum describing the type of order normally a Buy or a Sell
    enuOrderTransactionsBuy = 1
    enuOrderTransactionsSell
    enuOrderTransactionsSellShort
    enuOrderTransactionsCover
    enuOrderTransactionsNone
    enuOrderTransactionsInLong
End Enum

''' <summary>
''' Only success is 0, and every failure outcome is nonzero.
''' </summary>
<System.Runtime.InteropServices.Guid("929A1F12-F338-4B85-A1F6-BE1FB050C406")> _
Public Enum enuOrderModification
    enuOrderModificationSuccess
    enuOrderModificationUnknownError
    enuOrderModificationAlreadyExecuted
    enuOrderModificationUnknownOrder
End Enum

<System.Runtime.InteropServices.Guid("9CB909ED-B300-488C-AC39-12EEB921FCE0")> _
Public Enum enuOrderTimeFrame
    enuOrderTimeFrameGoodForDay = 1
    enuOrderTimeFrameGoodTillCancelled
    enuOrderTimeFrameGoodForDayAfterHours
    enuOrderTimeFrameGoodTillCancelledAfterHours
    enuOrderTimeFrameImmediateOrCancel
End Enum

''' <summary>
''' Values are negative and far from zero, so they do not overlap enuOutRangeProp (0 to 12) or
''' enuFulcrumProp (200 to 228).
''' </summary>
<System.Runtime.InteropServices.Guid("9EA2BCF1-C7FE-44E3-9E6F-47F691FC14FE")>
Public Enum enuGraphProp
    enuGraphPropChartZone = -9999
    enuGraphPropDataPeriod = -9998
    enuGraphPropDataCompression = -9997
    enuGraphType = -9996
    enuGraphActive = -9995
    enuGraphPoints = -9994
    enuGraphTPExchange = -9993
    enuGraphPropShowAcrossAllTimeframes = -9992
    ''' <summary>
    ''' Set (to True) after the other properties, so the graph rebuilds itself from them.
    ''' </summary>
    enuGraphPropUpdateModel = -9991
End Enum

<System.Runtime.InteropServices.Guid("17FFF827-ECD5-4988-AC10-C40A87EF24F6")> _
Public Enum enuGraphType
    enuGraphTypeOther
    enuGraphTypeText
    enuGraphTypeLine
    enuGraphTypeSegment
    enuGraphTypeRay
    enuGraphTypeSupport
    enuGraphTypeSystem
    enuGraphTypeEights
    enuGraphTypeAlert
    enuGraphTypeSignalsArray
    enuGraphTypeSignal
    enuGraphTypeZigZag
    enuGraphTypeFibonacciRetracement
    enuGraphTypeRewardRisk
    enuGraphTypePatternAssistant
    enuGraphTypeChart
    enuGraphTypeEquityCurve
    enuGraphTypeFulcrum
    enuGraphTypeStrategyFinderCurve
    enuGraphTypePitchfork
    enuGraphTypeRegressionChannel
    enuGraphTypeFibonacciArc
    enuGraphTypeGannFan
    enuGraphTypeTironeLevels
    enuGraphTypeCycleLines
    enuGraphTypeFibonacciExt
    enuGraphTypeRectangle
    enuGraphTypeEllipse
    enuGraphTypeArc
    enuGraphTypeParallelLines
    enuGraphTypeArrow
    enuGraphTypeVLine
    enuGraphTypeTarget
    enuGraphTypeInsideRange
    enuGraphTypeOutsideRange
    enuGraphTypeFulls
    enuGraphTypeGannLine2
    enuGraphTypeGannLine4
    enuGraphTypeGannLine8
End Enum

''' <summary>
''' B is 22 and BF is 38, and they share the bits &amp;H06, so (value And B) is nonzero for BF as
''' well. Compare whole values to tell them apart.
''' </summary>
<System.Runtime.InteropServices.Guid("C092F305-4075-4B76-8A81-B5D31AB3C586")> _
Public Enum enuLineFlags As Short ' A set of optional bit flags
    B = &H16
    BF = &H26
End Enum

''' <summary>
''' enuLineStyleFirst and enuLineStyleLast are aliases bounding the range 0 to 4, so a new style
''' must move enuLineStyleLast.
''' </summary>
<System.Runtime.InteropServices.Guid("B2694011-5A70-4011-B62D-31355B787DE7")> _
Public Enum enuLineStyle
    enuLineStyleFirst = 0
    enuLineStyleSolid = 0
    enuLineStyleDash = 1
    enuLineStyleDot = 2
    enuLineStyleDashDot = 3
    enuLineStyleDashDotDot = 4
    enuLineStyleLast = 4
    ''' <summary>
    ''' No line: shapes are filled without an outline. Outside the range of the styles a user picks.
    ''' </summary>
    enuLineStyleTransparent = 5
End Enum

<System.Runtime.InteropServices.Guid("56076811-A41B-4BB8-9ACE-48BE94FDB997")> _
Public Enum enuParamType
    enuParamTypeFloat = 0
    enuParamTypeInteger
    enuParamTypeBoolean
    enuParamTypeString
    enuParamTypeEnum
    enuParamTypePeriod
    enuParamTypePlot
End Enum

''' <summary>
''' Every value is negative: long directions are -1 to -3 and short directions -4 to -6. No member
''' is 0, so an unset value matches none.
''' </summary>
<System.Runtime.InteropServices.Guid("118AF182-8935-4593-AB24-D4A5212A2D51")> _
Public Enum enuPatternDirection
    enuLongCurrent = -1
    enuLongRecent = -2
    enuLongDistant = -3
    enuShortCurrent = -4
    enuShortRecent = -5
    enuShortDistant = -6
    enuNone = -7
    enuBoth = -8
End Enum

''' <summary>
''' -1 defers to the toolbar setting, 0 turns patterns off, and 1 to 5 are the power levels.
''' </summary>
<System.Runtime.InteropServices.Guid("A5B40748-4EA8-461B-9707-AC2934234F43")> _
Public Enum enuPatternPower
    enuPatternPowerToolbarDefined = -1
    enuPatternPowerOff = 0
    enuPatternPower1 = 1
    enuPatternPower2 = 2
    enuPatternPower3 = 3
    enuPatternPower4 = 4
    enuPatternPower5 = 5
    ''' <summary>
    ''' One past the last power level: the upper bound of a range of levels.
    ''' </summary>
    enuPatternPower6 = 6
End Enum

''' <summary>
''' Negative values mark no zone and the system plot. Predefined zones are 1 to 5 and user plots are
''' 17 to 32.
''' </summary>
<System.Runtime.InteropServices.Guid("2075558B-2DB7-45D8-AC33-95C8505DC2C7")> _
Public Enum enuPCDChartZone
    enuChartZoneNone = -1
    enuChartZoneSystemPlot = -2
    'WARNING: the following order of predefined plots is strictly related to the order of plots on the toolbar
    enuChartZonePricePlot = &H1
    enuChartZonePriceScale = &H2
    enuChartZoneVolumePlot = &H3
    enuChartZoneVolumeScale = &H4
    enuChartZoneStops = &H5

    'WARNING: add here other predefined plot zones.
    'Note that you must increment both NUMBER_PLOT_AREAS and
    'every other ChartZonePlot*i* below if you increment the number below... 
    enuNumPlotAreas = 16 ' max number of plot zones we support, including those above

    ' -- user definable plot areas are between 17 and 32
    enuChartZonePlot1 = &H11
    enuChartZonePlot2 = &H12
    enuChartZonePlot3 = &H13
    enuChartZonePlot4 = &H14
    enuChartZonePlot5 = &H15
    enuChartZonePlot6 = &H16
    enuChartZonePlot7 = &H17
    enuChartZonePlot8 = &H18
    enuChartZonePlot9 = &H19
    enuChartZonePlot10 = &H1A
    enuChartZonePlot11 = &H1B
    enuChartZonePlot12 = &H1C
    enuChartZonePlot13 = &H1D
    enuChartZonePlot14 = &H1E
    enuChartZonePlot15 = &H1F
    enuChartZonePlot16 = &H20
    ''' <summary>
    ''' Each scale zone is its plot zone plus enuNumPlotAreas. For example, Plot1 is &amp;H11 (17)
    ''' and PlotScale1 is &amp;H21 (33).
    ''' </summary>
    enuChartZonePlotScale1 = &H21
    enuChartZonePlotScale2 = &H22
    enuChartZonePlotScale3 = &H23
    enuChartZonePlotScale4 = &H24
    enuChartZonePlotScale5 = &H25
    enuChartZonePlotScale6 = &H26
    enuChartZonePlotScale7 = &H27
    enuChartZonePlotScale8 = &H28
    enuChartZonePlotScale9 = &H29
    enuChartZonePlotScale10 = &H2A
    enuChartZonePlotScale11 = &H2B
    enuChartZonePlotScale12 = &H2C
    enuChartZonePlotScale13 = &H2D
    enuChartZonePlotScale14 = &H2E
    enuChartZonePlotScale15 = &H2F
    enuChartZonePlotScale16 = &H30

    'Other plot areas can go in this channel and decrement NUMBER_PLOT_AREAS
    enuChartZoneFibST = &H31
    enuChartZoneFibMT = &H32
    enuChartZoneFibLT = &H33
    enuChartZoneChevron = &H34
End Enum

''' <summary>
''' Members count up from enuGraphModeNone (0) regardless of the grouping comments, so
''' enuGraphModeLine is 1 and enuGraphModeOutRange is 31.
''' </summary>
<System.Runtime.InteropServices.Guid("14B4565B-5371-4438-8365-2321E012A4F8")> _
Public Enum enuPCDGraphMode
    enuGraphModeNone = 0
    ' Line modes
    enuGraphModeLine
    enuGraphModeSupport
    enuGraphModeSegment
    enuGraphModeRay
    enuGraphModeText
    enuGraphModeAlert
    ' Other modes
    enuGraphModeEights
    enuGraphModeLongSignal
    enuGraphModeReinforcingLongSignal
    enuGraphModeShortSignal
    enuGraphModeReinforcingShortSignal
    enuGraphModeFibonacciRetracement
    enuGraphModeRewardRisk
    enuGraphModeDelete
    enuGraphModeFulcrum
    enuGraphModePitchfork
    enuGraphModeRegressionChannel
    enuGraphModeFibonacciArc
    enuGraphModeGannFan
    enuGraphModeTironeLevels
    enuGraphModeCycleLines
    enuGraphModeFibonacciExt
    enuGraphModeArc
    enuGraphModeEllipse
    enuGraphModeRectangle
    enuGraphModeParallelLines
    enuGraphModeVLine
    enuGraphModeArrow
    enuGraphModeTarget
    enuGraphModeInRange
    enuGraphModeOutRange
End Enum

''' <summary>
''' Palette indexes run 0 to 31 without gaps: enuPalBorder is 16 and enuPalSysBlue is 31, so an
''' entry added at the end becomes 32.
''' </summary>
<System.Runtime.InteropServices.Guid("642D8216-66E0-473F-A738-055C8DA84EF1")> _
Public Enum enuPCDPalette
    enuPalPrice = 0     ' An OHLC price bar
    enuPalVolume        ' A volume (histo) bar
    enuPalScale         ' The scale
    enuPalScaleText     ' The text on the scale
    enuPalBackground    ' The PCD background color
    enuPalGridlines     ' The grid lines
    enuPalAsstlines     ' Assistant workspace background
    enuPalAsstbuytag    ' Assistant buy tag
    enuPalAsstselltag   ' Assistant sell tag
    'extra
    enuPalOverlayplot      ' holds the color of the overlay plot
    enuPalSysplot1
    enuPalSysplot2
    enuPalSysplot3
    enuPalSysplot4
    enuPalSysplot5

    enuPalBorder     ' A black border, not applied to the background.  
    enuPalSigLong    ' The color of the 8 line.  
    enuPalSigShort   ' The '8' text.
    enuPalSigExit    ' The *1 star dot for a signal exit.
    enuPalSidTxt     ' The SID number for a signal in the workspace.
    enuPalSidTxtSel  ' The SID number for the selected signal.
    enuPalPcdMarkBT
    enuPalGraphText
    enuPalGraphLine
    enuPalGraphAlert
    enuPalGraphEights
    enuPalSysGenEntry
    enuPalSysGenExit
    enuPalSysConfirmEntry
    enuPalSysConfirmExit
    enuPalSysBlue
End Enum

Public Enum enuPairRatioDateType
    BacketestEnd = 0
    FloatDate = 1
    Current = 2
    Dynamic = 3
End Enum

<System.Runtime.InteropServices.Guid("BC6BCB8D-075B-4A09-B0FE-28E6CEAA93A4")> _
Public Enum enuMoneyZoneHistorical
    enuHistorical
    enuCurrent
    enuAll
End Enum

Public Enum enuMoneyZoneBoundaries
    enuDefault
    enuWeekly
    enuMonthly
    enuQuartly
End Enum

<System.Runtime.InteropServices.Guid("D5A0930F-03D1-4096-9F7E-A3782C5E0C7A")> _
Public Enum enuCommissionReference
    enuShareContract = 1 'If a contract = 4 Shares, the Multiplicator will always be 4, else it will be 1.
    enuTrade      'The Multiplicator is always 1 and the volume is not a factor of the commission.
End Enum

<System.Runtime.InteropServices.Guid("4AF14D94-8CA0-4F39-8F31-48B32CA5DDDF")> _
Public Enum enuMoneyZoneUnit
    enuMoneyZoneUnitNone
    enuMoneyZoneUnitTicksPerIncrement
    enuMoneyZoneUnitPointsPerIncrement
    enuMoneyZoneUnitIncrements
End Enum

''' <summary>
''' Single-bit masks, so left and right pressed together give 3.
''' </summary>
<System.Runtime.InteropServices.Guid("0524E39B-6C67-44CE-86B4-5585DAF07BAD")> _
Public Enum enuMouseButtons
    enuLeftButton = 1
    enuRightButton = 2
    enuMiddleButton = 4
End Enum

''' <summary>
''' Listed out of numeric order, but every value is explicit, so reordering the lines changes
''' nothing. Values 0 to 15 are contiguous and enuCustom stands apart at 99.
''' </summary>
<System.Runtime.InteropServices.Guid("E01A58C7-896F-463D-B596-330701011F6E")> _
Public Enum enuMousePointers
    enuArrow = 1
    enuArrowHourGlass = 13
    enuArrowQuestion = 14
    enuCrossHair = 2
    enuCustom = 99
    enuDefault = 0
    enuHourGlass = 11
    enuIBeam = 3
    enuIconPointer = 4
    enuNoDrop = 12
    enuSizeAll = 15
    enuSizeNESW = 6
    enuSizeNS = 7
    enuSizeNWSE = 8
    enuSizePointer = 5
    enuSizeWE = 9
    enuUpArrow = 10
End Enum

''' <summary>
''' STARTUP_MODE is 0 and the rest count up to HOT_STRATEGY_FINDER_MODE at 11.
''' </summary>
<System.Runtime.InteropServices.Guid("E39CD6A9-472A-4454-886B-265670F9357A")> _
Public Enum enuMode 'Mode when the Research Mode is in
    STARTUP_MODE
    REAL_MODE
    LAB_MODE
    GAME_MODE
    AUTO_MODE
    WELCOME_MODE
    MARKET_MODE
    SIGNALS_MODE
    TRADES_MODE
    REMOTE_MODE
    SIMULATION_MODE
    HOT_STRATEGY_FINDER_MODE
    EOD_PROFILE_MODE
    INTRADAY_PROFILE_MODE
    REPLAY_MODE
    DEMO_MODE
    RTAS_MODE
    TRADING_BLOTTER_MODE
    OT_EXPERT_MODE
    ''' <summary>
    ''' Serves option data and trade plans to others, with no chart symbol of its own.
    ''' </summary>
    OPTION_SERVER_MODE
End Enum

''' <summary>
''' Numbered 0 to 12. enuGraphPoints here is 12, not the -9994 of enuGraphProp.enuGraphPoints.
''' </summary>
<System.Runtime.InteropServices.Guid("6B81C796-A647-42d1-88C6-0D235819502C")>
Public Enum enuOutRangeProp As Short
    enuLinePropStyle
    enuLinePropWidth
    enuLinePropColor
    enuLinePropDate1
    enuLinePropDate2
    enuLinePropPrice1
    enuLinePropPrice2
    enuLinePropPriceR1
    enuLinePropPriceR2
    enuLinePropTag
    enuLinePropAlert
    enuLinePropAlertEnabled
    enuGraphPoints
End Enum

''' <summary>
''' Starts at 200 and counts up to enuLinePropEndTBO at 228. Members sharing a name with
''' enuOutRangeProp have different values: enuLinePropDate1 is 209 here and 3 there.
''' </summary>
<System.Runtime.InteropServices.Guid("59325B61-D64A-4A0B-8FA4-54B887519E50")> _
Public Enum enuFulcrumProp
    enuLinePropTradingCushionWidth = 200
    enuLinePropTradingCushionColor
    enuLinePropTradingCushionStyle
    enuLinePropFulcrumCushionWidth
    enuLinePropFulcrumCushionColor
    enuLinePropFulcrumCushionStyle
    enuLinePropFulcrumWidth
    enuLinePropFulcrumColor
    enuLinePropFulcrumStyle
    enuLinePropDate1
    enuLinePropDate2
    enuLinePropDateMid
    enuLinePropPrice1
    enuLinePropPrice2
    enuLinePropPriceMid
    enuLinePropTag
    enuLinePropTradingCushion
    enuLinePropFulcrumCushion
    enuLinePropTradingCushionUnit
    enuLinePropFulcrumCushionUnit
    enuLinePropTradingCushionActive
    enuLinePropFulcrumCushionActive
    enuLinePropATRPeriods
    enuLinePropTradeCondition
    enuLinePropDateActivated
    enuLinePropDateExpired
    enuLinePropExpired
    enuLinePropEditingTradingParams
    enuLinePropEndTBO
End Enum
