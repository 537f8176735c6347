''' <summary>
''' Grid-searches strategy parameters by regenerating signals for each candidate value through a
''' caller-supplied delegate, scoring the signals with OptimizeProfit, and keeping the candidate
''' with the highest score. OptimizeRangeParam sweeps one parameter in a single loop, while
''' OptimizeMultiParams seeds a working vector from the defaults and hands it to the recursive
''' OptimizeMulti, which nests one loop per parameter and scores each full combination at the
''' bottom. Every candidate is compared against one running best-stats record passed by reference,
''' whose fields start at MinValue so the first scored candidate always wins. With bCopySig each
''' candidate starts from a fresh copy of the input signals; without it the delegate writes into the
''' caller's own signal array.
''' </summary>
Friend Class COptimizator
	Private moStrategy As VTBase70.CStrategyBlockBase
	Private moOptimize As INSOptimize

	'============================================================================================
	Public Sub New(ByVal oStrategy As VTBase70.CStrategyBlockBase)
		moStrategy = oStrategy
		' The same strategy object is kept both as a strategy block and through the INSOptimize
		' interface.
		moOptimize = oStrategy
	End Sub

	'============================================================================================
	Public Delegate Function OptimizeDelegateMultiParamSingle(ByRef anSig() As Integer, ByRef nNumSig As Integer, _
				ByVal oDP As VTBase70.CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
				ByVal oListArgs As SortedList, ByVal afParams() As Single) As Boolean
	''' <summary>
	''' Regenerates signals for one test value of the parameter at nParamIndex, whereas the
	''' multi-parameter delegate above receives the whole parameter vector; a False return makes the
	''' caller skip that value without scoring it.
	''' </summary>
	Public Delegate Function OptimizeDelegateParamSingle(ByRef anSig() As Integer, ByRef nNumSig As Integer, _
				ByVal oDP As VTBase70.CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
				ByVal oListArgs As SortedList, ByVal nParamIndex As Integer, ByVal fTestParam As Single) As Boolean

	'============================================================================================
	Public Shared Function OptimizeRangeParam(ByVal oStops As CBlockStops, ByVal oDP As VTBase70.CNSDPBase, _
				ByVal oSymbol As VTBase70.INSSymbol, _
				ByVal anSig() As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, _
				ByVal nNumSig As Integer, ByVal bCopySig As Boolean, ByVal nStartRec As Integer, _
				ByVal nNumRec As Integer, ByVal nOptimizeBy As VTBase70.enuCalculationType, _
				ByVal fMin As Single, ByVal fMax As Single, ByVal fIncrement As Single, _
				ByVal nParamIndex As Integer, ByRef fBestParam As Single, _
				ByVal Optimizator As OptimizeDelegateParamSingle, ByVal oListArgs As SortedList) As Boolean

		' Sweeps one parameter from fMin to fMax and returns True if at least one value scored;
		' fBestParam receives the best value and is left untouched otherwise.
		Dim bOptimized As Boolean
		Dim nSigOpt() As Integer
		Dim fParamValue As Single
		Dim tProfit As VTUtility70.modProfit.TypeProfitStats

		' With no signals there is nothing to score.
		If (nNumSig <= 0) Then Return False
		' Rejects a zero step and a step pointing away from fMax, e.g. fMin 5, fMax 1, step 1
		' gives -4; fMin equal to fMax also gives 0 and is rejected.
		If (((fMax - fMin) * fIncrement) <= 0.0F) Then Return False

		' A separate buffer is refilled from anSig before every value, so each candidate starts
		' from the same signals; otherwise the delegate overwrites anSig itself.
		If (bCopySig) Then
			ReDim nSigOpt(nNumSig - 1)
		Else 'If (bCopySig) Then
			nSigOpt = anSig
		End If 'If (bCopySig) Else

		' MinValue sentinels make the first successful evaluation beat the record under whichever
		' measure is chosen.
		tProfit.nHitRate = Integer.MinValue
		tProfit.fAvgPerTrade = Single.MinValue
		tProfit.fAPR = Single.MinValue
		tProfit.fTotalNet = Single.MinValue
		tProfit.fSignificanceRating = Single.MinValue

		If (gtsOptimize.TraceVerbose) Then
			System.Diagnostics.Trace.WriteLine("Optimizing param-" & nParamIndex & "; " & _
					fMin & " -> " & fMax & " (" & fIncrement & ")")
			System.Diagnostics.Trace.Indent()
		End If 'If (gtsOptimize.TraceVerbose) Then

		With CType(oDP, VTBase70.COTDPBase)
			' For example fMin 1, fMax 2, step 0.5 tries 1, 1.5 and 2.
			For fParamValue = fMin To fMax Step fIncrement
				If (bCopySig) Then
					System.Array.Copy(anSig, nSigOpt, nNumSig)
				End If 'If (bCopySig)

				If (gtsOptimize.TraceVerbose) Then
					System.Diagnostics.Trace.Write("Parameter value: " & fParamValue & ";  ")
				End If 'If (gtsOptimize.TraceVerbose)
				If (Optimizator(nSigOpt, nNumSig, oDP, nStartRec, nNumRec, oListArgs, nParamIndex, fParamValue)) Then

					' Passes bOrders False, so scoring uses the stop-on-signals path;
					' OptimizeProfit returns True only on a strict improvement, so tied scores
					' keep the earlier value.
					If (OptimizeProfit(oStops, False, oDP, .ArrClose, .ArrTBO, .TradePeriodPC.NumBarsPerYear, nSigOpt, _
								anLongScore, anShortScore, nNumSig, nStartRec, nNumRec, nOptimizeBy, tProfit)) Then

						bOptimized = True
						fBestParam = fParamValue

						If (gtsOptimize.TraceVerbose) Then
							System.Diagnostics.Trace.WriteLine("Updating best parameter value to: " & fBestParam)
						End If 'If (gtsOptimize.TraceVerbose)
					End If 'If(OptimizeProfit(
				Else 'If(Optimizator(
					If (gtsOptimize.TraceVerbose) Then
						System.Diagnostics.Trace.WriteLine("Optimizator.Invoke returned false")
					End If 'If (gtsOptimize.TraceVerbose)
				End If
			Next fParamValue
		End With 'oDP

		If (gtsOptimize.TraceVerbose) Then
			System.Diagnostics.Trace.Unindent()
		End If 'If (gtsOptimize.TraceVerbose) Then

		Return (bOptimized)
	End Function

	'============================================================================================
	Public Shared Function OptimizeMultiParams(ByVal oStops As CBlockStops, ByVal bOrders As Boolean, ByVal oDP As VTBase70.CNSDPBase, _
				ByVal oSymbol As VTBase70.INSSymbol, _
				ByVal anSig() As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, _
				ByVal nNumSig As Integer, ByVal bCopySig As Boolean, _
				ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal nOptimizeBy As VTBase70.enuCalculationType, _
				ByVal abOptimize() As Boolean, ByVal afMin() As Single, ByVal afMax() As Single, ByVal afInc() As Single, _
				ByVal afDef() As Single, ByVal afOpt() As Single, _
				ByVal nNumParams As Integer, ByVal Optimizator As OptimizeDelegateMultiParamSingle, ByVal oListArgs As SortedList) As Boolean

		' Optimizes every enabled parameter jointly by exhaustive search; afOpt receives the best
		' combination, or the defaults when none scores.
		Dim bOptimized As Boolean
		Dim afWork() As Single
		Dim nSigOpt() As Integer
		Dim pnTimer As Long
		Dim nTVAR As Integer
		Dim tProfit As VTUtility70.modProfit.TypeProfitStats

		' With no signals there is nothing to score.
		If (nNumSig <= 0) Then Return False

		' Same buffer rule as the single-parameter sweep, but the copy is made inside
		' OptimizeMulti for each combination.
		If (bCopySig) Then
			ReDim nSigOpt(nNumSig - 1)
		Else 'If (bCopySig) Then
			nSigOpt = anSig
		End If 'If (bCopySig) Else

		' One sentinel record is shared by reference across the whole recursion, so every
		' combination competes against the best seen so far.
		tProfit.nHitRate = Integer.MinValue
		tProfit.fAvgPerTrade = Single.MinValue
		tProfit.fAPR = Single.MinValue
		tProfit.fTotalNet = Single.MinValue
		tProfit.fSignificanceRating = Single.MinValue

		If (gtsOptimize.TraceVerbose) Then
			System.Diagnostics.Trace.Indent()

			System.Diagnostics.Trace.WriteLine("Optimizing parameters:")
			For nTVAR = 0 To nNumParams - 1
				If (abOptimize(nTVAR)) Then
					System.Diagnostics.Trace.WriteLine(nTVAR & ": " & _
							afMin(nTVAR) & " -> " & afMax(nTVAR) & " (" & afInc(nTVAR) & ")")
				End If 'If (abOptimize(nTVAR))
			Next nTVAR
			' Start time for the timing trace written after the search.
			pnTimer = Now.Ticks
		End If 'If (gtsOptimize.TraceVerbose)

		With CType(oDP, VTBase70.COTDPBase)
			' afWork is the vector the recursion mutates; seeding it from afDef means afDef must
			' hold at least nNumParams values.
			ReDim afWork(nNumParams - 1)
			afDef.CopyTo(afWork, 0)

			' Recursion starts at the highest index, so the last parameter is the outermost loop
			' and index 0 the innermost.
			bOptimized = OptimizeMulti(oStops, bOrders, oDP, .ArrClose, .ArrTBO, .TradePeriodPC.NumBarsPerYear, _
						anSig, anLongScore, anShortScore, nNumSig, _
						nSigOpt, bCopySig, nStartRec, nNumRec, nOptimizeBy, _
						abOptimize, afMin, afMax, afInc, afDef, afWork, afOpt, nNumParams, nNumParams - 1, _
						tProfit, Optimizator, oListArgs)
			' If no combination ever scored, afOpt still ends up with usable values.
			If (Not (bOptimized)) Then
				afDef.CopyTo(afOpt, 0)
			End If 'If (Not (bOptimized))
		End With 'oDP

		If (gtsOptimize.TraceVerbose) Then
			VTUtility70.modAppUtils.TraceTiming(pnTimer, "Optimization took ")
			System.Diagnostics.Trace.Unindent()
		End If 'If (gtsOptimize.TraceVerbose) Then

		Return (bOptimized)
	End Function

	'============================================================================================
	Private Shared Function OptimizeMulti(ByVal oStops As CBlockStops, ByVal bOrders As Boolean, ByVal oDP As VTBase70.CNSDPBase, _
				ByVal afClose() As Single, ByVal anTBO() As Integer, ByVal nNumBarsPerYear As Integer, _
				ByVal anSig() As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, _
				ByVal nNumSig As Integer, ByVal anSigWork() As Integer, ByVal bCopySig As Boolean, _
				ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal nOptimizeBy As VTBase70.enuCalculationType, _
				ByVal abOptimize() As Boolean, ByVal afMin() As Single, ByVal afMax() As Single, ByVal afInc() As Single, _
				ByVal afDef() As Single, ByVal afCur() As Single, _
				ByVal afOpt() As Single, ByVal nNumParams As Integer, ByVal nParNum As Integer, _
				ByRef tBestProfit As VTUtility70.modProfit.TypeProfitStats, _
				ByVal Optimizator As OptimizeDelegateMultiParamSingle, ByVal oListArgs As SortedList) As Boolean

		' Fills afCur from index nParNum down to 0, one loop per level, then scores the complete
		' vector; returns True if any combination below this level improved the best stats.
		Dim bOptimized As Boolean
		Dim fParamValue As Single

		' Base case: every parameter position holds a value for this combination.
		If (nParNum < 0) Then
			If (bCopySig) Then
				' Restores the original signals so this combination is not built on the previous
				' one's output.
				System.Array.Copy(anSig, anSigWork, nNumSig)
			End If

			Dim nTVAR As Integer
			Dim sTmp As String
			If (gtsOptimize.TraceVerbose) Then
				sTmp = ""
				For nTVAR = 0 To nNumParams - 1
					sTmp &= afCur(nTVAR) & ","
				Next nTVAR
				System.Diagnostics.Trace.WriteLine(sTmp)
			End If

			' A delegate failure drops only this combination; the loop above continues with the
			' next value.
			If (Not (Optimizator(anSigWork, nNumSig, oDP, nStartRec, nNumRec, oListArgs, afCur))) Then Return (False)
			' Reaching the next step means this combination beat the best so far and the shared
			' record now holds its stats.
			If (Not (OptimizeProfit(oStops, bOrders, oDP, afClose, anTBO, nNumBarsPerYear, anSigWork, anLongScore, anShortScore, nNumSig, nStartRec, nNumRec, nOptimizeBy, tBestProfit))) Then
				Return (False)
			End If

			' afCur keeps being mutated by the loops above, so the winning values are copied out
			' into afOpt.
			For nTVAR = 0 To nNumParams - 1
				afOpt(nTVAR) = afCur(nTVAR)
			Next nTVAR

			Return (True)
		End If 'If (nParNum < 0)

		' A disabled parameter is held at its default for one pass and contributes no loop.
		If (Not (abOptimize(nParNum))) Then
			afCur(nParNum) = afDef(nParNum)
			Return (OptimizeMulti(oStops, bOrders, oDP, afClose, anTBO, nNumBarsPerYear, anSig, anLongScore, anShortScore, nNumSig, _
						anSigWork, bCopySig, nStartRec, nNumRec, nOptimizeBy, abOptimize, afMin, afMax, afInc, afDef, _
						afCur, afOpt, nNumParams, nParNum - 1, tBestProfit, Optimizator, oListArgs))

		ElseIf (afInc(nParNum) <= 0.0F) Then
			' A non-positive step fixes the parameter at its minimum for one pass instead of
			' looping.
			afCur(nParNum) = afMin(nParNum)
			bOptimized = OptimizeMulti(oStops, bOrders, oDP, afClose, anTBO, nNumBarsPerYear, anSig, anLongScore, anShortScore, nNumSig, _
						anSigWork, bCopySig, nStartRec, nNumRec, nOptimizeBy, abOptimize, afMin, afMax, afInc, afDef, _
						afCur, afOpt, nNumParams, nParNum - 1, tBestProfit, Optimizator, oListArgs)

		ElseIf (((afMax(nParNum) - afMin(nParNum)) * afInc(nParNum)) <= 0.0F) Then
			' A positive step with fMax below fMin, or fMax equal to fMin, aborts this whole
			' branch, e.g. min 10, max 5, step 1.
			Return (False)
		Else 'ElseIf (...
			' For example parameter 1 over 1 to 2 step 1 and parameter 0 over 0 to 1 step 0.5 give
			' 2 × 3 = 6 scored combinations.
			For fParamValue = afMin(nParNum) To afMax(nParNum) Step afInc(nParNum)
				afCur(nParNum) = fParamValue
				' Or evaluates both operands, so the recursion still runs for every remaining
				' value after an earlier success; OrElse would stop the search at the first
				' improvement.
				bOptimized = bOptimized Or _
							OptimizeMulti(oStops, bOrders, oDP, afClose, anTBO, nNumBarsPerYear, anSig, anLongScore, anShortScore, nNumSig, _
							anSigWork, bCopySig, nStartRec, nNumRec, nOptimizeBy, abOptimize, afMin, afMax, afInc, afDef, _
							afCur, afOpt, nNumParams, nParNum - 1, tBestProfit, Optimizator, oListArgs)
			Next fParamValue
		End If 'If (abOptimize(nParNum) = False) Else

		Return (bOptimized)
	End Function

	'============================================================================================
	Private Shared Function OptimizeProfit(ByVal oStops As CBlockStops, ByVal bOrders As Boolean, ByVal oDP As VTBase70.CNSDPBase, _
				ByVal afClose() As Single, ByVal alTBO() As Integer, ByVal nNumBarsPerYear As Integer, _
				ByVal anSig() As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, _
				ByVal nNumSig As Integer, ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
				ByVal nOptimizeBy As VTBase70.enuCalculationType, ByRef tBestProfit As VTUtility70.modProfit.TypeProfitStats) As Boolean

		' Scores one signal set over records nStartRec to nStartRec + nNumRec - 1 and replaces
		' tBestProfit only when the chosen measure strictly improves.
		Dim bReturn As Boolean
		Dim nNumOrders As Integer
		Dim atOrders() As VTBase70.COrderStrategy
		Dim tCosts As VTBase70.TypeTradeCommissions
		Dim tProfit As VTUtility70.modProfit.TypeProfitStats

		' Order mode turns the signals into order objects and computes profit from those orders;
		' producing no orders counts as a failed candidate.
		If (bOrders) Then
			nNumOrders = oStops.ApplyStops(oDP, alTBO, afClose, nNumBarsPerYear, tCosts, Nothing, Nothing, anSig, Nothing, nNumSig, atOrders, nStartRec, nStartRec + nNumRec - 1, False, False, False, False)
			If (nNumOrders = 0) Then Return (False)
			bReturn = tProfit.Calculate(alTBO, afClose, nNumBarsPerYear, oDP.ProfitData, atOrders, nNumOrders, nStartRec, nNumRec)
			If (Not (bReturn)) Then Return (False)
		Else 'If (bOrders) Then
			' Signal mode applies the stops to the signals using the long and short score arrays,
			' then computes profit from those signals.
			bReturn = oStops.ApplyStops(oDP, anSig, anLongScore, anShortScore, nNumSig, nStartRec, nStartRec + nNumRec - 1, False, False)
			If (Not (bReturn)) Then Return (False)
			tProfit.Calculate(anSig, afClose, alTBO, nNumBarsPerYear, oDP.ProfitData, nStartRec, nNumRec)

		End If

		' Each case compares a single field but copies the whole record, so all fields of the best
		' always come from the same candidate.
		Select Case (nOptimizeBy)
			Case VTBase70.enuCalculationType.calcTotalNetProfit
				If (gtsOptimize.TraceVerbose) Then
					System.Diagnostics.Trace.WriteLine("TotalNet: " & tProfit.fTotalNet)
				End If 'If (gtsOptimize.TraceVerbose)

				If (tBestProfit.fTotalNet < tProfit.fTotalNet) Then
					tBestProfit = tProfit
					Return (True)
				End If 'If (tBestProfit.fTotalNet < tProfit.fTotalNet)

			Case VTBase70.enuCalculationType.calcAPR
				If (gtsOptimize.TraceVerbose) Then
					System.Diagnostics.Trace.WriteLine("APR: " & tProfit.fAPR)
				End If 'If (gtsOptimize.TraceVerbose)

				If (tBestProfit.fAPR < tProfit.fAPR) Then
					tBestProfit = tProfit
					Return (True)
				End If 'If (tBestProfit.fAPR < tProfit.fAPR)

			Case VTBase70.enuCalculationType.calcBinaryHR
				If (gtsOptimize.TraceVerbose) Then
					System.Diagnostics.Trace.WriteLine("HR: " & tProfit.nHitRate)
				End If 'If (gtsOptimize.TraceVerbose)

				If (tBestProfit.nHitRate < tProfit.nHitRate) Then
					tBestProfit = tProfit
					Return (True)
				End If 'If (tBestProfit.nHitRate < tProfit.nHitRate)

			Case VTBase70.enuCalculationType.calcAveProfitPerTrade
				If (gtsOptimize.TraceVerbose) Then
					System.Diagnostics.Trace.WriteLine("AvgPerTrade: " & tProfit.fAvgPerTrade)
				End If 'If (gtsOptimize.TraceVerbose)

				If (tBestProfit.fAvgPerTrade < tProfit.fAvgPerTrade) Then
					tBestProfit = tProfit
					Return (True)
				End If 'If (tBestProfit.fAvgPerTrade < tProfit.fAvgPerTrade)

			' An unrecognised measure never counts as an improvement, so no candidate can win.
			Case Else
				Return (False)
		End Select  'Select Case (nOptimizeBy)

		Return (False)
	End Function

End Class
