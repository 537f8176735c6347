' Holds the signals of one symbol: a voted line with long and short scores, named system tracks,
' long/short Boolean filters, orders and statistics. Child signal objects can nest below it. Most
' members take an nPeriodicity/nCompression pair. Each kind of data has a setter or adder whose
' arguments mirror its getter, for example SetVoteLine against VotedSignals, AddSystem against
' TrackSignals and AddFilter against TrackFilter. The Convert members move data between two INSDP
' series, while CopyTo and Merge move data between two INSVotingSignals objects.
Option Explicit On
 
<System.Runtime.InteropServices.Guid("34B465FD-6883-4A94-8038-CBEF49F0C0CD")> Public Interface INSVotingSignals

    #Region "Properties"
    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ''' <summary>
    ''' VotedPassed is the only writable member among these header properties. Symbol, Country,
    ''' Exchange and SymbolType change only through the Set members at the end.
    ''' </summary>
    Property VotedPassed() As Boolean
    #End Region

    #Region "VotedSignals"

    Function NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ''' <summary>
    ''' Fills four ByRef arrays: anSig and anRec are Integer, and the two score arrays are Short, so
    ''' no score above 32767 fits.
    ''' </summary>
    Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer
    ''' <summary>
    ''' The Range forms take lStartRec and lNumRec and carry no anRec array, unlike VotedSignals.
    ''' SetVoteLineRange, AddSystemRange and TrackSignalsRange follow the same shape.
    ''' </summary>
    Function VotedSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer
    ''' <summary>
    ''' Returns one String array, asSource, which SetVoteLineSource mirrors on the write side.
    ''' </summary>
    Function VotedSignalsSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef asSource() As String) As Integer

    ''' <summary>
    ''' The record count nNumRec and the signal count lNumSignals are passed separately rather than
    ''' read from the array lengths.
    ''' </summary>
    Sub SetVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRec As Integer, ByVal lNumSignals As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short)
    Sub SetVoteLineRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short)
    Sub SetVoteLineSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumSignals As Integer, ByRef asSource() As String)

    ''' <summary>
    ''' Passes the same name, passed and forced flags, Integer colour and signal arrays that
    ''' TrackSignals returns.
    ''' </summary>
    Sub AddSystem(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal lColor As Integer, ByVal lNumSignals As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer)
    Sub AddSystemRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal lColor As Integer, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer)

    Function NumTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ''' <summary>
    ''' nIndex picks one track. The system's own periodicity and compression come back through ByRef
    ''' arguments, separate from the pair passed in.
    ''' </summary>
    Function TrackSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean, ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef lColor As Integer) As Integer
    Function TrackSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean, ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short, ByRef anSig() As Integer, ByRef lColor As Integer) As Integer

    ''' <summary>
    ''' Takes both a system name and an index together with the passed and forced flags.
    ''' </summary>
    Sub UpdateTrackIndex(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal nIndex As Integer, ByVal bPassed As Boolean, ByVal bForced As Boolean)
    Sub ClearTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    #End Region

    #Region "Filters"
    ''' <summary>
    ''' A filter is a pair of Boolean arrays, long and short, with lNumRec given separately on
    ''' write. VotedFilter and TrackFilter return the pair through ByRef.
    ''' </summary>
    Sub SetVotedFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumRec As Integer, ByRef abLong() As Boolean, ByRef abShort() As Boolean)
    Function VotedFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef abLong() As Boolean, ByRef abShort() As Boolean) As Integer

    ''' <summary>
    ''' Stores a full name and a short name with each filter, and TrackFilter returns both by index.
    ''' </summary>
    Sub AddFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sName As String, ByVal sShortName As String, ByVal lNumRec As Integer, ByRef abLong() As Boolean, ByRef abShort() As Boolean)
    Function NumFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function TrackFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByRef sFilterName As String, ByRef sFilterShortName As String, ByRef abLong() As Boolean, ByRef abShort() As Boolean) As Integer
    Sub ClearFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    #End Region


    ''' <summary>
    ''' Orders travel as arrays of COrderStrategy, and SetOrders takes the count separately in
    ''' lNumOrders.
    ''' </summary>
    Function NumOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function GetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As COrderStrategy) As Integer
    Sub SetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumOrders As Integer, ByRef atOrders() As COrderStrategy)
    Sub SaveOrders(ByVal oDP As INSDP, ByVal sProfileName As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tAnalyzeSettings As TypeAnalyzeSettings)
    ''' <summary>
    ''' The Calc members take an IProfitData, lRec and four Integer range arguments, whereas the Set
    ''' members take a ready structure. The voted side uses TSTATS and the track side uses
    ''' TypeSysStats, so the two are not interchangeable.
    ''' </summary>
    Sub CalcVotedStatistics(ByVal oDP As INSDP, ByVal oSymbol As INSSymbol, ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal lBegBT As Integer, ByVal lLenBT As Integer, ByVal lBegFT As Integer, ByVal lLenFT As Integer, ByVal bAllStrategies As Boolean, ByRef tAnalyzeSettings As TypeAnalyzeSettings)
    Sub SetVotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)
    ''' <summary>
    ''' The track form adds nIndex and dBTEndDate, and SetTrackStatistics and TrackStatistics take
    ''' the same index and date.
    ''' </summary>
    Sub CalcTrackStatistics(ByVal oDP As INSDP, ByVal oSymbol As INSSymbol, ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByVal lRec As Integer, ByVal lBegBT As Integer, ByVal lLenBT As Integer, ByVal lBegFT As Integer, ByVal lLenFT As Integer)
    Sub SetTrackStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByRef tSysStats As TypeSysStats)

    Sub VotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)
    ''' <summary>
    ''' Takes an INSDP, a date and bAllStrategies, and writes a TSTATS through ByRef tStats.
    ''' </summary>
    Sub SignalStatistics(ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal bAllStrategies As Boolean, ByRef tStats As TSTATS)
    Sub TrackStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByRef tStats As TypeSysStats)

    ''' <summary>
    ''' Each Convert member takes a source and a target INSDP plus bPreventCheating. ConvertVoteLine
    ''' also takes the target INSSymbol and a ByRef TypeTradeCommissions.
    ''' </summary>
    Sub ConvertTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP, ByVal bPreventCheating As Boolean, ByVal bSignalsOnly As Boolean)
    Sub ConvertFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP, ByVal bPreventCheating As Boolean, ByVal bPreviousBar As Boolean)
    Sub ConvertVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP, ByVal oSymbolTo As INSSymbol, ByRef tCommissions As TypeTradeCommissions, ByVal bPreventCheating As Boolean, ByVal bSignalsOnly As Boolean)

    ReadOnly Property UniqueId() As String
    ReadOnly Property HasVote() As Boolean
    ReadOnly Property HasTracks() As Boolean
    ReadOnly Property HasFilters() As Boolean
    ''' <summary>
    ''' NumChildSignals is writable, and ChildSignals(nIndex) returns a nested INSVotingSignals.
    ''' GetSignals and GetStrategySignals both look up by a unique id string.
    ''' </summary>
    Property NumChildSignals() As Integer
    ReadOnly Property ChildSignals(ByVal nIndex As Integer) As INSVotingSignals
    ''' <summary>
    ''' The ByRef array lets GetAlignedSignals replace the caller's array while also returning an
    ''' Integer.
    ''' </summary>
    Function GetAlignedSignals(ByRef aoAlignedSignals() As INSVotingSignals) As Integer
    Function GetSignals(ByVal sUniqueId As String) As INSVotingSignals
    Function GetStrategySignals(ByVal sUniqueId As String) As INSVotingSignals
    ''' <summary>
    ''' The three flags match HasTracks, HasVote and HasFilters by name.
    ''' </summary>
    Sub CopyTo(ByVal oSignals As INSVotingSignals, ByVal bTracks As Boolean, ByVal bVote As Boolean, ByVal bFilters As Boolean)
    ''' <summary>
    ''' Takes a start and an end record, unlike the Range members, which take a start and a count.
    ''' </summary>
    Sub Merge(ByVal oSignalsSource As INSVotingSignals, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal bOverwriteEntireSection As Boolean)

    #Region "Signals Initialization"
    ''' <summary>
    ''' For the read-only Symbol, Country, Exchange and SymbolType, these four Subs are the only
    ''' write path through this interface.
    ''' </summary>
    Sub SetSymbol(ByVal sSymbol As String)
    Sub SetCountry(ByVal sCountry As String)
    Sub SetExchange(ByVal sExchange As String)
    Sub SetSymbolType(ByVal SymbolType As enuSymbolType)
    #End Region

End Interface
