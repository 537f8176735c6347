' Runs a double-bottom and double-top pattern system over a price series, adding long and short
' signals and, when plotting, drawing lines for each pattern. CreatePlot and CreateSignals map the
' same parameter slots into RunSignals. RunSignals builds ATR and typical price once, then runs
' CalcDoubleBottom once per selected pivot sensitivity. Each pass keeps its own pivot state, feeds
' every bar in order to CPivots, and after each qualifying update tests the last two lows and
' highs with the CAnchor checks. Exceptions accepted by the error filter are logged rather than
' rethrown.
Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTPatternEngine70.CSignalFunctions

Public Class CSystemPATDM
	Inherits CSystemBase

    ''' <summary>
    ''' Covers records 0 to NumRec - 1 with plotting on. Parameter slots map as follows: 5 is ATR
    ''' periods, 0 the variant selector, 1 the equality tolerance, 2 the symmetry limit, 4 the
    ''' minimum pivot width, 6 the peak-cross switch and 3 the anchor factor.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, _
                                    ByVal oSignals As CSignalsBase, _
                                    ByVal oIndicators As CIndicatorLibBase, _
                                    ByVal oPlot As CSystemPlotBase)

        Dim msLastNativeMsg As String = String.Empty

        Try
			Call RunSignals(0, oDP.NumRec - 1, ParameterValue(5), ParameterValue(0), ParameterValue(1), _
							ParameterValue(2), ParameterValue(4), ParameterValue(6), ParameterValue(3), _
							oDP, oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth)

		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), msLastNativeMsg)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & msLastNativeMsg, False)
        End Try

    End Sub

    ''' <summary>
    ''' Same run as CreatePlot, but limited to the requested record range and with no plot object,
    ''' so the passes only add signals.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, _
                                       ByVal nEndRec As Integer, _
                                       ByVal oDP As CNSDPBase, _
                                       ByVal oSignals As CSignalsBase, _
                                       ByVal oIndicators As CIndicatorLibBase)

        Dim msLastNativeMsg As String = String.Empty

        Try
            Call RunSignals(nStartRec, nEndRec, ParameterValue(5), ParameterValue(0), ParameterValue(1), _
                            ParameterValue(2), ParameterValue(4), ParameterValue(6), ParameterValue(3), _
                            oDP, oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), msLastNativeMsg)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & msLastNativeMsg, False)
        End Try

    End Sub

	''' <summary>
	''' The warm-up is a base count chosen by the selector in slot 0 plus the ATR periods in slot 5.
	''' Example: selector 3 with 14 periods gives 169 + 14 = 183. If the filtered exception path is
	''' taken, the result stays 0.
	''' </summary>
	Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

		Dim msLastNativeMsg As String = String.Empty

		Try
			If afMaxParam(0) = 1 Then
				WarmupPeriod = 95 + CInt(afMaxParam(5))
			ElseIf afMaxParam(0) <= 3 Then
				WarmupPeriod = 169 + CInt(afMaxParam(5))
			Else
				WarmupPeriod = 264 + CInt(afMaxParam(5))
			End If
		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), msLastNativeMsg)
			Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & msLastNativeMsg, False)
		End Try

	End Function

    ''' <summary>
    ''' Every pass adds both long and short signals to the same oSignals by calling AddSignal on its
    ''' own.
    ''' </summary>
    Private Shared Sub RunSignals(ByVal nStartRec As Integer, _
                                  ByVal nEndRec As Integer, _
                                  ByVal nATRPeriods As Integer, _
                                  ByVal nPivotTerm As Integer, _
                                  ByVal fWSense As Single, _
                                  ByVal nCenterSym As Integer, _
                                  ByVal nWidth As Integer, _
                                  ByVal nPeakCross As Integer, _
                                  ByVal fAnchor As Single, _
                                  ByVal oDP As CNSDPBase, _
                                  ByVal oSignals As CSignalsBase, _
                                  ByVal oIndicators As CIndicatorLibBase, _
                                  ByVal oPlot As CSystemPlotBase, _
                                  ByVal bPlot As Boolean, _
                                  ByVal anColor() As Integer, _
                                  ByVal anStyle() As enuLineStyle, _
                                  ByVal anWidth() As Short)

        Dim afClose() As Single
        Dim afLow() As Single
        Dim afHigh() As Single
        Dim afMarketGauge(nEndRec) As Single
        Dim afMarketInternals(nEndRec) As Single
		Dim afTR() As Single
		Dim afATR() As Single
		Dim afTypicalPrice() As Single


		Dim bIncludeDT, bIncludeDB, bIncludeNoAnchor As Boolean
		bIncludeDT = False
		bIncludeDB = False
		bIncludeNoAnchor = False

		'select which pattern variants to run
		Select Case nPivotTerm
			Case 1
				bIncludeDB = True
			Case 2
				bIncludeDT = True
			Case 3
				bIncludeDB = True
				bIncludeDT = True
			Case 4
				bIncludeNoAnchor = True
			Case 5
				bIncludeDB = True
				bIncludeNoAnchor = True
			Case 6
				bIncludeDT = True
				bIncludeNoAnchor = True
			Case 7
				bIncludeDB = True
				bIncludeDT = True
				bIncludeNoAnchor = True
		End Select

		Dim nNumRec As Integer
		nNumRec = nEndRec - nStartRec + 1

		Dim nStart As Integer
		' nStart is the first record with a full ATR window. Example: nStartRec 0 with 14 periods
		' gives nStart 14, and scanning begins at record 15.
		nStart = nStartRec + nATRPeriods
		If nStart >= nEndRec Then
			Exit Sub
		End If

		afHigh = oDP.ArrHigh
		afLow = oDP.ArrLow
        afClose = oDP.ArrClose

        ' Stops if any indicator failed, since every pass reads afATR and afTypicalPrice.
        If Not CInitPat.bInitIndicators(afHigh, afLow, afClose, afTR, afATR, afTypicalPrice, _
                      nStartRec, nNumRec, nStart, nATRPeriods, oIndicators) Then
			Exit Sub
        End If

        ' Dividing by 33 turns the tolerance parameter into an ATR multiple, so 66 becomes 2 ATRs.
        If bIncludeDB Then
            Call CalcDoubleBottom(afHigh, afLow, afClose, afATR, afTypicalPrice, oSignals, oPlot, bPlot, _
                              fAnchor, 1.5, fWSense / 33, nCenterSym, nWidth, nStart, nEndRec, nPeakCross, _
                          anColor, anStyle, anWidth)
        End If

        If bIncludeDT Then
            Call CalcDoubleBottom(afHigh, afLow, afClose, afATR, afTypicalPrice, oSignals, oPlot, bPlot, _
                              fAnchor, 2, fWSense / 33, nCenterSym, nWidth, nStart, nEndRec, nPeakCross, _
                          anColor, anStyle, anWidth)
            Call CalcDoubleBottom(afHigh, afLow, afClose, afATR, afTypicalPrice, oSignals, oPlot, bPlot, _
                              fAnchor, 2.5, fWSense / 33, nCenterSym, nWidth, nStart, nEndRec, nPeakCross, _
                          anColor, anStyle, anWidth)
        End If

        If bIncludeNoAnchor Then
            Call CalcDoubleBottom(afHigh, afLow, afClose, afATR, afTypicalPrice, oSignals, oPlot, bPlot, _
                              fAnchor, 3, fWSense / 33, nCenterSym, nWidth, nStart, nEndRec, nPeakCross, _
                          anColor, anStyle, anWidth)
            Call CalcDoubleBottom(afHigh, afLow, afClose, afATR, afTypicalPrice, oSignals, oPlot, bPlot, _
                              fAnchor, 3.5, fWSense / 33, nCenterSym, nWidth, nStart, nEndRec, nPeakCross, _
                          anColor, anStyle, anWidth)
        End If

    End Sub

    ''' <summary>
    ''' Runs one pass at a single pivot sensitivity. At most one signal follows each confirmed
    ''' pivot, because bSignalOK is set when a pivot is confirmed and cleared when a signal is
    ''' added.
    ''' </summary>
    Private Shared Sub CalcDoubleBottom(ByRef afHigh() As Single, _
                                        ByRef afLow() As Single, _
                                        ByRef afClose() As Single, _
                                        ByRef afATR() As Single, _
                                        ByRef afTypicalPrice() As Single, _
                                        ByVal oSignals As CSignalsBase, _
                                        ByVal oPlot As CSystemPlotBase, _
                                        ByVal bPlot As Boolean, _
                                        ByVal fAnchor As Single, _
                                        ByVal nPivotSense As Single, _
                                        ByVal fWSense As Single, _
                                        ByVal nCenterSym As Single, _
                                        ByVal nWidth As Integer, _
                                        ByVal nStart As Integer, _
                                        ByVal nEndRec As Integer, _
                                        ByVal nPeakCross As Integer, _
                                        ByVal anColor() As Integer, _
                                        ByVal anStyle() As enuLineStyle, _
                                        ByVal anWidth() As Short)

        Dim nIndex, nLAncIndex, nSAncIndex As Integer
        Dim afHighPivot() As Single
        Dim afLowPivot() As Single
        Dim nPivotType, nNewPivotBar As Integer
        Dim anLowBar() As Integer
        Dim anHighBar() As Integer
        Dim bSignalOK, bSignalB, bSignalS As Boolean
        Dim fLongAnchor, fShortAnchor, fNewPivot As Single
        Dim fLowSpan, fHighSpan, fLowCenter, fHighCenter, fLongHeight, fShortHeight As Single
		Dim nPivotCount As Integer

		' An upper bound of 3 gives four slots, 0 to 3; bCalculatePivots sizes its shifts from
		' Length, and the pattern tests read slots 0 and 1 plus the anchor slot.
		nPivotCount = 3
		ReDim afHighPivot(nPivotCount)
		ReDim afLowPivot(nPivotCount)
		ReDim anLowBar(nPivotCount)
        ReDim anHighBar(nPivotCount)

        Call CPivots.bInitializePivots(afHigh, afLow, afClose, nPivotType, fNewPivot, nNewPivotBar, anLowBar, _
                                       afLowPivot, anHighBar, afHighPivot, bSignalOK, nPivotCount, nStart)

        ' Starting one bar past nStart keeps nIndex - 1 in the peak-cross tests inside the
        ' initialized range.
        For nIndex = nStart + 1 To nEndRec
            'calculate the pivot points
			If CPivots.bCalculatePivots(afHigh(nIndex), afLow(nIndex), afClose(nIndex), _
										afTypicalPrice, nIndex, nPivotType, fNewPivot, nNewPivotBar, _
										anLowBar, afLowPivot, anHighBar, afHighPivot, nPivotSense, bSignalOK, _
										afATR) Then

				'bars between the last two low pivots and the last two high pivots
				fLowSpan = anLowBar(0) - anLowBar(1)
				fHighSpan = anHighBar(0) - anHighBar(1)

				'center bar of the last two low pivots and of the last two high pivots
				fLowCenter = anLowBar(0) + anLowBar(1)
				fLowCenter /= 2
				fHighCenter = anHighBar(0) + anHighBar(1)
				fHighCenter /= 2

				'pattern heights
				fLongHeight = Math.Max(afHighPivot(0) - afLowPivot(1), afHighPivot(0) - afLowPivot(0))
				fShortHeight = Math.Max(afHighPivot(0) - afLowPivot(0), afHighPivot(1) - afLowPivot(0))

				' The anchor level sits the anchor factor times the height beyond the older pivot.
				fLongAnchor = fAnchor * fLongHeight
				fShortAnchor = fAnchor * fShortHeight

				'double bottom
				bSignalB = (nPivotType = 1) And (Math.Abs(afLowPivot(0) - afLowPivot(1)) < fWSense * afATR(anLowBar(1)))
				' AndAlso skips the anchor search when an earlier test failed, so nLAncIndex is
				' read below only after this call succeeded on the same bar. The anchor high must
				' lie within 250 bars before the older low.
				bSignalB = bSignalB AndAlso CAnchor.bGoodLongAnchor(anLowBar, afLowPivot, anHighBar, afHighPivot, afLowPivot(1) + fLongAnchor, 250, 1, nLAncIndex)
				' Uses And rather than AndAlso, so the width check always runs; only slots 0 and 1
				' are tested.
				bSignalB = bSignalB And CAnchor.bGoodPivotWidth(anLowBar, anHighBar, nIndex, nWidth, 2)
				' Example: a center of 110, a span of 20 and a high at bar 114 give 4 * 50 / 20 =
				' 10, which passes only if nCenterSym exceeds 10.
				bSignalB = bSignalB AndAlso (Math.Abs(fLowCenter - anHighBar(0)) * 50 / fLowSpan < nCenterSym)
				If nPeakCross = 1 Then
					' With peak cross on, the close must move from below the latest high to above
					' it on this bar.
					bSignalB = bSignalB And (afClose(nIndex - 1) < afHighPivot(0)) And (afClose(nIndex) > afHighPivot(0))
				End If

				'double top
				bSignalS = (nPivotType = -1) And (Math.Abs(afHighPivot(0) - afHighPivot(1)) < fWSense * afATR(anHighBar(1)))
				bSignalS = bSignalS AndAlso CAnchor.bGoodShortAnchor(anLowBar, afLowPivot, anHighBar, afHighPivot, afHighPivot(1) - fShortAnchor, 250, 1, nSAncIndex)
				bSignalS = bSignalS And CAnchor.bGoodPivotWidth(anLowBar, anHighBar, nIndex, nWidth, 2)
				bSignalS = bSignalS And (Math.Abs(fHighCenter - anLowBar(0)) * 50 / fHighSpan < nCenterSym)
				If nPeakCross = 1 Then
					bSignalS = bSignalS And (afClose(nIndex) < afLowPivot(0)) And (afClose(nIndex - 1) > afLowPivot(0))
				End If

				' bSignalB needs an up leg and bSignalS a down leg, so both can never be true on
				' one bar.
				If bSignalB And bSignalOK Then
					Call oSignals.AddSignal(enuSignals.enuSignalsLong, nIndex)
					If bPlot Then
						' Long lines in color slot 1 run from the latest low to this bar's close,
						' from the older low to the latest high, from the latest high to the
						' latest low, and from the anchor high to the older low.
						Call oPlot.PlotPriceLine(anLowBar(0), afLowPivot(0), nIndex, afClose(nIndex), anColor(1), anStyle(1), anWidth(1))
						Call oPlot.PlotPriceLine(anLowBar(1), afLowPivot(1), anHighBar(0), afHighPivot(0), anColor(1), anStyle(1), anWidth(1))
						Call oPlot.PlotPriceLine(anHighBar(0), afHighPivot(0), anLowBar(0), afLowPivot(0), anColor(1), anStyle(1), anWidth(1))
						Call oPlot.PlotPriceLine(anHighBar(nLAncIndex), afHighPivot(nLAncIndex), anLowBar(1), afLowPivot(1), anColor(1), anStyle(1), anWidth(1))
						If nPeakCross = 1 Then
							' Flat line at the latest high, running out to the signal bar in color
							' slot 0.
							Call oPlot.PlotPriceLine(anHighBar(0), afHighPivot(0), nIndex, afHighPivot(0), anColor(0), anStyle(0), anWidth(0))
						End If
					End If
					' Cleared so that no further signal is taken until another pivot is confirmed.
					bSignalOK = False
				ElseIf bSignalS And bSignalOK Then
					Call oSignals.AddSignal(enuSignals.enuSignalsShort, nIndex)
					If bPlot Then
						' Short lines use color slot 2 and mirror the long set.
						Call oPlot.PlotPriceLine(anHighBar(0), afHighPivot(0), nIndex, afClose(nIndex), anColor(2), anStyle(2), anWidth(2))
						Call oPlot.PlotPriceLine(anHighBar(1), afHighPivot(1), anLowBar(0), afLowPivot(0), anColor(2), anStyle(2), anWidth(2))
						Call oPlot.PlotPriceLine(anLowBar(0), afLowPivot(0), anHighBar(0), afHighPivot(0), anColor(2), anStyle(2), anWidth(2))
						Call oPlot.PlotPriceLine(anLowBar(nSAncIndex), afLowPivot(nSAncIndex), anHighBar(1), afHighPivot(1), anColor(2), anStyle(2), anWidth(2))
						If nPeakCross = 1 Then
							Call oPlot.PlotPriceLine(anLowBar(0), afLowPivot(0), nIndex, afLowPivot(0), anColor(0), anStyle(0), anWidth(0))
						End If
					End If
					bSignalOK = False
				End If
			End If

		Next nIndex

	End Sub

End Class
