Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70
Imports VTUtility70.modDBUtils
Imports VTUtility70.modUtilityMain
Imports VTPatternEngine70

''' <summary>
''' The state of one symbol's analysis: the symbol, its data, its listeners and one record per
''' analysed periodicity and compression (matPCS, mnPCCount in use), and the helpers that write the
''' results to the focus list and the pattern stats tables.
''' </summary>
Partial Public Class CAnalyze

    ''' <summary>
    ''' One analysed timeframe: its signals, pattern readouts (one per record), setup data per
    ''' strategy, the dates of its last vote and backtest, and the statistics last written to the
    ''' focus list.
    ''' </summary>
    Private Structure tPCRecord
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short
        Dim oSignals As INSVotingSignals
        Dim aoPatternsInfo() As CPatternInfo
        Dim bPatternsInfoValid As Boolean
        Dim colSetupData As Dictionary(Of String, CSetupData)
        Dim stats As TSTATS
        Dim lOffset As Integer
        Dim bForceAnalyze As Boolean
        Dim dLastVote As Date
        Dim dLastUpdate As Date
        Dim lLastRec As Integer
        Dim nLastDPCount As Integer
        Dim dDataBTStart As Date
        Dim dDateBTEnd As Date
        Dim dForwardTestStart As Date
        Dim dForwardTestEnd As Date
        ''' <summary>
        ''' The statistics last written to the focus lists, by strategy.
        ''' </summary>
        Dim colFLStats As SortedList(Of String, TSTATS)
    End Structure

    Partial Private Class CSetupData
        Public Strategy As String
        Public Data As String
        ''' <summary>
        ''' Set when Data changed since it was saved; it is kept in memory only.
        ''' </summary>
        Public Dirty As Boolean
    End Class

    Private msSymbol As String
    Private msCountry As String
    Private msExchange As String
    Private mnSymbolType As enuSymbolType

    Private moData As IOTRTData
    Private moGeometry As CGeometry
    Private moSymbol As INSSymbol
    Private mcolNotify As Collection
    Private moIndicatorColObjects As Collection

    ''' <summary>
    ''' The array keeps at least one element; mnPCCount gives the records in use.
    ''' </summary>
    Private matPCS() As tPCRecord
    Private mnPCCount As Integer
    Private mnMinPeriodicity As enuPeriodicity
    Private mnMinCompression As Short

    Private mbShowReinforcedSignals As Boolean
    Private mbBacktestOutOfDate As Boolean
    Private mdMarketDate As Date
    Private mdBackTestDate As Date
    Private mdDateBTEnd As Date
    Private mdUpdatedBackTest As Date
    Private mdUpdatedSignals As Date

    ''' <summary>
    ''' The symbol is given through Symbol, Country, Exchange and SymbolType, and its data through
    ''' GetDataObject.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        mcolNotify = New Collection
        ReDim matPCS(0)
        moSymbol = New CSymbol
        If Not goUserInterface Is Nothing Then mbShowReinforcedSignals = goUserInterface.DisplayReinforcedSignals
    End Sub

    ''' <summary>
    ''' Gives back the data reference and drops the records, while the listeners are still set.
    ''' </summary>
    Private Sub Destroy()
        If Not moData Is Nothing Then goDataServer.FreeReference(moData, Nothing)
        moData = Nothing
        If Not moSymbol Is Nothing Then moSymbol.Dispose()
        ClearAllSignals()
    End Sub

    ''' <summary>
    ''' Analyses one timeframe of the symbol's data (see GetDataObject) as the analysis server's
    ''' switches allow: the strategies of goVote vote on it, its signals are kept for
    ''' GetSignalInfo and CurrentSignal and written to the open profile's focus lists; with the
    ''' geometry server on (goGlobals.GeometryServer) the symbol's geometry follows them.
    ''' </summary>
    Public Sub Analyze(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sProfileName As String)
        Dim sNativeInfo As String = String.Empty
        Try
            DoVote(goVote, If(goGlobals.GeometryServer, Geometry, Nothing), nPeriodicity, nCompression, enuPatternPower.enuPatternPowerOff, True, True, False, Nothing, False, tSettings, mnMinPeriodicity, mnMinCompression, sProfileName)

            Dim nPC As Integer = FindPCIndex(nPeriodicity, nCompression)
            If nPC < 0 OrElse matPCS(nPC).oSignals Is Nothing OrElse goGlobals.gdbProfile Is Nothing Then Exit Sub
            Dim oPeriod As New CPeriod
            Dim tStrategyStats As TSTATS = matPCS(nPC).stats
            oPeriod.Initialize(nPeriodicity, nCompression)
            moSymbol.Initialize(msSymbol, msCountry, msExchange, mnSymbolType)
            If matPCS(nPC).colFLStats Is Nothing Then matPCS(nPC).colFLStats = New SortedList(Of String, TSTATS)
            UpdateFL(matPCS(nPC).oSignals, oPeriod, CType(moData.DP(nPeriodicity, nCompression), COTDPBase), moData.TradePeriodPC(nPeriodicity, nCompression), tSettings, New CPatternInfo, tStrategyStats, matPCS(nPC).colFLStats, False)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The symbol's geometry (its look on the 3-D map), made at the first use.
    ''' </summary>
    Public ReadOnly Property Geometry() As CGeometry
        Get
            If moGeometry Is Nothing Then
                moGeometry = New CGeometry
                moGeometry.Initialize(msSymbol & "|" & msCountry & "|" & msExchange, String.Empty, msSymbol, String.Empty, msCountry, msExchange, mnSymbolType)
            End If
            Return moGeometry
        End Get
    End Property

    ''' <summary>
    ''' The index in matPCS of the record of this periodicity and compression. A missing record is
    ''' added when bCreate is True, else the result is -1.
    ''' </summary>
    Private Function PCRecord(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, Optional ByVal bCreate As Boolean = True) As Integer
        Dim oPeriod As New CPeriod
        Dim oMinPeriod As New CPeriod

        PCRecord = FindPCIndex(nPeriodicity, nCompression)
        If PCRecord >= 0 Or Not bCreate Then Exit Function

        ReDim Preserve matPCS(mnPCCount)
        matPCS(mnPCCount).nPeriodicity = nPeriodicity
        matPCS(mnPCCount).nCompression = nCompression
        matPCS(mnPCCount).colSetupData = New Dictionary(Of String, CSetupData)
        matPCS(mnPCCount).nLastDPCount = -1

        ' The smallest timeframe analysed is kept for MinPeriodicity and MinCompression.
        oPeriod.Initialize(nPeriodicity, nCompression)
        oMinPeriod.Initialize(mnMinPeriodicity, mnMinCompression)
        If mnPCCount = 0 OrElse oPeriod.Compare(oPeriod, oMinPeriod) < 0 Then
            mnMinPeriodicity = nPeriodicity
            mnMinCompression = nCompression
        End If

        PCRecord = mnPCCount
        mnPCCount = mnPCCount + 1
    End Function

    ''' <summary>
    ''' Writes one strategy's signal statistics for a timeframe to the focus list. The empty name
    ''' is the symbol's own row, written through moSymbol, and its stats are kept in the record.
    ''' With the master strategy query only its parameter for this strategy is set, for the one
    ''' Execute that follows; otherwise the symbol's row in FocusList_&lt;strategy&gt; is updated.
    ''' Pass bInitializeSymbol True only when no update batch of moSymbol is open.
    ''' </summary>
    Private Sub SetFieldsForSignals(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                                    ByVal bInitializeSymbol As Boolean, ByVal bGroupStats As Boolean, ByRef tStats As TSTATS, _
                                    ByVal qdfMasterStrategyUpdateFL As dao.QueryDef)
        Dim sPrefix As String = CPeriod.FieldPrefix(nPeriodicity, nCompression)
        Dim qdf As dao.QueryDef

        If Len(sStrategy) = 0 Then
            matPCS(PCRecord(nPeriodicity, nCompression)).stats = tStats
            If bInitializeSymbol Then
                moSymbol.Initialize(msSymbol, msCountry, msExchange, mnSymbolType)
                moSymbol.BeginUpdate()
            End If
            moSymbol.SetLong(sPrefix & "Signal", MaskSignal(tStats.sig, tStats.DaysInSig))
            moSymbol.SetLong(sPrefix & "Adv", tStats.adv)
            moSymbol.SetString(sPrefix & "Strategy", tStats.sStrategy)
            If bGroupStats Then
                moSymbol.SetLong(sPrefix & "GSig", tStats.lGSig)
                moSymbol.SetDouble(sPrefix & "GSigCount", tStats.fGSigCount)
            End If
            If bInitializeSymbol Then moSymbol.EndUpdate()
        ElseIf Not qdfMasterStrategyUpdateFL Is Nothing Then
            qdfMasterStrategyUpdateFL.Parameters("par" & sStrategy).Value = MaskSignal(tStats.sig, tStats.DaysInSig)
        Else
            qdf = goGlobals.gdbProfile.CreateQueryDef("", "PARAMETERS parSignal Long, parAdv Long, parStrategy Text ( 255 ), " _
                & "parSymbol Text ( 255 ), parCountry Text ( 255 ), parExchange Text ( 255 ), parType Long; " _
                & "UPDATE [" & SQLFixup("FocusList_" & sStrategy) & "] SET [" & sPrefix & "Signal] = parSignal, [" _
                & sPrefix & "Adv] = parAdv, [" & sPrefix & "Strategy] = parStrategy WHERE [Symbol] = parSymbol AND " _
                & "[Country] = parCountry AND [ExchangeName] = parExchange AND [Type] = parType")
            qdf.Parameters("parSignal").Value = MaskSignal(tStats.sig, tStats.DaysInSig)
            qdf.Parameters("parAdv").Value = tStats.adv
            qdf.Parameters("parStrategy").Value = If(tStats.sStrategy, "")
            qdf.Parameters("parSymbol").Value = msSymbol
            qdf.Parameters("parCountry").Value = msCountry
            qdf.Parameters("parExchange").Value = msExchange
            qdf.Parameters("parType").Value = CInt(mnSymbolType)
            qdf.Execute(dao.RecordsetOptionEnum.dbFailOnError)
        End If
    End Sub

    ''' <summary>
    ''' The focus-list value of a signal: its 16 flag bits, with the days in signal above them. No
    ''' signal (novs_none) is 0.
    ''' </summary>
    Private Shared Function MaskSignal(ByVal nSignal As Integer, ByVal nDaysInSig As Integer) As Integer
        If nSignal = enuVotingSignals.novs_none Then Return 0
        Return (nDaysInSig << 16) Or (nSignal And &HFFFF)
    End Function

    ''' <summary>
    ''' True when the two statistics agree in everything SetFieldsForSignals writes of them.
    ''' </summary>
    Private Function EqualStatsFL(ByRef tStats1 As TSTATS, ByRef tStats2 As TSTATS) As Boolean
        Return tStats1.sig = tStats2.sig AndAlso tStats1.DaysInSig = tStats2.DaysInSig AndAlso tStats1.adv = tStats2.adv AndAlso _
            tStats1.sStrategy = tStats2.sStrategy AndAlso tStats1.lGSig = tStats2.lGSig AndAlso tStats1.fGSigCount = tStats2.fGSigCount
    End Function

    ''' <summary>
    ''' The backtest is out of date when it was run for an earlier market date than the current one.
    ''' </summary>
    Private Sub NeedToTest()
        mbBacktestOutOfDate = mdBackTestDate < mdMarketDate
    End Sub

    ''' <summary>
    ''' Turns a voted signal into the signal shown: exit, long, short or none, with the voted
    ''' signal's latch bits kept. bIntraBar accepts the pending entries and exits of a bar still
    ''' forming; otherwise only firm ones count.
    ''' </summary>
    Private Function ConvertSignalToSignalEnum(ByVal lSignal As Integer, ByVal bIntraBar As Boolean) As Integer
        Dim nLong As Integer = enuSignals.enuSignalsLong
        Dim nShort As Integer = enuSignals.enuSignalsShort
        Dim nExit As Integer = enuSignals.enuSignalsExit

        If bIntraBar Then
            nLong = nLong Or enuSignals.enuSignalsPendingLong
            nShort = nShort Or enuSignals.enuSignalsPendingShort
            nExit = nExit Or enuSignals.enuSignalsPendingExit
        End If

        If (lSignal And nExit) <> 0 Then Return enuSignals.enuSignalsExit
        If (lSignal And nLong) <> 0 Then Return enuSignals.enuSignalsLong Or (lSignal And enuSignals.enuSignalsLatch)
        If (lSignal And nShort) <> 0 Then Return enuSignals.enuSignalsShort Or (lSignal And enuSignals.enuSignalsLatch)
        Return enuSignals.enuSignalsNone
    End Function

    ''' <summary>
    ''' Stores, as each easy setup's setup data for this timeframe, the colour index each of its
    ''' columns gives on the last bar (-1 where a column gives none), joined by commas. With
    ''' bNotify the listeners are told when a setup changed.
    ''' </summary>
    Private Sub CalculateSetupColumn(ByVal oData As IOTRTData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bNotify As Boolean)
        Dim oDP As COTDPBase
        Dim asColors As List(Of String)
        Dim nRule As Integer
        Dim nColor As Integer
        Dim bChanged As Boolean

        If oData Is Nothing Or goEasySetupManager Is Nothing Then Exit Sub
        oDP = oData.DP(nPeriodicity, nCompression)
        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Exit Sub

        For Each oSetup As IEasySetup In goEasySetupManager.Setups
            asColors = New List(Of String)
            For Each oColumn As IEasySetupColumn In oSetup.Columns
                If Not oColumn.GetColor(oDP, oDP.NumRec - 1, nRule, nColor) Then nColor = -1
                asColors.Add(CStr(nColor))
            Next
            bChanged = SetSetupData(oSetup.Name, nPeriodicity, nCompression, String.Join(",", asColors)) Or bChanged
        Next
        If bNotify And bChanged Then NotifyChange()
    End Sub

    ''' <summary>
    ''' Writes to PatternStats&lt;nStrength&gt; the latest pattern of at least that strength in the
    ''' readout: name (PName), short name (PAT), strength (STR) and direction (PD); with none, no
    ''' power and no direction. Without dDate the symbol's row (see CheckPatternStatsSymbol) is
    ''' updated; with it, the row of that date is written anew, as the lab keeps one per date.
    ''' </summary>
    Private Sub UpdatePatternStats(ByVal oDP As INSDP, ByVal oPatternInfo As CPatternInfo, ByVal nStrength As enuPatternPower, Optional ByVal dDate As Date = Nothing)
        Const KEYS As String = "parSymbol Text ( 255 ), parCountry Text ( 255 ), parExchange Text ( 255 ), parSymbolType Long, parPeriodicity Long, parCompression Long"
        Const KEYS_WHERE As String = "[Symbol] = parSymbol AND [Country] = parCountry AND [Exchange] = parExchange AND [SymbolType] = parSymbolType AND [Periodicity] = parPeriodicity AND [Compression] = parCompression"
        Const VALUES As String = ", parPName Text ( 255 ), parPAT Text ( 255 ), parSTR Long, parPD Long"
        Dim sTable As String = "[" & SQLFixup(PAT_STATS_TABLE & CInt(nStrength)) & "]"
        Dim tPattern As TypePatternInfo
        Dim qdf As dao.QueryDef

        tPattern.nStrength = enuPatternPower.enuPatternPowerOff
        tPattern.nDirection = enuPatternDirection.enuNone
        If Not oPatternInfo Is Nothing Then
            For Each tFound As TypePatternInfo In oPatternInfo.GetPatternCollection()
                If tFound.nStrength >= nStrength AndAlso tFound.dDate >= tPattern.dDate Then tPattern = tFound
            Next
        End If

        If dDate = Nothing Then
            qdf = PatternStatsQuery("PARAMETERS " & KEYS & VALUES & "; UPDATE " & sTable & " SET [PName] = parPName, [PAT] = parPAT, " _
                & "[STR] = parSTR, [PD] = parPD WHERE " & KEYS_WHERE, oDP)
        Else
            qdf = PatternStatsQuery("PARAMETERS " & KEYS & ", parDate DateTime; DELETE FROM " & sTable & " WHERE " & KEYS_WHERE & " AND [Date] = parDate", oDP)
            qdf.Parameters("parDate").Value = dDate
            qdf.Execute(dao.RecordsetOptionEnum.dbFailOnError)
            qdf = PatternStatsQuery("PARAMETERS " & KEYS & VALUES & ", parDate DateTime; INSERT INTO " & sTable _
                & " ([Symbol], [Country], [Exchange], [SymbolType], [Periodicity], [Compression], [PName], [PAT], [STR], [PD], [Date]) " _
                & "VALUES (parSymbol, parCountry, parExchange, parSymbolType, parPeriodicity, parCompression, parPName, parPAT, parSTR, parPD, parDate)", oDP)
            qdf.Parameters("parDate").Value = dDate
        End If
        qdf.Parameters("parPName").Value = If(tPattern.sPattern, "")
        qdf.Parameters("parPAT").Value = If(tPattern.sShortName, "")
        qdf.Parameters("parSTR").Value = CInt(tPattern.nStrength)
        qdf.Parameters("parPD").Value = CInt(tPattern.nDirection)
        qdf.Execute(dao.RecordsetOptionEnum.dbFailOnError)
    End Sub

    ''' <summary>
    ''' A query on the profile with the symbol and timeframe of oDP as its key parameters.
    ''' </summary>
    Private Function PatternStatsQuery(ByVal sSQL As String, ByVal oDP As INSDP) As dao.QueryDef
        PatternStatsQuery = goGlobals.gdbProfile.CreateQueryDef("", sSQL)
        PatternStatsQuery.Parameters("parSymbol").Value = oDP.Symbol
        PatternStatsQuery.Parameters("parCountry").Value = oDP.Country
        PatternStatsQuery.Parameters("parExchange").Value = oDP.Exchange
        PatternStatsQuery.Parameters("parSymbolType").Value = CInt(oDP.SymbolType)
        PatternStatsQuery.Parameters("parPeriodicity").Value = CInt(oDP.Periodicity)
        PatternStatsQuery.Parameters("parCompression").Value = CInt(oDP.Compression)
    End Function

    ''' <summary>
    ''' For the lab: the pattern stats of every bar from dStartDate on that has a readout, one row
    ''' per strength and trade date of the bar.
    ''' </summary>
    Private Sub UpdatePSStats(ByVal oDP As COTDPBase, ByVal dStartDate As Date, ByVal oTP As INSTradePeriodPC)
        Dim nPC As Integer
        Dim nRec As Integer
        Dim nStrength As enuPatternPower

        nPC = FindPCIndex(oDP.Periodicity, oDP.Compression)
        If nPC < 0 OrElse Not matPCS(nPC).bPatternsInfoValid Then Exit Sub

        For nRec = Math.Max(oDP.FindRecordByDate(dStartDate), 0) To Math.Min(oDP.NumRec, matPCS(nPC).aoPatternsInfo.Length) - 1
            If Not matPCS(nPC).aoPatternsInfo(nRec) Is Nothing Then
                For nStrength = enuPatternPower.enuPatternPower1 To enuPatternPower.enuPatternPower5
                    UpdatePatternStats(oDP, matPCS(nPC).aoPatternsInfo(nRec), nStrength, oTP.MakeTradeDate(oDP.Date(nRec)))
                Next nStrength
            End If
        Next nRec
    End Sub

End Class
