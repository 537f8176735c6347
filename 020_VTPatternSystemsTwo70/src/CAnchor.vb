''' <summary>
''' Validates swing-pivot patterns held in newest-first arrays, where slot 0 is the latest pivot and
''' higher slots are older. The two anchor checks mirror each other. The long check looks back for a
''' high above a price level, the short check for a low below one, and each reports the slot it
''' found. The width check tests the bar spacing between alternating low and high pivots.
''' </summary>
Public Class CAnchor
	''' <summary>
	''' Succeeds only if a slot from nAnchorPoint back has a high above fAnchor, the lows stay in
	''' order on the way back to it, and it lies within nAnchorWidth bars; the found slot goes out
	''' through nLAncIndex, which is left unchanged on failure.
	''' </summary>
	Friend Shared Function bGoodLongAnchor(ByVal anLowBar() As Integer, _
										   ByVal afLow() As Single, _
										   ByVal anHighBar() As Integer, _
										   ByVal afHigh() As Single, _
										   ByVal fAnchor As Single, _
										   ByVal nAnchorWidth As Integer, _
										   ByVal nAnchorPoint As Integer, _
										   ByRef nLAncIndex As Integer) As Boolean

		Dim nIndex As Integer
		Dim nLimit As Integer
		Dim nPivotCount As Integer

		nPivotCount = anLowBar.Length

		'find the first pivot from the anchor point whose high crosses the anchor
		nLimit = 0
		For nIndex = nAnchorPoint To nPivotCount - 1
			If afHigh(nIndex) > fAnchor Then
				nLimit = nIndex
				Exit For
			End If

		Next nIndex

		' Slot 0 doubles as the not-found marker, so a hit at slot 0 (possible only when
		' nAnchorPoint is 0) also fails.
		If nLimit = 0 Then Return False

		' Walking toward older slots, each low must be at least as high as the newer low next to
		' it.
		For nIndex = nAnchorPoint + 1 To nLimit

			If afLow(nIndex) < afLow(nIndex - 1) Then
				Return False
			End If

		Next nIndex


		' Example: the anchor-point low at bar 300 and the found high at bar 40 give 260, which is
		' over a width of 250, so the anchor is rejected.
		If (anLowBar(nAnchorPoint) - anHighBar(nLimit)) > nAnchorWidth Then
			Return False
		End If

		nLAncIndex = nLimit
		Return True

	End Function

	''' <summary>
	''' Mirror of bGoodLongAnchor: it needs a low under fAnchor, highs that do not rise going back,
	''' and the same bar limit.
	''' </summary>
	Friend Shared Function bGoodShortAnchor(ByVal anLowBar() As Integer, _
											ByVal afLow() As Single, _
											ByVal anHighBar() As Integer, _
											ByVal afHigh() As Single, _
											ByVal fAnchor As Single, _
											ByVal nAnchorWidth As Integer, _
											ByVal nAnchorPoint As Integer, _
											ByRef nSAncIndex As Integer) As Boolean

		Dim nIndex As Integer
		Dim nLimit As Integer
		Dim nPivotCount As Integer

		nPivotCount = anLowBar.Length
		nLimit = 0
		For nIndex = nAnchorPoint To nPivotCount - 1
            If afLow(nIndex) < fAnchor Then
                nLimit = nIndex
                Exit For
            End If
        Next nIndex

        If nLimit = 0 Then Return False
        For nIndex = nAnchorPoint + 1 To nLimit
            If afHigh(nIndex) > afHigh(nIndex - 1) Then
                Return False
            End If
        Next nIndex
        If (anHighBar(nAnchorPoint) - anLowBar(nLimit)) > nAnchorWidth Then
            Return False
        End If

		nSAncIndex = nLimit
		Return True

	End Function

	''' <summary>
	''' Every test is evaluated and combined with And; nRec is not read.
	''' </summary>
	Friend Shared Function bGoodPivotWidth(ByVal anLowBar() As Integer, _
										   ByVal anHighBar() As Integer, _
										   ByVal nRec As Integer, _
										   ByVal nWidth As Integer, _
										   ByVal nPivotCount As Integer) As Boolean

		Dim nPivotIndex As Integer

		bGoodPivotWidth = True
        For nPivotIndex = 0 To nPivotCount - 1
            bGoodPivotWidth = bGoodPivotWidth And (Math.Abs((anLowBar(nPivotIndex) - anHighBar(nPivotIndex))) > nWidth)
        Next nPivotIndex

		' Cross-pivot pairs depend on which slot-0 pivot is later. Example: with width 5, lows at
		' bars 100 and 80, and highs at 90 and 70, the distances 10, 10 and |80-90| = 10 all
		' exceed 5.
		If anLowBar(0) > anHighBar(0) Then
			For nPivotIndex = 1 To nPivotCount - 1
                bGoodPivotWidth = bGoodPivotWidth And (Math.Abs((anLowBar(nPivotIndex) - anHighBar(nPivotIndex - 1))) > nWidth)
            Next nPivotIndex
		Else
			For nPivotIndex = 1 To nPivotCount - 1
                bGoodPivotWidth = bGoodPivotWidth And (Math.Abs((anHighBar(nPivotIndex) - anLowBar(nPivotIndex - 1))) > nWidth)
            Next nPivotIndex
        End If

            Return bGoodPivotWidth

    End Function
End Class
