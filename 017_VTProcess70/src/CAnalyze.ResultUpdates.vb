' Pushes finished analysis results out to signal objects, the profile database, the symbol record
' and listeners. UpdateFL compares each strategy's voted statistics with a cached copy and
' rewrites fields only for those that changed, then runs one master strategy query per timeframe.
' UpdatePatternStrengh first makes CheckPatternStatsSymbol create the PatternStats rows that
' UpdateSymbolPatternStatsFL later joins against. The notify methods move themselves onto the
' gfrmThreadSynch thread before calling subscribers and the analyze server. The remaining methods
' maintain the matPCS array, whose live length is mnPCCount, and write backtest dates to moSymbol
' inside a BeginUpdate/EndUpdate batch.
Option Strict Off
Option Explicit On

Imports VTBase70
Imports VTBase70.modProduct
Imports VTBase70.modEnumerations
Imports VTBase70.modDelegates
Imports VTBase70.modLocalize
Imports VTUtility70
Imports VTUtility70.modUtilityMain
Imports VTUtility70.modDBUtils
Imports VTPatternEngine70.modPatternEngine
Imports System.Runtime.InteropServices
Imports System.Diagnostics.CodeAnalysis

<SuppressMessage("Microsoft.Usage", "CA2214")> _
Partial Public Class CAnalyze
  Implements IOTDataNotify, IAnalyze, IDisposable

#Region "IAnalyze Interface"

#Region "IAnalyze Implementations"
  ''' <summary>
  ''' An empty name or "All Strategies" (case-insensitive) targets the whole group. Any other name
  ''' targets that strategy's own signals, and an unknown name returns without doing anything. With
  ''' bSetVoteLineSignals the group signal becomes a fresh vote line and groupStats is stored whole.
  ''' Without it, only lGSig and fGSigCount are copied into the statistics already stored.
  ''' </summary>
  Private Sub SetGroupSignalStats(ByVal oSignals As INSVotingSignals, ByVal oPeriod As CPeriod, ByVal sStrategy As String, ByVal nNumRecs As Integer, _
                                  ByVal bSetVoteLineSignals As Boolean, ByRef groupStats As TSTATS)
    Dim i As Integer
    Dim oSignals1 As INSVotingSignals
    Dim iSigLen() As Integer
    Dim iTradeLen() As Short
    Dim lSigOffset() As Integer
    Dim nSigLen() As Short
    Dim nTradeLen() As Short
    Dim bAllStrats As Boolean
    Dim stats As TSTATS

    If sStrategy = "" Or StrComp(sStrategy, "All Strategies", CompareMethod.Text) = 0 Then
      oSignals1 = oSignals
      bAllStrats = True
    Else
      oSignals1 = oSignals.GetSignals(sStrategy)
    End If

    If oSignals1 Is Nothing Then
      Exit Sub
    End If

    ' Child signal counts are set to zero so the vote line built below is the only signal source
    ' for this timeframe.
    If bSetVoteLineSignals Then
      If bAllStrats Then
        For i = 0 To oSignals1.NumChildSignals - 1
          oSignals1.ChildSignals(i).NumChildSignals = 0
        Next i
      Else
        oSignals1.NumChildSignals = 0
      End If

      ' A vote line has one segment only when a group signal exists and there are records. For
      ' example, lGSig = 5 and nNumRecs = 250 give offset 5, length 249 and nSigLen(249) = 0.
      ' Otherwise the segment count is zero and the arrays are passed unallocated.
      If Not (groupStats.lGSig = 0) And nNumRecs > 0 Then
        ReDim lSigOffset(0)
        ReDim iSigLen(0)
        ReDim nSigLen(nNumRecs - 1)
        lSigOffset(0) = groupStats.lGSig
        iSigLen(0) = CShort(nNumRecs - 1)
        nSigLen(nNumRecs - 1) = 0
        i = 1
      Else
        i = 0
      End If
      oSignals1.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, nNumRecs, i, lSigOffset, iSigLen, iTradeLen, nTradeLen)
      oSignals1.SetVotedStatistics(oPeriod.Periodicity, oPeriod.Compression, groupStats)
    Else
      ' Existing statistics are read first so the write back changes nothing beyond the two
      ' group-signal fields.
      oSignals1.VotedStatistics(oPeriod.Periodicity, oPeriod.Compression, stats)
      stats.lGSig = groupStats.lGSig
      stats.fGSigCount = groupStats.fGSigCount
      oSignals1.SetVotedStatistics(oPeriod.Periodicity, oPeriod.Compression, stats)
    End If
  End Sub

  ''' <summary>
  ''' tStrategyStats and colStats are caller-owned caches that outlive the call, so later calls
  ''' write only strategies whose statistics differ by EqualStatsFL. Fields are written through
  ''' SetFieldsForSignals. Per-strategy values are also gathered as parameters of the master
  ''' strategy query, which runs once at the end with this symbol's identity.
  ''' </summary>
  Private Sub UpdateFL(ByVal oSignals As INSVotingSignals, ByVal oPeriod As CPeriod, ByVal oDP As COTDPBase, ByVal oTP As INSTradePeriodPC, ByRef tSettings As TypeAnalyzeSettings, _
                       ByVal oPatternInfo As VTPatternEngine70.CPatternInfo, ByRef tStrategyStats As TSTATS, ByVal colStats As Generic.SortedList(Of String, TSTATS), ByVal bGroupStats As Boolean)
    Dim oSignals1 As INSVotingSignals
    Dim sStrategy As String
    Dim j As Integer
    Dim tStats As TSTATS
    Dim tStatsPrev As TSTATS
    Dim qdfMasterStrategyUpdateFL As dao.QueryDef
    Dim bStatsChanged As Boolean
    Dim bFound As Boolean
    Dim colStrategiesChanged As New Generic.SortedList(Of String, TSTATS)
    Dim tStrategyStatsEmpty As TSTATS

    oSignals1 = oSignals.GetSignals(goVote.BestStrategy)
    If Not oSignals1 Is Nothing Then
      oSignals1.VotedStatistics(oPeriod.Periodicity, oPeriod.Compression, tStats)
      ' The best strategy is written under the empty name and only when it changed. tStrategyStats
      ' is updated so the next call can compare against it. When no best strategy exists, empty
      ' statistics are written instead.
      If Not (EqualStatsFL(tStats, tStrategyStats)) Then
        SetFieldsForSignals("", oPeriod.Periodicity, oPeriod.Compression, False, bGroupStats, tStats, Nothing)
        tStrategyStats = tStats
      End If
    Else
      SetFieldsForSignals("", oPeriod.Periodicity, oPeriod.Compression, False, bGroupStats, tStrategyStatsEmpty, Nothing)
    End If

    qdfMasterStrategyUpdateFL = goProfile.Get_MasterStrategyQuery(oPeriod.Periodicity, oPeriod.Compression, oSignals)

    For j = 0 To oSignals.NumChildSignals - 1
      oSignals1 = oSignals.ChildSignals(j)
      oSignals1.VotedStatistics(oPeriod.Periodicity, oPeriod.Compression, tStats)
      bFound = colStats.ContainsKey(oSignals1.UniqueId)
      If bFound Then
        tStatsPrev = colStats(oSignals1.UniqueId)
        bStatsChanged = Not (EqualStatsFL(tStats, tStatsPrev))
      Else
        bStatsChanged = True
      End If
      ' A SortedList throws on a duplicate key in Add, so a changed entry is removed before it is
      ' re-added.
      If bStatsChanged Then
        colStrategiesChanged.Add(oSignals1.UniqueId, tStats)
        If bFound Then
          colStats.Remove(oSignals1.UniqueId)
        End If
        colStats.Add(oSignals1.UniqueId, tStats)
      End If
      If goProfile.EnableDataForReports Then
        oSignals1.SaveOrders(oDP, goProfile.Name, oPeriod.Periodicity, oPeriod.Compression, tSettings)
      End If

    Next j

    ' Lookups here use the strategy name, while the caches were filled by UniqueId, so a strategy
    ' is found only when its child's UniqueId equals that name.
    For j = 0 To goVote.NumStrategies - 1
      sStrategy = goVote.Strategy(j)
      If goVote.IsTimeFrameEnabledForStrategy(sStrategy, oPeriod.Periodicity, oPeriod.Compression) Then
        If colStrategiesChanged.ContainsKey(sStrategy) Then
          tStats = colStrategiesChanged(sStrategy)
          SetFieldsForSignals(sStrategy, oPeriod.Periodicity, oPeriod.Compression, False, bGroupStats, tStats, qdfMasterStrategyUpdateFL)
        ElseIf colStats.ContainsKey(sStrategy) Then
          If Not qdfMasterStrategyUpdateFL Is Nothing Then
            tStats = colStats(sStrategy)
            qdfMasterStrategyUpdateFL.Parameters("par" & sStrategy).Value = MaskSignal(tStats.sig, tStats.DaysInSig)
          End If
        Else
          ' An enabled strategy with no cached statistics is written as empty and still goes
          ' through the query. A timeframe that is disabled for the strategy is written empty
          ' without the query.
          SetFieldsForSignals(sStrategy, oPeriod.Periodicity, oPeriod.Compression, False, bGroupStats, tStrategyStatsEmpty, qdfMasterStrategyUpdateFL)
        End If
      Else
        SetFieldsForSignals(sStrategy, oPeriod.Periodicity, oPeriod.Compression, False, bGroupStats, tStrategyStatsEmpty, Nothing)
      End If

    Next j
    ' The group's own voted statistics go through the same compare-and-cache step under the fixed
    ' key "All Strategies".
    oSignals.VotedStatistics(oPeriod.Periodicity, oPeriod.Compression, tStats)
    bFound = colStats.ContainsKey("All Strategies")
    If bFound Then
      tStatsPrev = colStats("All Strategies")
      bStatsChanged = Not (EqualStatsFL(tStats, tStatsPrev))
    Else
      bStatsChanged = True
    End If
    If bStatsChanged Then
      'do "All Strategies" in a special way because its not returned by the child signals
      SetFieldsForSignals("All Strategies", oPeriod.Periodicity, oPeriod.Compression, False, bGroupStats, tStats, Nothing)
      If bFound Then
        colStats.Remove("All Strategies")
      End If
      colStats.Add("All Strategies", tStats)
    End If

    If goProfile.EnableDataForReports Then
      oSignals.SaveOrders(oDP, goProfile.Name, oPeriod.Periodicity, oPeriod.Compression, tSettings)
    End If

    ' The identity parameters are filled last, and the query runs only if the profile supplied
    ' one. Strategy parameters were set inside the loop above.
    If Not (qdfMasterStrategyUpdateFL Is Nothing) Then
      qdfMasterStrategyUpdateFL.Parameters("parSYMBOL").Value = msSymbol
      qdfMasterStrategyUpdateFL.Parameters("parCOUNTRY").Value = msCountry
      qdfMasterStrategyUpdateFL.Parameters("parEXCHANGE").Value = msExchange
      qdfMasterStrategyUpdateFL.Parameters("parSYMBOLTYPE").Value = mnSymbolType
      qdfMasterStrategyUpdateFL.Execute()
    End If
    mdUpdatedSignals = goGlobals.OT_Now
  End Sub

  ''' <summary>
  ''' Does nothing outside lab dump mode. Pattern statistics are refreshed only when LabShowPatterns
  ''' is also on, using the default value of enuPatternPower.
  ''' </summary>
  Private Sub UpdatePSLab(ByVal oDP As COTDPBase, ByVal dStartDate As Date, ByVal oTP As INSTradePeriodPC)

    If Not goGlobals.LabmodeDump Then Exit Sub
    UpdatePSStats(oDP, dStartDate, oTP)
    If goGlobals.LabShowPatterns Then
      Dim enuStrengths As enuPatternPower = Nothing
      UpdateSymbolPatternStats((oDP), enuStrengths)
    End If

  End Sub

  ''' <summary>
  ''' Strength selects the source table by name, so strength 3 reads "PatternStats3". For each vote
  ''' period the FocusList table, each strategy's FocusList_ table and "FocusList_All Strategies"
  ''' are updated from it.
  ''' </summary>
  Private Sub UpdateSymbolPatternStats(ByVal oDP As INSDP, ByVal nStrength As enuPatternPower)
    Dim dDate As Date
    Dim nIndex As Integer
    Dim oPeriod As CPeriod
    Dim sStatsTable As String
    sStatsTable = "PatternStats" & nStrength
    goProcess.ProcessMajor = TL("Updating FocusList Table with Patterns")
    For nIndex = 0 To goVote.NumPeriods - 1
      oPeriod = goVote.Period(nIndex)
      ' dDate gets a trade date only in lab begin mode with patterns shown and a strength strictly
      ' between Off and Power6. Otherwise it keeps the Date default, and the date filter below is
      ' then used only if the pattern-stats flag adds it.
      If goGlobals.LabModeBegin And goGlobals.LabShowPatterns And nStrength < enuPatternPower.enuPatternPower6 And nStrength > enuPatternPower.enuPatternPowerOff Then
        dDate = goTradePeriodMgr.MakeTradeDate(oDP.Country, oDP.Exchange, goGlobals.OT_Now, oDP.Periodicity, oDP.Compression)
      End If
      UpdateSymbolPatternStatsFL(oDP, "FocusList", sStatsTable, dDate, nStrength)

      Dim j As Integer
      For j = 0 To goVote.NumStrategies - 1
        UpdateSymbolPatternStatsFL(oDP, "FocusList_" & goVote.Strategy(j), sStatsTable, dDate, nStrength)
      Next j

      UpdateSymbolPatternStatsFL(oDP, "FocusList_All Strategies", sStatsTable, dDate, nStrength)
    Next nIndex

    goProcess.ProcessMajor = TL("Done Updating FocusList Table with Patterns")

  End Sub

  ''' <summary>
  ''' Copies pattern name, pattern, strength and direction from the stats table into the focus-list
  ''' columns for the symbol's timeframe. Rows are matched on symbol, country, type and exchange,
  ''' and the WHERE clause limits the update to this symbol and timeframe.
  ''' </summary>
  Private Sub UpdateSymbolPatternStatsFL(ByVal oDP As INSDP, ByVal sFLTable As String, ByVal sStatsTable As String, ByVal dDate As Date, ByVal nStr As enuPatternPower)
    Dim sSQL As String
    ' Table names are escaped with SQLFixup and bracketed because strategy names are spliced into
    ' them and may contain spaces.
    sFLTable = "[" & SQLFixup(sFLTable) & "]"
    sStatsTable = "[" & SQLFixup(sStatsTable) & "]"
    Dim sPrefix As String
    ' The column prefix comes from the data provider's periodicity and compression, so each
    ' timeframe writes its own set of PName, PAT, STR and PD columns.
    sPrefix = VTUtility70.CPeriod.FieldPrefix(oDP.Periodicity, oDP.Compression)
    sSQL = "UPDATE " & sFLTable & " Inner Join " & sStatsTable & " ON " & sFLTable _
        & ".[Symbol] = " & sStatsTable & ".[Symbol] AND " _
        & sFLTable & ".[Country] = " & sStatsTable & ".[Country] AND " _
        & sFLTable & ".[Type] = " & sStatsTable & ".[SymbolType] AND " _
        & sFLTable & ".[ExchangeName] = " & sStatsTable & ".[Exchange] SET " _
        & sFLTable & ".[" & sPrefix & "PName] = " & sStatsTable & ".[PName], " _
        & sFLTable & ".[" & sPrefix & "PAT] = " & sStatsTable & ".[PAT], " _
        & sFLTable & ".[" & sPrefix & "STR] = " & sStatsTable & ".[STR], " _
        & sFLTable & ".[" & sPrefix & "PD] = " & sStatsTable & ".[PD] " _
        & "Where " & sStatsTable & ".[Symbol] = '" & SQLFixup(oDP.Symbol) & "' AND " _
        & sStatsTable & ".[Country] = '" & SQLFixup(oDP.Country) & "' AND " _
        & sStatsTable & ".[Exchange] = '" & SQLFixup(oDP.Exchange) & "' AND " _
        & sStatsTable & ".[SymbolType] = " & oDP.SymbolType & " AND " _
        & sStatsTable & ".[Periodicity] = " & oDP.Periodicity & " AND " _
        & sStatsTable & ".[Compression] = " & oDP.Compression


    ' In lab pattern-stats mode the match is also limited to one trade date. The literal goes
    ' between # signs in US format, as Jet/DAO date literals require.
    If goGlobals.LabModeBegin And goGlobals.LabModePatternStats And nStr < enuPatternPower.enuPatternPower6 And nStr > enuPatternPower.enuPatternPowerOff Then
      sSQL = sSQL & " AND " & sStatsTable & ".[Date] = #" & DateFormatToUS(dDate) & "#"
    End If
    ' dbFailOnError makes DAO raise an error instead of silently skipping rows that fail.
    goGlobals.gdbProfile.Execute(sSQL, dao.RecordsetOptionEnum.dbFailOnError)
  End Sub

  ''' <summary>
  ''' Returns True whenever the strength loop runs. The stats rows are checked once, before the
  ''' first UpdatePatternStats call. Symbol pattern stats are pushed into the focus lists when a
  ''' loop strength equals nPrevStrength, or afterwards for a non-Off nPrevStrength that was never
  ''' matched.
  ''' </summary>
  Private Function UpdatePatternStrengh(ByVal oDP As COTDPBase, ByVal oCurPatternInfo As VTPatternEngine70.CPatternInfo, _
                                    ByVal oPrevPatternInfo As VTPatternEngine70.CPatternInfo) As Boolean

    Dim nStrength As enuPatternPower
    Dim nPrevStrength As enuPatternPower
    Dim bUpdated As Boolean
    Dim bStatsSymbolChecked As Boolean
    For nStrength = enuPatternPower.enuPatternPower1 To enuPatternPower.enuPatternPower5
      If Not bStatsSymbolChecked Then
        CheckPatternStatsSymbol(oDP)
        bStatsSymbolChecked = True
      End If
      UpdatePatternStats((oDP), oCurPatternInfo, nStrength)
      If nStrength = nPrevStrength Then
        UpdateSymbolPatternStats((oDP), nPrevStrength)
        bUpdated = True
      End If
      UpdatePatternStrengh = True
    Next nStrength
    If Not bUpdated And nPrevStrength <> enuPatternPower.enuPatternPowerOff Then

      If Not bStatsSymbolChecked Then
        CheckPatternStatsSymbol(oDP)
      End If
      UpdateSymbolPatternStats((oDP), nPrevStrength)
      UpdatePatternStrengh = True
    End If
  End Function

  ''' <summary>
  ''' Covers tables PatternStats0 through PatternStats5 and adds a row for this symbol and timeframe
  ''' wherever one is missing. Strength starts at Off and direction at none, so the later inner-join
  ''' UPDATE has a row to match.
  ''' </summary>
  Private Sub CheckPatternStatsSymbol(ByVal oDP As INSDP)
    Dim sSQL As String
    Dim rs As dao.Recordset
    Dim nStr As enuPatternPower
    For nStr = 0 To enuPatternPower.enuPatternPower5
      sSQL = "SELECT * From [" & SQLFixup("PatternStats" & nStr) & "] Where [Symbol] = '" & SQLFixup(oDP.Symbol) & "' AND " _
      & "      [Country] = '" & SQLFixup(oDP.Country) & "' AND " _
      & "      [Exchange] = '" & SQLFixup(oDP.Exchange) & "' AND " _
      & "      [SymbolType] = " & oDP.SymbolType & " AND " _
      & "      [Periodicity] = " & oDP.Periodicity & " AND " _
      & "      [Compression] = " & oDP.Compression
      rs = goGlobals.gdbProfile.OpenRecordset(sSQL)
      ' EOF on a freshly opened recordset means no row matched the key.
      If rs.EOF Then
        rs.AddNew()
        rs.Fields("Symbol").Value = oDP.Symbol
        rs.Fields("Country").Value = oDP.Country
        rs.Fields("Exchange").Value = oDP.Exchange
        rs.Fields("SymbolType").Value = oDP.SymbolType
        rs.Fields("Periodicity").Value = oDP.Periodicity
        rs.Fields("Compression").Value = oDP.Compression
        rs.Fields("STR").Value = enuPatternPower.enuPatternPowerOff
        rs.Fields("PD").Value = enuPatternDirection.enuNone
        rs.Update()
      End If
      rs.Close()
    Next nStr
  End Sub

  ''' <summary>
  ''' When called off the UI thread, the call is posted through gfrmThreadSynch.Invoke and returns.
  ''' The re-entered call then runs on the owning thread, where InvokeRequired is False, and
  ''' notifies every non-null subscriber.
  ''' </summary>
  Private Sub NotifyChange()
    Dim oNotify As IOTAnalyzeNotify
    If gfrmThreadSynch.InvokeRequired Then
      gfrmThreadSynch.Invoke(New DelegateThreadSynchSub(AddressOf NotifyChange))
      Exit Sub
    End If
    For Each oNotify In mcolNotify
      If Not (oNotify Is Nothing) Then
        oNotify.NotifyChange(Me, IOTAnalyzeNotify.enuAnalysisChangedType.SignalsPC, 0, 0)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Each non-null subscriber, and then goAnalyzeServer, gets one NotifyVote per vote period that
  ''' has Analyze set. The exception filter collects native exception details before the stack
  ''' unwinds, and only exceptions it accepts are logged here.
  ''' </summary>
  Public Sub NotifyClients() Implements IAnalyze.NotifyClients
    Dim oNotify As IOTAnalyzeNotify
    Dim oPeriod As CPeriod
    Dim nPC As Integer
    Dim sErrorString As String = String.Empty
    Try
      If gfrmThreadSynch.InvokeRequired Then
        gfrmThreadSynch.Invoke(New DelegateThreadSynchSub(AddressOf NotifyClients))
        Exit Sub
      End If

      For Each oNotify In mcolNotify
        If Not (oNotify Is Nothing) Then
          For nPC = 0 To goVote.NumPeriods - 1
            oPeriod = goVote.Period(nPC)
            If oPeriod.Analyze Then
              oNotify.NotifyVote(Me, oPeriod.Periodicity, oPeriod.Compression)
            End If
          Next nPC
        End If
      Next
      ' The analyze server is notified even when there are no subscribers. It is called without a
      ' null check.
      oNotify = goAnalyzeServer
      For nPC = 0 To goVote.NumPeriods - 1
        oPeriod = goVote.Period(nPC)
        If oPeriod.Analyze Then

          oNotify.NotifyVote(Me, oPeriod.Periodicity, oPeriod.Compression)
        End If
      Next nPC

    Catch excpt As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrorString)
      LogError(excpt, Err.Number, Err.Description, excpt.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sErrorString, False)
    End Try

  End Sub

  ''' <summary>
  ''' Same as NotifyClients, but for a single timeframe. Periodicity and compression travel as the
  ''' argument array of the marshalled call.
  ''' </summary>
  Public Sub NotifyClientsPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IAnalyze.NotifyClientsPC
    Dim oNotify As IOTAnalyzeNotify
    Dim sErrorString As String = String.Empty

    Try
      If gfrmThreadSynch.InvokeRequired Then
        gfrmThreadSynch.Invoke(New DelegateThreadSynchSubPC(AddressOf NotifyClientsPC), New Object() {nPeriodicity, nCompression})
        Exit Sub
      End If

      For Each oNotify In mcolNotify
        If Not (oNotify Is Nothing) Then

          oNotify.NotifyVote(Me, nPeriodicity, nCompression)

        End If
      Next

      oNotify = goAnalyzeServer

      oNotify.NotifyVote(Me, nPeriodicity, nCompression)

    Catch excpt As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrorString)
      LogError(excpt, Err.Number, Err.Description, excpt.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sErrorString, False)
    End Try
  End Sub

  ''' <summary>
  ''' Entries stay in place; only their read offset goes back to zero and their signals reference is
  ''' dropped, so the timeframe list survives.
  ''' </summary>
  Public Sub ResetOffset() Implements IAnalyze.ResetOffset
    Dim i As Integer
    Dim sErrorString As String = String.Empty
    Try
      For i = 0 To mnPCCount - 1
        matPCS(i).lOffset = 0
        matPCS(i).oSignals = Nothing
      Next i
    Catch excpt As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrorString)
      LogError(excpt, Err.Number, Err.Description, excpt.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sErrorString, False)
    End Try
  End Sub

  ''' <summary>
  ''' One element stays allocated, and mnPCCount = 0 is what marks the array as empty.
  ''' </summary>
  Public Sub ClearAllSignals() Implements IAnalyze.ClearAllSignals
    Dim sErrorString As String = String.Empty
    Try
      ReDim matPCS(0)
      mnPCCount = 0
    Catch excpt As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrorString)
      LogError(excpt, Err.Number, Err.Description, excpt.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sErrorString, False)
    End Try
  End Sub

  ''' <summary>
  ''' Removes the first entry matching the timeframe by moving every later entry down one slot, then
  ''' shrinks the array. With entries A,B,C and B matched, the loop copies C into slot 1, the count
  ''' drops to 2 and the array becomes A,C.
  ''' </summary>
  Public Sub ClearTimeFrameSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IAnalyze.ClearTimeFrameSignals
    Dim i As Integer
    Dim bFound As Boolean
    Dim sErrorString As String = String.Empty
    Try
      bFound = False
      If mnPCCount = 0 Then Exit Sub
      For i = 0 To mnPCCount - 2
        If matPCS(i).nPeriodicity = nPeriodicity And matPCS(i).nCompression = nCompression Then
          bFound = True
        End If

        If bFound Then
          matPCS(i) = matPCS(i + 1)
        End If

      Next i
      ' After the For loop, i equals mnPCCount - 1, so this checks the last entry, which the loop
      ' never tests as a match. With a single entry the loop does not run and i is 0.
      If (Not bFound) And matPCS(i).nPeriodicity = nPeriodicity And matPCS(i).nCompression = nCompression Then
        bFound = True
      End If
      If bFound Then
        mnPCCount = mnPCCount - 1
        If mnPCCount = 0 Then
          ' When the last entry goes, one slot stays allocated, the same as in ClearAllSignals.
          ReDim Preserve matPCS(0)
        Else
          ReDim Preserve matPCS(mnPCCount - 1)
        End If

      End If
    Catch excpt As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrorString)
      LogError(excpt, Err.Number, Err.Description, excpt.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sErrorString, False)
    End Try
  End Sub

#End Region

#End Region

#Region "Private Functions"
  ''' <summary>
  ''' All symbol fields are written in one BeginUpdate/EndUpdate batch, so the helpers are called
  ''' with bInitializeSymbol False. The per-timeframe BTStart dates are written only for analyzed
  ''' periods that have a matPCS record.
  ''' </summary>
  Private Sub SaveAnalysisFields(ByRef tSettings As TypeAnalyzeSettings)
    Dim nPC As Integer
    Dim nPos As Integer
    Dim oPeriod As CPeriod
    moSymbol.Initialize(msSymbol, msCountry, msExchange, mnSymbolType)
    moSymbol.BeginUpdate()
    For nPC = 0 To goVote.NumPeriods - 1
      oPeriod = goVote.Period(nPC)
      If oPeriod.Analyze Then
        nPos = PCRecord(oPeriod.Periodicity, oPeriod.Compression, False)
        If nPos >= 0 Then
          SetBTFieldsPC(oPeriod, matPCS(nPos).stats.dBTBeginDate, False)
        End If
      End If
    Next nPC
    ' A floating backtest records dBTEndDate as its end, and a fixed one records dBTFixedEndDate.
    SetBTFields(True, tSettings.dBTRunDate, CDate(IIf(tSettings.bFloatingBacktest, tSettings.dBTEndDate, tSettings.dBTFixedEndDate)), False)
    moSymbol.EndUpdate()
    mdBackTestDate = mdMarketDate
    mdUpdatedBackTest = tSettings.dBTRunDate
    NeedToTest()
    ' The second SaveData writes to the same key, so the stored value ends up as the current daily
    ' trade date from the default trade period.
    goProfileIni.SaveData("To Do List", "LastTestSystems Date", Now)
    Dim d As Date
    d = goTradePeriodMgr.DefaultTP(enuPeriodicity.enuPeriodDaily, 1).MakeTradeDate(goGlobals.OT_Now)
    goProfileIni.SaveData("To Do List", "LastTestSystems Date", d)

  End Sub
  ''' <summary>
  ''' When bInitializeSymbol is True the method opens and closes its own update batch. When it is
  ''' False the caller must already have one open.
  ''' </summary>
  Private Sub SetBTFieldsPC(ByVal oPeriod As CPeriod, ByVal dBTBegin As Date, ByVal bInitializeSymbol As Boolean)

    If bInitializeSymbol Then
      moSymbol.Initialize(msSymbol, msCountry, msExchange, mnSymbolType)
      moSymbol.BeginUpdate()
    End If

    moSymbol.SetDate(oPeriod.FieldPrefix & "BTStart", False, dBTBegin)
    If bInitializeSymbol Then
      moSymbol.EndUpdate()
    End If

  End Sub
  ''' <summary>
  ''' On success both run and end dates are written. On failure only BTRunDate is written, with the
  ''' constant date literal, and BTEnd is left unchanged.
  ''' </summary>
  Private Sub SetBTFields(ByVal bSuccess As Boolean, ByVal dBTRunDate As Date, ByVal dBTEnd As Date, ByVal bInitializeSymbol As Boolean)

    If bInitializeSymbol Then
      moSymbol.Initialize(msSymbol, msCountry, msExchange, mnSymbolType)
      moSymbol.BeginUpdate()
    End If

    If bSuccess Then
      moSymbol.SetDate("BTRunDate", True, dBTRunDate)
      moSymbol.SetDate("BTEnd", True, dBTEnd)
    Else
      moSymbol.SetDate("BTRunDate", False, #1/1/1998#)
    End If

    If bInitializeSymbol Then
      moSymbol.EndUpdate()
    End If

  End Sub


#End Region

End Class
