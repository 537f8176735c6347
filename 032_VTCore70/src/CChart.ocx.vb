' Draws the chart's header strip and the crosshair data-values window onto the shared drawing
' surface held in moPicture. It covers the lock buttons (period, symbol, scale, group), the
' template label and the real-time statistics. Every method positions its output from matScales,
' the array of device and user scales for each chart area. Each drawing routine clears its own
' buffer and then enables it before drawing, so a redraw replaces the previous output rather than
' stacking on it. Crosshair updates run from UpdateCrossHairs to DrawDataValuesWindow. That method
' sizes the window with GetTextWidthDataWindow, places it with GetDataValuesWindowCorners, and
' then lets DrawCrossHairsEx pick the record and value before the frame and the two text columns
' are written.
Option Strict On
Option Explicit On

Imports VTCore70.modConstants
Imports VTBase70.modMain
Imports VTBase70.modCustomClasses
Imports VTBase70.modEnumerations
Imports VTBase70.modLocalize
Imports VTBase70.modOTMessages
Imports VTBase70.modUtility
Imports VTBase70.modOTApplicationTypes
Imports VTBase70.modTimings
Imports VTBase70.enuGraphOrder
Imports VTBase70.modConstants
Imports VTBase70.modOTFunctionsUtility
Imports System.Runtime.InteropServices
Imports System.Math
Imports VTBase70
Imports VTTextBox70
Imports VTPatternEngine70
Imports VTUtility70
Imports VTUtility70.CUtility
Imports VTUtility70.modUtility
Imports VTUtility70.modUtilityMain
Imports VTVBA70


Partial Public Class CChart
	Implements VTBase70.INSChart
	Implements VTBase70.IOTGraph
	Implements VTBase70.IOTDataNotify
	Implements VTBase70.IOTAnalyzeNotify
	Implements VTBase70.IOTPicture
	Implements VTBase70.IOTGraphManager
	Implements VTBase70.IOTGraphNotify
	Implements System.IDisposable

	''' <summary>
	''' Draws the lock buttons into the locks buffer. A button is drawn only when it is visible and
	''' its area starts to the right of fRightEdge, the right edge of scale entry 54. The local
	''' fOneXPixel hides the class field of the same name.
	''' </summary>
	Private Sub DrawLocks()

		Dim fXTr As Single
		Dim fYTr As Single
		Dim fWidthTr As Single
		Dim fHeightTr As Single
		Dim fRightEdge As Single
		Dim eChartArea As enuChartArea
		Dim bShortButtons As Boolean
		Dim fTime0 As Single
		Dim fTime6 As Single
		Dim oPeriodicity As CPeriod
		Dim sPeriod As String
		Dim fOneXPixel As Single

		oPeriodicity = New CPeriod
		' In RTAS mode nothing is drawn and the locks buffer is left untouched.
		If goGlobals.Mode = enuMode.RTAS_MODE Then
			Exit Sub
		End If

		moPicture.ClearBuffer(mlLocksBuffer)
		moPicture.EnableBuffer(mlLocksBuffer, True, 0)

		' With API rendering the one-pixel inset is zero; otherwise it is one device pixel wide.
		If moPicture.API Then
			fOneXPixel = 0.0#
		Else
			fOneXPixel = mfOnePixelSizeX
		End If

		fRightEdge = matScales(54).tDevScale.fOriginX + matScales(54).tDevScale.fWidth
		bShortButtons = mbShortButtons
		eChartArea = enuChartArea.enuChartAreaBidAsk
		
		' If we want to draw a beveled border we need to leave a one pixel border
		' within the chart area to just start the filling of the chart margin. If we fill
		' the chart margin at 0,0 for the width and height of the entire chart area then
		' it will cover the white lines of the bevel edge.
		fXTr = matScales(0).tDevScale.fOriginX + fOneXPixel
		fYTr = matScales(eChartArea).tDevScale.fOriginY
		fWidthTr = matScales(0).tDevScale.fWidth - fOneXPixel
		
		' We want to make sure that the RT stats section doesn't go below the edge
		' of the chart.
		fHeightTr = matScales(eChartArea).tDevScale.fHeight + mfOnePixelSizeY

		' The background is painted only when its colour differs from the chart background,
		' because otherwise it would not be visible.
		If mlColorRTStatsBackground <> mlColorBackground Then
			moPicture.Line(38, fXTr, fYTr, fXTr + fWidthTr, fYTr + fHeightTr, mlColorRTStatsBackground)
		End If

		' When API rendering has a lock-timeframe area of zero width or less, the method returns
		' here, which skips all four buttons, not just the period button.
		If (moPicture.API) AndAlso (matScales(enuChartArea.enuChartAreaLockTimeFrame).tDevScale.fWidth <= 0) Then
			Exit Sub
		End If

		If (mbLockTimeframeVisible) Then
			eChartArea = enuChartArea.enuChartAreaLockTimeFrame

			oPeriodicity.Periodicity = mnPeriodicity
			oPeriodicity.Compression = mnCompression

			fTime0 = matScales(eChartArea).tUserScale.fOriginX
			fTime6 = matScales(eChartArea).tUserScale.fOriginY + matScales(eChartArea).tUserScale.fHeight

			' When the timeframe is locked, the label shows the short description of the current
			' periodicity and compression; otherwise it shows "P" or "Period", depending on the
			' short-button flag.
			sPeriod = TIIf(mbLockTimeFrame, "  " & oPeriodicity.ShortDescriptionTL, TIIf(bShortButtons, "  P", "  Period"))
			If matScales(eChartArea).tDevScale.fOriginX > fRightEdge Then
				RenderText(eChartArea, sPeriod, fTime0, fTime6, mlColorRTStatsText, 0, 1, enuTextFormat.enuTextFormatNoPrefix)
				' The button extends two units above the area and two below it (origin minus 2,
				' height plus 4), and it is drawn pressed while the timeframe is locked.
				DrawButton(mbLockTimeFrame, matScales(eChartArea).tDevScale.fOriginX, matScales(eChartArea).tDevScale.fOriginY - 2, matScales(eChartArea).tDevScale.fWidth, matScales(eChartArea).tDevScale.fHeight + 4, mlColorRTStatsBackground, True)
			End If
		End If

		If (mbLockSymbolVisible) Then
			eChartArea = enuChartArea.enuChartAreaLockSymbol

			fTime0 = matScales(eChartArea).tUserScale.fOriginX
			fTime6 = matScales(eChartArea).tUserScale.fOriginY + matScales(eChartArea).tUserScale.fHeight

			sPeriod = "  " & LockSymbolText(bShortButtons)
			If matScales(eChartArea).tDevScale.fOriginX > fRightEdge Then
				RenderText(eChartArea, sPeriod, fTime0, fTime6, mlColorRTStatsText, 0, 1, enuTextFormat.enuTextFormatNoPrefix)
				DrawButton(mbLockSymbol, matScales(eChartArea).tDevScale.fOriginX, matScales(eChartArea).tDevScale.fOriginY - 2, matScales(eChartArea).tDevScale.fWidth, matScales(eChartArea).tDevScale.fHeight + 4, mlColorRTStatsBackground, True)
			End If
		End If

		eChartArea = enuChartArea.enuChartAreaLockAutoScale
		' The auto-scale button is drawn pressed when mbLockAutoScale is False, the inverse of the
		' timeframe and symbol buttons.
		If (mbLockAutoScaleVisible And matScales(eChartArea).tDevScale.fOriginX > fRightEdge) Then
			fTime0 = matScales(eChartArea).tUserScale.fOriginX
			fTime6 = matScales(eChartArea).tUserScale.fOriginY + matScales(eChartArea).tUserScale.fHeight

			RenderText(eChartArea, TIIf(bShortButtons, TL("  S"), TL("  Scale")), fTime0, fTime6, mlColorRTStatsText, 1, 1, enuTextFormat.enuTextFormatNoPrefix)

			fTime0 = matScales(eChartArea).tDevScale.fOriginX + matScales(eChartArea).tDevScale.fWidth - 16
			fTime6 = matScales(eChartArea).tDevScale.fOriginY + matScales(eChartArea).tDevScale.fHeight

			DrawButton(Not mbLockAutoScale, matScales(eChartArea).tDevScale.fOriginX, matScales(eChartArea).tDevScale.fOriginY - 2, matScales(eChartArea).tDevScale.fWidth, matScales(eChartArea).tDevScale.fHeight + 4, mlColorRTStatsBackground, True)
		End If

		eChartArea = enuChartArea.enuChartAreaLockGroup
		If (mbLockGroupVisible And matScales(eChartArea).tDevScale.fOriginX > fRightEdge) Then
			fTime0 = matScales(eChartArea).tUserScale.fOriginX
			fTime6 = matScales(eChartArea).tUserScale.fOriginY + matScales(eChartArea).tUserScale.fHeight

			RenderText(eChartArea, TIIf(bShortButtons, TL("G"), TL("Group")), fTime0, fTime6, mlColorRTStatsText, 10, 1, enuTextFormat.enuTextFormatNoPrefix)

			fTime0 = matScales(eChartArea).tDevScale.fOriginX + matScales(eChartArea).tDevScale.fWidth - 16
			fTime6 = matScales(eChartArea).tDevScale.fOriginY + matScales(eChartArea).tDevScale.fHeight

			' The group button is drawn pressed only while the lock type is enuLockScale. It is
			' inset 5 units from the left, narrowed by 6 and drawn without the drop-down arrow.
			DrawButton(mnLockType = VTBase70.enuLockType.enuLockScale, matScales(eChartArea).tDevScale.fOriginX + 5, matScales(eChartArea).tDevScale.fOriginY - 2, matScales(eChartArea).tDevScale.fWidth - 6, matScales(eChartArea).tDevScale.fHeight + 4, mlColorRTStatsBackground, False)
		End If

	End Sub

	''' <summary>
	''' Redraws the template label and the real-time statistics into the bid-ask buffer. The buffer
	''' is always cleared first, even when there is no real-time data.
	''' </summary>
	Private Sub DrawRTStats()

		Dim eChartArea As enuChartArea
		Dim fTime0 As Single
		Dim fTime6 As Single
		Dim sStatText As String
		Dim bShortButtons As Boolean
		Dim nRTField As Integer

		If goGlobals.Mode = enuMode.RTAS_MODE Then
			Exit Sub
		End If
		' We need to erase the bid-ask plot area before returning if
		' the moRTData is not valid. This is because in the case of legend charts
		' we do not have a moRTData set and we need to clear the bid-ask area.
		moPicture.ClearBuffer(mlBidAskBuffer)
		moPicture.EnableBuffer(mlBidAskBuffer, True, 0)

		If (moRTData Is Nothing) Then Exit Sub

		eChartArea = enuChartArea.enuChartAreaTemplate
		bShortButtons = mbShortButtons
		' Custom templates show "(custom)" instead of a name; the short form abbreviates
		' "Template" to "T".
		If moTemplate.Custom Then
			sStatText = TIIf(bShortButtons, TL(" T: (custom)"), TL(" Template: (custom)"))
		Else
			sStatText = TIIf(bShortButtons, TL(" T: %1", moTemplate.Name), TL(" Template: %1", moTemplate.Name))
		End If
		
		' The template label is drawn only when the drop-down is visible, the mode is not Trading
		' Blotter, and the template area ends left of the right edge of scale entry 0.
		If (mbTemplateDropdownVisible) AndAlso (goGlobals.Mode <> enuMode.TRADING_BLOTTER_MODE) AndAlso (matScales(eChartArea).tDevScale.fOriginX + matScales(eChartArea).tDevScale.fWidth < matScales(0).tDevScale.fOriginX + matScales(0).tDevScale.fWidth) Then
			moPicture.Text(sStatText, _
					matScales(eChartArea).tDevScale.fOriginX + (4 * mfOnePixelSizeX), _
					matScales(eChartArea).tDevScale.fOriginY + matScales(eChartArea).tDevScale.fHeight + (1 * mfOnePixelSizeY), _
					matScales(eChartArea).tDevScale.fWidth, _
					Abs(matScales(eChartArea).tDevScale.fHeight), mlColorRTStatsText, moFont, enuTextFormat.enuTextFormatNoPrefix)

			' Draw the template button directly on the sliver without putting it in its own area.
			DrawButton(False, matScales(eChartArea).tDevScale.fOriginX + (2), matScales(eChartArea).tDevScale.fOriginY - 2, matScales(eChartArea).tDevScale.fWidth - 4, matScales(eChartArea).tDevScale.fHeight + 4, mlColorRTStatsBackground, True)
		End If

		' Make sure that the RT stats for streaming are not drawn in ODBC Expert or 
		' Trading Blotter mode.
		If (goGlobals.Mode = enuMode.OT_EXPERT_MODE) Or (goGlobals.Mode = enuMode.TRADING_BLOTTER_MODE) Then Exit Sub

		eChartArea = enuChartArea.enuChartAreaBidAsk
		' Statistics are drawn only when the bid-ask area has a positive width and showing bid-ask
		' is enabled.
		If matScales(eChartArea).tDevScale.fWidth > 0 And mbShowBidAsk Then

			fTime0 = matScales(eChartArea).tDevScale.fOriginX
			fTime6 = matScales(eChartArea).tDevScale.fOriginY + matScales(eChartArea).tDevScale.fHeight

			' sStatText is cleared here, so this long-form width counts only the stats fields.
			sStatText = String.Empty
			For nRTField = 0 To mnNumRTFields - 1
				sStatText += moRTData.GetRTStatisticEx(manRTFields(nRTField), mnPeriodicity, mnCompression, False)
			Next

			' Switching between long and short statistics uses hysteresis. With 3 fields, a
			' one-unit pixel and a long text width of 200, the short form is chosen once 230
			' exceeds the area width. The long form returns only when 245 (15 per field) is below
			' the area's right edge. The second test compares against origin plus width, not width
			' alone.
			If moPicture.TextWidth(sStatText) + (mnNumRTFields * 10 * mfOnePixelSizeX) > matScales(eChartArea).tDevScale.fWidth Then
				mbShortStats = True
			ElseIf mbShortStats And moPicture.TextWidth(sStatText) + (mnNumRTFields * 15 * mfOnePixelSizeX) < (matScales(eChartArea).tDevScale.fOriginX + matScales(eChartArea).tDevScale.fWidth) Then 'see if there is enough room now
				mbShortStats = False
			End If

			Dim fTextWidth As Single

			' Fields are laid out left to right with a 10-pixel gap. The first field that would
			' pass the right edge ends the method, so it and every later field are dropped.
			For nRTField = 0 To mnNumRTFields - 1
				sStatText = moRTData.GetRTStatisticEx(manRTFields(nRTField), mnPeriodicity, mnCompression, mbShortStats)
				fTextWidth = moPicture.TextWidth(sStatText)
				If fTime0 + fTextWidth + (10 * mfOnePixelSizeX) > matScales(eChartArea).tDevScale.fOriginX + matScales(eChartArea).tDevScale.fWidth Then Exit Sub
				moPicture.Text(sStatText, fTime0 + (4 * mfOnePixelSizeX), fTime6 + (1 * mfOnePixelSizeY), _
						matScales(eChartArea).tDevScale.fWidth, _
						Abs(matScales(eChartArea).tDevScale.fHeight), mlColorRTStatsText, moFont, enuTextFormat.enuTextFormatNoPrefix)
				fTime0 = fTime0 + fTextWidth + (10 * mfOnePixelSizeX)
			Next
		End If

	End Sub

	''' <summary>
	''' Measures the short-form statistics plus 10 pixels per field against the lock-timeframe width
	''' and stores the result in mbShortButtons. When either moPicture or moRTData is Nothing, it
	''' returns False and leaves mbShortButtons unchanged.
	''' </summary>
	Private Function ShortButtons() As Boolean

		Dim fWidth As Single
		Dim nRTField As Integer
		Dim sStatText As String

		If (Not moPicture Is Nothing) And (Not moRTData Is Nothing) Then
			For nRTField = 0 To mnNumRTFields - 1
				sStatText += moRTData.GetRTStatisticEx(manRTFields(nRTField), mnPeriodicity, mnCompression, True)
			Next
			fWidth = matScales(enuChartArea.enuChartAreaLockTimeFrame).tDevScale.fWidth
			mbShortButtons = moPicture.TextWidth(sStatText) + (mnNumRTFields * 10 * mfOnePixelSizeX) > fWidth
			ShortButtons = mbShortButtons
		End If

	End Function

	''' <summary>
	''' Draws a bevelled button. bDown decides which edges get mlEXITCOLOR and which get the
	''' contrasting colour. The non-API path uses fixed colours and ignores lBackgroundColor for the
	''' body. The API path uses lBackgroundColor and, when pressed, adds two extra lines one unit
	''' outside the bottom and left edges.
	''' </summary>
	Private Sub DrawButton(ByVal bDown As Boolean, ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal lBackgroundColor As Integer, ByVal bArrow As Boolean)

		If Not moPicture.API Then
			If bDown Then
				moPicture.Line(38, fX, fY, fX + fWidth, fY + fHeight, -4144960) ' base
				moPicture.Line(0, fX, fY + fHeight, fX + fWidth, fY + fHeight, mlEXITCOLOR)
				moPicture.Line(0, fX, fY, fX, fY + fHeight, mlEXITCOLOR)
				moPicture.Line(0, fX + fWidth, fY, fX + fWidth, fY + fHeight, -2039584) ' shadow
				moPicture.Line(0, fX, fY, fX + fWidth, fY, -2039584) ' shadow
			Else
				moPicture.Line(38, fX, fY, fX + fWidth, fY + fHeight, -8355712)
				moPicture.Line(0, fX, fY + fHeight, fX + fWidth, fY + fHeight, -4144960) 'shadow
				moPicture.Line(0, fX, fY, fX, fY + fHeight, -4144960)
				moPicture.Line(0, fX + fWidth, fY, fX + fWidth, fY + fHeight, mlEXITCOLOR)
				moPicture.Line(0, fX, fY, fX + fWidth, fY, mlEXITCOLOR)
			End If
		Else
			If bDown Then
				moPicture.Line(38, fX, fY, fX + fWidth, fY + fHeight, lBackgroundColor)
				moPicture.Line(0, fX, fY + fHeight, fX + fWidth, fY + fHeight, mlEXITCOLOR)
				moPicture.Line(0, fX, fY, fX, fY + fHeight, mlEXITCOLOR)
				moPicture.Line(0, fX + fWidth, fY, fX + fWidth, fY + fHeight, -1)
				moPicture.Line(0, fX, fY, fX + fWidth, fY, -1)
				moPicture.Line(0, fX + 1, fY + fHeight + 1, fX + fWidth, fY + fHeight + 1, -6250336)
				moPicture.Line(0, fX + 1, fY - 1, fX + 1, fY + fHeight + 1, -6250336)
			Else
				moPicture.Line(38, fX, fY, fX + fWidth, fY + fHeight, lBackgroundColor)
				moPicture.Line(0, fX, fY + fHeight, fX + fWidth, fY + fHeight, -1)
				moPicture.Line(0, fX, fY, fX, fY + fHeight, -1)
				moPicture.Line(0, fX + fWidth, fY, fX + fWidth, fY + fHeight, mlEXITCOLOR)
				moPicture.Line(0, fX, fY, fX + fWidth, fY, mlEXITCOLOR)
			End If
		End If

		' The arrow is a triangle 10 units wide and 5 units tall. Its middle vertex sits 8 units
		' left of the button's right edge, at half the button's height.
		If bArrow Then
			Dim fXt As Single
			Dim fYt As Single

			fXt = fX + fWidth - 8
			fYt = fY + fHeight / 2
			moPicture.Triangle(fXt - 5, fYt - 3, fXt, fYt + 2, fXt + 5, fYt - 3, lBackgroundColor, lBackgroundColor)
		End If

	End Sub

	''' <summary>
	''' Draws a 15 by 15 texture image at fX, fY from a fixed source rectangle given in 256ths. The
	''' extra offsets are zero when locked, and 55/640 horizontally and 0 vertically when unlocked.
	''' </summary>
	Private Sub DrawLock(ByVal fX As Single, ByVal fY As Single, ByVal bLocked As Boolean)

		Dim sngX1 As Single
		Dim sngY1 As Single

		If Not bLocked Then
			sngX1 = 55 / 640
			sngY1 = 0 / 480
		End If

		moPicture.Texture(mlTexture, -1, 131 / 256, 47 / 256, 146 / 256, 62 / 256, sngX1, sngY1, fX, fY, 15, 15)

	End Sub

	''' <summary>
	''' Widest text width measured so far for the data-values window, which lets the window grow but
	''' not shrink. It resets to 0 when no record is under the crosshairs or when the pixel size
	''' changes.
	''' </summary>
	Private fLongestNumber As Single
	''' <summary>
	''' Pixel size at which fLongestNumber was measured, so that a change in scale forces the width
	''' to be measured again.
	''' </summary>
	Private fOneXPixel As Single
	''' <summary>
	''' Kept between DrawRTStats calls so the long/short hysteresis can compare against the previous
	''' choice.
	''' </summary>
	Private mbShortStats As Boolean

	''' <summary>
	''' Returns the value-column width: the largest of a fixed sample date's width, the current
	''' record's date width, the value's width and fLongestNumber, plus 3. It returns 0 when no
	''' record lies under the crosshairs, and callers treat 0 as "do not draw". It also clamps
	''' mfCrosshairsX into the price area as a side effect.
	''' </summary>
	Private Function GetTextWidthDataWindow(ByVal lNumRec As Integer, ByRef adDate() As DateTime, ByVal bPrice As Boolean) As Single

		Dim fPrice As Single
		Dim fTextWidthDate As Single
		Dim fTextWidthTBO As Single
		Dim lRec As Integer
		Dim fTBO As Single
		Dim fTextWidth As Single

		' peak width must be fixed for all crosshairs.
		mfCrosshairsX = Me.GetPriceCrosshairsX(mfCrosshairsX)

		GetCurrentRecordHighlightedTBO(mbLogScale, mfCrosshairsX, mfCrosshairsY, lRec, fTBO, fPrice)
		If lRec < 0 Then
			fLongestNumber = 0
			Return 0
		End If
		If lRec >= lNumRec Then
			fLongestNumber = 0
			Return 0
		End If
		If fOneXPixel <> mfOnePixelSizeX Then
			fLongestNumber = 0
			fOneXPixel = mfOnePixelSizeX
		End If
		fTextWidthDate = moPicture.TextWidth(FormatDate(#11/12/2002 12:45:59 AM#, mnPeriodicity, mnCompression))
		' A date array whose upper bound is 0 gives no record-date width, so only the sample date
		' counts.
		If UBound(adDate) > 0 Then
			fTextWidthTBO = moPicture.TextWidth(FormatDate(adDate(lRec), mnPeriodicity, mnCompression))
		Else
			fTextWidthTBO = 0
		End If
		' DrawDataValuesWindow passes bPrice as True, so that call measures the value as a
		' formatted price.
		fTextWidth = moPicture.TextWidth(TIIf(bPrice, FormatPrice(fPrice), FormatVolume(fPrice)))

		' Example: sample 80, record date 75, price 50 and previous longest 90 give 90, so 93 is
		' returned and fLongestNumber stays at 90.
		fTextWidthDate = TIIf(fTextWidthTBO > fTextWidthDate, fTextWidthTBO, fTextWidthDate)
		fTextWidthDate = TIIf(fTextWidth > fTextWidthDate, fTextWidth, fTextWidthDate)
		fTextWidthDate = TIIf(fLongestNumber > fTextWidthDate, fLongestNumber, fTextWidthDate)
		If fTextWidthDate > fLongestNumber Then
			fLongestNumber = fTextWidthDate
		End If
		fTextWidthDate += 3
		GetTextWidthDataWindow = fTextWidthDate

	End Function

	Private Sub DrawFrameDataWindow(ByVal fLeftTopX As Single, ByVal fLeftTopY As Single, ByVal fRightBottomX As Single, ByVal fRightBottomY As Single)

		moPicture.Line(38, fLeftTopX, fLeftTopY, fRightBottomX, fRightBottomY, mlColorDataValuesBackground)
		moPicture.Line(0, fRightBottomX, fLeftTopY, fRightBottomX, fRightBottomY + 1, mlEXITCOLOR)
		moPicture.Line(0, fLeftTopX, fRightBottomY, fRightBottomX, fRightBottomY, mlEXITCOLOR)
		moPicture.Line(0, fLeftTopX, fLeftTopY, fLeftTopX, fRightBottomY + 1, mlEXITCOLOR)
		moPicture.Line(0, fLeftTopX, fLeftTopY - 1, fRightBottomX, fLeftTopY - 1, mlEXITCOLOR)

	End Sub

	''' <summary>
	''' Computes the window rectangle for the configured corner. The height is the text height times
	''' 8 rows, or 10 in debug, plus 2; a text height of 12 gives 98, or 122 in debug. It returns
	''' False when the window is wider than the price area or taller than scale entry 0.
	''' </summary>
	Private Function GetDataValuesWindowCorners(ByVal nColumn2 As Integer, ByVal fTextWidth As Single, ByRef fXTopLeft As Single, ByRef fYTopLeft As Single, ByRef fXBottomRight As Single, ByRef fYBottomRight As Single) As Boolean

		Dim fX1Price As Single
		Dim fY1Price As Single
		Dim fX2Price As Single
		Dim fY2Price As Single

		Dim fTextHeight As Single
		Dim fDeltaY As Single

		fTextHeight = moPicture.TextHeight("Open")
		fDeltaY = (fTextHeight * TIIf(gbDebug Or mbDebug, 10, 8)) + 2

		If nColumn2 + fTextWidth > matScales(enuChartArea.enuChartAreaPrice).tDevScale.fWidth Then
			Return False
		ElseIf fDeltaY > Abs(matScales(0).tDevScale.fHeight) Then
			Return False
		End If
		Call GetAreaCoordinates(enuChartArea.enuChartAreaPrice, fX1Price, fY1Price, fX2Price, fY2Price)
		' The left corners start mfLeftMargin pixels left of the price area, and the right corners
		' end the same distance past its right edge. Any other position value leaves the outputs
		' unchanged but still returns True.
		Select Case mnUseDataValuesWinPos
			Case enuDataValuesWinPos.enuTopLeftWin
				fXTopLeft = fX1Price - (mfLeftMargin * mfOnePixelSizeX)
				fYTopLeft = fY1Price + mfOnePixelSizeY
				fXBottomRight = fXTopLeft + nColumn2 + fTextWidth
				fYBottomRight = fYTopLeft + fDeltaY
			Case enuDataValuesWinPos.enuBottomLeftWin
				fXTopLeft = fX1Price - (mfLeftMargin * mfOnePixelSizeX)
				fYTopLeft = fY2Price - mfOnePixelSizeY - fDeltaY
				fXBottomRight = fXTopLeft + nColumn2 + fTextWidth
				fYBottomRight = fYTopLeft + fDeltaY
			Case enuDataValuesWinPos.enuTopRightWin
				fXTopLeft = fX2Price + (mfLeftMargin * mfOnePixelSizeX) - nColumn2 - fTextWidth
				fYTopLeft = fY1Price + mfOnePixelSizeY
				fXBottomRight = fXTopLeft + nColumn2 + fTextWidth
				fYBottomRight = fYTopLeft + fDeltaY
			Case enuDataValuesWinPos.enuBottomRightWin
				fXTopLeft = fX2Price + (mfLeftMargin * mfOnePixelSizeX) - nColumn2 - fTextWidth
				fYTopLeft = fY2Price - mfOnePixelSizeY - fDeltaY
				fXBottomRight = fXTopLeft + nColumn2 + fTextWidth
				fYBottomRight = fYTopLeft + fDeltaY
		End Select

		Return True

	End Function

	''' <summary>
	''' Clears the data-values buffer first, so the window disappears when crosshairs are off, and
	''' enables the buffer only once a nonzero width is known. Labels are drawn at the left edge
	''' plus 3, and values at lColumn2, the width of "Volume" plus 11.
	''' </summary>
	Private Sub DrawDataValuesWindow(ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As DateTime, ByRef bRefresh As Boolean, ByRef bOK As Boolean)

		Dim bPrice As Boolean
		Dim bVolume As Boolean
		Dim fTextWidth As Single
		Dim fATR As Single
		Dim fXTopLeft As Single, fYTopLeft As Single
		Dim fXBottomRight As Single, fYBottomRight As Single
		Dim fScaleWidth As Single
		Dim fScaleHeight As Single
		Dim sDataMsg As String
		Dim lColumn2 As Integer

		moPicture.ClearBuffer(mlDataValuesBuffer)
		If Not mbCrosshairs Then Exit Sub

		bPrice = True
		fTextWidth = GetTextWidthDataWindow(lNumRec, adDate, bPrice)
		If fTextWidth = 0 Then Exit Sub
		moPicture.EnableBuffer(mlDataValuesBuffer, True, 0)
		lColumn2 = CInt(moPicture.TextWidth("Volume")) + 11
		If Not GetDataValuesWindowCorners(lColumn2, fTextWidth, fXTopLeft, fYTopLeft, fXBottomRight, fYBottomRight) Then
			Exit Sub
		End If
		Dim lTBO As Integer
		Dim lRec As Integer
		Dim fValue As Single

		' DrawCrossHairsEx fills lRec, lTBO, bPrice, bVolume and fValue. It can move lRec back to
		' the record at mdRightDate, so the values shown follow that record, not the raw crosshair
		' position.
		bOK = DrawCrossHairsEx(fXTopLeft, fYTopLeft, fXBottomRight, fYBottomRight, lNumRec, lTBO, lRec, bPrice, bVolume, fValue, bRefresh)
		If bOK = False Then
			Exit Sub
		ElseIf WithinArea(enuChartArea.enuChartAreaDates, mfCrosshairsX, mfCrosshairsY) Then
			bRefresh = True
			Exit Sub
		End If

		DrawFrameDataWindow(fXTopLeft, fYTopLeft, fXBottomRight, fYBottomRight)
		fScaleWidth = matScales(0).tDevScale.fWidth
		fScaleHeight = Abs(matScales(0).tDevScale.fHeight)
		' Localize new labels wherever possible.
		' Prices and straight value now have different labels.
		sDataMsg = TL("Date") & vbCrLf & _
					TL("Open") & vbCrLf & _
					TL("High") & vbCrLf & _
					TL("Low") & vbCrLf & _
					TL("Close") & vbCrLf & _
					TL("Volume") & vbCrLf & _
					TL("ATR") & vbCrLf & _
					TIIf(bPrice, TL("Price"), TL("Value"))
		If gbDebug Or mbDebug Then
			sDataMsg &= vbCrLf & TL("TBO") & vbCrLf & TL("Rec")
		End If
		moPicture.Text(sDataMsg, fXTopLeft + 3, fYTopLeft, fScaleWidth, Abs(fScaleHeight), mlColorDataValuesText, moFont, enuTextFormat.enuTextFormatNoPrefix)

		' ATR is read only when lRec is within the data provider's record count; otherwise it
		' stays 0. The price arrays depend on DrawCrossHairsEx having already kept lRec below
		' lNumRec.
		If lRec >= 0 And lRec < moDP.NumRec Then fATR = moDP.ATR(lRec)
		' differentiate volume from generic values.
		sDataMsg = FormatDate(adDate(lRec), mnPeriodicity, mnCompression) & vbCrLf & _
					FormatPrice(afOpen(lRec)) & vbCrLf & _
					FormatPrice(afHigh(lRec)) & vbCrLf & _
					FormatPrice(afLow(lRec)) & vbCrLf & _
					FormatPrice(afClose(lRec)) & vbCrLf & _
					FormatVolume(afVolume(lRec)) & vbCrLf & _
					FormatNumberEx(fATR)
		' The last value row is formatted as a price, a volume or a plain number, depending on the
		' flags set by DrawCrossHairsEx.
		If bOK Then
			sDataMsg &= vbCrLf & TIIf(bPrice, FormatPrice(fValue), TIIf(bVolume, CUtility.FormatVolume(fValue), FormatNumberEx(fValue)))
		End If
		If gbDebug Or mbDebug Then
			sDataMsg &= vbCrLf & lTBO & vbCrLf & lRec
		End If
		moPicture.Text(sDataMsg, fXTopLeft + lColumn2, fYTopLeft, fScaleWidth, Abs(fScaleHeight), mlColorDataValuesText, moFont, enuTextFormat.enuTextFormatNoPrefix)
		bRefresh = True

	End Sub

	''' <summary>
	''' Entry point for crosshair redraws. With no picture it returns and leaves bOK untouched; with
	''' no data provider it sets bOK to False.
	''' </summary>
	Public Sub UpdateCrossHairs(ByRef bRefresh As Boolean, ByRef bOK As Boolean)

		Dim sModule As String = String.Empty
		Try
			If moPicture Is Nothing Then
				Exit Sub
			ElseIf moDP Is Nothing Then
				bOK = False
				Exit Sub
			End If
			bRefresh = True

			' A GDI+ surface draws the window into its buffer and then presents it. Other surfaces
			' draw with buffering turned off and turn it back on afterwards.
			If TypeOf moPicture Is CGDIPlus Then
				With Me
					Call .DrawDataValuesWindow(moDP.NumRec, moDP.ArrOpen, moDP.ArrHigh, moDP.ArrLow, moDP.ArrClose, moDP.ArrVolume, moDP.ArrDate, bRefresh, bOK)
				End With
				moPicture.DrawBuffer(mlDataValuesBuffer)
				DirectCast(moPicture, CGDIPlus).RenderBuffer(mlDataValuesBuffer)
			Else
				moPicture.BufferDrawing = False
				With Me
					Call .DrawDataValuesWindow(moDP.NumRec, moDP.ArrOpen, moDP.ArrHigh, moDP.ArrLow, moDP.ArrClose, moDP.ArrVolume, moDP.ArrDate, bRefresh, bOK)
				End With
				moPicture.BufferDrawing = True

			End If
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sModule)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sModule)
		End Try

	End Sub


	''' <summary>
	''' Clamps the x coordinate into the price area. With origin 50 and width 400, 500 becomes 450
	''' and 20 becomes 50.
	''' </summary>
	Private Function GetPriceCrosshairsX(ByVal fCrosshairsX As Single) As Single

		If fCrosshairsX > matScales(enuChartArea.enuChartAreaPrice).tDevScale.fOriginX + matScales(enuChartArea.enuChartAreaPrice).tDevScale.fWidth Then
			fCrosshairsX = matScales(enuChartArea.enuChartAreaPrice).tDevScale.fOriginX + matScales(enuChartArea.enuChartAreaPrice).tDevScale.fWidth
		ElseIf fCrosshairsX < matScales(enuChartArea.enuChartAreaPrice).tDevScale.fOriginX Then
			fCrosshairsX = matScales(enuChartArea.enuChartAreaPrice).tDevScale.fOriginX
		End If

		GetPriceCrosshairsX = fCrosshairsX

	End Function

	''' <summary>
	''' Converts the crosshair's device position into a TBO and a price using the price area's
	''' scales, then looks up the record. CInt rounds half to even, so 12.5 becomes 12 and 13.5
	''' becomes 14.
	''' </summary>
	Private Sub GetCurrentRecordHighlightedTBO(ByVal bLogScale As Boolean, ByVal fCrosshairsX As Single, ByVal fCrosshairsY As Single, ByRef lRec As Integer, ByRef fTBO As Single, ByRef fPrice As Single)

		Dim tDevScale As tScale = matScales(enuChartArea.enuChartAreaPrice).tDevScale
		Dim lTBO As Integer
		Dim tUserScale As tScale = matScales(enuChartArea.enuChartAreaPrice).tUserScale

		Call ScaleCoordinates(tDevScale, False, tUserScale, bLogScale, fCrosshairsX, fCrosshairsY, fTBO, fPrice)
		lTBO = CInt(fTBO)

		lRec = moDP.FindRecordByTBO(lTBO)
		' A TBO with no matching record leaves lRec negative for the callers to check.

	End Sub

	''' <summary>
	''' Returns True only when the crosshair lies in the price, volume or full-plot area and maps to
	''' a record below lNumRec.
	''' </summary>
	Private Function DrawCrossHairsEx(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lNumRec As Integer, ByRef lTBO As Integer, ByRef lRec As Integer, ByRef bPrice As Boolean, ByRef bVolume As Boolean, ByRef fValue As Single, ByRef bRefresh As Boolean) As Boolean

		Dim fYCross As Single
		Dim fTBO As Single
		Dim bShow As Boolean

		If mbCrosshairs = False Then
			DrawCrossHairsEx = False
			Exit Function
		End If

		mfCrosshairsX = Me.GetPriceCrosshairsX(mfCrosshairsX)

		Call Me.GetCurrentRecordHighlightedTBO(mbLogScale, mfCrosshairsX, mfCrosshairsY, lRec, fTBO, fYCross)

		If lRec < 0 Then
			DrawCrossHairsEx = False
			Exit Function
		End If

		' A record dated after mdRightDate is replaced by the record at mdRightDate. If that
		' lookup fails, the function returns the default False and leaves lTBO unset.
		If moDP.Date(lRec) > mdRightDate Then
			lRec = moDP.FindRecordByDate(mdRightDate)
			If lRec < 0 Then Exit Function
			fTBO = moDP.TBO(lRec)
		End If
		lTBO = CInt(fTBO)
		If lRec >= lNumRec Then
			DrawCrossHairsEx = False
			Exit Function
		End If

		' Areas are tested in order (price, volume, full plot), and the first match wins. In the
		' price area, bPrice keeps the caller's value, and fValue is the price from the scale
		' conversion.
		If WithinArea(enuChartArea.enuChartAreaPrice, mfCrosshairsX, mfCrosshairsY) Then
			bShow = True
			fValue = fYCross
			bVolume = False
		ElseIf WithinArea(enuChartArea.enuChartAreaVolume, mfCrosshairsX, mfCrosshairsY) Then
			bShow = True
			bPrice = False
			bVolume = True
			Call ConvertCoordinates(enuChartArea.enuChartAreaVolume, False, mfCrosshairsX, mfCrosshairsY, fTBO, fValue)
		ElseIf WithinArea(enuChartArea.enuChartAreaFullPlot, mfCrosshairsX, mfCrosshairsY) Then
			bShow = True
			bPrice = False
			bVolume = False
			fValue = DetermineFullPlotCrosshair()
		Else
			bShow = False
		End If
		' PlotCrosshairs is called even when nothing is shown, receiving bShow as False along with
		' the window corners.
		PlotCrosshairs(bShow, bRefresh, fX1, fY1, fX2, fY2)
		DrawCrossHairsEx = bShow

	End Function

End Class
