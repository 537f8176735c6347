' Declares the COM contract for the world of a loaded profile: its name and profile mode, the
' periodicity and compression pairs it works with, group and symbol lookups, and steps to
' transform, update and plot it. NumPCS with PCByIndex walks the pairs, PCAnalyzed tests one pair,
' and MinPeriodicity with MinCompression report a single pair. Lookups return a Boolean and hand
' their results back through ByRef arguments.
Imports System.Runtime.InteropServices

<Guid("00F9A106-F6ED-453E-9149-BCCCA51A760F")> _
Public Interface IWorld

    '***************************************************************************************
    'Properties
    Property Name As String
    ReadOnly Property MinPeriodicity As enuPeriodicity
    ReadOnly Property MinCompression As Short
    '***************************************************************************************
    'Methods
    Function GetAnalyzeSettings(ByVal oTP As INSTradePeriodPC, ByVal nMinPeriodicity As enuPeriodicity, ByVal nMinCompression As Short, ByRef tSettings As TypeAnalyzeSettings) As Boolean
    ''' <summary>
    ''' Pairs with GroupExists, which tests a group name without fetching its IOTRTData.
    ''' </summary>
    Function GetRTDataGroup(ByVal sGroup As String) As IOTRTData
    Function GroupExists(ByVal sGroup As String) As Boolean
    '***************************************************************************************
    'Properties
    ReadOnly Property ProfileMode As enuProfileMode
    ReadOnly Property IsEODProfile As Boolean
    ReadOnly Property IsRTProfile As Boolean
    ReadOnly Property IsTestProfile As Boolean
    Function PCAnalyzed(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
    ''' <summary>
    ''' Count that bounds the nIndex argument of PCByIndex.
    ''' </summary>
    ReadOnly Property NumPCS() As Integer
    ''' <summary>
    ''' Hands back four values through ByRef: the entry's periodicity and compression, and whether
    ''' strategies and patterns are analysed for it.
    ''' </summary>
    Sub PCByIndex(ByVal nIndex As Integer, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short, ByRef bAnalyzeStrategies As Boolean, ByRef bAnalyzePatterns As Boolean)

    '***************************************************************************************
    'Methods
    Sub Transform()
    Sub UpdateWorld(ByVal bForced As Boolean)
    Sub UpdatePlots()

    ''' <summary>
    ''' Returns a Boolean and passes six ByRef outputs describing the symbol.
    ''' </summary>
    Function FindSymbolEx(ByVal sSymbol As String, _
                      ByRef sBaseSymbol As String, ByRef sName As String, ByRef sCountry As String, ByRef sExchange As String, _
                      ByRef sGroup As String, ByRef nSymbolType As enuSymbolType) As Boolean

    '***************************************************************************************
    'Methods
    Sub ClickVote(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, _
                        ByVal nRec As Integer, ByVal oDP As IOTDP, ByVal oAnalyze As IAnalyze, _
                        ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    '***************************************************************************************
    'Methods
    Sub ResetDataLoadStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub CheckSymbolsDataSource(ByVal sService As String)

    '***************************************************************************************
    Sub LoadGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings)
    ''' <summary>
    ''' bETF selects between two settings sets; tSettings is ByRef in both calls, so loading can
    ''' write into the caller's structure.
    ''' </summary>
    Sub SaveGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings)

End Interface
