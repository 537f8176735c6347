Option Strict On
Option Explicit On

Imports System.Collections.Generic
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

    Private ReadOnly mcolAnalyses As New Dictionary(Of String, CAnalyze)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly mcolReferences As New Dictionary(Of CAnalyze, Integer)

    ''' <summary>
    ''' The analysis of a symbol, made at the first reference; oNotify is told of its votes and
    ''' changes until the reference is freed.
    ''' </summary>
    Public Function GetReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oNotify As IOTAnalyzeNotify) As CAnalyze
        Dim sKey As String = String.Join("|", sSymbol, sCountry, sExchange, CInt(nSymbolType).ToString)
        Dim oAnalyze As CAnalyze = Nothing
        SyncLock mcolAnalyses
            If Not mcolAnalyses.TryGetValue(sKey, oAnalyze) Then
                oAnalyze = New CAnalyze
                oAnalyze.Symbol = sSymbol
                oAnalyze.Country = sCountry
                oAnalyze.Exchange = sExchange
                oAnalyze.SymbolType = nSymbolType
                mcolAnalyses.Add(sKey, oAnalyze)
                mcolReferences.Add(oAnalyze, 0)
            End If
            mcolReferences(oAnalyze) += 1
        End SyncLock
        If Not oNotify Is Nothing Then oAnalyze.AddReference(oNotify)
        Return oAnalyze
    End Function

    ''' <summary>
    ''' Frees a reference; the last one disposes of the analysis.
    ''' </summary>
    Public Sub FreeReference(ByVal oAnalyze As CAnalyze, ByVal oNotify As IOTAnalyzeNotify)
        If Not oNotify Is Nothing Then oAnalyze.FreeReference(oNotify)
        SyncLock mcolAnalyses
            If Not mcolReferences.ContainsKey(oAnalyze) Then Exit Sub
            mcolReferences(oAnalyze) -= 1
            If mcolReferences(oAnalyze) > 0 Then Exit Sub
            mcolReferences.Remove(oAnalyze)
            mcolAnalyses.Remove(String.Join("|", oAnalyze.Symbol, oAnalyze.Country, oAnalyze.Exchange, CInt(oAnalyze.SymbolType).ToString))
        End SyncLock
        oAnalyze.Dispose()
    End Sub

    ''' <summary>
    ''' Puts every symbol's geometry back to its defaults (View > Reset).
    ''' </summary>
    Public Sub ResetGeometry()
        SyncLock mcolAnalyses
            For Each oAnalyze As CAnalyze In mcolAnalyses.Values
                oAnalyze.Geometry.ResetAllGeometry()
            Next
        End SyncLock
    End Sub

End Class
