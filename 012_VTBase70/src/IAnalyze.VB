Imports System.Runtime.InteropServices

<Guid("2D8C2D84-6015-4451-9888-9236C1962F23")> _
Public Interface IAnalyze

    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType

    ReadOnly Property BacktestOutOfDate() As Boolean
    Property DirtySetup(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
    Default ReadOnly Property SetupData(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
    Sub GetSignalInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef lSignalCurrent As Integer, ByRef nCurrentAdv As Short, ByRef lSignalPreviousBar As Integer, ByRef nPreviousAdv As Short, ByRef nSignalCurrentUnMasked As Integer, ByRef nSignalPreviousUnMasked As Integer, ByRef sStrategy As String)
    Sub GetPatternInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef oPatternInfo() As TypePatternInfo)
    Function CurrentSignal(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer

    Sub NotifyClients()
    Sub NotifyClientsPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub ResetOffset()
    Sub ClearAllSignals()
    Sub ClearTimeFrameSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    ReadOnly Property Signals(ByVal sStrategy As String) As System.Collections.SortedList
    ReadOnly Property SignalsPC(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSVotingSignals
    Function SetSetupData(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSetupData As String) As Boolean
    Property MarketDate() As Date
    ReadOnly Property BacktestEndDate() As Date
    ReadOnly Property ForwardTestStart(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date
    ReadOnly Property ForwardTestEnd(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date

End Interface
