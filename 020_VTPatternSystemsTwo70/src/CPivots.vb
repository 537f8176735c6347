''' <summary>
''' Tracks alternating swing highs and lows one bar at a time, keeping confirmed pivots in
''' newest-first arrays of prices and bar numbers. bInitializePivots seeds the state at bar nStart
''' and must run first. bCalculatePivots is then called for each later bar in order, while the
''' caller keeps the direction, the candidate extreme and its bar between calls. A candidate is
''' confirmed once the measure series moves back from it by more than a multiple of that bar's ATR.
''' </summary>
Public Class CPivots
	''' <summary>
	''' Never assigns its return value, so it returns False; the shown caller ignores it. It reads
	''' the bar before nStart, so nStart must be at least 1.
	''' </summary>
	Friend Shared Function bInitializePivots(ByRef afHigh() As Single, _
											 ByRef afLow() As Single, _
											 ByRef afClose() As Single, _
											 ByRef nPivotType As Integer, _
											 ByRef fNewPivot As Single, _
											 ByRef nNewPivotBar As Integer, _
											 ByRef anLowBar() As Integer, _
											 ByRef afLowPivot() As Single, _
											 ByRef anHighBar() As Integer, _
											 ByRef afHighPivot() As Single, _
											 ByRef bSignalOK As Boolean, _
											 ByVal PivotCount As Integer, _
											 ByVal nStart As Integer) As Boolean

		Dim nIndex As Integer


		For nIndex = 1 To PivotCount - 1
			afHighPivot(nIndex) = afClose(nStart)
			afLowPivot(nIndex) = afClose(nStart)
			anLowBar(nIndex) = nStart
			anHighBar(nIndex) = nStart
		Next nIndex

		' A higher high than the previous bar starts an up leg: the bar's low seeds low slot 0 and
		' its high becomes the candidate top. Otherwise the mirror case starts a down leg.
		If afHigh(nStart) > afHigh(nStart - 1) Then
			nPivotType = 1
			anLowBar(0) = nStart
			afLowPivot(0) = afLow(nStart)
			fNewPivot = afHigh(nStart)
			nNewPivotBar = nStart
		Else
			nPivotType = -1
			anHighBar(0) = nStart
			afHighPivot(0) = afHigh(nStart)
			fNewPivot = afLow(nStart)
			nNewPivotBar = nStart
		End If

		bSignalOK = False

	End Function

	''' <summary>
	''' On an up leg, a new high only moves the candidate. Any other bar is tested for a reversal,
	''' and the down leg mirrors this. A nPivotType of 0 changes nothing.
	''' </summary>
	Friend Shared Function bCalculatePivots(ByVal fHigh As Single, _
											ByVal fLow As Single, _
											ByVal fClose As Single, _
											ByRef afMeasure() As Single, _
											ByVal nRec As Integer, _
											ByRef nPivotType As Integer, _
											ByRef fNewPivot As Single, _
											ByRef nNewPivotBar As Integer, _
											ByRef anLowBar() As Integer, _
											ByRef afLowPivot() As Single, _
											ByRef anHighBar() As Integer, _
											ByRef afHighPivot() As Single, _
											ByVal fPivotSense As Single, _
											ByRef bSignalOK As Boolean, _
											ByRef afATR() As Single) As Boolean

		Dim nIndex As Integer
		Dim bNewPivots As Boolean
		Dim nPivotCount As Integer

		nPivotCount = afLowPivot.Length
		bNewPivots = False


		If nPivotType > 0 Then
			If fHigh > fNewPivot Then
				fNewPivot = fHigh
				nNewPivotBar = nRec
			Else
				' Example: with a sense of 1.5, ATR 2 at nRec and a measure of 100 at the
				' candidate bar, the top is confirmed once the measure drops below 97.
				If afMeasure(nRec) < (afMeasure(nNewPivotBar) - (fPivotSense * afATR(nRec))) Then
					' Shifts the high history one slot older, dropping the oldest, then stores the
					' candidate at slot 0 and flips to a down leg whose candidate is this bar's
					' low. It also sets bSignalOK so that one signal may follow this pivot.
					For nIndex = nPivotCount - 1 To 1 Step -1
						afHighPivot(nIndex) = afHighPivot(nIndex - 1)
						anHighBar(nIndex) = anHighBar(nIndex - 1)
					Next nIndex
					afHighPivot(0) = fNewPivot
					anHighBar(0) = nNewPivotBar
					nPivotType = -1
					fNewPivot = fLow
					nNewPivotBar = nRec
					bSignalOK = True
				End If
			End If

		ElseIf nPivotType < 0 Then
			If fLow < fNewPivot Then
				fNewPivot = fLow
				nNewPivotBar = nRec
			Else
				If afMeasure(nRec) > (afMeasure(nNewPivotBar) + (fPivotSense * afATR(nRec))) Then
					For nIndex = nPivotCount - 1 To 1 Step -1
						afLowPivot(nIndex) = afLowPivot(nIndex - 1)
						anLowBar(nIndex) = anLowBar(nIndex - 1)
					Next nIndex
					afLowPivot(0) = fNewPivot
					anLowBar(0) = nNewPivotBar
					nPivotType = 1
					fNewPivot = fHigh
					nNewPivotBar = nRec
					bSignalOK = True
				End If
			End If

		End If


		' Evaluated on every call, whether or not a pivot was confirmed: it is True only when the
		' two last slots hold different bars in both the low and the high arrays.
		If (Not (anLowBar(nPivotCount - 1) = anLowBar(nPivotCount - 2))) And (Not (anHighBar(nPivotCount - 1) = anHighBar(nPivotCount - 2))) Then
			bNewPivots = True
		End If

        Return bNewPivots
    End Function

End Class
