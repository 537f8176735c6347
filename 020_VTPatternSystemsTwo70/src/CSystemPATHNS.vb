' Detects three-swing reversal shapes in price bars and emits long or short signals, optionally
' drawing them. CreatePlot and CreateSignals read the same parameter slots and pass them to
' RunSignals. RunSignals builds the ATR and range arrays once, then calls CalculateHNS once for
' each pivot sensitivity that the pivot-term setting selects. CalculateHNS walks the bars and lets
' CPivots keep a rolling set of the latest peaks and troughs. On each update it tests whether the
' middle of the three latest swings on one side sits beyond its neighbours, plus anchoring,
' neckline slope, age, width and an optional trendline close.
Imports VTBase70
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Public Class CSystemPATHNS
    'pattern = PATHNS
    Inherits CSystemBase

    'indicators: ATR

    Public Overrides Sub CreatePlot(ByVal oDP As VTBase70.CNSDPBase, ByVal oSignals As VTBase70.CSignalsBase, ByVal oIndicators As VTBase70.CIndicatorLibBase, ByVal oPlot As VTBase70.CSystemPlotBase)
        Const ObjectName As String = "PATHNS.CreatePlot"

        Dim NErr As String = String.Empty
        Try

            ' Runs over every loaded bar, 0 to NumRec - 1, with plotting on. Parameter slots map
            ' as: 5 ATR periods, 0 pivot term, 1 head ratio, 2 max slope, 4 width, 3 anchor, 6
            ' trendline.
            RunSignals(0, oDP.NumRec - 1, ParameterValue(5), ParameterValue(0), ParameterValue(1), ParameterValue(2), _
                oDP, ParameterValue(4), ParameterValue(3), oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth, ParameterValue(6))

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, NErr)
            ' Reached only when FilterNativeException accepts the exception; others pass on to the
            ' caller. The error is logged and no further signals are produced.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & NErr, False)
        End Try
    End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As VTBase70.CNSDPBase, ByVal oSignals As VTBase70.CSignalsBase, ByVal oIndicators As VTBase70.CIndicatorLibBase)
        Const ObjectName As String = "PATHNS.CreateSignals"
        Dim NErr As String = String.Empty
        Try

            ' Same slot mapping as CreatePlot, but limited to the caller's range and with no plot
            ' object; bPlot False keeps CalculateHNS from touching oPlot.
            RunSignals(nStartRec, nEndRec, ParameterValue(5), ParameterValue(0), ParameterValue(1), ParameterValue(2), _
                oDP, ParameterValue(4), ParameterValue(3), oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth, ParameterValue(6))

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, NErr)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & NErr, False)
        End Try
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        Const ObjectName As String = "PATHNS.WarmupPeriod"
        Dim NErr As String = String.Empty
        Try
            ' The lead-in grows with the pivot term in slot 0, plus the ATR length from slot 5.
            ' Term 1 needs 158, 2 or 3 need 282, and higher terms 439. Example: term 5 with 14 ATR
            ' periods gives 439 + 14 = 453 bars.
            If afMaxParam(0) = 1 Then
                Return 158 + CInt(afMaxParam(5))
            ElseIf afMaxParam(0) <= 3 Then
                Return 282 + CInt(afMaxParam(5))
            Else
                Return 439 + CInt(afMaxParam(5))
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, NErr)
            ' If the filter catches an error, the function ends without a Return and yields 0.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & NErr, False)
        End Try
    End Function

#Region "Public Calculation Methods"

    ''' <summary>
    ''' Validates the range, loads price arrays and indicators, then runs the detector once per
    ''' chosen pivot sensitivity. Nothing is written when the ATR lead-in leaves no bars or when
    ''' indicator setup fails.
    ''' </summary>
    Private Shared Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal nATRPeriods As Integer, ByVal nPivotTerm As Integer, ByVal nHeadRatio As Integer, ByVal fMaxSlope As Single, _
    ByVal oDP As VTBase70.CNSDPBase, ByVal nWidth As Integer, ByVal fAnchor As Single, ByVal oSignals As VTBase70.CSignalsBase, ByVal oIndicators As VTBase70.CIndicatorLibBase, ByVal oPlot As VTBase70.CSystemPlotBase, ByVal bPlot As Boolean, ByVal anColor() As Integer, ByVal anStyle() As enuLineStyle, ByVal anWidth() As Short, ByVal nTrendline As Integer)


        Dim nHighs() As Single, nlows() As Single, nClose() As Single, nRangeOpen() As Single, nRangeClose() As Single
        Dim nATR() As Single
        Dim bLong As Boolean, bShort As Boolean, bBoth As Boolean
        Dim nPivots As Integer = 5

        bLong = False
        bShort = False
        bBoth = False
        ' nPivotTerm acts as a bit mask: 1 selects the 1.0/1.5 sensitivity pair, 2 the 2.0/2.5
        ' pair, 4 the 3.0/3.5 pair, and 3, 5, 6, 7 combine them. Any other value leaves all flags
        ' False and no scan runs. Each CalculateHNS call still tests both long and short setups.
        Select Case nPivotTerm
            Case 1
                bLong = True
            Case 2
                bShort = True
            Case 3
                bLong = True
                bShort = True
            Case 4
                bBoth = True
            Case 5
                bLong = True
                bBoth = True
            Case 6
                bShort = True
                bBoth = True
            Case 7
                bLong = True
                bShort = True
                bBoth = True
        End Select

        Dim nTotalRec As Integer = nEndRec - nStartRec + 1
        ' The first nATRPeriods bars are skipped so ATR values exist. Example: start 0, 14
        ' periods, end 10 gives nStart 14 > 10, and the method exits.
        Dim nStart As Integer = nStartRec + nATRPeriods
        If nStart > nEndRec Then Exit Sub

        nHighs = oDP.ArrHigh
        nlows = oDP.ArrLow
        nClose = oDP.ArrClose
        ' bInitIndicators is handed the unset nRangeOpen, nATR and nRangeClose arrays; a False
        ' result stops the run before any detection. nRangeClose is later passed as the
        ' typical-price series.
        If Not CInitPat.bInitIndicators(nHighs, nlows, nClose, nRangeOpen, nATR, nRangeClose, nStartRec, nTotalRec, nStart, nATRPeriods, oIndicators) Then Exit Sub
        If bLong Then
            ' nHeadRatio / 50 turns the setting into an ATR multiple: 25 gives a 0.5 ATR gap that
            ' the middle swing must clear on both sides.
            CalculateHNS(nHighs, nlows, nClose, nATR, nRangeClose, oSignals, oPlot, bPlot, _
                fAnchor, 1.0F, nHeadRatio / 50, fMaxSlope, nWidth, nStart, nEndRec, nTrendline, anColor, anStyle, anWidth)
            CalculateHNS(nHighs, nlows, nClose, nATR, nRangeClose, oSignals, oPlot, bPlot, _
                fAnchor, 1.5F, nHeadRatio / 50, fMaxSlope, nWidth, nStart, nEndRec, nTrendline, anColor, anStyle, anWidth)
        End If

        If bShort Then
            CalculateHNS(nHighs, nlows, nClose, nATR, nRangeClose, oSignals, oPlot, bPlot, _
                 fAnchor, 2.0F, nHeadRatio / 50, fMaxSlope, nWidth, nStart, nEndRec, nTrendline, anColor, anStyle, anWidth)
            CalculateHNS(nHighs, nlows, nClose, nATR, nRangeClose, oSignals, oPlot, bPlot, _
                    fAnchor, 2.5F, nHeadRatio / 50, fMaxSlope, nWidth, nStart, nEndRec, nTrendline, anColor, anStyle, anWidth)
        End If

        If bBoth Then
            CalculateHNS(nHighs, nlows, nClose, nATR, nRangeClose, oSignals, oPlot, bPlot, _
                 fAnchor, 3.0F, nHeadRatio / 50, fMaxSlope, nWidth, nStart, nEndRec, nTrendline, anColor, anStyle, anWidth)
            CalculateHNS(nHighs, nlows, nClose, nATR, nRangeClose, oSignals, oPlot, bPlot, _
                  fAnchor, 3.5F, nHeadRatio / 50, fMaxSlope, nWidth, nStart, nEndRec, nTrendline, anColor, anStyle, anWidth)
        End If

    End Sub


    ''' <summary>
    ''' Scans bars nStart to nEndRec for one pivot sensitivity. Pivot arrays are sized 0 to 5, and
    ''' index 0 is the most recent swing, as the plot from pivot 0 to bar i and the age test on
    ''' index 2 rely on. A signal needs a pivot update from bCalculatePivots and bPivotNewLong True.
    ''' </summary>
    Private Shared Sub CalculateHNS(ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afATR() As Single, ByRef afTypicalPrice() As Single, ByVal oSignals As VTBase70.CSignalsBase, ByVal oPlot As VTBase70.CSystemPlotBase, ByVal bPlot As Boolean, ByVal fAnchor As Single, _
        ByVal nPivotSense As Single, ByVal nHeadRatio As Single, ByVal fMaxSlope As Single, ByVal nWidth As Integer, ByVal nStart As Integer, ByVal nEndRec As Integer, ByVal nTrendline As Integer, ByVal anColor() As Integer, ByVal anStyle() As enuLineStyle, ByVal anWidth() As Short)
        Dim nHigh() As Single, nLow() As Single, nSide As Integer, nPrvSlope As Single
        Dim nHighPiv() As Integer, nLowPiv() As Integer
        Dim bTmpShort As Boolean, bTmpLong As Boolean, i As Integer
        Dim bLongY As Boolean, bShortY As Boolean, bWidth As Boolean, jj As Integer, jjShort As Integer
        Dim nPivots As Integer = 5
        Dim nAnchor As Single, fLastPrice As Single
        Dim b As Boolean, bPivotNewLong As Boolean
        Dim bAnchor As Boolean, nThisTrend As Single
        Dim nLast As Integer

        ReDim nHigh(nPivots), nHighPiv(nPivots), nLow(nPivots), nLowPiv(nPivots)
        ' Seeds the pivot state at nStart. nSide, fLastPrice, nLast and bPivotNewLong are then
        ' carried through every bCalculatePivots call, so they belong to this one scan.
        CPivots.bInitializePivots(afHigh, afLow, afClose, nSide, fLastPrice, nLast, nLowPiv, nLow, nHighPiv, nHigh, bPivotNewLong, nPivots, nStart)
        For i = nStart To nEndRec
            If CPivots.bCalculatePivots(afHigh(i), afLow(i), afClose(i), afTypicalPrice, i, nSide, fLastPrice, nLast, nLowPiv, nLow, nHighPiv, nHigh, _
                  nPivotSense, bPivotNewLong, afATR) Then
                ' The nSide 1 branch looks for a long setup: three troughs with the middle one
                ' lowest, below a neckline through the last two peaks.
                If nSide = 1 And bPivotNewLong Then
                    'slope of the line through the last two peaks, in ATR units
                    nPrvSlope = (nHigh(0) - nHigh(1)) / (nHighPiv(0) - nHighPiv(1))
                    ' Dividing by ATR at bar i makes the slope scale-free. Example: peaks of 105
                    ' at bar 120 and 104 at bar 100 give 0.05 per bar. With ATR 2 that is 0.025,
                    ' which fails a max slope of 10 (limit 10 / 500 = 0.02).
                    nPrvSlope = nPrvSlope / afATR(i)
                    'the middle trough is lower than the other troughs
                    bLongY = (nLow(0) > nLow(1) + nHeadRatio * afATR(nLowPiv(1)) And nLow(2) > nLow(1) + nHeadRatio * afATR(nLowPiv(1))) And nHigh(0) > nLow(2) And nLow(0) < nHigh(1)
                    ' The anchor distance is the combined height of the two peaks above the middle
                    ' trough, scaled by fAnchor. It is added to the oldest trough to give the
                    ' level checked by bGoodLongAnchor with 300 and 2. jj, passed to that check,
                    ' picks the peak drawn as the first leg.
                    nAnchor = (nHigh(0) + nHigh(1) - 2 * nLow(1)) * fAnchor
                    bAnchor = CAnchor.bGoodLongAnchor(nLowPiv, nLow, nHighPiv, nHigh, nLow(2) + nAnchor, 300, 2, jj)
                    'the trend does not start too many bars back in the past
                    bTmpShort = (i - nHighPiv(2) < 200) And nPrvSlope > 0 - fMaxSlope / 500 And nPrvSlope < fMaxSlope / 500
                    'price closes above the trendline
                    If nTrendline = 1 Then
                        ' Multiplying back by ATR(i) returns the neckline to price units,
                        ' projected from peak 1 forward to bar i.
                        nThisTrend = nPrvSlope * afATR(i) * (i - nHighPiv(1)) + nHigh(1)
                        b = afClose(i) > nThisTrend
                    Else
                        b = True
                    End If
                    bWidth = CAnchor.bGoodPivotWidth(nLowPiv, nHighPiv, i, nWidth, 3)
                    bTmpLong = bLongY And bTmpShort And bAnchor And b And bWidth
                    If bTmpLong = True Then
                        ' Clearing bPivotNewLong stops further signals in this scan until the
                        ' pivot routine sets it again, since both branches require it.
                        bPivotNewLong = False
                        oSignals.AddSignal(enuSignals.enuSignalsLong, i)
                        If bPlot Then
                            ' The marker sits 20 price units below the close. The lines trace the
                            ' zigzag from bar i back through trough 0, peak 0, trough 1, peak 1,
                            ' trough 2 and peak jj, with the neckline drawn in anColor(0) when
                            ' enabled.
                            oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, i, afClose(i) - 20, enuPCDChartZone.enuChartZonePricePlot)
                            oPlot.PlotPriceLine(nLowPiv(0), nLow(0), i, afClose(i), anColor(1), enuLineStyle.enuLineStyleSolid, anWidth(1))
                            oPlot.PlotPriceLine(nHighPiv(0), nHigh(0), nLowPiv(0), nLow(0), anColor(1), enuLineStyle.enuLineStyleSolid, anWidth(1))
                            oPlot.PlotPriceLine(nLowPiv(1), nLow(1), nHighPiv(0), nHigh(0), anColor(1), enuLineStyle.enuLineStyleSolid, anWidth(1))
                            oPlot.PlotPriceLine(nHighPiv(1), nHigh(1), nLowPiv(1), nLow(1), anColor(1), enuLineStyle.enuLineStyleSolid, anWidth(1))
                            oPlot.PlotPriceLine(nLowPiv(2), nLow(2), nHighPiv(1), nHigh(1), anColor(1), enuLineStyle.enuLineStyleSolid, anWidth(1))
                            oPlot.PlotPriceLine(nHighPiv(jj), nHigh(jj), nLowPiv(2), nLow(2), anColor(1), enuLineStyle.enuLineStyleSolid, anWidth(1))
                            If nTrendline = 1 Then
                                oPlot.PlotPriceLine(nHighPiv(1), nHigh(1), i, nThisTrend, anColor(0), enuLineStyle.enuLineStyleSolid, anWidth(1))
                            End If
                        End If
                    End If
                ElseIf nSide = -1 And bPivotNewLong = True Then
                    'slope of the line through the last two troughs, in ATR units
                    nPrvSlope = (nLow(0) - nLow(1)) / (nLowPiv(0) - nLowPiv(1))
                    ' Mirrors the long case: the slope runs through the last two troughs, in ATR
                    ' units, giving the neckline under a higher middle peak.
                    nPrvSlope = nPrvSlope / afATR(i)
                    'the middle peak is higher than the other peaks
                    bShortY = (nHigh(0) < nHigh(1) - nHeadRatio * afATR(nHighPiv(1)) And nHigh(2) < nHigh(1) - nHeadRatio * afATR(nHighPiv(1))) And nLow(0) < nHigh(2) And nHigh(0) > nLow(1)
                    ' The anchor distance is the middle peak's height above the two latest troughs
                    ' combined, times fAnchor, subtracted from the oldest peak. jjShort picks the
                    ' trough drawn as the first leg.
                    nAnchor = (2 * nHigh(1) - nLow(0) - nLow(1)) * fAnchor
                    bAnchor = CAnchor.bGoodShortAnchor(nLowPiv, nLow, nHighPiv, nHigh, nHigh(2) - nAnchor, 300, 2, jjShort)
                    'the trend does not start too many bars back in the past
                    bTmpShort = (i - nLowPiv(2) < 200) And nPrvSlope < fMaxSlope / 500 And nPrvSlope > 0 - fMaxSlope / 500
                    'price closes below the trendline
                    If nTrendline = 1 Then
                        ' Same neckline projection as the long side, from trough 1 to bar i; a
                        ' close below it confirms the break.
                        nThisTrend = nPrvSlope * (i - nLowPiv(1)) * afATR(i) + nLow(1)
                        b = afClose(i) < nThisTrend
                    Else
                        b = True
                    End If
                    bWidth = CAnchor.bGoodPivotWidth(nLowPiv, nHighPiv, i, nWidth, 3)
                    ' bTmpShort is reused to hold the final short decision, combining shape, age
                    ' and slope, anchor, trendline and width.
                    bTmpShort = bShortY And bTmpShort And bAnchor And b And bWidth
                    If bTmpShort = True Then
                        ' Add signals and plot chart items
                        bPivotNewLong = False
                        oSignals.AddSignal(enuSignals.enuSignalsShort, i)
                        If bPlot Then
                            ' The marker sits 20 units above the close, and the lines mirror the
                            ' long zigzag in anColor(2).
                            oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, i, afClose(i) + 20, enuPCDChartZone.enuChartZonePricePlot)
                            oPlot.PlotPriceLine(nHighPiv(0), nHigh(0), i, afClose(i), anColor(2), enuLineStyle.enuLineStyleSolid, anWidth(1))
                            oPlot.PlotPriceLine(nLowPiv(0), nLow(0), nHighPiv(0), nHigh(0), anColor(2), enuLineStyle.enuLineStyleSolid, anWidth(1))
                            oPlot.PlotPriceLine(nHighPiv(1), nHigh(1), nLowPiv(0), nLow(0), anColor(2), enuLineStyle.enuLineStyleSolid, anWidth(1))
                            oPlot.PlotPriceLine(nLowPiv(1), nLow(1), nHighPiv(1), nHigh(1), anColor(2), enuLineStyle.enuLineStyleSolid, anWidth(1))
                            oPlot.PlotPriceLine(nHighPiv(2), nHigh(2), nLowPiv(1), nLow(1), anColor(2), enuLineStyle.enuLineStyleSolid, anWidth(1))
                            oPlot.PlotPriceLine(nLowPiv(jjShort), nLow(jjShort), nHighPiv(2), nHigh(2), anColor(2), enuLineStyle.enuLineStyleSolid, anWidth(1))
                            If nTrendline = 1 Then
                                oPlot.PlotPriceLine(nLowPiv(1), nLow(1), i, nThisTrend, anColor(0), enuLineStyle.enuLineStyleSolid, anWidth(1))
                            End If
                        End If
                    End If
                End If
            End If
        Next
    End Sub
#End Region

End Class
