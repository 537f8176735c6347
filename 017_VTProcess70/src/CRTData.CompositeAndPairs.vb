' Builds derived price series for composite and two-symbol pair symbols. CompositeAverageDPs
' extends the composite's own bar series to cover every member's dates, then either averages the
' members bar by bar or, for a pair trader, hands off to UpdatePairTraderSpread. The spread
' routines weight two member series against each other. They use either fixed weights or a per-bar
' ratio obtained through PraprePairTraderRatioCalculation, which aligns member copies to a common
' date range and, for the beta method, loads a reference symbol. UpdatePairTraderSpread rebuilds
' the whole spread and keeps its ratios in mafRatios, while UpdatePairTraderLastBar rewrites only
' the final bar. CalculateRightEdgeRatio reuses the same preparation to compute one current ratio.
Imports System.Runtime.InteropServices

Imports VTBase70.modOTError
Imports VTBase70.modOTRegistry
Imports VTUtility70
Imports FenreTec.modNSDataMain
Imports VTVotingEngine70.modVotingEngine
Imports VTVotingEngine70
Imports VTBase70
Imports VTWeb70
Imports VTUtility70.modUtilityMain

Partial Public Class CRTData
    Implements IOTRTData, IOTDataNotify

#Region " RTDataID My"

    ''' <summary>
    ''' Fills the composite's bars for one periodicity slot from dStartDate onward, extending the
    ''' series so its last bar reaches the latest bar of any member; sMemberSymbol is used only in
    ''' the log message. Bars from the start index are zeroed and given consecutive trade-bar
    ''' offsets, then summed from each member or rebuilt as a pair spread, and ProcessDP runs from
    ''' the start index in both branches.
    ''' </summary>
    Private Sub CompositeAverageDPs(ByVal nIndex As Integer, ByVal dStartDate As Date, ByVal sMemberSymbol As String)
        Dim bError As Boolean
        Dim oData As CRTData
        Dim oDP1 As CDP
        Dim dDPStart As Date, dDPEnd As Date
        Dim dDateRangeEnd As Date
        Dim lDateRangeEnd As Integer
        Dim lIndex1 As Integer
        Dim lSize1 As Integer, lSizeMain As Integer
        Dim i As Integer, j As Integer
        Dim lSubIndex As Integer
        Dim lStartingpos As Integer
        Dim lAddedBars As Integer
        Dim fOpen() As Single, fHigh() As Single, fLow() As Single, fClose() As Single, fVolume() As Single
        Dim fPOpen() As Single, fPHigh() As Single, fPLow() As Single, fPClose() As Single, fPVolume() As Single
        Dim dDates() As Date
        Dim lTBO() As Integer
        Dim lSaveMinRecs As Integer

        ' The divisor is the count of all members, including those with no bars, so an empty
        ' member pulls every averaged price toward zero instead of being left out.
        lSizeMain = mcolRTData.Count()

        With maryPCS(nIndex)

            ' Start index in the composite's own series: an index at or past the record count ends
            ' the call, and a negative index is clamped so rebuilding starts at bar 0.
            lIndex1 = .oDP.FindRecordByDate(dStartDate)

            If lIndex1 >= .oDP.NumRec Then
                Exit Sub
            End If

            If lIndex1 < 0 Then
                lIndex1 = 0
            End If

            ' Sentinels: after the loop dDPEnd stays MinValue only if no member has any bar, which
            ' skips the whole rebuild.
            dDPStart = Date.MaxValue
            dDPEnd = Date.MinValue
            For Each oData In mcolRTData.Values
                ' After this loop oDP1 still refers to the last member visited, and its trade
                ' period is the one used below to count the extra bars.
                oDP1 = oData.DPObject(maryPCS(nIndex).Periodicity, maryPCS(nIndex).Compression)
                If oDP1.NumRec > 0 Then
                    If oDP1.Date(oDP1.NumRec - 1) > dDPEnd Then dDPEnd = oDP1.Date(oDP1.NumRec - 1)
                    If oDP1.Date(0) < dDPStart Then dDPStart = oDP1.Date(0)
                End If
            Next

            If dDPEnd <> Date.MinValue Then
                If dDPStart = Date.MaxValue Then Exit Sub
                ' A MinValue start date means rebuilding from the earliest bar of any member.
                If dStartDate = Date.MinValue Then dStartDate = dDPStart

                lDateRangeEnd = .oDP.NumRec - 1
                ' When the composite is empty, lDateRangeEnd is -1 and lAddedBars adds a bar for
                ' dStartDate itself, e.g. members ending 4 bars after dStartDate give -1 + 4 + 1 =
                ' 4, so 5 records.
                If lDateRangeEnd >= 0 Then
                    dDateRangeEnd = .oDP.Date(lDateRangeEnd)
                    lAddedBars = 0
                Else
                    dDateRangeEnd = dStartDate
                    lAddedBars = 1
                End If

                ' Extends by the trade bars between the composite's last bar and the latest member
                ' bar, e.g. 100 records ending at D with members reaching 3 bars past D give
                ' lDateRangeEnd 99 + 3 = 102 and a record count of 103.
                If dDPEnd > dDateRangeEnd Then
                    lDateRangeEnd = lDateRangeEnd + (oDP1.TradePeriodPC.NumTradeBarsBetween(dDateRangeEnd, dDPEnd) + lAddedBars)
                End If

                ' The old record count is kept so both failure paths below can put the series back
                ' to its previous length.
                lSaveMinRecs = .oDP.NumRec
                .oDP.SetNumRec(lDateRangeEnd + 1)
                fPOpen = .oDP.ArrOpen
                fPHigh = .oDP.ArrHigh
                fPLow = .oDP.ArrLow
                fPClose = .oDP.ArrClose
                fPVolume = .oDP.ArrVolume
                dDates = .oDP.ArrDate
                lTBO = .oDP.ArrTBO
                ' Rebuilt bars get consecutive trade-bar offsets starting at dStartDate's offset,
                ' so each output date comes from its offset rather than from any member.
                lStartingpos = .oDP.TradePeriodPC.ConvertDateToTBO(dStartDate)

                ' Only bars from lIndex1 onward are cleared and redated; earlier bars keep their
                ' existing values.
                For i = lIndex1 To lDateRangeEnd
                    fPOpen(i) = 0.0
                    fPHigh(i) = 0.0
                    fPLow(i) = 0.0
                    fPClose(i) = 0.0
                    fPVolume(i) = 0.0

                    dDates(i) = .oTradePeriodPC.ConvertTBOToDate(lStartingpos)
                    lTBO(i) = lStartingpos
                    lStartingpos = lStartingpos + 1
                Next

                bError = False
                ' Checks the whole resized series, not just the rebuilt part; a zero offset
                ' anywhere is treated as invalid and aborts with the old length restored.
                For i = 0 To lDateRangeEnd
                    If lTBO(i) = 0 Then
                        Call Log("{0} - {1}, {2}/{3}: CompositeAverageDPs ended up with invalid TBOs", .oDP.Symbol, sMemberSymbol, .Periodicity, .Compression)
                        bError = True
                        Exit For
                    End If
                Next
                If bError Then
                    .oDP.SetNumRec(lSaveMinRecs)
                    Exit Sub
                End If

                ' Field-level open and previous close are averaged across members along with the
                ' bars, so they are reset before summing.
                mfFieldOpen = 0#
                mfFieldPrevClose = 0#

                ' In pair mode the spread routine replaces the arrays and record count prepared
                ' above; ProcessDP still runs afterwards.
                If mbPairTrader Then
                    UpdatePairTraderSpread(nIndex)
                Else
                    For Each oData In mcolRTData.Values
                        oDP1 = oData.DPObject(maryPCS(nIndex).Periodicity, maryPCS(nIndex).Compression)
                        If oDP1.NumRec > 0 Then
                            lSize1 = lSize1 + 1
                            fOpen = oDP1.ArrOpen
                            fHigh = oDP1.ArrHigh
                            fLow = oDP1.ArrLow
                            fClose = oDP1.ArrClose
                            fVolume = oDP1.ArrVolume

                            ' lSubIndex carries the last matched member record forward: a bar date
                            ' missing from this member reuses its previous bar, and before the
                            ' first match record 0 is used.
                            lSubIndex = 0
                            For i = lIndex1 To lDateRangeEnd
                                j = oDP1.FindRecordByDate(dDates(i))

                                If j >= 0 Then lSubIndex = j

                                ' Prices are averaged while volume is summed, e.g. two members
                                ' closing 10 and 20 with volumes 100 and 300 give close 15 and
                                ' volume 400.
                                fPOpen(i) = fPOpen(i) + fOpen(lSubIndex) / lSizeMain
                                fPHigh(i) = fPHigh(i) + fHigh(lSubIndex) / lSizeMain
                                fPLow(i) = fPLow(i) + fLow(lSubIndex) / lSizeMain
                                fPClose(i) = fPClose(i) + fClose(lSubIndex) / lSizeMain
                                fPVolume(i) = fPVolume(i) + fVolume(lSubIndex)
                            Next
                        End If
                        ' These run for every member, including members with no bars.
                        mfFieldOpen = mfFieldOpen + oData.GetRTFieldDouble(enuField.enuFieldOpen) / lSizeMain
                        mfFieldPrevClose = mfFieldPrevClose + oData.GetRTFieldDouble(enuField.enuFieldPrevClose) / lSizeMain
                    Next

                    ' Arrays are written back only if at least one member had bars; otherwise the
                    ' earlier length is restored and the zeroed bars are dropped.
                    If lSize1 > 0 Then
                        .oDP.SetPriceArr(.oDP.NumRec, fPOpen, fPHigh, fPLow, fPClose, fPVolume, dDates, .oDP.ArrOpenInt)
                        .oDP.SetArrTBO(lTBO)
                    Else
                        .oDP.SetNumRec(lSaveMinRecs)
                    End If
                End If

                ' Reprocesses the series from the first rebuilt bar, whichever branch produced it.
                .oDP.ProcessDP(True, True, lIndex1, gbTraceData)
            End If

        End With

    End Sub

    ''' <summary>
    ''' Recomputes only the final bar of a two-symbol spread from the last shared bar of both
    ''' members, along with its per-symbol prices and right-edge weights, and reapplies the pair
    ''' ratio array. Returns without change for symbol types other than stock or future spreads, or
    ''' when the spread has no bars.
    ''' </summary>
    Private Sub UpdatePairTraderLastBar(ByVal nIndex As Integer)
        Dim i As Integer
        Dim oDP As CDP
        Dim oDP1Copy As CDP = Nothing
        Dim oDP2Copy As CDP = Nothing
        Dim dDP As CDP
        Dim fRatios() As Single = Nothing
        Dim nRatioLen As Integer
        Dim fOpen As Single
        Dim fHigh As Single
        Dim fLow As Single
        Dim fClose As Single
        Dim fVolume As Single
        Dim fSym1Wt As Single
        Dim fSym2Wt As Single
        Dim dLastBarDate As Date
        Dim bSym1IsFirstSym As Boolean
        Dim lSize As Integer
        Dim dStartDate As Date, dEndDate As Date
        Dim lRecordIndex1 As Integer, lRecordIndex2 As Integer
        Dim nRatioCalculationDatasize As Integer
        Dim fDetrendedRatio As Single = 0.0

        If mnSymbolType <> enuSymbolType.enuSymbolTypeStockSpread AndAlso mnSymbolType <> enuSymbolType.enuSymbolTypeFutureSpread Then Exit Sub

        oDP = maryPCS(nIndex).oDP
        lSize = maryPCS(nIndex).MinRecs
        oDP.IsPairTrader = True

        nRatioLen = oDP.NumRec - 1
        If nRatioLen < 0 Then Exit Sub

        ' The member whose symbol matches sSym1, ignoring case, gets +fWt1 and the other gets
        ' -fWt2; bSym1IsFirstSym records whether that is member 0, so the copies can be handled in
        ' sSym1 order.
        If StrComp(mcolRTData.Values(0).Symbol, mtRatioSettings.sSym1, CompareMethod.Text) = 0 Then
            fSym1Wt = mtRatioSettings.fWt1
            fSym2Wt = -mtRatioSettings.fWt2
            bSym1IsFirstSym = True
        Else
            fSym1Wt = -mtRatioSettings.fWt2
            fSym2Wt = mtRatioSettings.fWt1
            bSym1IsFirstSym = False
        End If

        ' Working copies are passed because the preparation call takes its DP arguments ByRef and
        ' may replace or trim them.
        oDP1Copy = mcolRTData.Values(0).DPObject(maryPCS(nIndex).Periodicity, maryPCS(nIndex).Compression).Copy()
        oDP2Copy = mcolRTData.Values(1).DPObject(maryPCS(nIndex).Periodicity, maryPCS(nIndex).Compression).Copy()

        ' Grows the shared ratio array so it has at least as many entries as the spread has bars.
        If mafRatios.Length < oDP.NumRec Then
            ReDim Preserve mafRatios(nRatioLen)
        End If

        ' The last two arguments are passed as dEndDate, dStartDate, so the local dStartDate
        ' receives what the preparation returns in its dEndDate parameter; the lookups below
        ' therefore find each member's last shared bar.
        If bSym1IsFirstSym Then
            PraprePairTraderRatioCalculation(oDP1Copy, oDP2Copy, mtRatioSettings, fRatios, dDP, Math.Abs(fSym2Wt), nRatioCalculationDatasize, dEndDate, dStartDate)
        Else
            PraprePairTraderRatioCalculation(oDP2Copy, oDP1Copy, mtRatioSettings, fRatios, dDP, Math.Abs(fSym1Wt), nRatioCalculationDatasize, dEndDate, dStartDate)
        End If

        lRecordIndex1 = oDP1Copy.FindRecordByDate(dStartDate)
        lRecordIndex2 = oDP2Copy.FindRecordByDate(dStartDate)

        dLastBarDate = oDP1Copy.Date(lRecordIndex1)

        ' With detrend or a dynamic ratio, the non-sSym1 member is weighted by minus the latest
        ' ratio, fRatios(nRatioCalculationDatasize - 1), instead of by -fWt2.
        If mtRatioSettings.UseDetrend OrElse mtRatioSettings.RatioType = enuPairRatioDateType.Dynamic Then
            ' in cast of detrended pair trader we have weights being constantly updated depending on the period being detrended
            fOpen = (oDP1Copy.Open(lRecordIndex1) * TIIf(bSym1IsFirstSym, fSym1Wt, -fRatios(nRatioCalculationDatasize - 1))) + (oDP2Copy.Open(lRecordIndex2) * TIIf(Not bSym1IsFirstSym, fSym2Wt, -fRatios(nRatioCalculationDatasize - 1)))
            fClose = (oDP1Copy.Close(lRecordIndex1) * TIIf(bSym1IsFirstSym, fSym1Wt, -fRatios(nRatioCalculationDatasize - 1))) + (oDP2Copy.Close(lRecordIndex2) * TIIf(Not bSym1IsFirstSym, fSym2Wt, -fRatios(nRatioCalculationDatasize - 1)))
        Else
            fOpen = (oDP1Copy.Open(lRecordIndex1) * fSym1Wt) + (oDP2Copy.Open(lRecordIndex2) * fSym2Wt)
            fClose = (oDP1Copy.Close(lRecordIndex1) * fSym1Wt) + (oDP2Copy.Close(lRecordIndex2) * fSym2Wt)
        End If
        ' The extremes of the spread bar come from its open and close only, not from the members'
        ' highs and lows.
        fHigh = Math.Min(fOpen, fClose)
        fLow = Math.Max(fOpen, fClose)

        ' Volume is the plain mean of the two members, e.g. 100 and 300 give 200.
        fVolume = (oDP1Copy.Volume(lRecordIndex1) + oDP2Copy.Volume(lRecordIndex2)) / 2

        oDP.SetPrice(nRatioLen, fOpen, fLow, fHigh, fClose, fVolume, 0)

        ' Slot 1 always receives the sSym1 member's raw prices and slot 2 the other member's,
        ' whatever their order in the collection.
        If bSym1IsFirstSym Then
            oDP.SetPairPrice1(nRatioLen, oDP1Copy.Open(lRecordIndex1), oDP1Copy.High(lRecordIndex1), oDP1Copy.Low(lRecordIndex1), oDP1Copy.Close(lRecordIndex1), oDP1Copy.Volume(lRecordIndex1), 0)
            oDP.SetPairPrice2(nRatioLen, oDP2Copy.Open(lRecordIndex2), oDP2Copy.High(lRecordIndex2), oDP2Copy.Low(lRecordIndex2), oDP2Copy.Close(lRecordIndex2), oDP2Copy.Volume(lRecordIndex2), 0)
            oDP.RightEdgePairWeight1 = fSym1Wt
            If mtRatioSettings.UseDetrend OrElse mtRatioSettings.RatioType = enuPairRatioDateType.Dynamic Then
                oDP.RightEdgePairWeight2 = -fRatios(nRatioCalculationDatasize - 1)
            Else
                oDP.RightEdgePairWeight2 = fSym2Wt
            End If
        Else
            oDP.SetPairPrice2(nRatioLen, oDP1Copy.Open(lRecordIndex1), oDP1Copy.High(lRecordIndex1), oDP1Copy.Low(lRecordIndex1), oDP1Copy.Close(lRecordIndex1), oDP1Copy.Volume(lRecordIndex1), 0)
            oDP.SetPairPrice1(nRatioLen, oDP2Copy.Open(lRecordIndex2), oDP2Copy.High(lRecordIndex2), oDP2Copy.Low(lRecordIndex2), oDP2Copy.Close(lRecordIndex2), oDP2Copy.Volume(lRecordIndex2), 0)
            oDP.RightEdgePairWeight1 = fSym2Wt
            If mtRatioSettings.UseDetrend OrElse mtRatioSettings.RatioType = enuPairRatioDateType.Dynamic Then
                oDP.RightEdgePairWeight2 = -fRatios(nRatioCalculationDatasize - 1)
            Else
                oDP.RightEdgePairWeight2 = fSym1Wt
            End If
        End If

        ' For a fixed ratio, the ratio array is rebuilt with one entry per bar, each equal to the
        ' fixed second weight, -fWt2.
        If Not mtRatioSettings.UseDetrend AndAlso mtRatioSettings.RatioType <> enuPairRatioDateType.Dynamic Then
            ReDim fRatios(oDP.NumRec - 1)
            For i = 0 To fRatios.Length - 1
                fRatios(i) = TIIf(bSym1IsFirstSym, fSym2Wt, fSym1Wt)
            Next
        End If

        oDP.SetArrPairRatio(fRatios)

    End Sub

    ''' <summary>
    ''' Rebuilds the whole spread series from the two members. Both are copied and aligned through
    ''' PraprePairTraderRatioCalculation, then walked over the dates they share, and each shared bar
    ''' becomes one spread bar with the raw member prices stored beside it. The ratio array is kept
    ''' in mafRatios for UpdatePairTraderLastBar. Exits without change for non-spread types, an
    ''' empty member, a failed preparation, or when the shared range cannot be found in both copies.
    ''' </summary>
    Private Sub UpdatePairTraderSpread(ByVal nIndex As Integer)
        Dim j As Integer
        Dim oDP As CDP
        Dim dDP As CDP
        Dim fRatios() As Single = Nothing
        Dim fOpen() As Single, fHigh() As Single, fLow() As Single, fClose() As Single, fVolume() As Single
        Dim lTBOs() As Integer
        Dim dDates() As Date
        Dim fOpenInt() As Single
        Dim fDetrendedRatio As Single = 0.0
        Dim fOldRatio As Single
        Dim d1 As CDP
        Dim d2 As CDP
        Dim oDP1Copy As CDP = Nothing
        Dim oDP2Copy As CDP = Nothing
        Dim fSym1Wt As Single
        Dim fSym2Wt As Single
        Dim lSize As Integer
        Dim bSym1IsFirstSym As Boolean
        Dim dStartDate As Date, dEndDate As Date
        Dim nRatioCalculationDatasize As Integer, lNewRatioPairSize As Integer
        Dim lBarCount As Integer = 0
        Dim lDataIndex As Integer
        Dim lDP1CurRecIndex As Integer, lDP2CurRecIndex As Integer
        Dim lDP1StartDateIndex As Integer, lDP2StartDateIndex As Integer
        Dim lDP1EndDateIndex As Integer, lDP2EndDateIndex As Integer

        If mnSymbolType <> enuSymbolType.enuSymbolTypeStockSpread AndAlso mnSymbolType <> enuSymbolType.enuSymbolTypeFutureSpread Then Exit Sub

        oDP = maryPCS(nIndex).oDP
        oDP.IsPairTrader = True
        lSize = maryPCS(nIndex).MinRecs

        With mcolRTData.Values(0)
            ' Same weight assignment as UpdatePairTraderLastBar: the sSym1 member gets +fWt1 and
            ' the other gets -fWt2.
            If StrComp(.Symbol, mtRatioSettings.sSym1, CompareMethod.Text) = 0 Then
                fSym1Wt = mtRatioSettings.fWt1
                fSym2Wt = -mtRatioSettings.fWt2
                bSym1IsFirstSym = True
            Else
                fSym1Wt = -mtRatioSettings.fWt2
                fSym2Wt = mtRatioSettings.fWt1
                bSym1IsFirstSym = False
            End If

            d1 = .DPObject(maryPCS(nIndex).Periodicity, maryPCS(nIndex).Compression)
            d2 = mcolRTData.Values(1).DPObject(maryPCS(nIndex).Periodicity, maryPCS(nIndex).Compression)

            If d1.NumRec = 0 Then Exit Sub
            If d2.NumRec = 0 Then Exit Sub

            oDP1Copy = d1.Copy()
            oDP2Copy = d2.Copy()

            If bSym1IsFirstSym Then
                ' The dates are passed as dEndDate, dStartDate here too, so dEndDate holds the
                ' first shared date and dStartDate the last, and the scans below search for them
                ' that way.
                If PraprePairTraderRatioCalculation(oDP1Copy, oDP2Copy, mtRatioSettings, fRatios, dDP, Math.Abs(fSym2Wt), nRatioCalculationDatasize, dEndDate, dStartDate) = False Then Exit Sub
            Else
                If PraprePairTraderRatioCalculation(oDP2Copy, oDP1Copy, mtRatioSettings, fRatios, dDP, Math.Abs(fSym1Wt), nRatioCalculationDatasize, dEndDate, dStartDate) = False Then Exit Sub
            End If

            'Find the start index for both dp's
            While lDP1CurRecIndex < oDP1Copy.NumRec AndAlso oDP1Copy.Date(lDP1CurRecIndex) <> dEndDate
                lDP1CurRecIndex += 1
            End While

            While lDP2CurRecIndex < oDP2Copy.NumRec AndAlso oDP2Copy.Date(lDP2CurRecIndex) <> dEndDate
                lDP2CurRecIndex += 1
            End While

            'If we did not reach the end of either of the dps then continue process
            If oDP1Copy.Date(lDP1CurRecIndex) = oDP2Copy.Date(lDP2CurRecIndex) Then
                ' Both forward scans stopped on the same date, so these are the first bars of the
                ' shared range in each copy.
                lDP1StartDateIndex = lDP1CurRecIndex
                lDP2StartDateIndex = lDP2CurRecIndex

                'Find the end index for both dp's assuming that both dp's started on the same date and reduce the end by start index from both dps
                lDP1CurRecIndex = oDP1Copy.NumRec - 1
                ' The backward scans look for the last shared date and may not pass the start
                ' indexes; both must land on the same date before any output is written.
                lDP2CurRecIndex = oDP2Copy.NumRec - 1

                While lDP1CurRecIndex >= lDP1StartDateIndex AndAlso oDP1Copy.Date(lDP1CurRecIndex) <> dStartDate
                    lDP1CurRecIndex -= 1
                End While

                While lDP2CurRecIndex >= lDP2StartDateIndex AndAlso oDP2Copy.Date(lDP2CurRecIndex) <> dStartDate
                    lDP2CurRecIndex -= 1
                End While

                If oDP1Copy.Date(lDP1CurRecIndex) = oDP2Copy.Date(lDP2CurRecIndex) AndAlso lDP1CurRecIndex >= lDP1StartDateIndex AndAlso lDP2CurRecIndex >= lDP2StartDateIndex Then
                    lDP1EndDateIndex = lDP1CurRecIndex
                    lDP2EndDateIndex = lDP2CurRecIndex

                    ' The spread is sized to the bar count from the preparation step and later
                    ' trimmed to the bars actually written.
                    oDP.SetNumRec(nRatioCalculationDatasize)
                    If oDP.NumRec = 0 Then
                        Exit Sub
                    End If

                    lNewRatioPairSize = oDP.NumRec

                    ReDim fOpen(lNewRatioPairSize - 1)
                    ReDim fClose(lNewRatioPairSize - 1)
                    ReDim fHigh(lNewRatioPairSize - 1)
                    ReDim fLow(lNewRatioPairSize - 1)
                    ReDim fVolume(lNewRatioPairSize - 1)
                    ' Open interest is not computed for the spread, so this array keeps its
                    ' default zeros.
                    ReDim fOpenInt(lNewRatioPairSize - 1)
                    ReDim dDates(lNewRatioPairSize - 1)
                    ReDim lTBOs(lNewRatioPairSize - 1)

                    oDP.SetPairPricesSize(lNewRatioPairSize)

                    lDataIndex = 0

                    lDP1CurRecIndex = lDP1StartDateIndex
                    lDP2CurRecIndex = lDP2StartDateIndex

                    ' Two-pointer merge over the shared range: when dates differ, the copy that is
                    ' behind advances until it reaches or passes the other, and the loop re-checks
                    ' before using the bar, so only dates present in both copies produce output.
                    While lDP1CurRecIndex <= lDP1EndDateIndex AndAlso lDP2CurRecIndex <= lDP2EndDateIndex
                        If oDP1Copy.Date(lDP1CurRecIndex) <> oDP2Copy.Date(lDP2CurRecIndex) Then
                            If oDP1Copy.Date(lDP1CurRecIndex) < oDP2Copy.Date(lDP2CurRecIndex) Then
                                While oDP1Copy.Date(lDP1CurRecIndex) < oDP2Copy.Date(lDP2CurRecIndex) AndAlso lDP1CurRecIndex <= lDP1EndDateIndex
                                    lDP1CurRecIndex = lDP1CurRecIndex + 1
                                End While
                            Else
                                While oDP1Copy.Date(lDP1CurRecIndex) > oDP2Copy.Date(lDP2CurRecIndex) AndAlso lDP2CurRecIndex <= lDP2EndDateIndex
                                    lDP2CurRecIndex = lDP2CurRecIndex + 1
                                End While
                            End If
                        End If

                        If oDP1Copy.Date(lDP1CurRecIndex) <> oDP2Copy.Date(lDP2CurRecIndex) Then Continue While

                        If lDataIndex < oDP.NumRec Then
                            ' For the beta method the first DetrendPeriod shared bars only warm up
                            ' the ratio and write no output bar; lBarCount counts every shared
                            ' bar, whether it is written or not.
                            If mtRatioSettings.RatioMethod <> enuSymPairRatioMethod.BetaRatio OrElse (mtRatioSettings.RatioMethod = enuSymPairRatioMethod.BetaRatio AndAlso lBarCount >= mtRatioSettings.DetrendPeriod) Then
                                dDates(lDataIndex) = oDP1Copy.Date(lDP1CurRecIndex)
                                If mtRatioSettings.UseDetrend OrElse mtRatioSettings.RatioType = enuPairRatioDateType.Dynamic Then
                                    ' fRatios is indexed by aligned bar, not by source record,
                                    ' until the Beta shift below lines it up with the output bars.
                                    fOpen(lDataIndex) = (oDP1Copy.Open(lDP1CurRecIndex) * TIIf(bSym1IsFirstSym, fSym1Wt, -fRatios(lBarCount))) + (oDP2Copy.Open(lDP2CurRecIndex) * TIIf(Not bSym1IsFirstSym, fSym2Wt, -fRatios(lBarCount)))
                                    fClose(lDataIndex) = (oDP1Copy.Close(lDP1CurRecIndex) * TIIf(bSym1IsFirstSym, fSym1Wt, -fRatios(lBarCount))) + (oDP2Copy.Close(lDP2CurRecIndex) * TIIf(Not bSym1IsFirstSym, fSym2Wt, -fRatios(lBarCount)))
                                Else
                                    fOpen(lDataIndex) = (oDP1Copy.Open(lDP1CurRecIndex) * fSym1Wt) + (oDP2Copy.Open(lDP2CurRecIndex) * fSym2Wt)
                                    fClose(lDataIndex) = (oDP1Copy.Close(lDP1CurRecIndex) * fSym1Wt) + (oDP2Copy.Close(lDP2CurRecIndex) * fSym2Wt)
                                End If
                                fHigh(lDataIndex) = Math.Max(fOpen(lDataIndex), fClose(lDataIndex))
                                fLow(lDataIndex) = Math.Min(fOpen(lDataIndex), fClose(lDataIndex))
                                fVolume(lDataIndex) = (oDP1Copy.Volume(lDP1CurRecIndex) + oDP2Copy.Volume(lDP2CurRecIndex)) / 2
                                ' Offsets come from the first copy because both copies have the
                                ' same date at this point.
                                lTBOs(lDataIndex) = oDP1Copy.TBO(lDP1CurRecIndex)

                                If bSym1IsFirstSym Then
                                    oDP.SetPairPrice1(lDataIndex, oDP1Copy.Open(lDP1CurRecIndex), oDP1Copy.High(lDP1CurRecIndex), oDP1Copy.Low(lDP1CurRecIndex), oDP1Copy.Close(lDP1CurRecIndex), oDP1Copy.Volume(lDP1CurRecIndex), 0)
                                    oDP.SetPairPrice2(lDataIndex, oDP2Copy.Open(lDP2CurRecIndex), oDP2Copy.High(lDP2CurRecIndex), oDP2Copy.Low(lDP2CurRecIndex), oDP2Copy.Close(lDP2CurRecIndex), oDP2Copy.Volume(lDP2CurRecIndex), 0)
                                Else
                                    oDP.SetPairPrice2(lDataIndex, oDP1Copy.Open(lDP1CurRecIndex), oDP1Copy.High(lDP1CurRecIndex), oDP1Copy.Low(lDP1CurRecIndex), oDP1Copy.Close(lDP1CurRecIndex), oDP1Copy.Volume(lDP1CurRecIndex), 0)
                                    oDP.SetPairPrice1(lDataIndex, oDP2Copy.Open(lDP2CurRecIndex), oDP2Copy.High(lDP2CurRecIndex), oDP2Copy.Low(lDP2CurRecIndex), oDP2Copy.Close(lDP2CurRecIndex), oDP2Copy.Volume(lDP2CurRecIndex), 0)
                                End If

                                lDataIndex = lDataIndex + 1
                            End If
                        End If

                        lBarCount = lBarCount + 1

                        lDP1CurRecIndex += 1
                        lDP2CurRecIndex += 1
                    End While

                    ' Right-edge weights and member copies are stored in sSym1 order; with a
                    ' varying ratio the second weight is minus the ratio's last entry.
                    If bSym1IsFirstSym Then
                        oDP.RightEdgePairWeight1 = fSym1Wt
                        If mtRatioSettings.UseDetrend OrElse mtRatioSettings.RatioType = enuPairRatioDateType.Dynamic Then
                            oDP.RightEdgePairWeight2 = -fRatios(fRatios.Length - 1)
                        Else
                            oDP.RightEdgePairWeight2 = fSym2Wt
                        End If
                        oDP.PairDP1 = oDP1Copy
                        oDP.PairDP2 = oDP2Copy
                    Else
                        oDP.RightEdgePairWeight1 = fSym2Wt
                        If mtRatioSettings.UseDetrend OrElse mtRatioSettings.RatioType = enuPairRatioDateType.Dynamic Then
                            oDP.RightEdgePairWeight2 = -fRatios(fRatios.Length - 1)
                        Else
                            oDP.RightEdgePairWeight2 = fSym1Wt
                        End If
                        oDP.PairDP1 = oDP2Copy
                        oDP.PairDP2 = oDP1Copy
                    End If

                    ' When fewer bars were written than allocated, e.g. after the beta warm-up or
                    ' dates missing from one member, every array is cut to lDataIndex and the
                    ' record count is reduced to match.
                    If lDataIndex < oDP.NumRec Then
                        ReDim Preserve dDates(lDataIndex - 1)
                        ReDim Preserve fOpen(lDataIndex - 1)
                        ReDim Preserve fHigh(lDataIndex - 1)
                        ReDim Preserve fLow(lDataIndex - 1)
                        ReDim Preserve fClose(lDataIndex - 1)
                        ReDim Preserve fVolume(lDataIndex - 1)
                        ReDim Preserve lTBOs(lDataIndex - 1)
                        ReDim Preserve fOpenInt(lDataIndex - 1)

                        If mtRatioSettings.RatioMethod = enuSymPairRatioMethod.BetaRatio AndAlso Not fRatios Is Nothing Then
                            ' Drops the warm-up ratios so entry 0 belongs to output bar 0, e.g.
                            ' with DetrendPeriod 20 the ratio for shared bar 20 moves to index 0.
                            Array.Copy(fRatios, mtRatioSettings.DetrendPeriod, fRatios, 0, lDataIndex)
                            ReDim Preserve fRatios(lDataIndex - 1)
                        End If

                        oDP.SetNumRec(lDataIndex)
                    End If

                    ' A fixed ratio is expanded into one entry per written bar, each -fWt2,
                    ' matching what UpdatePairTraderLastBar builds.
                    If Not mtRatioSettings.UseDetrend AndAlso mtRatioSettings.RatioType <> enuPairRatioDateType.Dynamic Then
                        ReDim Preserve fRatios(lDataIndex - 1)
                        fOldRatio = TIIf(bSym1IsFirstSym, fSym2Wt, fSym1Wt)
                        For j = 0 To lDataIndex - 1
                            fRatios(j) = fOldRatio
                        Next
                    End If

                    ' Kept in shared state for UpdatePairTraderLastBar, which only grows this
                    ' array.
                    mafRatios = fRatios

                    oDP.SetArrPairRatio(fRatios)
                    ' The price arrays are applied last, with the count taken from the trimmed
                    ' date array.
                    oDP.SetPriceArr(dDates.Length, fOpen, fHigh, fLow, fClose, fVolume, dDates, fOpenInt)
                    oDP.SetArrTBO(lTBOs)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Computes one current ratio between two member series after aligning them with
    ''' PraprePairTraderRatioCalculation. The price method takes the ratio of the members' last
    ''' values, and the beta method takes the ratio of their latest betas against the reference
    ''' series. fRatio is set to 0 when preparation fails and left unchanged for other methods or
    ''' when there is no reference series.
    ''' </summary>
    Public Shared Sub CalculateRightEdgeRatio(ByRef oDp1 As CDP, ByRef oDp2 As CDP, ByRef oDpRef As CDP, ByVal tSettings As t_RatioSettings, ByRef fRatio As Single, ByRef dStartDate As Date, ByRef dEndDate As Date)
        Dim oBetaIndiDp1() As Single, oBetaIndiDp2() As Single
        Dim sClarr As String = String.Empty

        Try
            ' Unlike in the spread routines, the dates are passed in the parameter order, and no
            ' ratio array or size is requested.
            If PraprePairTraderRatioCalculation(oDp1, oDp2, tSettings, Nothing, oDpRef, 0, 0, dStartDate, dEndDate) = False Then
                fRatio = 0.0
                Exit Sub
            End If
            ' Both members are read over the same aligned range, and the last element of each
            ' array serves as the right-edge value.
            Call CUtility.GetDataSetByDateRange(oDp1, dStartDate, dEndDate, oBetaIndiDp1)
            Call CUtility.GetDataSetByDateRange(oDp2, dStartDate, dEndDate, oBetaIndiDp2)

            Dim lSize As Integer = oBetaIndiDp1.Length

            Select Case tSettings.RatioMethod
                Case enuSymPairRatioMethod.PriceRatio
                    fRatio = (oBetaIndiDp1(lSize - 1) / oBetaIndiDp2(lSize - 1))
                Case enuSymPairRatioMethod.BetaRatio
                    If oDpRef Is Nothing Then Exit Sub

                    Dim oBetaIndiRef() As Single
                    Dim oBetaIndiDpBatio1() As Single
                    Dim oBetaIndiDpBatio2() As Single

                    Call CUtility.GetDataSetByDateRange(oDpRef, dStartDate, dEndDate, oBetaIndiRef)

                    ' Both betas use identical arguments against the same reference values, so
                    ' they cover the same bars, e.g. 250 values with DetrendPeriod 20 give first
                    ' arguments 229 and 21.
                    goIndiLib.indBeta(lSize - tSettings.DetrendPeriod - 1, 1 + tSettings.DetrendPeriod, tSettings.DetrendPeriod, oBetaIndiDp1, oBetaIndiRef, oBetaIndiDpBatio1)
                    goIndiLib.indBeta(lSize - tSettings.DetrendPeriod - 1, 1 + tSettings.DetrendPeriod, tSettings.DetrendPeriod, oBetaIndiDp2, oBetaIndiRef, oBetaIndiDpBatio2)

                    fRatio = oBetaIndiDpBatio1(oBetaIndiDpBatio1.Length - 1) / oBetaIndiDpBatio2(oBetaIndiDpBatio2.Length - 1)
            End Select
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sClarr)
            ' sClarr, passed to the exception filter, is appended to the logged stack trace;
            ' exceptions the filter rejects are not caught here.
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sClarr)
        End Try
    End Sub

    ''' <summary>
    ''' This function will make sure that we have dps with same start date to running pair trader calcultion on the same bar of both dps.
    ''' ByRef oDp1, and oDp2 might get modified due to this function. 
    ''' </summary>
    ''' <param name="oDp1">This is the first reference dp to pass in </param>
    ''' <param name="oDp2">This is the second reference dp to pass in</param>
    ''' <param name="oDpRef">This is the third reference dp to pass in which is the beta or ratio symbol dp</param>
    ''' <param name="dStartDate">The value of this is going to be modified to reflect the start date from which both dp's contains data</param>
    ''' <param name="dEndDate">This is the end date which is also to reflect the last date from which both dp's contains data</param>
    ''' <remarks></remarks>
    Public Shared Function PraprePairTraderRatioCalculation(ByRef oDp1 As CDP, ByRef oDP2 As CDP, ByVal tRatioSettings As t_RatioSettings, ByRef afRatio() As Single, ByRef oDpRef As CDP, ByVal fRatio As Single, ByRef nDpSize As Integer, ByRef dStartDate As Date, ByRef dEndDate As Date) As Boolean
        ' Aligns the member DPs to a common range and sizes the ratio output before any ratio is
        ' computed; a failed step or a caught exception returns False.
        Dim sClarr As String = String.Empty

        Try
            'Check if we are doing the beta or ration method
            If tRatioSettings.RatioMethod = enuSymPairRatioMethod.BetaRatio Then
                'We need to retrieve the data for the beta symbol.
                Dim tsym = New tSymbol()
                ' The fields of betaSymType are used below to fetch the reference data.
                Dim betaSymType As tSymbol
                tsym.sSymbol = tRatioSettings.sBetaRefSymbol

                'Here the beta symbol should be from US.
                If Not goOTProcessCallback.ResolveSymbolEx(tRatioSettings.sBetaRefSymbol, "US", "", -1, tsym, betaSymType) Then
                    ' The beta reference symbol is resolved in the US market only; an unresolved
                    ' symbol returns False.
                    Return False
                End If

                Dim dp2 As CDP, data2 As CRTData = goDataServer.GetReferenceEx(tRatioSettings.sBetaRefSymbol, betaSymType.sCountry, betaSymType.sExchange, betaSymType.nSymbolType, Nothing, Nothing)
                ' Requests bars at oDp1's periodicity and compression so the reference can line up
                ' with the members.
                data2.RequestIntradayDataPCSpecific(oDp1.Periodicity, oDp1.Compression)
                dp2 = data2.DPObject(oDp1.Periodicity, oDp1.Compression)
                If dp2 Is Nothing OrElse dp2.NumRec = 0 Then
                    Return False
                Else
                    ' The reference is trimmed to its last records, no more than the longer member
                    ' has, e.g. members of 300 and 250 bars keep at most the reference's last 300.
                    If dp2.NumRec > Math.Max(oDp1.NumRec, oDP2.NumRec) Then
                        dp2 = dp2.CopyLastNumRec(Math.Max(oDp1.NumRec, oDP2.NumRec))
                    End If
                End If

                ' oDpRef is set from dp2.Copy() and then aligned together with the members.
                oDpRef = dp2.Copy()

                FindTheDateRangeToCoverAllDPs(oDp1, oDP2, oDpRef, dStartDate, dEndDate)

                MakeDpsWithSameStartDate(oDp1, oDP2, oDpRef, dStartDate, dEndDate)
                ' The bar count includes both ends, e.g. 9 trade bars between start and end give
                ' nDpSize 10; afRatio is not resized in this branch.
                nDpSize = oDp1.TradePeriodPC.NumTradeBarsBetween(dStartDate, dEndDate) + 1
            Else
                ' For the reference-symbol method no range is computed here, and nDpSize is left
                ' as passed in.
                If tRatioSettings.RatioMethod <> enuSymPairRatioMethod.RefSymbolRatio Then
                    FindTheDateRangeToCoverAllDPs(oDp1, oDP2, Nothing, dStartDate, dEndDate)
                    MakeDpsWithSameStartDate(oDp1, oDP2, Nothing, dStartDate, dEndDate)
                    nDpSize = oDp1.TradePeriodPC.NumTradeBarsBetween(dStartDate, dEndDate) + 1
                    ' afRatio gets one slot per bar of the aligned range.
                    ReDim afRatio(nDpSize - 1)
                End If
            End If

            'In case we are using a starting date type for  the ratio
            If tRatioSettings.RatioType = enuPairRatioDateType.Dynamic Then

                ' Only dynamic ratio types compute per-bar ratios here; other types return with
                ' afRatio as sized above, or unchanged.
                DetrendOrDynamicCalculation(oDp1, oDP2, oDpRef, dStartDate, dEndDate, tRatioSettings.RatioLookbackPeriod, tRatioSettings.DetrendPeriod, tRatioSettings.RatioMethod, tRatioSettings.RatioType, fRatio, tRatioSettings.UseDetrend, afRatio)
            End If

            Return True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sClarr)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sClarr)
        End Try
        ' Reached only when an exception was caught and logged.
        Return False
    End Function

#Region " Composite High/Low Calculation Functions "

    ''' <summary>
    ''' Finds the high and low of a weighted two-symbol combination from all four pairings of each
    ''' member's high and low, because with a negative weight the extreme comes from opposite ends
    ''' of the two ranges. E.g. weights 1 and -1 with high/low 10/8 and 5/4 give 5, 6, 3 and 4, so
    ''' high 6 and low 3.
    ''' </summary>
    Private Sub CalculatePairHLPrices(ByVal fHigh1 As Single, ByVal fHigh2 As Single, ByVal fLow1 As Single, ByVal fLow2 As Single, ByVal fWt1 As Single, ByVal fWt2 As Single, ByRef fHigh As Single, ByRef fLow As Single)
        Dim f1 As Single, f2 As Single, f3 As Single, f4 As Single

        f1 = fHigh1 * fWt1 + fHigh2 * fWt2
        f2 = fHigh1 * fWt1 + fLow2 * fWt2
        f3 = fLow1 * fWt1 + fHigh2 * fWt2
        f4 = fLow1 * fWt1 + fLow2 * fWt2

        fHigh = Math.Max(f1, f2)
        fHigh = Math.Max(fHigh, f3)
        fHigh = Math.Max(fHigh, f4)

        fLow = Math.Min(f1, f2)
        fLow = Math.Min(fLow, f3)
        fLow = Math.Min(fLow, f4)
    End Sub

#End Region

#End Region

End Class
