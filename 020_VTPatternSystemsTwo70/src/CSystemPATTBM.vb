' Finds three troughs or three peaks at about the same price and emits signals, optionally drawing
' them. The checks also cover matching neighbouring swings, anchoring, pivot width, time symmetry
' and an optional close crossing the nearest opposite swing. CreatePlot and CreateSignals map
' parameter slots into RunSignals, which sets up the ATR and range arrays. RunSignals then runs
' CalculateTriple once per selected pivot sensitivity. CalculateTriple keeps a rolling pivot set
' through CPivots and, on each pivot update, tests both setups and emits at most one signal.
Imports VTBase70
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Public Class CSystemPATTBM
    'pattern = PATTBM
    Inherits CSystemBase

    'indicators: ATR


    Public Overrides Sub CreatePlot(ByVal oDP As VTBase70.CNSDPBase, ByVal oSignals As VTBase70.CSignalsBase, ByVal oIndicators As VTBase70.CIndicatorLibBase, ByVal oPlot As VTBase70.CSystemPlotBase)
        Const ObjectName As String = "PATTBM.CreatePlot"

        Dim NErr As String = String.Empty
        Try

            ' Slots map as: 5 ATR periods, 1 equality sense, 2 symmetry, 0 pivot term, 4 width, 6
            ' peak cross, 3 anchor. Runs over all bars with plotting on.
            RunSignals(0, oDP.NumRec - 1, ParameterValue(5), ParameterValue(1), ParameterValue(2), ParameterValue(0), ParameterValue(4), ParameterValue(6), ParameterValue(3), oDP, oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, NErr)
            ' Only exceptions accepted by FilterNativeException are caught and logged here; others
            ' reach the caller.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & NErr, False)
        End Try
    End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As VTBase70.CNSDPBase, ByVal oSignals As VTBase70.CSignalsBase, ByVal oIndicators As VTBase70.CIndicatorLibBase)
        Const ObjectName As String = "PATTBM.CreateSignals"
        Dim NErr As String = String.Empty
        Try

            ' Same mapping, limited to the caller's range, with no plot object and bPlot False, so
            ' oPlot is never used.
            RunSignals(nStartRec, nEndRec, ParameterValue(5), ParameterValue(1), ParameterValue(2), ParameterValue(0), ParameterValue(4), ParameterValue(6), ParameterValue(3), oDP, oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, NErr)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & NErr, False)
        End Try
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        Const ObjectName As String = "PATTBM.WarmupPeriod"
        Dim NErr As String = String.Empty
        Try
            ' The lead-in grows with the pivot term in slot 0, plus the ATR length. Term 1 with 14
            ' periods needs 126 + 14 = 140 bars, term 2 or 3 needs 226 plus the ATR length, and
            ' higher terms 351 plus it. A caught error yields 0.
            If afMaxParam(0) = 1 Then
                Return 126 + CInt(afMaxParam(5))
            ElseIf afMaxParam(0) <= 3 Then
                Return 226 + CInt(afMaxParam(5))
            Else
                Return 351 + CInt(afMaxParam(5))
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, NErr)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & NErr, False)
        End Try
    End Function

#Region "Public Calculation Methods"

    Private Shared Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal nATRPeriods As Integer, ByVal fWSense As Single, ByVal fSymmetry As Single, ByVal nPivotTerm As Integer, ByVal nWidth As Integer, ByVal nPeakCross As Integer, ByVal fAnchor As Single, _
    ByVal oDP As VTBase70.CNSDPBase, ByVal oSignals As VTBase70.CSignalsBase, ByVal oIndicators As VTBase70.CIndicatorLibBase, _
        ByVal oPlot As VTBase70.CSystemPlotBase, ByVal bPlot As Boolean, ByVal anColor() As Integer, ByVal anStyle() As enuLineStyle, ByVal anWidth() As Short)
        Dim nATR() As Single, nClose() As Single
        Dim nRangeOpen() As Single, nRangeClose() As Single
        Dim nHighs() As Single, nlows() As Single
        Dim bLong As Boolean, bShort As Boolean, bBoth As Boolean

        Dim nTotalRec As Integer = nEndRec - nStartRec + 1
        Dim nStart As Integer = nStartRec + nATRPeriods
        ' Stricter than a plain range test: nStart must be below nEndRec, because CalculateTriple
        ' begins at nStart + 1.
        If nStart >= nEndRec Then Exit Sub

        nHighs = oDP.ArrHigh
        nlows = oDP.ArrLow
        nClose = oDP.ArrClose
        If Not CInitPat.bInitIndicators(nHighs, nlows, nClose, nRangeOpen, nATR, nRangeClose, nStartRec, nTotalRec, nStart, nATRPeriods, oIndicators) Then Exit Sub
        bLong = False
        bShort = False
        bBoth = False
        ' Bit mask over sensitivity groups: bit 1 runs 1.5 only, bit 2 runs 2 and 2.5, and bit 4
        ' runs 3 and 3.5. Values outside 1 to 7 select nothing.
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

        nTotalRec = nEndRec - nStartRec + 1
        nStart = nStartRec + nATRPeriods
        If nStart >= nEndRec Then Exit Sub

        nHighs = oDP.ArrHigh
        nlows = oDP.ArrLow
        nClose = oDP.ArrClose
        If Not CInitPat.bInitIndicators(nHighs, nlows, nClose, nRangeOpen, nATR, nRangeClose, nStartRec, nTotalRec, nStart, nATRPeriods, oIndicators) Then Exit Sub


        If bLong Then
            ' fWSense / 33 sets the equality tolerance in ATR multiples: a setting of 33 allows 1
            ' ATR.
            CalculateTriple(nHighs, nlows, nClose, nATR, nRangeClose, oSignals, oPlot, bPlot, _
                fAnchor, 1.5, fWSense / 33, fSymmetry, nWidth, nStart, nEndRec, nPeakCross, anColor, anStyle, anWidth)
        End If

        If bShort Then
            CalculateTriple(nHighs, nlows, nClose, nATR, nRangeClose, oSignals, oPlot, bPlot, _
                fAnchor, 2, fWSense / 33, fSymmetry, nWidth, nStart, nEndRec, nPeakCross, anColor, anStyle, anWidth)
            CalculateTriple(nHighs, nlows, nClose, nATR, nRangeClose, oSignals, oPlot, bPlot, _
                fAnchor, 2.5, fWSense / 33, fSymmetry, nWidth, nStart, nEndRec, nPeakCross, anColor, anStyle, anWidth)
        End If

        If bBoth Then
            CalculateTriple(nHighs, nlows, nClose, nATR, nRangeClose, oSignals, oPlot, bPlot, _
                fAnchor, 3, fWSense / 33, fSymmetry, nWidth, nStart, nEndRec, nPeakCross, anColor, anStyle, anWidth)
            CalculateTriple(nHighs, nlows, nClose, nATR, nRangeClose, oSignals, oPlot, bPlot, _
                fAnchor, 3.5, fWSense / 33, fSymmetry, nWidth, nStart, nEndRec, nPeakCross, anColor, anStyle, anWidth)

        End If

    End Sub

    ''' <summary>
    ''' Arrays run 0 to 4, with index 0 the latest. Given the bInitializePivots argument order,
    ''' nHighPoint holds the bars of the nLow prices and nLowPoint the bars of the nHigh prices, as
    ''' every plot call pairs them.
    ''' </summary>
    Private Shared Sub CalculateTriple(ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afATR() As Single, ByRef afTypicalPrice() As Single, ByVal oSignals As VTBase70.CSignalsBase, ByVal oPlot As VTBase70.CSystemPlotBase, ByVal bPlot As Boolean, ByVal fAnchor As Single, _
        ByVal nPivotSense As Single, ByVal fWSense As Single, ByVal fSymmetry As Single, ByVal nWidth As Integer, ByVal nStart As Integer, ByVal nEndRec As Integer, ByVal nCross As Integer, ByVal anColor() As Integer, ByVal anStyle() As enuLineStyle, ByVal anWidth() As Short)
        Dim nLow() As Single, nLowPoint() As Integer, nHigher As Single, nLower As Single
        Dim nHigh() As Single, nHighPoint() As Integer
        Dim nPivots As Integer = 4
        Dim nSide As Integer, nLast As Integer, fLastPrice As Single
        Dim bPivotNewLong As Boolean
        Dim bLongY As Boolean, bShortY As Boolean
        Dim j As Integer, jj As Integer, jjj As Integer, jjjShort As Integer


        'Pick up values of the pivots and points in the data
        ReDim nHigh(nPivots), nLow(nPivots)
        ReDim nHighPoint(nPivots), nLowPoint(nPivots)
        CPivots.bInitializePivots(afHigh, afLow, afClose, nSide, fLastPrice, nLast, nHighPoint, nLow, nLowPoint, nHigh, bPivotNewLong, nPivots, nStart)
        ' Starts one bar after nStart because the cross test reads afClose(j - 1).
        For j = nStart + 1 To nEndRec
            If CPivots.bCalculatePivots(afHigh(j), afLow(j), afClose(j), afTypicalPrice, j, nSide, fLastPrice, nLast, nHighPoint, nLow, nLowPoint, nHigh, _
                  nPivotSense, bPivotNewLong, afATR) Then
                ' nHigher and nLower are the extremes of the three latest peaks and troughs, the
                ' reference for the equality tests.
                nHigher = nHigh(0)
                nLower = nLow(0)
                For jj = 1 To 2
                    nHigher = Math.Max(nHigher, nHigh(jj))
                    nLower = Math.Min(nLower, nLow(jj))
                Next jj
                'Find the price for troughs 1, 2 and 3 to check for equality
                bShortY = nSide = 1 And Math.Abs(nLow(0) - nLower) < fWSense * afATR(nHighPoint(1))
                ' The chain then adds anchor, peak equality, width and symmetry. Symmetry compares
                ' the middle trough's bar with the midpoint of the outer two, relative to their
                ' span. Example: troughs at bars 200, 180, 150 give |180 - 175| / 50 = 0.1, which
                ' passes fSymmetry 15 (0.15). Equal outer bars divide by zero, and the comparison
                ' then fails.
                bShortY = bShortY And Math.Abs(nLow(1) - nLower) < fWSense * afATR(nHighPoint(1)) And Math.Abs(nLow(2) - nLower) < fWSense * afATR(nHighPoint(1))
                'check to see if the pattern can be anchored
                bShortY = bShortY And CAnchor.bGoodLongAnchor(nHighPoint, nLow, nLowPoint, nHigh, nLow(2) + fAnchor * (nHigh(0) - nLow(1)), 100, 2, jjj)
                'the first and second peaks are at about the same price
                bShortY = bShortY And (Math.Abs(nHigh(0) - nHigh(1)) < fWSense * afATR(nLowPoint(0)))
                'check the width of the pivots
                bShortY = bShortY And CAnchor.bGoodPivotWidth(nHighPoint, nLowPoint, j, nWidth, 3)
                'check to see if the pattern is symmetrical
                bShortY = bShortY And (Math.Abs((nHighPoint(1) - (nHighPoint(0) + nHighPoint(2)) / 2) / (nHighPoint(0) - nHighPoint(2))) < fSymmetry / 100)
                'Find the price for peaks 1, 2 and 3 to check for equality
                bLongY = nSide = -1 And Math.Abs(nHigh(0) - nHigher) < fWSense * afATR(nHighPoint(1))
                ' Mirror for peaks: nSide -1 and each of the three highs within tolerance of the
                ' highest. Then come the anchor below peak 2 via bGoodShortAnchor, equality of
                ' troughs 0 and 1, width, and the same symmetry rule on nLowPoint.
                bLongY = bLongY And Math.Abs(nHigh(1) - nHigher) < fWSense * afATR(nHighPoint(1)) And Math.Abs(nHigh(2) - nHigher) < fWSense * afATR(nHighPoint(1))
                'check to see if the pattern can be anchored
                bLongY = bLongY And CAnchor.bGoodShortAnchor(nHighPoint, nLow, nLowPoint, nHigh, nHigh(2) - fAnchor * (nHigh(1) - nLow(0)), 100, 2, jjjShort)
                'the first and second troughs are at about the same price
                bLongY = bLongY And (Math.Abs(nLow(0) - nLow(1)) < fWSense * afATR(nHighPoint(0)))
                'check the width of the pivots
                bLongY = bLongY And CAnchor.bGoodPivotWidth(nHighPoint, nLowPoint, j, nWidth, 3)
                'check to see if the pattern is symmetrical
                bLongY = bLongY And (Math.Abs((nLowPoint(1) - (nLowPoint(0) + nLowPoint(2)) / 2) / (nLowPoint(0) - nLowPoint(2))) < fSymmetry / 100)
                ' With nCross 1, a setup must also break out on this bar: the close crosses above
                ' peak 0 for the trough pattern, or below trough 0 for the peak pattern.
                If nCross = 1 Then
                    bShortY = bShortY And afClose(j - 1) < nHigh(0) And afClose(j) > nHigh(0)
                    bLongY = bLongY And afClose(j) < nLow(0) And afClose(j - 1) > nLow(0)
                End If
                'if all is satisfied, shortY then
                If bShortY And bPivotNewLong Then
                    ' The trough setup issues a long signal and the peak setup a short one. They
                    ' need opposite nSide values, so at most one fires per bar.
                    oSignals.AddSignal(enuSignals.enuSignalsLong, j)
                    ' Add signals and plot chart items
                    If bPlot Then
                        ' The lines trace the zigzag from bar j back through trough 0, peak 0,
                        ' trough 1, peak 1, trough 2 and anchor peak jjj, using style slot 1.
                        oPlot.PlotPriceLine(nHighPoint(0), nLow(0), j, afClose(j), anColor(1), anStyle(1), anWidth(1))
                        oPlot.PlotPriceLine(nHighPoint(1), nLow(1), nLowPoint(0), nHigh(0), anColor(1), anStyle(1), anWidth(1))
                        oPlot.PlotPriceLine(nLowPoint(0), nHigh(0), nHighPoint(0), nLow(0), anColor(1), anStyle(1), anWidth(1))
                        oPlot.PlotPriceLine(nLowPoint(1), nHigh(1), nHighPoint(1), nLow(1), anColor(1), anStyle(1), anWidth(1))
                        oPlot.PlotPriceLine(nHighPoint(2), nLow(2), nLowPoint(1), nHigh(1), anColor(1), anStyle(1), anWidth(1))
                        oPlot.PlotPriceLine(nLowPoint(jjj), nHigh(jjj), nHighPoint(2), nLow(2), anColor(1), anStyle(1), anWidth(1))
                    End If

                    ' Clearing bPivotNewLong blocks another signal until the pivot routine sets it
                    ' again.
                    bPivotNewLong = False
                ElseIf bLongY And bPivotNewLong Then
                    oSignals.AddSignal(enuSignals.enuSignalsShort, j)
                    If bPlot Then
                        ' The short drawing mirrors the long one, using the slot 2 colour, style
                        ' and width.
                        oPlot.PlotPriceLine(nLowPoint(0), nHigh(0), j, afClose(j), anColor(2), anStyle(2), anWidth(2))
                        oPlot.PlotPriceLine(nLowPoint(1), nHigh(1), nHighPoint(0), nLow(0), anColor(2), anStyle(2), anWidth(2))
                        oPlot.PlotPriceLine(nHighPoint(0), nLow(0), nLowPoint(0), nHigh(0), anColor(2), anStyle(2), anWidth(2))
                        oPlot.PlotPriceLine(nHighPoint(1), nLow(1), nLowPoint(1), nHigh(1), anColor(2), anStyle(2), anWidth(2))
                        oPlot.PlotPriceLine(nLowPoint(2), nHigh(2), nHighPoint(1), nLow(1), anColor(2), anStyle(2), anWidth(2))
                        oPlot.PlotPriceLine(nHighPoint(jjjShort), nLow(jjjShort), nLowPoint(2), nHigh(2), anColor(2), anStyle(2), anWidth(2))
                    End If
                    bPivotNewLong = False
                End If
            End If
        Next
    End Sub
#End Region

End Class
