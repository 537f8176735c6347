' Declares COM-visible enumerations shared across the program, each with its own Guid for
' type-library identity. A member without an explicit value takes the previous value plus one,
' starting at 0 unless the first member is assigned. Several enums begin at 1 and so have no
' member for 0, the default of an unset field. enuChartField and enuChartColorScheme end with an
' alias equal to their last real member. Names such as enuNone recur in several enums with
' different values, so references must be qualified by the enum name.
Imports System.Runtime.InteropServices

'---------------------------------------------------------- 
'   These enums needed to be migrated to VTBase70 due to popup context
'   menu implementation.  If it is not decieded to be significant to 
'   be distributed within SDK, they can be latter removed for the
'   references and may be replaced with simpel numbers.
'---------------------------------------------------------- 


<Guid("8D84F6F3-B14A-4CA2-93FA-B405FEC57FE2")> _
   Public Enum enuAccountValues
    ''' <summary>
    ''' Starts at 1, so the members run 1 to 19 with enuAccountValuesNetLiquidation = 19, and 0
    ''' matches no member.
    ''' </summary>
    enuAccountValuesCashBalance = 1
    enuAccountValuesAccountValue
    enuAccountValuesStockValue
    enuAccountValuesAvailableCash
    enuAccountValuesAvailableCashwoOpenOrders
    enuAccountValuesAvailableCashForWithDrawal
    enuAccountValuesAvailableCashForWithDrawalwoOpenOrders
    enuAccountValuesStockBuyingPower
    enuAccountValuesStockBuyingPowerwoOpenOrders
    enuAccountValuesStockDayTradingBuyingPower
    enuAccountValuesOptionBuyingPower
    enuAccountValuesOptionValue
    enuAccountValuesMarginableEquity
    enuAccountValuesEquityWithLoan
    enuAccountValuesInitMarginReq
    enuAccountValuesUnalteredInitMarginReq
    enuAccountValuesMaintMarginReq
    enuAccountValuesUnalteredMaintMarginReq
    enuAccountValuesNetLiquidation
End Enum


<Guid("8AEED0C5-2D5D-44F7-95F7-A3ED814172B6")> _
Public Enum enuAITrain
    enuAITrainNone
    enuAITrainResumeTraining
    enuAITrainFull
End Enum

<Guid("37B05EA8-793D-4596-A2A4-71FC2040804E")> _
Public Enum enuAllocationMode
    enuDefineSingleSymbolAllocation
    enuDefineBuyingPower
End Enum

''' <summary>
''' enuNone = 0, enuAll = 1 and enuSpecified = 2; enuSpecified pairs with the asStrategies name list
''' in TypeAnalyzeSettings.
''' </summary>
<Guid("D7F70319-8C4D-459E-8C0C-70A314A90E1B")> _
Public Enum enuAnalyzedStrategies
    enuNone
    enuAll
    enuSpecified
End Enum

<Guid("B9AE5902-35EC-4b5a-AC75-369FD9B61FC3")> _
Public Enum enuBadTicksFilter
    ''' <summary>
    ''' Unlike enuAnalyzedStrategies.enuNone (0), enuNone here is 1, so values run 1 to 4 and a zero
    ''' field matches no member.
    ''' </summary>
    enuNone = 1
    enuDefault
    enuVT7
    enuOT2008
End Enum

<Guid("A4608439-C1E7-442D-B1DF-2FA9197E537A")> _
Public Enum enuBarPos
    enuBarPosLeft
    enuBarPosMiddle
    enuBarPosRight
End Enum

<Guid("5034CD66-4766-44BB-9FD9-D712BB362FA3")> _
Public Enum enuBasketType
    ''' <summary>
    ''' Values 1 and 2 only; 0 matches no member.
    ''' </summary>
    enuBasketTypeEquallyWeighted = 1
    enuBasketTypeIndividual
End Enum

''' <summary>
''' Implicit numbering gives None 0, Simple 1, X 2 and Both 3.
''' </summary>
<Guid("06745475-B1A7-4537-B811-264F8F42FFFD")> _
Public Enum enuBoxStyle
    enuBoxStyleNone
    enuBoxStyleSimple
    enuBoxStyleX
    enuBoxStyleBoth
End Enum


<Guid("8B42E2AE-399B-44D2-8057-41D5B5AB7A73")> _
Public Enum enuBrokerHistory
    ''' <summary>
    ''' Runs 1 to 7, ending with enuBrokerHistoryOther = 7.
    ''' </summary>
    enuBrokerHistoryBought = 1
    enuBrokerHistorySold
    enuBrokerHistoryCashDividend
    enuBrokerHistoryCredit
    enuBrokerHistoryMargin
    enuBrokerHistoryOrderFlowRebate
    enuBrokerHistoryOther
End Enum

<Guid("B3B8132E-3207-4E6C-B97D-A3C0CF229F70")> _
Public Enum enuBrokerService
    enuBrokerServiceOrder
    enuBrokerServicePrices
    enuBrokerServiceAll
End Enum

<Guid("DE614370-BB39-4C13-B6E1-F56801C783C0")> _
Public Enum enuCalculationMethod
    ''' <summary>
    ''' Net = 0, so an unset TypeTradeCommissions.nCalculationMethod reads as Net.
    ''' </summary>
    enuCalculationMethodNet
    enuCalculationMethodPercent
End Enum

<Guid("E8D09106-ED90-4BEF-A242-9794D2426863")> _
Public Enum enuCalculationType
    enuCalculationTypeHitRate
    ''' <summary>
    ''' Assigning 2 skips 1: HitRate = 0, APR = 2, NetProfit = 3, AvgPerTrade = 4, and no member has
    ''' the value 1.
    ''' </summary>
    enuCalculationTypeAPR = 2
    enuCalculationTypeNetProfit
    enuCalculationTypeAvgPerTrade
End Enum


<Guid("1451DCF8-0A16-4925-A5BE-34DD146C2016")> _
Public Enum enuChartColorScheme
    enuChartColorSchemeCustom = 1
    enuChartColorSchemeNormal
    enuChartColorSchemeGrey
    enuChartColorSchemeReversed
    enuChartColorSchemeClasssicOT
    enuChartColorSchemeBlackWhite
    ''' <summary>
    ''' Alias of enuChartColorSchemeBlackWhite (6); a scheme added after it needs this alias moved
    ''' so it stays the highest value.
    ''' </summary>
    enuChartColorLast = enuChartColorSchemeBlackWhite
End Enum


<Guid("11979C9A-CCF3-4919-9EAC-7D604D344F74")> _
Public Enum enuChartSpeed
    ''' <summary>
    ''' Starts at 1, so enuFocusListSignalOnly = 4.
    ''' </summary>
    enuAnalyzeEntireChart = 1
    enuVoteLineOnly
    enuCacheSignals
    enuFocusListSignalOnly
End Enum

<Guid("6C195280-A7FD-4127-9166-1300817AE1C4")> _
Public Enum enuChartType
    enuChartTypeBar
    enuChartTypeCandle
    enuChartTypeLine
    enuChartTypeAuto
End Enum

<Guid("21976BE0-C4B8-416A-802E-34191618ABD3")> _
Public Enum enuChartField
    ''' <summary>
    ''' enuChartFieldNone = -1 puts enuChartFieldOpen at 0, so later values are 0-based, for example
    ''' Last = 3 and Volume = 5.
    ''' </summary>
    enuChartFieldNone = -1
    enuChartFieldOpen
    enuChartFieldHigh
    enuChartFieldLow
    enuChartFieldLast
    enuChartFieldPrevClose
    enuChartFieldVolume
    enuChartFieldOpenInt
    enuChartFieldNet
    enuChartFieldNetPct

    ''' <summary>
    ''' The count continues from 52WeekHigh = 9 to AskExchange = 19.
    ''' </summary>
    enuChartField52WeekHigh
    enuChartField52WeekLow
    enuChartFieldTradeTime
    enuChartFieldTradeSize
    enuChartFieldBidIndicator
    enuChartFieldBid
    enuChartFieldAsk
    enuChartFieldBidSize
    enuChartFieldAskSize
    enuChartFieldBidExchange
    enuChartFieldAskExchange


    ''' <summary>
    ''' Bar fields run from BarOpen = 20 to BarNetPct = 27.
    ''' </summary>
    enuChartFieldBarOpen
    enuChartFieldBarHigh
    enuChartFieldBarLow
    enuChartFieldBarClose
    enuChartFieldBarPrevClose
    enuChartFieldBarVolume
    enuChartFieldBarNet
    enuChartFieldBarNetPct

    ''' <summary>
    ''' Symbol = 28, Country = 29, Exchange = 30, Type = 31.
    ''' </summary>
    enuChartFieldSymbol
    enuChartFieldCountry
    enuChartFieldExchange
    enuChartFieldType
    ' Enterprise 
    enuChartFieldClose
    ''' <summary>
    ''' Alias for enuChartFieldClose = 32, so Open through LastField spans 33 values; a field
    ''' appended after Close must move this alias too.
    ''' </summary>
    enuChartFieldLastField = enuChartFieldClose
End Enum

<Guid("113F6971-B18D-4E31-97B8-7A5133602CB1")> _
Public Enum enuCommandId
    ''' <summary>
    ''' Implicit numbering from 0 gives enuExit = 1, enuInitializeRealTime = 45 and
    ''' enuRolloverContracts = 46. Inserting a member shifts every later value, which matters
    ''' wherever these ids are stored or exchanged as numbers.
    ''' </summary>
    enuNone
    enuExit
    enuModeChange
    enuModeChangeProgramatically
    enuCloseProfile
    enuOpenProfile
    enuSelectProfile
    enuCopyProfile
    enuNewProfile
    enuImportProfile
    enuDataPeriods_Update
    enuProfile_EditStrategy
    enuViewTODOList
    enuViewPatternSettings
    enuContinueTODOList
    enuFL_EditSymbols
    enuFL_RemoveSymbols
    enuFL_DeleteData
    enuMDI_ViewDataSettings
    enuMDI_ViewBrokerageSettings
    enuMenuReloadData
    enuReloadAllData
    enuSymbolReloadData
    enuViewOptionChain
    enuUpdateAllSessions
    enuSymbolUpdateAllSessions
    enuFL_ConfigureFL
    enuUpdatePortfolio
    enuTrainNeuralNetwork
    enuFLResort
    enuRunPortfolioSimulation
    enuCallFreeKeepGetReferences
    enuFL_SetQuickChart
    enuMDI_PrintReports
    enuCalculateGroupStatistics
    enuSaveMapAs
    enuTimeframesToVote
    enuOpenMap
    enuNewMap
    enuImportSymbols
    enuConnectToDatafeed
    enuDisconnectFromDatafeed
    enuOpenHandle
    enuCloseHandle
    enuRequestData
    enuInitializeRealTime
    ' Enterprise 
    enuRolloverContracts
End Enum
