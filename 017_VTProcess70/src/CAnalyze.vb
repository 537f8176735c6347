' Serves one symbol's analysis state through IAnalyze. Private fields back the identification
' properties, and the records in matPCS, one per periodicity and compression, hold voting signals,
' pattern info, per-strategy setup text and forward-test dates. Nearly every member first turns a
' periodicity and compression into a record index with PCRecord or FindPCIndex, and returns a
' neutral default when that index is negative. GetSignalInfo merges the voted signal list with
' strategy statistics for the last and previous bars, and CurrentSignal reuses it. Setup text
' carries a Dirty flag that SetSetupData raises only when the text really changes.
' IOTAnalyzeNotify listeners are kept in mcolNotify until Dispose drops them.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTGraphs70
Imports VTUtility70
Imports VTPatternEngine70
Imports VTVotingEngine70

<ComClass("2EDB0078-9767-4C0F-B73D-36F369C652F3", "5730B8E4-EF05-4133-A480-43E10C3F988A")>
Partial Public Class CAnalyze
    Implements IOTDataNotify
    Implements IAnalyze
    Implements IDisposable

#Region "IDisposable Interface"
    ''' <summary>
    ''' Teardown for IDisposable: runs Destroy, then clears the notify list, the indicator
    ''' collection object and the symbol object so nothing held here keeps them reachable.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dim sNativeInfo As String = String.Empty
        Try
            ' Destroy runs before the fields below are cleared, so they are still set while it
            ' executes.
            Call Destroy()

            ' break the circular reference to cause the object to destruct.
            mcolNotify = Nothing

            ' Cleared after Destroy; code in this class that reads it later will see Nothing.
            moIndicatorColObjects = Nothing

            moSymbol = Nothing

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' The Catch applies only when FilterNativeException returns True for the current
            ' exception, and any other exception propagates to the caller. The log text adds
            ' whatever sNativeInfo holds after the filter ran.
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub


#End Region

    ''' <summary>
    ''' Read-only IAnalyze view of msSymbol. If the filter catches an error, the getter returns
    ''' Nothing because the property-name variable was never assigned.
    ''' </summary>
    Public ReadOnly Property IAnalyze_Symbol() As String Implements IAnalyze.Symbol
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                '****************************************************************************************
                'Start of Function Code
                '****************************************************************************************
                IAnalyze_Symbol = msSymbol

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Read-only IAnalyze view of msCountry, using the same log-and-return-default pattern as the
    ''' symbol getter.
    ''' </summary>
    Public ReadOnly Property IAnalyze_Country() As String Implements IAnalyze.Country
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                '****************************************************************************************
                'Start of Function Code
                '****************************************************************************************
                IAnalyze_Country = msCountry

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Read-only IAnalyze view of msExchange.
    ''' </summary>
    Public ReadOnly Property IAnalyze_Exchange() As String Implements IAnalyze.Exchange
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                '****************************************************************************************
                'Start of Function Code
                '****************************************************************************************
                IAnalyze_Exchange = msExchange

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Read-only IAnalyze view of mnSymbolType. A caught error yields the enum's zero value.
    ''' </summary>
    Public ReadOnly Property IAnalyze_SymbolType() As enuSymbolType Implements IAnalyze.SymbolType
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                '****************************************************************************************
                'Start of Function Code
                '****************************************************************************************
                IAnalyze_SymbolType = mnSymbolType

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Reports mbBacktestOutOfDate unchanged. This class only reads the flag here and never sets
    ''' it.
    ''' </summary>
    Public ReadOnly Property IAnalyze_BacktestOutOfDate As Boolean Implements IAnalyze.BacktestOutOfDate
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                '****************************************************************************************
                'Start of Function Code
                '****************************************************************************************
                IAnalyze_BacktestOutOfDate = mbBacktestOutOfDate

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    '***********************************************************************************************
    '   improves performance of watchlist
    '***********************************************************************************************
    Public Sub GetSignalInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                             ByRef lSignalCurrent As Integer, ByRef nCurrentAdv As Short, _
                             ByRef lSignalPreviousBar As Integer, ByRef nPreviousAdv As Short, _
                            ByRef nSignalCurrentOP As Integer, ByRef nSignalPreviousOP As Integer, _
                            ByRef sStrategy As String) Implements IAnalyze.GetSignalInfo
        ' Filled by FilterNativeException when the Catch filter runs; it is empty unless an
        ' exception occurs.
        Dim sNativeInfo As String = String.Empty

        Dim lSignals() As Integer
        Dim stats As TSTATS
        Dim pc As Integer
        Dim oData As INSDP
        Dim nNumSignals As Integer
        Dim oSignals As INSVotingSignals
        Dim oStrategySignals As INSVotingSignals

        Try
            '****************************************************************************************
            'Start of Function Code
            '****************************************************************************************

            'default values when there is no current signal
            lSignals = Nothing
            ' These defaults are what the caller receives on every early exit below;
            ' nSignalCurrentOP and nSignalPreviousOP are reset here as well.
            nSignalCurrentOP = 0
            nSignalPreviousOP = 0
            nNumSignals = 0
            lSignalCurrent = 0
            lSignalPreviousBar = 0
            nCurrentAdv = 0                             '1,2,3,4,5 advisor for current pattern id
            nPreviousAdv = 0                            '
            sStrategy = ""

            ' The False argument is passed to PCRecord with every lookup in this class. A negative
            ' result means no record exists for this periodicity and compression, so the defaults
            ' above are returned.
            pc = PCRecord(nPeriodicity, nCompression, False)
            If pc < 0 Then Exit Sub     'nothing to process

            oSignals = matPCS(pc).oSignals
            If oSignals Is Nothing Then Exit Sub

            ' Only the goVote.BestStrategy signal set is examined; a strategy chosen elsewhere
            ' does not change what a watchlist row shows.
            oStrategySignals = oSignals.GetSignals(goVote.BestStrategy)        'As of 7.1.x the voting engine is fixed dispply all patterns
            If oStrategySignals Is Nothing Then Exit Sub

            ' VotedStatistics fills stats. Its sStrategy, sig, sigOP and adv fields give the
            ' current-bar values when the signal list is empty.
            Call oStrategySignals.VotedStatistics(nPeriodicity, nCompression, stats)
            sStrategy = stats.sStrategy

            ' A strategy name the voting engine has not loaded is passed through
            ' CUtility.CleanStrategyNameEx before it is returned, and the cleaned name is also
            ' what the "All Strategies" test below sees.
            If goVote.StrategyLoaded(sStrategy) = False Then
                sStrategy = CUtility.CleanStrategyNameEx(sStrategy)
            End If

            ' VotedSignals returns the count and fills lSignals. The last element is the current
            ' bar and the one before it is the previous bar. Example: with 7 signals, indexes 6
            ' and 5 are used.
            nNumSignals = oSignals.VotedSignals(nPeriodicity, nCompression, lSignals, Nothing, Nothing, Nothing)

            If nNumSignals > 0 Then
                ' The True argument marks this as the current-bar conversion; the previous-bar
                ' call below passes False.
                lSignalCurrent = ConvertSignalToSignalEnum(lSignals(nNumSignals - 1), True)
            Else
                ' Fallback when no voted signals exist: novs_none becomes 0 so callers can test
                ' for zero. IIf returns Object, and the assignment to Integer compiles only
                ' because Option Strict is Off.
                lSignalCurrent = IIf(stats.sig = enuVotingSignals.novs_none, 0, stats.sig)
            End If
            nSignalCurrentOP = IIf(stats.sigOP = enuVotingSignals.novs_none, 0, stats.sigOP)


            ' Current-bar fields are copied out of stats here because stats is passed to
            ' SignalStatistics next, and the previous-bar values are read back from the same
            ' variable.
            nCurrentAdv = stats.adv

            'load previous bar
            oData = moData.DP(nPeriodicity, nCompression)
            ' A previous bar needs at least two records. Example: NumRec = 5 means Date(3) is the
            ' previous bar, because Date(4) is the last one. With one record, the previous-bar
            ' outputs keep their zero defaults.
            If oData.NumRec > 1 Then
                ' The last argument is True only when the strategy name equals "All Strategies",
                ' compared without regard to case.
                oStrategySignals.SignalStatistics(oData, nPeriodicity, nCompression, oData.Date(oData.NumRec - 2), _
                                                  IIf(StrComp(sStrategy, "All Strategies", vbTextCompare) = 0, True, False), stats)
                If nNumSignals > 1 Then
                    ' Uses the second-to-last voted signal when there are at least two. Otherwise
                    ' it falls back to the statistics just computed for the previous bar's date.
                    lSignalPreviousBar = ConvertSignalToSignalEnum(lSignals(nNumSignals - 2), False)
                Else
                    lSignalPreviousBar = IIf(stats.sig = enuVotingSignals.novs_none, 0, stats.sig)
                End If

                nSignalPreviousOP = IIf(stats.sigOP = enuVotingSignals.novs_none, 0, stats.sigOP)
                nPreviousAdv = stats.adv
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' A caught error leaves whichever outputs were assigned before the failure, and the
            ' rest keep the defaults set at the top.
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub



    '************************************************************************************************
    'Description:   returns current Signal

#Region "IAnalyze Interface"
    ''' <summary>
    ''' Wraps GetSignalInfo and keeps only lSignalCurrent. The literal arguments go to ByRef
    ''' parameters as temporaries, so the other results are discarded. The method is Private and is
    ''' reachable only through IAnalyze.
    ''' </summary>
    Private Function CurrentSignal(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer Implements IAnalyze.CurrentSignal
        Dim lSignal As Integer

        GetSignalInfo(nPeriodicity, nCompression, lSignal, 0, 0, 0, 0, 0, "")
        Return lSignal

    End Function


    ''' <summary>
    ''' Returns the pattern collection of the last entry in aoPatternsInfo for this periodicity and
    ''' compression. This method looks up the record with FindPCIndex, not PCRecord.
    ''' </summary>
    Private Sub GetPatternInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tPatternInfo() As TypePatternInfo) Implements IAnalyze.GetPatternInfo
        Dim nIndex As Integer

        nIndex = FindPCIndex(nPeriodicity, nCompression)
        ' With no matching record, tPatternInfo is left untouched, so the caller keeps whatever
        ' array it passed in.
        If nIndex < 0 Then Exit Sub


        ' A missing or empty pattern list returns Nothing instead of indexing element -1.
        If matPCS(nIndex).aoPatternsInfo Is Nothing OrElse matPCS(nIndex).aoPatternsInfo.Length = 0 Then
            tPatternInfo = Nothing
        Else
            tPatternInfo = matPCS(nIndex).aoPatternsInfo(matPCS(nIndex).aoPatternsInfo.Length - 1).GetPatternCollection
        End If

    End Sub

#End Region

#Region "IOTDataNotify Interface"
    ''' <summary>
    ''' Label reported to the data notifier. It combines a fixed prefix with the current symbol, so
    ''' it changes if Symbol is reassigned.
    ''' </summary>
    Private ReadOnly Property Name() As String Implements IOTDataNotify.Name
        Get
            Name = "CAnalysis: " & msSymbol
        End Get
    End Property

    ''' <summary>
    ''' Always False: this object reports itself as not being a chart.
    ''' </summary>
    Private ReadOnly Property IsChart() As Boolean Implements IOTDataNotify.IsChart
        Get
            IsChart = False
        End Get
    End Property


    ''' <summary>
    ''' Empty handler, so tick notifications have no effect on this object.
    ''' </summary>
    Private Sub NotifyTick(ByVal oData As IOTRTData, ByVal bTrade As Boolean, ByVal bLastTick As Boolean) Implements IOTDataNotify.NotifyTick

    End Sub

    ''' <summary>
    ''' Empty handler, so bar notifications do not trigger any recalculation here.
    ''' </summary>
    Private Sub NotifyBars(ByVal oData As IOTRTData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumBars As Integer) Implements IOTDataNotify.NotifyBars
    End Sub

    ''' <summary>
    ''' Empty handler, so data-change messages are accepted and ignored.
    ''' </summary>
    Private Sub NotifyChange(ByVal oData As IOTRTData, ByVal nMessage As enuDataChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IOTDataNotify.NotifyChange
    End Sub

#End Region


#Region "IAnalyzeSharedProperties"
    ''' <summary>
    ''' Read-write symbol backing msSymbol. The getter uses the log-and-default pattern, and the
    ''' setter stores the value without a Try.
    ''' </summary>
    Property Symbol() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                '****************************************************************************************
                'Start of Function Code
                '****************************************************************************************
                Symbol = msSymbol

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal sSymbol As String)
            ' No validation: an empty or Nothing symbol is stored as given and later shows up in
            ' Name.
            msSymbol = sSymbol
        End Set
    End Property

    ''' <summary>
    ''' Read-write country backing msCountry, which is also returned by IAnalyze_Country.
    ''' </summary>
    Property Country() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                '****************************************************************************************
                'Start of Function Code
                '****************************************************************************************
                Country = msCountry

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal sCountry As String)
            msCountry = sCountry
        End Set
    End Property

    ''' <summary>
    ''' Read-write exchange backing msExchange, which is also returned by IAnalyze_Exchange.
    ''' </summary>
    Property Exchange() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                '****************************************************************************************
                'Start of Function Code
                '****************************************************************************************
                Exchange = msExchange

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal sExchange As String)
            msExchange = sExchange
        End Set
    End Property

    ''' <summary>
    ''' Read-write symbol type backing mnSymbolType, which is also returned by IAnalyze_SymbolType.
    ''' </summary>
    Property SymbolType() As enuSymbolType
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                '****************************************************************************************
                'Start of Function Code
                '****************************************************************************************
                SymbolType = mnSymbolType

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nSymbolType As enuSymbolType)
            mnSymbolType = nSymbolType
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing for every strategy name. Per-strategy signal sets are available through
    ''' SignalsPC.
    ''' </summary>
    ReadOnly Property Signals(ByVal sStrategy As String) As SortedList Implements IAnalyze.Signals
        Get
            Signals = Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns the whole signal set for the periodicity and compression when sStrategy is empty, or
    ''' the subset from GetStrategySignals otherwise. It returns Nothing when there is no record or
    ''' no signal set.
    ''' </summary>
    ReadOnly Property SignalsPC(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSVotingSignals Implements IAnalyze.SignalsPC
        Get
            Dim nPC As Integer
            Dim sNativeInfo As String = String.Empty
            Try
                '****************************************************************************************
                'Start of Function Code
                '****************************************************************************************
                nPC = PCRecord(nPeriodicity, nCompression, False)
                If nPC < 0 Then
                    SignalsPC = Nothing
                    Exit Property
                End If

                ' Len returns 0 for Nothing as well as for an empty string, so a Nothing strategy
                ' also selects the full signal set.
                If Len(sStrategy) = 0 Then
                    SignalsPC = matPCS(nPC).oSignals
                Else
                    If matPCS(nPC).oSignals IsNot Nothing Then
                        SignalsPC = matPCS(nPC).oSignals.GetStrategySignals(sStrategy)
                    Else
                        SignalsPC = Nothing
                    End If
                End If

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Per-strategy unsaved-changes flag for one periodicity and compression. The getter reports
    ''' False when either the record or the strategy entry is missing, so "unknown" and "clean" look
    ''' the same.
    ''' </summary>
    Property DirtySetup(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean Implements IAnalyze.DirtySetup
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Dim tSetupData As CSetupData
                Dim pc As Integer

                '****************************************************************************************
                'Start of Function Code
                '****************************************************************************************
                pc = PCRecord(nPeriodicity, nCompression, False)
                If pc < 0 Then
                    DirtySetup = False
                    Exit Property
                End If

                ' TryGetValue avoids an exception for strategies that have never had setup data
                ' stored.
                If matPCS(pc).colSetupData.TryGetValue(sStrategy, tSetupData) = False Then
                    DirtySetup = False
                Else
                    DirtySetup = tSetupData.Dirty
                End If

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Dim tSetupData As CSetupData
            Dim pc As Integer

            ' Unlike the getter, the setter has no Try, so any exception here reaches the caller.
            pc = PCRecord(nPeriodicity, nCompression, False)

            'do not set if does not exist; Dirty only exists in memory
            If pc < 0 Then
                Exit Property
            End If

            ' Setting the flag on an unknown strategy creates an empty CSetupData entry, so later
            ' SetupData reads find an entry for it.
            If matPCS(pc).colSetupData.TryGetValue(sStrategy, tSetupData) = False Then
                tSetupData = New CSetupData(sStrategy)
                matPCS(pc).colSetupData.Add(sStrategy, tSetupData)
            End If

            tSetupData.Dirty = Value

        End Set
    End Property

    ''' <summary>
    ''' Returns the stored setup text for the strategy, or an empty string when the record or
    ''' strategy entry is missing. An empty string is therefore also what a missing setup looks
    ''' like.
    ''' </summary>
    ReadOnly Property SetupData(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, _
                        ByVal nCompression As Short) As String Implements IAnalyze.SetupData
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Dim tSetupData As CSetupData
                Dim pc As Integer

                '****************************************************************************************
                'Start of Function Code
                '****************************************************************************************
                pc = PCRecord(nPeriodicity, nCompression, False)
                If pc < 0 Then
                    SetupData = ""
                    Exit Property
                End If

                If matPCS(pc).colSetupData.TryGetValue(sStrategy, tSetupData) = False Then
                    SetupData = ""
                Else
                    SetupData = tSetupData.Data
                End If

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    '******************************************************************************
    'Description: set SetupData; existing setups are marked dirty allowing the
    '               user to know a save is required.
    '
    'Parameters: sSetupData - String containing Setups
    'Returns: True if Setup data is different
    '******************************************************************************
    Function SetSetupData(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                            ByVal sSetupData As String) As Boolean Implements IAnalyze.SetSetupData
        ' Returns False for a missing record, an unchanged text, or a caught error, so only a real
        ' change yields True.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim tSetupData As CSetupData
            Dim pc As Integer

            '****************************************************************************************
            'Start of Function Code
            '****************************************************************************************
            pc = PCRecord(nPeriodicity, nCompression, False)
            If pc < 0 Then
                SetSetupData = False
                Exit Function
            End If

            ' A strategy seen for the first time gets a new entry keyed by its name, so later
            ' calls with the same name update that entry instead of adding a duplicate.
            If matPCS(pc).colSetupData.TryGetValue(sStrategy, tSetupData) = False Then
                tSetupData = New CSetupData(sStrategy)
                matPCS(pc).colSetupData.Add(sStrategy, tSetupData)
            End If

            ' Compares old and new text before overwriting. Example: stored "A" and new "A" gives
            ' False, while new "B" gives True. Writing identical text therefore also clears a
            ' Dirty flag set earlier.
            tSetupData.Dirty = tSetupData.Data <> sSetupData
            tSetupData.Data = sSetupData

            SetSetupData = tSetupData.Dirty 'Setup Data changed

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Read-only copy of mnMinPeriodicity; nothing in this class assigns it.
    ''' </summary>
    ReadOnly Property MinPeriodicity() As enuPeriodicity
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                '****************************************************************************************
                'Start of Function Code
                '****************************************************************************************
                MinPeriodicity = mnMinPeriodicity

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Read-only copy of mnMinCompression, the companion value to MinPeriodicity.
    ''' </summary>
    ReadOnly Property MinCompression() As Short
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                '****************************************************************************************
                'Start of Function Code
                '****************************************************************************************
                MinCompression = mnMinCompression

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property


    '************************************************************************************************
    '   Provides day date of analysis for VTS or VTC
    '************************************************************************************************
    Property MarketDate() As Date Implements IAnalyze.MarketDate
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                '****************************************************************************************
                'Start of Function Code
                '****************************************************************************************
                MarketDate = mdMarketDate

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal dDate As Date)
            mdMarketDate = dDate
        End Set
    End Property

    ''' <summary>
    ''' Read-only copy of mdDateBTEnd, the end date of the backtest.
    ''' </summary>
    ReadOnly Property BacktestEndDate() As Date Implements IAnalyze.BacktestEndDate
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                '****************************************************************************************
                'Start of Function Code
                '****************************************************************************************
                BacktestEndDate = mdDateBTEnd

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

    End Property

    ' return Dates for PC
    ReadOnly Property ForwardTestStart(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date Implements IAnalyze.ForwardTestStart
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Dim nPC As Integer

                nPC = PCRecord(nPeriodicity, nCompression, False)
                If nPC < 0 Then
                    ' Fallback for a missing record; ForwardTestEnd uses the same literal, so
                    ' callers see an identical start and end.
                    ForwardTestStart = #1/1/1998#
                    Exit Property
                End If

                ForwardTestStart = matPCS(nPC).dForwardTestStart

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Forward-test end date of the record for this periodicity and compression, with the same
    ''' fallback as ForwardTestStart.
    ''' </summary>
    ReadOnly Property ForwardTestEnd(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date Implements IAnalyze.ForwardTestEnd
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Dim nPC As Integer

                nPC = PCRecord(nPeriodicity, nCompression, False)
                If nPC < 0 Then
                    ForwardTestEnd = #1/1/1998#
                    Exit Property
                End If

                ForwardTestEnd = matPCS(nPC).dForwardTestEnd

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Registers a listener in mcolNotify. No duplicate check is made, so adding the same object
    ''' twice stores it twice.
    ''' </summary>
    Public Sub AddReference(ByVal oNotify As IOTAnalyzeNotify)
        Dim sNativeInfo As String = String.Empty
        Try
            mcolNotify.Add(oNotify)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the first entry that is the same object as oNotify, by reference. A listener added
    ''' twice needs two calls, and an unknown listener is ignored.
    ''' </summary>
    Public Sub FreeReference(ByVal oNotify As IOTAnalyzeNotify)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim nIndex As Integer

            ' Indexes run from 1, matching the collection's 1-based indexing used in the loop
            ' body.
            For nIndex = 1 To mcolNotify.Count
                If mcolNotify(nIndex) Is oNotify Then
                    ' The loop's upper bound was fixed when the For began, so the method exits
                    ' right after Remove instead of continuing over shifted indexes past the new
                    ' end.
                    mcolNotify.Remove(nIndex)
                    Exit Sub
                End If
            Next

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

#End Region

End Class
