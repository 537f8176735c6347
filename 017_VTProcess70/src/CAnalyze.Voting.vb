Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70
Imports VTVotingEngine70
Imports VTPatternEngine70
Imports FenreTec.modNSDataMain
Imports VTVBA70

Partial Public Class CAnalyze
       Implements IOTDataNotify, IAnalyze, IDisposable

       Partial Private Class CSetupData
           ''' <summary>
           ''' Setup data starts as "(Not Set)" and not dirty.
           ''' </summary>
           Public Sub New(ByVal sStrategy As String)
               Strategy = sStrategy
               Data = "(Not Set)"
               Dirty = False
           End Sub
       End Class

       ''' <summary>
       ''' Runs analysis for one periodicity/compression on a copy of its data package, then
       ''' refreshes the geometry and notifies clients. Busy is true while this runs.
       ''' </summary>
       Private Sub DoVote(ByVal oVote As CStrategyManager, ByVal oGeometry As CGeometry, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nPatternPower As enuPatternPower, ByVal bRunStrategies As Boolean, ByVal bRunPatterns As Boolean, ByVal bUseOffset As Boolean, ByVal dOffset As Date, ByVal bUpdateOnly As Boolean, _
                          ByVal tSettings As TypeAnalyzeSettings, _
                          ByVal nMinPeriodicity As enuPeriodicity, _
                          ByVal nMinCompression As Short, ByVal sProfileName As String)

           ' These exits happen before Busy is set, so they leave it unchanged.
           If moData Is Nothing Then Return
           If goAnalyzeServer.Analyze = False Or goAnalyzeServer.AnalyzeDisabled = True Then Exit Sub

           Dim oDPTemp As CDP = Nothing

           Try
               goAnalyzeServer.Busy = True

               'get copy of requested datapackage
               Dim oDPMain As CDP

               oDPMain = CType(moData.DP(nPeriodicity, nCompression), CDP)

               ' Analysis works on a copy of the data package, which is disposed when this
               ' sub ends.
               oDPTemp = CType(oDPMain.Copy, CDP)

               'if we are using offset then don't check for recent bar because when running analyze
               '   with this option we can be just running analyze so far back in time that the recent
               '   bar check will always stop analyze from running.
               If bUseOffset = False Then
                   'if not recent then bail here
                   If RecentBar(oDPTemp) = False Then
                       'don't waste time if no data!
                       Exit Sub
                   End If
               End If

               ' This stays False in update-only mode, so only bUpdateOnly lets the geometry
               ' refresh without a fresh analysis.
               Dim bRunAnalysis As Boolean
               If bUpdateOnly = False Then
                   'only if current....
                   'try to run analyze as needed...
                   bRunAnalysis = RunAnalysisAsNeeded(oVote, oDPTemp, nPeriodicity, nCompression, bRunStrategies, bRunPatterns, tSettings, nMinPeriodicity, nMinCompression, sProfileName)
               End If

               'do revote for geometry
               If (bRunAnalysis AndAlso (bRunPatterns OrElse bRunStrategies)) OrElse _
                   bUpdateOnly Then
                   ' This runs when an analysis actually ran with strategies or patterns enabled,
                   ' or when only an update is requested.
                   UpdateGeometrySignal(oVote, oDPTemp, oGeometry, nPeriodicity, nCompression, nPatternPower, bUseOffset, dOffset, False, bRunStrategies, bRunPatterns)
                   NotifyClientsPC(nPeriodicity, nCompression)
               End If

           Finally
               'clean up temp DP
               If oDPTemp IsNot Nothing Then
                   oDPTemp.Dispose()
               End If

               'not busy anymore...
               If Not goAnalyzeServer Is Nothing Then
                   ' Busy is reset even after an early exit from the try block.
                   goAnalyzeServer.Busy = False
               End If
           End Try

       End Sub

       ''' <summary>
       ''' Sets the geometry's signal, strategy name and pattern data for the bar at lRecNum (the
       ''' last bar or the offset bar). Whatever could not be shown as current is cleared at the
       ''' end.
       ''' </summary>
       Private Sub UpdateGeometrySignal(ByVal oVote As CStrategyManager, ByVal oDP As INSDP, ByVal oGeometry As CGeometry, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nPatternPower As enuPatternPower, ByVal bUseOffset As Boolean, ByVal dOffset As Date, ByVal bRefreshPatterns As Boolean, ByVal bRunStrategy As Boolean, ByVal bRunPattern As Boolean)

           Dim nPCIndex As Integer
           Dim lRecNum As Integer
           Dim lProcessFromRec As Integer

           Dim i As Integer
           Dim nIndex As Integer

           Dim lDateArray() As Integer = Nothing
           Dim lSignalArray() As Integer = Nothing
           Dim nStrategyTypes() As Short = Nothing
           Dim sSources() As String = Nothing
           Dim oOrderArray() As COrderStrategy = Nothing

           Dim bClear As Boolean
           Dim bClearPattern As Boolean
           Dim oSigs As INSVotingSignals
           Dim bIntraBarConfirm As Boolean

           Dim nSignalCount As Integer
           Dim nSignal As Integer
           Dim sSources1 As String

           If oGeometry Is Nothing Then Exit Sub

           'make sure the requested plot PC is the same as the transform PC
           If nPeriodicity <> goTransform.Periodicity Or nCompression <> goTransform.Compression Then Exit Sub

           'initialize some stuff
           nPCIndex = FindPCIndex(nPeriodicity, nCompression)
           ' Both start as "clear". They are set to False only when a current signal or pattern
           ' is actually written.
           bClear = True
           bClearPattern = True
           'we are assuming that we will clear the pattern...
           '   ...if it turns out the pattern data is still good then
           '   ...bClearPattern will be set to false.

           'if we have a valid periodicity
           If bRunStrategy = True Then
               ' -1 means this periodicity/compression is not tracked. With no records there is
               ' nothing to vote on.
               If nPCIndex <> -1 And oDP.NumRec > 0 Then
                   ' This is also used by the pattern block below. It stays the last record
                   ' unless the offset branch replaces it.
                   lRecNum = oDP.NumRec - 1

                   If matPCS(nPCIndex).oSignals IsNot Nothing Then

                       oSigs = matPCS(nPCIndex).oSignals.GetSignals(oVote.BestStrategy)

                       'does this symbol signal exist? (it may not if it is not yet optimized!)
                       If oSigs Is Nothing Then
                           ' There are no signals yet for the best strategy, so none is shown.
                           oGeometry.SetSignalData(0, 0)
                       Else
                           Dim tSS As TSTATS
                           oSigs.VotedStatistics(nPeriodicity, nCompression, tSS)

                           nSignalCount = oSigs.VotedSignals(nPeriodicity, nCompression, lSignalArray, lDateArray, nStrategyTypes, nStrategyTypes)

                           oSigs.GetOrders(nPeriodicity, nCompression, oOrderArray)

                           oSigs.VotedSignalsSource(nPeriodicity, nCompression, sSources)

                           If oOrderArray IsNot Nothing AndAlso oOrderArray.Length > 0 Then
                               ' Bars since the last order's entry record. Example: 500 records
                               ' with the last entry on record 490 gives 9. With no orders it is
                               ' -1.
                               oGeometry.Bars = oDP.NumRec - 1 - oOrderArray(oOrderArray.Length - 1).nSigEntryRec
                           Else
                               oGeometry.Bars = -1
                           End If

                           If bUseOffset = True Then
                               lRecNum = oDP.FindRecordByDate(dOffset)
                               ' The result is the index of the signal on lRecNum, or else of the
                               ' last signal before it. It is -1 when lRecNum is before the first
                               ' signal or after the last one.
                               nIndex = FindRecordInSignalArray(lRecNum, lDateArray)
                           Else
                               nIndex = nSignalCount - 1
                           End If

                           'preset
                           oGeometry.StrategyName = ""

                           If nIndex >= 0 Then
                               ' Only the newest signal decides whether anything is shown: it
                               ' must fall on or after lRecNum. Without an offset, lRecNum is the
                               ' last record, so a signal shows only when the newest signal sits
                               ' on the current bar.
                               If lDateArray(nSignalCount - 1) >= lRecNum Then
                                   'assume bar not confirmed
                                   bIntraBarConfirm = (lDateArray(nIndex) = (oDP.NumRec - 1))

                                   'force bar confirm for offset...this is not really accurate, but
                                   '   . . . we can't really know here!  But it doesn't matter because
                                   '   . . . we know for a fact ANY previous bars are confirmed so we
                                   '   . . . just look BACK one bar
                                   If bUseOffset = True Then

                                       ' With an offset, the bar is treated as intrabar only when
                                       ' the signal falls exactly on the offset record.
                                       bIntraBarConfirm = TIIf(lDateArray(nIndex) = lRecNum, True, False)

                                       ' With an offset, the signal is always converted as
                                       ' confirmed.
                                       nSignal = ConvertSignalToSignalEnum(lSignalArray(nIndex), True)
                                       'spit out source? use best strategy?
                                       If sSources IsNot Nothing AndAlso sSources.Length > 0 Then
                                           ' Sources are indexed in step with the signal and date
                                           ' arrays.
                                           sSources1 = sSources(nIndex)
                                       Else
                                           sSources1 = tSS.sStrategy
                                       End If
                                   Else
                                       nSignal = ConvertSignalToSignalEnum(lSignalArray(nIndex), bIntraBarConfirm)
                                       sSources1 = tSS.sStrategy
                                   End If

                                   If bIntraBarConfirm Then
                                       'if intrabar and the current signal is "none" then clear it
                                       If nSignal = enuSignals.enuSignalsNone Then

                                           'if we did not cut any corners BUT we get a none as the last signal then we MUST change our intrabar! (normally happens at cross from trend latch to contrary trend)
                                           If nIndex >= 2 Then
                                               'make *sure* we get the correct signal from the previous reinforced bar! (should be an internal only fix and NOT effect client NON-intrabar bar alignment!)
                                               nSignal = ConvertSignalToSignalEnum(lSignalArray(nIndex - 1), False)

                                               'if there are reinforcement bits set in this non-intrabar then. . .
                                               If (lSignalArray(nIndex - 2) And enuSignals.enuSignalsReinforcing) = enuSignals.enuSignalsReinforcingLong Or _
                                                   (lSignalArray(nIndex - 2) And enuSignals.enuSignalsLatch) = enuSignals.enuSignalsLatchLong Or _
                                                   (lSignalArray(nIndex - 2) And enuSignals.enuSignalsTrend) = enuSignals.enuSignalsTrendLong Then
                                                   nSignal = enuSignals.enuSignalsCounterTrendLong

                                                   'if there are reinforcement bits set in this non-intrabar then. . .
                                               ElseIf (lSignalArray(nIndex - 2) And enuSignals.enuSignalsReinforcing) = enuSignals.enuSignalsReinforcingShort Or _
                                                       (lSignalArray(nIndex - 2) And enuSignals.enuSignalsLatch) = enuSignals.enuSignalsLatchShort Or _
                                                       (lSignalArray(nIndex - 2) And enuSignals.enuSignalsTrend) = enuSignals.enuSignalsTrendShort Then
                                                   nSignal = enuSignals.enuSignalsCounterTrendShort
                                               End If
                                           End If
                                       End If 'if signal is none
                                   ElseIf nSignal = enuSignals.enuSignalsExit And lRecNum > lDateArray(nIndex) Then
                                       nSignal = enuSignals.enuSignalsNone
                                   Else
                                       ' Signals on a bar before lRecNum (only possible with an
                                       ' offset) that carry trend or reinforcement bits are shown
                                       ' as counter-trend rather than plain buy or sell.
                                       Dim bPastSignal As Boolean = lRecNum > lDateArray(nIndex)
                                       If bPastSignal And Not ((lSignalArray(nIndex) And enuSignals.enuSignalsTrend) = 0 AndAlso (lSignalArray(nIndex) And enuSignals.enuSignalsReinforcing) = 0) Then
                                           If nSignal = enuSignals.enuSignalsLong Then
                                               nSignal = enuSignals.enuSignalsCounterTrendLong
                                           ElseIf nSignal = enuSignals.enuSignalsShort Then
                                               nSignal = enuSignals.enuSignalsCounterTrendShort
                                           End If
                                       End If

                                       ' Latch signals become counter-trend unless reinforced
                                       ' signals are shown and the signal is on the lRecNum bar
                                       ' itself.
                                       If Not mbShowReinforcedSignals Or lRecNum > lDateArray(nIndex) Then
                                           If (nSignal And enuSignals.enuSignalsLatch) = enuSignals.enuSignalsLatchLong Then
                                               nSignal = enuSignals.enuSignalsCounterTrendLong
                                           ElseIf (nSignal And enuSignals.enuSignalsLatch) = enuSignals.enuSignalsLatchShort Then
                                               nSignal = enuSignals.enuSignalsCounterTrendShort
                                           End If
                                       End If
                                   End If

                                   oGeometry.SetSignalData(nSignal, 0)
                                   oGeometry.StrategyName = sSources1

                                   bClear = False
                               End If
                           End If

                       End If
                   End If

                   'If we *KNOW* that our pattern is good then leave it alone
                   If bRunPattern AndAlso goPatternMgr.PatternsEnabled And matPCS(nPCIndex).bPatternsInfoValid Then
                       ' lRecNum must lie inside the stored pattern array before indexing.
                       If lRecNum > -1 And lRecNum <= UBound(matPCS(nPCIndex).aoPatternsInfo) Then
                           oGeometry.PatternData = matPCS(nPCIndex).aoPatternsInfo(lRecNum)

                           If Not (oGeometry.PatternData Is Nothing) Then
                               'set for clear
                               bClearPattern = False

                               'if modification of data
                               If bUseOffset = True Or bRefreshPatterns = True Then
                                   ' The stored pattern info reflects the latest bar, so it is
                                   ' recomputed for an offset or a refresh.
                                   goPatternMgr.GetFinalPatterns(oDP, oGeometry.PatternData, lRecNum)
                               End If

                               'now see if we want to show patterns...if not then clear
                               If goPatternMgr.PatternVisibility = CPatternPlotManager.enuPatternVisibility.PCV_RightEdge And goPatternMgr.RightEdge <= oDP.NumRec Then
                                   ' Start of the right-edge window. Example: RightEdge 20 and
                                   ' lRecNum 499 give 480, and the pattern is cleared if its
                                   ' final date is before the date of record 480.
                                   lProcessFromRec = lRecNum - goPatternMgr.RightEdge + 1
                                   If lProcessFromRec >= 0 AndAlso lProcessFromRec < oDP.NumRec Then
                                       If oGeometry.PatternData.FinalDate(nPatternPower) < oDP.Date(lProcessFromRec) Then
                                           bClearPattern = True
                                       End If

                                   Else
                                       bClearPattern = True
                                   End If
                               End If
                           End If
                       End If
                   End If
               End If 'lPCIndex <> -1 (ok)
           End If

           If goGlobals.SetupColumnPresent Then
               ' With an offset, only the transform's PC is recalculated. The other PCs would
               ' take data from the current bar rather than the offset.
               If bUseOffset Then
                   'below should guarantee all setup data out does not come from wrong symbol due to pendingchange offset... 
                   CalculateSetupColumn(moData, goTransform.Periodicity, goTransform.Compression, False)
               Else
                   For i = 0 To mnPCCount - 1
                       CalculateSetupColumn(moData, matPCS(i).nPeriodicity, matPCS(i).nCompression, True)
                   Next
               End If
           End If

           'if we should do the clear because it finds it is no longer <repeat from above> (current)
           If bClear Then
               oGeometry.SetSignalData(0, 0)
               oGeometry.StrategyName = "" 'nothing
           End If

           'if we should clear the PATTERN because it finds it is no longer <repeat from above> (current)
           If bClearPattern Then
               oGeometry.PatternData = Nothing
           End If

       End Sub

       ''' <summary>
       ''' The array is scanned in order and assumed ascending. Example: with anRec {10, 25, 40},
       ''' 25 gives 1, 30 gives 1, and both 5 and 50 give -1. An empty array gives -1.
       ''' </summary>
       Private Function FindRecordInSignalArray(ByVal nSigRec As Long, ByRef anRec() As Integer) As Integer
           Dim nCount As Integer

           For nCount = 0 To UBound(anRec)
               If anRec(nCount) > nSigRec Then
                   'did not find it...too far!
                   'split the diff
                   FindRecordInSignalArray = nCount - 1
                   Exit Function
               ElseIf anRec(nCount) = nSigRec Then
                   FindRecordInSignalArray = nCount
                   Exit Function
               End If
           Next nCount

           FindRecordInSignalArray = -1

       End Function

       ''' <summary>
       ''' Returns the first tracked PC matching both values, or -1.
       ''' </summary>
       Private Function FindPCIndex(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
           Dim lNum As Integer

           FindPCIndex = -1

           For lNum = 0 To mnPCCount - 1
               If matPCS(lNum).nPeriodicity = nPeriodicity And _
                   matPCS(lNum).nCompression = nCompression Then
                   FindPCIndex = lNum
                   Exit For
               End If
           Next
       End Function

       ''' <summary>
       ''' Runs strategies and patterns only when a bar newer than the last vote has arrived, or a
       ''' forced analysis is pending. Returns True only when that happened.
       ''' </summary>
       Private Function RunAnalysisAsNeeded(ByVal oVote As CStrategyManager, ByVal oDP As COTDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bRunStrategies As Boolean, ByVal bRunPatterns As Boolean, ByVal tSettings As TypeAnalyzeSettings, _
                           ByVal nMinPeriodicity As enuPeriodicity, _
                           ByVal nMinCompression As Short, ByVal sProfileName As String) As Boolean
           Dim dTimerP As Double
           Dim dTimer As Double
           Dim dTimerStart As Double
           Dim i As Integer

           Dim oPatternInfoTemp As New CPatternInfo

           Dim nRec As Integer

           Dim oSignals As INSVotingSignals = Nothing
           Dim oTP As INSTradePeriodPC

           ' An empty package returns False.
           If oDP.NumRec <= 0 Then Exit Function

           dTimerStart = Timer
           tSettings.dBTRunDate = Now
           tSettings.dLastOptimized = mdUpdatedBackTest

           nRec = oDP.NumRec - 1

           Dim nPC As Integer = PCRecord(nPeriodicity, nCompression)

           ' dLastVote holds the date of the last bar voted on. Revote resets it so that this
           ' test passes for every PC.
           If matPCS(nPC).dLastVote < oDP.Date(oDP.NumRec - 1) Or matPCS(nPC).bForceAnalyze Then
               Dim lStart As Integer


               lStart = 0

               If lStart > nRec Then
                   lStart = nRec
               End If

               'set that we are going to analyze this to current data
               matPCS(nPC).dLastVote = oDP.Date(oDP.NumRec - 1)
               matPCS(nPC).dLastUpdate = Now
               matPCS(nPC).lLastRec = nRec

               If goAnalyzeServer.AnalyzeSignals And bRunStrategies Then
                   dTimer = Timer

                   'run the strategy collection into the Vote object and get the "best" and buy and sell limits
                   If oVote.NumStrategies > 0 Then

                       goProcess.ProcessMajor = TL("%1: Analyzing Strategies...", oDP.Symbol)
                       ' Futures margin is computed on the smallest PC only and stored on the
                       ' symbol before the strategies run.
                       If mnSymbolType = enuSymbolType.enuSymbolTypeFuture And oDP.Periodicity = nMinPeriodicity And oDP.Compression = nMinCompression Then
                           If oDP.ProfitData.IsMarginValid = False Then
                               oDP.ProfitData.Calculate(oDP.NumRec - 1, CDbl(oDP.Close(oDP.NumRec - 1)), oDP.NumRec - 1, CDbl(oDP.Close(oDP.NumRec - 1)))
                           End If
                           moSymbol.SetDouble("Margin", oDP.ProfitData.Margin)
                       End If

                       ' The range always starts at record 0, so the full package of NumRec
                       ' records is analyzed.
                       CType(oVote, INSStrategyBlock).Analyze(oDP, nPeriodicity, nCompression, lStart, nRec - lStart + 1, False, tSettings, moSymbol, oSignals)

                       If goAnalyzeServer.AnalyzeUpdateOrders Then
                           goProcess.ProcessMajor = TL("%1: Saving Results", oDP.Symbol)
                           UpdateOrders(sProfileName, oVote, oSignals, oDP, nPeriodicity, nCompression, tSettings)
                       End If

                   End If

                   'do timings
                   goAnalyzeServer.TotalTimeSignals = goAnalyzeServer.TotalTimeSignals + (Timer - dTimer)
                   goAnalyzeServer.NumRunsSignals = goAnalyzeServer.NumRunsSignals + 1

                   goProcess.AnalyzeTime(CInt(goAnalyzeServer.TotalTimeSignals * 1000 / goAnalyzeServer.NumRunsSignals))
                   ' With no strategies, this stores Nothing, and UpdateGeometrySignal then shows
                   ' no signal for this PC.
                   matPCS(nPC).oSignals = oSignals
               End If

               If goGlobals.SetupColumnPresent Then
                   For i = 0 To mnPCCount - 1
                       CalculateSetupColumn(moData, matPCS(i).nPeriodicity, matPCS(i).nCompression, True)
                   Next
               End If

               If goAnalyzeServer.AnalyzePatterns And bRunPatterns Then
                   dTimer = Timer

                   If goPatternMgr.PatternsEnabled Then
                       'do analyze
                       goPatternMgr.AnalyzePatterns(sProfileName, oDP, goIndiLib, oPatternInfoTemp)

                       'get full set of new patterns data (including older readouts)
                       goPatternMgr.GetAllPatterns(oDP, matPCS(nPC).aoPatternsInfo)

                       'add current stuff
                       matPCS(nPC).aoPatternsInfo(oDP.NumRec - 1) = oPatternInfoTemp

                       'indicate new data
                       matPCS(nPC).bPatternsInfoValid = True
                   End If

                   'do timings
                   dTimerP = Timer - dTimer
                   goAnalyzeServer.TotalTimePatterns = goAnalyzeServer.TotalTimePatterns + dTimerP
                   goAnalyzeServer.NumRunsPatterns = goAnalyzeServer.NumRunsPatterns + 1

                   goProcess.PatternsTime(CInt(goAnalyzeServer.TotalTimePatterns * 1000 / goAnalyzeServer.NumRunsPatterns))
               End If

               ' A floating backtest ends at the settings' end date and starts nLenBT bars
               ' earlier on the default trade period. Otherwise the fixed dates are used.
               If tSettings.bFloatingBacktest Then
                   matPCS(nPC).dDateBTEnd = tSettings.dBTEndDate
                   oTP = goTradePeriodMgr.DefaultTP(nPeriodicity, nCompression)
                   matPCS(nPC).dDataBTStart = oTP.DateBarsAfter(matPCS(nPC).dDateBTEnd, -tSettings.nLenBT)
               Else
                   matPCS(nPC).dDateBTEnd = tSettings.dBTFixedEndDate
                   matPCS(nPC).dDataBTStart = tSettings.dBTFixedStartDate
               End If

               matPCS(nPC).dForwardTestStart = tSettings.dFTStartDate
               matPCS(nPC).dForwardTestEnd = tSettings.dFTEndDate

               'clear force flag
               matPCS(nPC).bForceAnalyze = False

               goProcess.ProcessMajor = ""
               RunAnalysisAsNeeded = True
           End If
       End Function


       ''' <summary>
       ''' With an offset, the record is found by date. Otherwise it is the last record.
       ''' </summary>
       Private Function GetDPRecord(ByVal oDP As IOTDP, ByVal bUseOffset As Boolean, ByVal dOffset As Date) As Long
           If bUseOffset Then
               GetDPRecord = oDP.FindRecordByDate(dOffset)
           Else
               GetDPRecord = oDP.NumRec - 1
           End If
       End Function

       Private Function RecentBar(ByVal oDP As COTDPBase) As Boolean
           Dim dBarDate As Date

           If oDP.NumRec <= 0 Then Return False

           dBarDate = oDP.Date(oDP.NumRec - 1)

           Select Case oDP.Periodicity
               Case Is = enuPeriodicity.enuPeriodDaily
                   ' A daily bar counts as recent within 100 bars of now. Weekly and monthly
                   ' allow 5 bars. Any other periodicity is always recent.
                   RecentBar = dBarDate > oDP.TradePeriodPC.DateBarsAfter(Now, -100)

               Case Is = enuPeriodicity.enuPeriodWeekly
                   RecentBar = dBarDate > oDP.TradePeriodPC.DateBarsAfter(Now, -5)

               Case Is = enuPeriodicity.enuPeriodMonthly
                   RecentBar = dBarDate > oDP.TradePeriodPC.DateBarsAfter(Now, -5)

               Case Else
                   RecentBar = True
           End Select
       End Function

       ''' <summary>
       ''' Resets the vote state of every PC so that the next run re-analyzes all of them
       ''' regardless of bar dates.
       ''' </summary>
       Public Sub Revote()

           Dim sNativeST As String = String.Empty
           Dim i As Integer

           Try
               For i = 0 To mnPCCount - 1
                   matPCS(i).dLastUpdate = Nothing
                   matPCS(i).dLastVote = Nothing
                   matPCS(i).nLastDPCount = -1
                   matPCS(i).lLastRec = 0
               Next
           Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeST)
               LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeST, False)
           End Try

       End Sub

       
       ''' <summary>
       ''' Saves orders for each child signal set first and then for the combined set. Voted
       ''' statistics are computed on each set before its orders are saved.
       ''' </summary>
       Private Sub UpdateOrders(ByVal sProfileName As String, _
                                ByVal oStrategyMgr As CStrategyManager, _
                                ByVal oSignals As INSVotingSignals, _
                                ByVal oDP As INSDP, _
                                ByVal nPeriodicity As enuPeriodicity, _
                                ByVal nCompression As Short, _
                                ByRef tSettings As TypeAnalyzeSettings)

           Dim k As Integer
           Dim oSignals2 As INSVotingSignals
           Dim tSS As TSTATS

           For k = 0 To oSignals.NumChildSignals - 1
               oSignals2 = oSignals.ChildSignals(k)
               oSignals2.VotedStatistics(nPeriodicity, nCompression, tSS)
               oSignals2.SaveOrders(oDP, sProfileName, nPeriodicity, nCompression, tSettings)
           Next

           oSignals.VotedStatistics(nPeriodicity, nCompression, tSS)
           oSignals.SaveOrders(oDP, sProfileName, nPeriodicity, nCompression, tSettings)

       End Sub

       Public Sub GetDataObject(ByVal sGroup As String)
           ' Look up symbol in data base and get data reference
           Dim sNativeST As String = String.Empty

           Try
               ' Ask for data by symbol so that data proxy can support
               '   whatever market this symbols is represented by.

               If Not moData Is Nothing Then goDataServer.FreeReference(moData, Nothing)

               moData = goDataServer.GetReferenceVT(msSymbol, "", msCountry, msExchange, sGroup, mnSymbolType, False, False, Nothing)
           Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeST)
               LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeST, False)
           End Try
       End Sub

       ''' <summary>
       ''' Intraday periodicities are never forced. Daily and longer ones are forced only when
       ''' forcing is on and more minutes than AnalyzeDailyInterval have passed. Example: an
       ''' interval of 60 and a last analysis 61 minutes ago gives True.
       ''' </summary>
       Private Function ForceAnalysis(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dLastAnalyzed As Date) As Boolean
           'return true if we want to analyze this time...regardless of covering the "most current data"

           'No longer analyze intraday back data
           '   return false for all intraday situations
           If CPeriod.IsIntradayPeriodicity(nPeriodicity) Then Return False

           'if we are forcing analyze of back data then override...BUT DO NOT force PC's with smaller than 1 day compression...limit to daily stuff.
           If goAnalyzeServer.ForceAnalyzeDaily Then
               Return DateDiff("n", dLastAnalyzed, Now) > goAnalyzeServer.AnalyzeDailyInterval
           Else
               'we do not force to be analyzed...then only analyze if the data changed!
               Return False
           End If
       End Function

   End Class
