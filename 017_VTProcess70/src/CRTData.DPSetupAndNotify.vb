Option Compare Text

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70
Imports VTVotingEngine70
Imports VTIndi70

Partial Public Class CRTData
    Implements VTBase70.IOTRTData
    Implements VTBase70.IOTDataNotify
#Region "Create and Setup DP After the Initial Load Data"

    ''' <summary>
    ''' Loads saved bars for one periodicity slot, replaces them with an empty DP when they are too
    ''' old to use, decides whether a data request is still pending, then attaches option data and
    ''' trendlines and tells subscribers that initial data is available.
    ''' </summary>
    Private Sub CreateDP_RT(ByVal nIndex As Integer)
        '-- Delayed Entitlement Case
        Dim bDataOutdated As Boolean = False
        Dim i As Integer = nIndex

        Dim dLastDate As Date = DataNow()

        '-- Fix the Start Date
        Dim dRTStartDate As Date = maryPCS(i).oTradePeriodPC.DateBarsAfter(dLastDate, -maryPCS(i).MinRecs)

        '-- Load the data
        LoadRTData(maryPCS(i).Periodicity, _
            maryPCS(i).Compression, _
            dRTStartDate, _
           maryPCS(i).MinRecs, _
           maryPCS(i).oDP, _
           maryPCS(i).oTradePeriodPC.Exchange, _
           bDataOutdated, _
           maryPCS(i).dLastSaved)

        '-- We had saved some data but it was outdated
        maryPCS(i).bDataSavedUpToDate = Not bDataOutdated

        '-- If the Last Save is before our first date for the data we need then the data on
        '-- the file is no longer useful.
        If maryPCS(i).oDP.NumRec > 0 Then
            ' Saved bars that end before the required window cannot be joined to new data, so they
            ' are discarded. Test profiles keep them.
            If Not goWorld.IsTestProfile AndAlso maryPCS(i).oDP.Date(maryPCS(i).oDP.NumRec - 1) < dRTStartDate Then
                maryPCS(i).oDP = New CDP()
                InitializeDP(maryPCS(i).oDP, _
                    maryPCS(i).Periodicity, _
                    maryPCS(i).Compression)
            End If
        Else
            maryPCS(i).oDP = New CDP()
            InitializeDP(maryPCS(i).oDP, _
                maryPCS(i).Periodicity, _
                maryPCS(i).Compression)
        End If

        If maryPCS(i).oDP Is Nothing Then
            maryPCS(i).oDP = New CDP()
            InitializeDP(maryPCS(i).oDP, _
                maryPCS(i).Periodicity, maryPCS(i).Compression)
        End If


        '-- If we have no data, then we populate the DP with stale data
        If maryPCS(i).oDP.NumRec <= 0 Then
            ' With no bars, the load stays pending only if AllowRequestData permits requests for
            ' this periodicity.
            maryPCS(i).DataLoadIsPending = AllowRequestData(maryPCS(i).Periodicity)
        ElseIf Not goSecurity.AuthorizedRT Then
            ' Without real-time authorization, data reaching today's trade date counts as
            ' complete. Otherwise DataLoadIsPending keeps its previous value.
            If maryPCS(i).oDP.Date(maryPCS(i).oDP.NumRec - 1) >= _
                   maryPCS(i).oTradePeriodPC.MakeTradeDate(dLastDate) Then
                '-- We have some data
                maryPCS(i).DataLoadIsPending = False
            End If
        Else
            ' This window starts one bar later than the load window above.
            dRTStartDate = maryPCS(i).oTradePeriodPC.DateBarsAfter(dLastDate, _
             -maryPCS(i).MinRecs + 1)
            ' Keeps the unadjusted start for the trace message below.
            Dim dRTStartDate2 As Date = dRTStartDate
            ' The intraday end allows 15 minutes past now. Other periodicities end at the trade
            ' date of now. The load stays pending while the start is on or before this end.
            Dim dRTEndDate As Date = TIIf(maryPCS(i).Periodicity = enuPeriodicity.enuPeriodMinutes, _
                dLastDate.AddMinutes(15), _
                maryPCS(i).oTradePeriodPC.MakeTradeDate(dLastDate))

            '-- Just pretend that we saved our latest data through today
            If maryPCS(i).dLastSaved <> #1/1/1900# Then
                ' 1/1/1900 means no save was recorded. A recent save moves the start forward and
                ' can push it past dRTEndDate, which clears the pending flag.
                dRTStartDate = AdjustStartDate(maryPCS(i).oDP.Date(maryPCS(i).oDP.NumRec - 1), _
                    maryPCS(i).dLastSaved, _
                    maryPCS(i).oTradePeriodPC)
            End If

            '-- Figure out if we still need data or if we processed stale data
            maryPCS(i).DataLoadIsPending = dRTStartDate <= dRTEndDate _
                        AndAlso AllowRequestData(maryPCS(i).Periodicity)

            If Not maryPCS(i).DataLoadIsPending Then
                TraceInfo("{0}:{1} {2}/{3}: CreateDP_RT - Saved data up-to-date. Now={4}, StartDate={5}, StartDateAdjusted={6}, LastSaved={7}", _
                    msExchange, msSymbol, maryPCS(i).Periodicity, maryPCS(i).Compression, dLastDate, _
                    dRTStartDate2, dRTStartDate, maryPCS(i).dLastSaved)
            End If
        End If

        maryPCS(i).oDP.OptionData = goGlobals.goOptionsDataManager.LoadOptionable(msSymbol, _
            msCountry, msExchange, mnSymbolType)

        AttachTrendLineToDP(maryPCS(i).oDP)

        '-- Set the flag 
        maryPCS(i).InitialDataLoaded = True
        ' Subscribers are notified after InitialDataLoaded is set, so a handler sees the flag as
        ' True. Nothing entries are skipped.
        For Each NotifyComplete As IOTDataNotify In mcolNotify
            If Not NotifyComplete Is Nothing Then
                NotifyComplete.NotifyChange(Me, _
                    enuDataChangedType.enuRTData_DPChanged, _
                    maryPCS(i).Periodicity, _
                    maryPCS(i).Compression)
            End If
        Next
    End Sub

    Private Sub CreateDP_EOD(ByVal nIndex As Integer)
    End Sub

    ''' <summary>
    ''' Copies the first and last bar days into the symbol's Start and End fields, reapplies profit
    ''' data and can trim bars before dStartDate. An empty DP, or symbols that differ
    ''' (case-insensitively under Option Compare Text), leave everything unchanged.
    ''' </summary>
    Private Sub SetWeeklyDPFields(ByRef oDp As CDP, _
                                  ByVal oDPMgr As IOTDPMgr, _
                                  ByVal oSymbol As CSymbol, _
                                  ByVal bAdjustNumRec As Boolean, _
                                  ByVal dStartDate As Date)
        Dim nWeeklyNumRec As Integer = oDp.NumRec
        Dim dWeeklyEndDate As Date
        Dim dWeeklyStartDate As Date

        If nWeeklyNumRec = 0 Then Exit Sub
        If StrComp(oSymbol.Symbol, oDp.Symbol) <> 0 Then
            Log("Symbols don't match for DP and Symbol object")
            Exit Sub
        End If

        '-- Set Start and End date based on the weekly NumRec
        If nWeeklyNumRec > 0 Then
            dWeeklyStartDate = oDp.Date(0)
            ' DateSerial rebuilds the date from its year, month and day, which drops the time. A
            ' bar stamped 16:00 becomes 00:00 of the same day.
            dWeeklyStartDate = DateSerial(Year(dWeeklyStartDate), Month(dWeeklyStartDate), Microsoft.VisualBasic.DateAndTime.Day(dWeeklyStartDate))
            dWeeklyEndDate = oDp.Date(nWeeklyNumRec - 1)
            dWeeklyEndDate = DateSerial(Year(dWeeklyEndDate), Month(dWeeklyEndDate), Microsoft.VisualBasic.DateAndTime.Day(dWeeklyEndDate))
        End If

        oSymbol.SetField("Start", IIf(nWeeklyNumRec > 0, dWeeklyStartDate, Nothing))
        oSymbol.SetField("End", IIf(nWeeklyNumRec > 0, dWeeklyEndDate, Nothing))

        If nWeeklyNumRec > 0 Then
            '-- Reset the DP
            SetDPWithProfitDataNET(False, oDp, oSymbol.SymType, oDp.TradePeriodPC, oDPMgr)
            If bAdjustNumRec Then
                AdjustDPStartDate(oDp, dStartDate)
            End If
        End If
    End Sub

    ''' <summary>
    ''' ProcessDP reruns only when ReduceDataByStartDate reports that bars were removed.
    ''' </summary>
    Private Sub AdjustDPStartDate(ByRef oDP As VTVotingEngine70.CDP, ByVal dStartDate As Date)
        If oDP.ReduceDataByStartDate(dStartDate) = True Then
            '-- Reduced the data, so we need to call Process DP
            oDP.ProcessDP(True, True, 0, False)
        End If
    End Sub

    ''' <summary>
    ''' Appends every bar of oDPD to oDPW and then copies the seasonality and COT data. An empty
    ''' source leaves oDPW untouched, including that data.
    ''' </summary>
    Private Sub SetWeeklyDPFromLoadOTData(ByVal oDPD As CDP, _
                                               ByRef oDPW As CDP)
        If oDPD.NumRec <= 0 Then Exit Sub
        With oDPW
            .AddBarsToDP(oDPD.NumRec, _
                                           oDPD.ArrOpen, _
                                             oDPD.ArrHigh, _
                                             oDPD.ArrLow, _
                                             oDPD.ArrClose, _
                                             oDPD.ArrVolume, _
                                             oDPD.ArrDate, _
                                             oDPD.ArrOpenInt)
        End With

        oDPW.SetSeasonalityData(oDPD.SeasonalityData)
        oDPW.SetCOTCmdtyData(oDPD.COTCmdtyData)
    End Sub

    ''' <summary>
    ''' For spread and futures-spread symbols, adds each leg's daily bars to that leg's DP for
    ''' oDPW's periodicity and compression. It then replaces oDPW with a new spread DP built from
    ''' those two legs. Any other symbol type returns unchanged.
    ''' </summary>
    Private Sub SetWeeklySpreadDp(ByVal oDpD As CDP, _
                                  ByRef oDPW As CDP)
        Dim oPair1DPD As CDP
        Dim oPair2DPD As CDP
        Dim oPair1DPW As CDP
        Dim oPair2DPW As CDP
        Dim oPair1Ref As CRTData
        Dim oPair2Ref As CRTData

        If oDpD.SymbolType <> enuSymbolType.enuSymbolTypeStockSpread AndAlso oDpD.SymbolType <> enuSymbolType.enuSymbolTypeFutureSpread Then
            Exit Sub
        End If

        '-- Set reference to DPDaily of spread pairs 
        oPair1DPD = CType(oDpD.PairDP1, CDP)
        oPair2DPD = CType(oDpD.PairDP2, CDP)
        If oPair1DPD Is Nothing OrElse oPair2DPD Is Nothing Then Exit Sub
        oPair1Ref = goDataServer.GetReference(oPair1DPD.Symbol, oPair1DPD.Country, oPair1DPD.Exchange, oPair1DPD.SymbolType, Nothing)
        oPair1DPW = CType(oPair1Ref.DPObject(oDPW.Periodicity, oDPW.Compression), CDP)
        goDataServer.FreeReference(oPair1Ref, Nothing)
        oPair2Ref = goDataServer.GetReference(oPair2DPD.Symbol, oPair2DPD.Country, oPair2DPD.Exchange, oPair2DPD.SymbolType, Nothing)
        oPair2DPW = CType(oPair2Ref.DPObject(oDPW.Periodicity, oDPW.Compression), CDP)
        goDataServer.FreeReference(oPair2Ref, Nothing)

        '-- Set the weekly pair1 DP
        ' If either leg has no bars, oDPW stays as it was.
        If oPair1DPD.NumRec = 0 OrElse oPair2DPD.NumRec = 0 Then Exit Sub


        Call SetWeeklyDPFromLoadOTData(oPair1DPD, oPair1DPW)
        Call SetWeeklyDPFromLoadOTData(oPair2DPD, oPair2DPW)

        '-- Set fresh spread dp with weekly pairs DP, create proxy dps, we don't
        '-- the the DPMgr.
        oDPW = CDP.CreateSpreadDP(oPair1DPW, _
                                    oPair2DPW, _
                                    oDpD.Symbol, _
                                    oDpD.SymbolType, _
                                    oDPW.Periodicity, _
                                    oDpD.SpreadOperation, _
                                    oDpD.RightEdgePairWeight1, _
                                    oDpD.RightEdgePairWeight2, _
                                    oDpD.GetDPMgr)

        '-- Set the seasonality and COTCommodity data
        oDPW.SetSeasonalityData(oDpD.SeasonalityData)
        oDPW.SetCOTCmdtyData(oDpD.COTCmdtyData)

        '-- Set the profit data and the dollars per point
        oDPW.ProfitData = oDpD.ProfitData

    End Sub

    '-- Depending on the spread type reset the weekly dp
    Private Sub SetWeeklyDPByDPW(ByRef oDPW As CDP)
        Dim nIndexDaily As Integer
        Dim oDpD As CDP

        ' The daily slot with compression 1 supplies the source bars.
        nIndexDaily = PCRecord(enuPeriodicity.enuPeriodDaily, 1, 0)
        oDpD = maryPCS(nIndexDaily).oDP

        If oDpD.SymbolType = enuSymbolType.enuSymbolTypeFutureSpread OrElse oDpD.SymbolType = enuSymbolType.enuSymbolTypeStockSpread Then
            '-- We need to set the Weekly DP's data from the weekly data of the
            '-- spread symbol's pairs.
            SetWeeklySpreadDp(oDpD, oDPW)
        Else
            Call SetWeeklyDPFromLoadOTData(oDpD, oDPW)
        End If

    End Sub

    '-- If we happen to have Daily symbol section open, then at the end of every trading day 
    '-- before resetting the Pcode chart (Created by the Pcode Engineer), we will set the 
    '-- Weekly Symbol section and Weekly dp with the Monday's Daily data.
    Private Sub SetWeeklyDPByDPD(ByVal oDPD As CDP)
        Dim nIndexDaily As Integer
        Dim oDpW As CDP

        ' nIndexDaily here holds the index of the weekly slot with compression 1, which receives
        ' the daily bars.
        nIndexDaily = PCRecord(enuPeriodicity.enuPeriodWeekly, 1, 0)
        oDpW = maryPCS(nIndexDaily).oDP

        Call SetWeeklyDPFromLoadOTData(oDPD, oDpW)

    End Sub

    '-- Returns nothing in case of error.
    Private Function GetPreviousCloseDate(ByVal dStartDate As Date, oTradePeriodPC As INSTradePeriodPC) As Date
        Dim dStartOpenDate As Date
        Dim dStartCloseDate As Date
        Dim dPrevCloseDate As Date
        Dim dDefault As Date

        '-- Return default date, in case we have trouble.
        GetPreviousCloseDate = dDefault

        '-- Start date is invalid.
        If dStartDate < #1/2/1970# Then Exit Function

        '-- Get the open date from the start date, to get the close date.
        dStartOpenDate = oTradePeriodPC.MakeOpenDate(dStartDate)
        If dStartOpenDate < #1/2/1970# Then Exit Function

        '-- Since the open date is just based on the day, this will give me the Close date for that day.
        dStartCloseDate = oTradePeriodPC.MakeCloseDate(dStartOpenDate)

        '-- Invalid close date, return default
        If dStartCloseDate < #1/2/1970# Then Exit Function

        '--If the start close date is greater than our start date, then its in the future,
        '-- not what we are looking ofr
        If dStartCloseDate > dStartDate Then
            ' The session containing dStartDate has not closed yet, so the close of the previous
            ' trade date is used.
            dStartCloseDate = oTradePeriodPC.MakeCloseDate(oTradePeriodPC.PrevTradeDate(dStartOpenDate))

            '-- Invalid close date, return default
            If dStartCloseDate < #1/2/1970# Then Exit Function
        End If
        GetPreviousCloseDate = dStartCloseDate
    End Function
#End Region
#Region "Ticks and Forming and Prior Bar Completion Processing for FrontOffice (CTS - Chart Trade System)"
    ''' <summary>
    ''' Feeds each slot's buffered ticks into its DP and can also refresh daily and weekly bars. It
    ''' then notifies subscribers about new bars, forming bars or prior bar completion.
    ''' </summary>
    Private Function UpdateDPAndNotifyClients(ByVal bLastTick As Boolean, ByVal nDailyFields As Integer, ByVal bUpdateDaily As Boolean) As Boolean
        Dim i As Integer
        Dim bReturn As Boolean = True
        Dim nNumBarsBefore As Integer
        Dim nNumBarsAfter As Integer
        Dim bImpliedLastTick As Boolean
        Dim bPriorBarCompletion As Boolean

        '-- UPDATE BARS WITH DATA RECEIVED
        For i = 0 To mnPCCount - 1
            If Not maryPCS(i).oDP Is Nothing And (maryPCS(i).nTicks > 0 Or bUpdateDaily) And Not maryPCS(i).DataLoadIsPending Then

                '-- Data for Daily limited exchanges must only be updated on the daily timeframe
                nNumBarsBefore = maryPCS(i).oDP.NumRec
                nNumBarsAfter = -1
                bImpliedLastTick = False
                bPriorBarCompletion = False

                '-- Intraday and Daily
                If maryPCS(i).nTicks > 0 Then
                    ' The result drives the rest of the loop. A negative value leaves
                    ' bDataSavedUpToDate set. Zero means the ticks stayed inside the current bar,
                    ' so the forming-bar and prior-bar checks run. A positive value together with
                    ' a changed bar count sends NotifyBarsByIndex.
                    nNumBarsAfter = maryPCS(i).oDP.ProcessTicks(maryPCS(i).adTimes, maryPCS(i).afPrices, maryPCS(i).afVolume, maryPCS(i).nTicks)

                    '-- In the case of 0 data received, because the exchange has no data outside the forming bar, default to 25
                    If nNumBarsAfter >= 0 AndAlso (maryPCS(i).nTicks < 10 And maryPCS(i).nMaxTicks >= 100) Then
                        maryPCS(i).nMaxTicks = 25
                        ReDim Preserve maryPCS(i).adTimes(maryPCS(i).nMaxTicks)
                        ReDim Preserve maryPCS(i).afPrices(maryPCS(i).nMaxTicks)
                        ReDim Preserve maryPCS(i).afVolume(maryPCS(i).nMaxTicks)
                    End If
                End If

                '-- Then Price and Volume data is preserved on the dp
                If bUpdateDaily And (maryPCS(i).Periodicity = enuPeriodicity.enuPeriodDaily Or maryPCS(i).Periodicity = enuPeriodicity.enuPeriodWeekly) Then
                    If UpdateDailyBar(i, nDailyFields) Then
                        If nNumBarsAfter < 0 Then nNumBarsAfter = 0
                    End If
                End If

                maryPCS(i).bDataSavedUpToDate = (nNumBarsAfter < 0)

                bReturn = bReturn And maryPCS(i).bDataSavedUpToDate

                If maryPCS(i).oDP.NumRec > 0 Then

                    If bLastTick AndAlso maryPCS(i).nTicks > 0 Then
                        maryPCS(i).dLastTick = maryPCS(i).adTimes(maryPCS(i).nTicks - 1)

                        ' The first tick only seeds dLastTickNotified. Both check functions return
                        ' False while it equals dLastTick, so notifications begin with a later
                        ' tick.
                        If maryPCS(i).dLastTickNotified = Nothing Then
                            maryPCS(i).dLastTickNotified = maryPCS(i).dLastTick
                        End If

                        '-- Since we do not get an update to the dNextBar field when the market rollsover
                        '-- Put here a call to set the dNextBar
                        maryPCS(i).dNextBar = maryPCS(i).oTradePeriodPC.NextTradeDate(maryPCS(i).oDP.Date(maryPCS(i).oDP.NumRec - 1))

                        '-- In the case we have some difference or the last tick is a smaller date, then we have the
                        '-- same bar, check for FM and PBC
                        If nNumBarsAfter = 0 Then
                            ' The forming-bar and prior-bar checks run only when the ticks added
                            ' no new bar.
                            bImpliedLastTick = MustNotifyFormingBars(i, maryPCS(i).Periodicity, maryPCS(i).Compression)
                            bPriorBarCompletion = MustNotifyPriorBarCompletion(i, maryPCS(i).Periodicity, maryPCS(i).Compression)
                        End If
                    End If
                End If

                If (nNumBarsAfter > 0 AndAlso nNumBarsBefore <> maryPCS(i).oDP.NumRec) Or bImpliedLastTick Or bPriorBarCompletion Then
                    '-- Set Data Status for ticks and other updates that will be processed before sending the udpate command.
                    SetDataStatus()

                    '-- Notify changes to bars
                    NotifyBarsByIndex(i, nNumBarsAfter)
                    ' MustNotifyFormingBars measures its throttle from this tick and this Timer
                    ' value, which is in seconds since midnight.
                    maryPCS(i).dLastTickNotified = maryPCS(i).dLastTick
                    maryPCS(i).fLastUpdated = Timer

                    If bPriorBarCompletion Then
                        SetPriorBarCompletionStats(i, maryPCS(i).Periodicity, maryPCS(i).Compression)
                    End If
                End If
            End If

            ' Every slot's tick count is cleared, including skipped slots. Ticks buffered while a
            ' load is pending are therefore dropped.
            maryPCS(i).nTicks = 0
        Next
        UpdateDPAndNotifyClients = Not bReturn
    End Function
    ''' <summary>
    ''' Prefers the first daily DP. When there is no daily slot, it falls back to slot 0's DP, which
    ''' may be Nothing.
    ''' </summary>
    Private Function GetNetChangeDP() As CNSDPBase
        Dim i As Integer

        '-- Handle the case of no periodicity controls
        If mnPCCount = 0 Then
            GetNetChangeDP = Nothing
            Exit Function
        End If
        GetNetChangeDP = maryPCS(0).oDP
        For i = 0 To mnPCCount - 1
            If Not maryPCS(i).oDP Is Nothing Then
                If maryPCS(i).Periodicity = enuPeriodicity.enuPeriodDaily Then
                    GetNetChangeDP = maryPCS(i).oDP
                    Exit For
                End If
            End If
        Next i
    End Function

    '-- To be called when a tick is received
    '-- Returning True will indicate that this FM must be processed
    '-- The next section checks the frequency of the tick messages
    Public Function MustNotifyFormingBars(ByVal nIndex As Integer, _
                                          ByVal nPeriodicity As enuPeriodicity, _
                                          ByVal nCompression As Short) As Boolean
        Dim sNativeExceptionDetail As String = String.Empty     'buffer for native exception details (if any)

        ' Only exceptions accepted by FilterNativeException are caught and logged here. Any others
        ' propagate to the caller.
        Try
            Dim nMinTimeLapse As Single
            '-- Check if we have profile authorization
            If goProfile Is Nothing OrElse Not goProfile.AnalyzeFormingBars Then Exit Function

            ' A negative index means the slot is looked up by periodicity and compression.
            If nIndex < 0 Then
                nIndex = PCRecord(nPeriodicity, nCompression, 0)
            End If

            '-- If we are in the process of loading data we must not process FMs
            If maryPCS(nIndex).oDP Is Nothing Or maryPCS(nIndex).DataLoadIsPending Then Exit Function

            Dim nNumRecs As Integer         '-- How many bars does the DP have
            nNumRecs = maryPCS(nIndex).oDP.NumRec
            If nNumRecs = 0 Then Exit Function

            '-- If We already notified then don't notify again
            If maryPCS(nIndex).dLastTickNotified = maryPCS(nIndex).dLastTick Then Exit Function

            '-- If dLastTickNotified is nothing, lets wait for the next tick to notify the UI about the event
            If maryPCS(nIndex).dLastTickNotified = Nothing Then Exit Function
            '-- On the next section we check if a time lapse between last notified tick and now is more than a certain value
            nMinTimeLapse = IIf(maryPCS(nIndex).Periodicity = enuPeriodicity.enuPeriodMinutes, maryPCS(nIndex).Compression * 60 / 3, 1800)
            ' The minimum gap for intraday bars is one third of the bar length in seconds. For
            ' example, 5-minute bars give 5 * 60 / 3 = 100 seconds. Every other periodicity waits
            ' 1800 seconds.
            MustNotifyFormingBars = (Timer - maryPCS(nIndex).fLastUpdated) >= nMinTimeLapse
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionDetail)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionDetail, False)
        End Try
    End Function

    Public Sub SetFormingBarsStats(ByVal nIndex As Integer, _
                                    ByVal nPeriodicity As enuPeriodicity, _
                                    ByVal nCompression As Short)
        Dim sNativeExceptionDetail As String = String.Empty     'buffer for native exception details (if any)

        Try
            If nIndex < 0 Then nIndex = PCRecord(nPeriodicity, nCompression, 0)
            maryPCS(nIndex).dLastTickNotified = maryPCS(nIndex).dLastTick
            maryPCS(nIndex).fLastUpdated = Timer
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionDetail)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionDetail, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True at most once per dNextBar value. That happens when the last tick falls on a
    ''' different day of the month than dNextBar, or lies within goProfile.SecondsPriorBarCompletion
    ''' seconds before it. With 60 seconds and the next bar at 10:00:00, a tick at 9:59:10 (50
    ''' seconds away) qualifies.
    ''' </summary>
    Public Function MustNotifyPriorBarCompletion(ByVal nIndex As Integer,
                                          ByVal nPeriodicity As enuPeriodicity,
                                          ByVal nCompression As Short) As Boolean
        Dim sNativeExceptionDetail As String = String.Empty     'buffer for native exception details (if any)

        Try
            Dim nNumRecs As Integer         '-- How many bars does the DP have

            '-- Check if we have profile authorization
            If goProfile Is Nothing OrElse Not goProfile.AnalyzePriorBarCompletion Then Exit Function

            If nIndex < 0 Then nIndex = PCRecord(nPeriodicity, nCompression, 0)

            '-- If we are in the process of loading data we must not process FMs
            If maryPCS(nIndex).oDP Is Nothing Or maryPCS(nIndex).DataLoadIsPending Then Exit Function
            nNumRecs = maryPCS(nIndex).oDP.NumRec

            If nNumRecs = 0 Then Exit Function

            '-- If We already notified then don't notify again
            If maryPCS(nIndex).dLastTickNotified = maryPCS(nIndex).dLastTick Then Exit Function

            '-- If dLastTickNotified is nothing, lets wait for the next tick to notify the UI about the event
            If maryPCS(nIndex).dLastTickNotified = Nothing Then Exit Function

            '-- Check if we are within certain time difference to current bar expiration
            If maryPCS(nIndex).dNextBar <> maryPCS(nIndex).dNextBarNotified Then
                If Microsoft.VisualBasic.DateAndTime.Day(maryPCS(nIndex).dLastTick) <> Microsoft.VisualBasic.DateAndTime.Day(maryPCS(nIndex).dNextBar) Then
                    MustNotifyPriorBarCompletion = True
                Else
                    MustNotifyPriorBarCompletion = Microsoft.VisualBasic.DateAndTime.DateDiff("s", maryPCS(nIndex).dLastTick, maryPCS(nIndex).dNextBar) <= goProfile.SecondsPriorBarCompletion
                End If
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionDetail)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionDetail, False)
        End Try
    End Function

    Public Sub SetPriorBarCompletionStats(ByVal nIndex As Integer, _
                                    ByVal nPeriodicity As enuPeriodicity, _
                                    ByVal nCompression As Short)
        Dim sNativeExceptionDetail As String = String.Empty 'buffer for native exception details (if any)

        Try
            If nIndex < 0 Then nIndex = PCRecord(nPeriodicity, nCompression, 0)
            maryPCS(nIndex).dLastTickNotified = maryPCS(nIndex).dLastTick
            maryPCS(nIndex).fLastUpdated = Timer
            ' Recording dNextBarNotified stops the same upcoming bar from being reported again.
            maryPCS(nIndex).dNextBarNotified = maryPCS(nIndex).dNextBar
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionDetail)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionDetail, False)
        End Try
    End Sub

    Private Sub NotifyBarsByIndex(ByVal nIndex As Integer, ByVal nNumBars As Integer)
        For Each NotifyBarAdded As IOTDataNotify In mcolNotify
            If Not NotifyBarAdded Is Nothing Then
                NotifyBarAdded.NotifyBars(Me, maryPCS(nIndex).Periodicity, maryPCS(nIndex).Compression, nNumBars)
            End If
        Next
    End Sub
#End Region
#Region "*********  Routines to Attach  Profit Data to DP, if Profile allowed  ***************"

    Private Sub SetDPWithProfitDataNET(ByVal bSetTrendlines As Boolean, _
                                      ByRef oDP As CDP, _
                                      ByVal nSymbolType As enuSymbolType, _
                                      ByVal oTP As INSTradePeriodPC, _
                                       ByVal oDPMgr As IOTDPMgr)

        '-- Check the DP contains data. If there is no data then this functionis
        '-- called from a DP delete or reset event and it's not necessary to
        '-- adjust with the current PriceModifier.

        Dim oProfitData As CProfitData
        Dim oSymbol As INSSymbol
        Dim nPriceModifier As Single

        ' An empty DP comes from a delete or reset, so neither trendlines nor price modifiers
        ' apply.
        If oDP.NumRec = 0 Then Exit Sub

        If bSetTrendlines Then AttachTrendLineToDP(oDP)

        '-- Obtain the Price Modifier    
        oSymbol = oDPMgr.GetSymbolObject(oDP)
        oProfitData = New CProfitData


        '-- If the Symbol is an Option we must override the Price Modfier with a Price
        '-- Modifier that adjust the price to the typical transaction cost
        If nSymbolType = enuSymbolType.enuSymbolTypeOption Then
            If oDP.NumRec > 0 Then
                nPriceModifier = oProfitData.CalculatePriceAdjustment(oSymbol.TypicalPrice, _
                                                            oDP.Close(oDP.NumRec - 1))
            Else
                nPriceModifier = 0.0!
            End If
        Else
            nPriceModifier = oTP.PriceModifier
        End If

        '-- If the Price Modifier came back zero, then just make it 1 polentially
        If nPriceModifier <> 0.0! And nPriceModifier <> 1 Then
            Call oDP.AdjustDPDataWithPriceModifier(nPriceModifier)
        End If

        '-- Set the Profit Data into the DP
        Call oProfitData.SetProfitData(oSymbol, oDP)

        oDP.ProfitData = oProfitData

        'clean up objects
        Call oSymbol.Dispose()
    End Sub

#End Region

    ''' <summary>
    ''' Adds trendline calculations for terms 0, 1 and 2 (nMax is inclusive) and skips any whose
    ''' UniqueID already exists, so repeated calls add no duplicates. It then updates all
    ''' calculations.
    ''' </summary>
    Public Sub AttachTrendLineToDP(oDP As CDP)
        Dim sNativeExceptionDetail As String = String.Empty     'buffer for native exception details (if any)

        Try
            Const nMax As Short = 2
            If oDP Is Nothing Then Exit Sub

            Dim nTerm As Short
            For nTerm = 0 To nMax
                Dim oTrendLine As New CCalc_DPTrendLines()
                oTrendLine.Term = nTerm
                If Not oDP.CalculationExist(oTrendLine.UniqueID) Then
                    oDP.AddCalculation(oTrendLine)
                End If
            Next
            oDP.UpdateCalculations(0)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionDetail)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionDetail, False)
        End Try
    End Sub
    ''' <summary>
    ''' Marks every slot as pending and outdated and drops buffered ticks. UpdateDPAndNotifyClients
    ''' and both notification checks skip these slots until data loads again.
    ''' </summary>
    Public Sub Reset() Implements IOTRTData.Reset
        Dim sNativeExceptionDetail As String = String.Empty     'buffer for native exception details (if any)

        Try
            Dim i As Integer

            For i = 0 To mnPCCount - 1
                With maryPCS(i)
                    .DataLoadIsPending = True
                    .DataOutdated = True
                    .bDataRequested = False
                    .nTicks = 0
                End With
            Next i
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionDetail)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionDetail, False)
        End Try
    End Sub

    ''' <summary>
    ''' Requires lNumVals of at least 1 and adVals in ascending order. Dates less than one second
    ''' apart count as equal. A value outside the range returns 0 or the last index. When there is
    ''' no match, bDefaultLow picks the nearest earlier bar, otherwise the nearest later one. For
    ''' bars at 9:00, 9:05 and 9:10, searching 9:07 gives 1 with bDefaultLow and 2 without it.
    ''' </summary>
    Private Function BinarySearchDate(ByRef adVals() As Date, ByVal lNumVals As Integer, dSearchVal As Date, bDefaultLow As Boolean) As Integer
        Dim nLow As Integer
        Dim nHigh As Integer
        Dim nMiddle As Integer
        Dim dDelta As TimeSpan
        Dim nRetVal As Integer

        dDelta = New TimeSpan(0, 0, 1)      '-- 1 second just to not take for granted date precision in the database
        nLow = 0
        nHigh = lNumVals - 1
        If dSearchVal <= adVals(nLow) Then
            nRetVal = 0
        ElseIf dSearchVal >= adVals(nHigh) Then
            nRetVal = nHigh
        Else
            Do While nLow <= nHigh
                '-- Just in case there is no precision in the date
                '-- We assume a second is precise enough
                nMiddle = (nLow + nHigh) \ 2
                ' This is a match only when the difference is strictly less than one second in
                ' both directions.
                If dSearchVal - adVals(nMiddle) < dDelta AndAlso adVals(nMiddle) - dSearchVal < dDelta Then
                    BinarySearchDate = nMiddle
                    Exit Function
                End If
                If adVals(nMiddle) > dSearchVal Then
                    nHigh = nMiddle - 1
                Else
                    nLow = nMiddle + 1
                End If
            Loop
            If nHigh >= lNumVals Then
                nRetVal = lNumVals - 1
            ElseIf nHigh < 0 Then
                nRetVal = 0
            Else
                ' When the loop ends without a match, nHigh points at the greatest date below the
                ' search value and nHigh + 1 points at the next one above it.
                If bDefaultLow Then
                    nRetVal = nHigh
                Else
                    nRetVal = IIf(nHigh + 1 < lNumVals, nHigh + 1, nHigh)
                End If
            End If
        End If

        BinarySearchDate = nRetVal

    End Function

End Class
