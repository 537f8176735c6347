' Declares the COM-visible per-symbol data object. It exposes identity properties (symbol,
' country, exchange, type, class), typed reads of real-time fields and statistics, and loading and
' saving of data. For each periodicity and compression pair, it also exposes load-status flags, a
' data provider and a trade period. The lower block manages what the object follows: which
' timeframes to load, which fields to watch through integer handles, and requests for missing
' history.
Imports System.Runtime.InteropServices

<Guid("998EA260-2D26-40FE-9A9F-1DC744F0C330")> _
Public Interface IOTRTData
    Property Symbol() As String
    Property Name() As String
    Property Country() As String
    Property Exchange() As String
    Property ExchangeAll() As String
    Property [Group]() As String
    Property SymbolType() As enuSymbolType
    Property SymbolClass() As enuSymbolClass
    Property RelativeSymbol() As String
    ''' <summary>
    ''' Field values are read through one getter per return type (Date, String, Double), so the
    ''' caller picks the getter that matches the field.
    ''' </summary>
    Function GetRTFieldDate(ByVal nField As enuField) As Date
    Function GetRTFieldString(ByVal nField As enuField) As String
    Function GetRTFieldDouble(ByVal nField As enuField) As Double
    Function GetRTStatistic(ByVal nField As enuField) As String
    Function GetRTStatisticEx(ByVal nField As enuChartField, ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short, ByVal bShort As Boolean) As String
    ''' <summary>
    ''' Returns the value as a Single and hands back the time it applies to through the ByRef
    ''' dTimeStamp.
    ''' </summary>
    Function GetEODSingle(ByVal nField As enuField, ByRef dTimeStamp As Date) As Single
    Sub LoadData(ByVal sPath As String, ByVal nSourceIndex As Short)
    Sub ReLoadData(ByVal bDelete As Boolean, ByVal bDownload As Boolean)
    Sub SaveData()
    Property AllSessions() As Boolean
    Sub Dispose()
    ReadOnly Property DataLoadDone() As Boolean
    ''' <summary>
    ''' As the Default property, obj(periodicity, compression) reads this flag. The other
    ''' PC-suffixed members and DP are keyed by the same pair.
    ''' </summary>
    Default ReadOnly Property DataLoadDonePC(ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short) As Boolean
    ReadOnly Property InitialDataLoaded() As Boolean
    ReadOnly Property InitialDataLoadedPC(ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short) As Boolean
    ReadOnly Property DataOutdated() As Boolean
    ReadOnly Property DataOutdatedPC(ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short) As Boolean
    ReadOnly Property DP(ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short) As IOTDP
    ReadOnly Property TradePeriodPC(ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC
    ReadOnly Property ReferenceCount() As Integer

    ' Timeframes, field interest and requests for data of the real-time feed.
    Sub TerminateGroup()
    Sub ReduceBars()
    ''' <summary>
    ''' The second overload adds bForceReload, and both overloads take nMinRec with each timeframe
    ''' added.
    ''' </summary>
    Sub AddPCToLoad(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nMinRec As Integer)
    Sub AddPCToLoad(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nMinRec As Integer, ByVal bForceReload As Boolean)
    Sub RemoveTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Function GetPCIndex(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ''' <summary>
    ''' Returns an Integer handle that RemoveFieldInterest and UpdateFieldInterest take as lHandle.
    ''' </summary>
    Function AddFieldInterest(ByVal lFieldInterest As enuField) As Integer
    Sub RemoveFieldInterest(ByVal lHandle As Integer)
    Sub UpdateFieldInterest(ByVal lHandle As Integer, ByVal lFieldInterest As enuField)
    Sub SetFieldInterest()
    Sub StartRT(ByVal bRequestData As Boolean)
    Sub RequestMissingData(ByVal bForce As Boolean)
    Sub RequestAllMissingData(ByVal bWaitComplete As Boolean, ByVal nTimeout As Integer)
    Sub RequestMissingDataEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dStartDate As Date)
    Sub RequestIntradayDataPCSpecific(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub RequestIntradayDataByPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub UpdateSymbolPriceData(ByVal oSymbol As INSSymbol)
    Sub Reset()
End Interface
