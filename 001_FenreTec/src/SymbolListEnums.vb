Option Strict On
Option Explicit On

''' <summary>
''' The kind of a symbol list (CSymbolList.ListType), kept in the ListType field of the lists
''' database. No member is 0, so a list not yet given a type is none of them.
''' </summary>
Public Enum enuListType
    enuSystemList = 1
    enuCustomList = 2
    enuIndustryGroupList = 3
    enuCustomGroup = 4
    enuStaticSymbolList = 5
End Enum

''' <summary>
''' The kind of a criteria rule of a symbol list: none (a new rule), a range of a fundamental field
''' (both bounds, the upper or the lower only), or a technical formula of the script host.
''' </summary>
Public Enum enuCriteriaRuleType
    enuBlank = 0
    enuFundamentalRangeBoth = 1
    enuFundamentalRangeUpperOnly = 2
    enuFundamentalRangeLowerOnly = 3
    enuTechnicalFormula = 4
End Enum

''' <summary>
''' Which rules' timeframes CSymbolList.ContainsTimeframe looks for: any, the given one, any end of
''' day or any intraday one.
''' </summary>
Public Enum enuTimeframeFilter
    enuAll = 0
    enuSpecific = 1
    enuAllEndOfDay = 2
    enuAllIntraday = 3
End Enum
