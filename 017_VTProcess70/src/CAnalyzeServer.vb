Option Strict On
Option Explicit On

Imports VTBase70

''' <summary>
''' What every symbol's analysis shares: the switches that turn analysis and its parts on, the
''' busy flag, the running times, and the listener each analysis tells of its votes, which it hands
''' on as the Voted and Changed events. The switches start off; the program's start sets them.
''' </summary>
Public Class CAnalyzeServer
    Implements IOTAnalyzeNotify

    Public Event Voted(ByVal oAnalysis As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Public Event Changed(ByVal oAnalysis As IAnalyze, ByVal nMessage As IOTAnalyzeNotify.enuAnalysisChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    Public Property Analyze As Boolean
    Public Property AnalyzeDisabled As Boolean
    Public Property AnalyzeSignals As Boolean
    Public Property AnalyzePatterns As Boolean
    Public Property AnalyzeUpdateOrders As Boolean
    ''' <summary>
    ''' Daily and longer timeframes are analysed again, though no new bar came, once
    ''' AnalyzeDailyInterval minutes have passed.
    ''' </summary>
    Public Property ForceAnalyzeDaily As Boolean
    Public Property AnalyzeDailyInterval As Integer
    ''' <summary>
    ''' True while an analysis runs.
    ''' </summary>
    Public Property Busy As Boolean

    ''' <summary>
    ''' Seconds spent and runs made, for the status window's average times.
    ''' </summary>
    Public Property TotalTimeSignals As Double
    Public Property NumRunsSignals As Integer
    Public Property TotalTimePatterns As Double
    Public Property NumRunsPatterns As Integer

    Private Sub NotifyVote(ByVal oAnalysis As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IOTAnalyzeNotify.NotifyVote
        RaiseEvent Voted(oAnalysis, nPeriodicity, nCompression)
    End Sub

    Private Sub NotifyChange(ByVal oAnalysis As IAnalyze, ByVal nMessage As IOTAnalyzeNotify.enuAnalysisChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IOTAnalyzeNotify.NotifyChange
        RaiseEvent Changed(oAnalysis, nMessage, nPeriodicity, nCompression)
    End Sub

    Private ReadOnly Property Name() As String Implements IOTAnalyzeNotify.Name
        Get
            Return "CAnalyzeServer"
        End Get
    End Property
End Class
