' Exposes volatility and volume indicators as functions for the scripting language, each passing
' price or volume series to a matching routine on moIndicators and returning a Single array. Most
' indicators come in pairs: a parameter-only overload reads the current symbol's series from
' SymbolData and hands them to an array overload that does the work. Every array overload starts
' at bar 0 and takes the first array's length as the end bar. On success it passes the output to
' CIndicatorLib.CleanData. On failure it raises _SetVBAFailure and returns a zero-filled array as
' long as the input. Faults are caught only when FilterNativeException accepts them, and are then
' logged with the native text it produced.
Partial Public Module _modIndicators
  
	''' <summary>
	''' Has no SymbolData overload, so the caller always supplies the series. If the routine fails
	''' on an empty afData, ReDim afResults(-1) produces a zero-length result rather than an error.
	''' </summary>
	<Editor.CProperty("VHF", "VTIndi70.CVerticalHorizontalFilter", "Indicator", _
	  "", "", "C", Editor.CProperty.enuLongsShorts.Short)> _
	<Editor.COTLanguageFunctions()> _
	Public Function VerticalHorizontalFilter(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
		Dim nStartBar As Integer
		Dim nEndBar As Integer
		Dim afResults() As Single
		' Receives the native fault description from FilterNativeException while the When clause
		' runs; only the Catch block reads it.
		Dim strNativeException As String = String.Empty
		Try

			nStartBar = 0
			' nEndBar is the element count, not the last index: for 250 bars the routine gets
			' nStartBar 0 and nEndBar 250.
			nEndBar = afData.Length

			' afResults is assigned only by this call on the success path, so a True return is
			' relied on to leave a usable array in it.
			If moIndicators.indVerticalHorizontalFilter(nStartBar, nEndBar, afData, nPeriods, afResults) Then
				' A False from CleanData raises the failure flag, but the array is still returned,
				' so callers receive data either way.
				If VTIndi70.CIndicatorLib.CleanData(afResults) = False Then
					_SetVBAFailure(True)
				End If
			Else
				' The zero-filled array replaces whatever afResults held; 250 input bars give
				' indices 0 to 249, all 0.
				_SetVBAFailure(True)
				ReDim afResults(afData.Length - 1)
			End If

			VerticalHorizontalFilter = afResults

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			' The When filter runs before the stack unwinds, so GetExceptionPointers still sees
			' the fault, and exceptions the filter rejects propagate to the caller. When one is
			' caught, the return value was never assigned, so the function returns Nothing.
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeException, False)
		End Try
	End Function

	''' <summary>
	''' Reads open, high, low and close for the current symbol from SymbolData, the same series the
	''' attribute lists as O,H,L,C, and leaves all computation to the array overload.
	''' </summary>
	<Editor.CProperty("VTY_BREAK", "VTIndi70.CVolatilityBreakout", "Indicator", _
	  "", "", "O,H,L,C", Editor.CProperty.enuLongsShorts.Short)> _
	<Editor.COTLanguageFunctions()> _
	Public Function VolatilityBreakout(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
		Dim strNativeException As String = String.Empty
		Try

			' If the array overload logs a fault and returns Nothing, that Nothing passes straight
			' back to the script.
			VolatilityBreakout = VolatilityBreakout(SymbolData.ArrOpen, SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods1, nPeriods2)

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			' Faults that the inner overload's filter rejects get a second chance at this filter,
			' along with any raised while reading SymbolData.
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeException, False)
		End Try
	End Function


	''' <summary>
	''' Only afOpen sets the bar range and the fallback length; the high, low and close arrays go to
	''' indVolatilityBreakout as given, with no length check here.
	''' </summary>
	<Editor.CProperty("VTY_BREAK", "VTIndi70.CVolatilityBreakout", "Indicator", _
	  "", "", "O,H,L,C", Editor.CProperty.enuLongsShorts.Short)> _
	<Editor.COTLanguageFunctions()> _
	Public Function VolatilityBreakout(ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
		Dim nStartBar As Integer
		Dim nEndBar As Integer
		Dim afResults() As Single
		Dim strNativeException As String = String.Empty
		Try

			nStartBar = 0
			' With afOpen of length 100, the routine sees bars 0 to 100 as its range bounds,
			' whatever the other arrays hold.
			nEndBar = afOpen.Length

			If moIndicators.indVolatilityBreakout(nStartBar, nEndBar, afOpen, afHigh, afLow, afClose, nPeriods1, nPeriods2, afResults) Then
				If VTIndi70.CIndicatorLib.CleanData(afResults) = False Then
					_SetVBAFailure(True)
				End If
			Else
				_SetVBAFailure(True)
				' The fallback is sized from afOpen, matching the nEndBar passed above.
				ReDim afResults(afOpen.Length - 1)
			End If

			VolatilityBreakout = afResults

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeException, False)
		End Try
	End Function

	''' <summary>
	''' The second argument is named fPercent here but arrives as fRange in the array overload; the
	''' value is forwarded unchanged.
	''' </summary>
	<Editor.CProperty("VTYB_LOWER", "VTIndi70.CVolatilityBreakoutBands", "Indicator", _
	  "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Long)> _
	<Editor.COTLanguageFunctions()> _
	Public Function VolatilityBreakoutLower(ByVal nPeriods As Integer, ByVal fPercent As Single) As Single()
		Dim strNativeException As String = String.Empty
		Try

			VolatilityBreakoutLower = VolatilityBreakoutLower(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods, fPercent)

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeException, False)
		End Try
	End Function


	''' <summary>
	''' Calls indVolatilityBreakoutRange for both bands, passing Nothing as the last argument, and
	''' returns only afLower. afUpper is computed and then dropped, so plotting both bands runs the
	''' routine twice.
	''' </summary>
	<Editor.CProperty("VTYB_LOWER", "VTIndi70.CVolatilityBreakoutBands", "Indicator", _
	  "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Long)> _
	<Editor.COTLanguageFunctions()> _
	Public Function VolatilityBreakoutLower(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByVal fRange As Single) As Single()
		Dim nStartBar As Integer
		Dim nEndBar As Integer
		Dim afUpper() As Single
		Dim afLower() As Single
		Dim strNativeException As String = String.Empty
		Try

			nStartBar = 0
			nEndBar = afHigh.Length

			If moIndicators.indVolatilityBreakoutRange(nStartBar, nEndBar, afHigh, afLow, afClose, nPeriods, fRange, afUpper, afLower, Nothing) Then
				' Only the returned lower band goes through CleanData; the unused upper band is
				' never checked.
				If VTIndi70.CIndicatorLib.CleanData(afLower) = False Then
					_SetVBAFailure(True)
				End If
			Else
				_SetVBAFailure(True)
				' The fallback zero array is sized from afHigh, the same array that set nEndBar.
				ReDim afLower(afHigh.Length - 1)
			End If

			VolatilityBreakoutLower = afLower

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeException, False)
		End Try
	End Function

	''' <summary>
	''' Same attribute as the lower band, except that the last value is the enum's zero value
	''' produced by CType instead of a named member.
	''' </summary>
	<Editor.CProperty("VTYB_UPPER", "VTIndi70.CVolatilityBreakoutBands", "Indicator", _
	  "", "", "H,L,C", CType(0, Editor.CProperty.enuLongsShorts))> _
	<Editor.COTLanguageFunctions()> _
	Public Function VolatilityBreakoutUpper(ByVal nPeriods As Integer, ByVal fRange As Single) As Single()
		Dim strNativeException As String = String.Empty
		Try

			VolatilityBreakoutUpper = VolatilityBreakoutUpper(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods, fRange)

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeException, False)
		End Try
	End Function


	''' <summary>
	''' Mirrors VolatilityBreakoutLower with the same routine and arguments, but cleans and returns
	''' afUpper while afLower is dropped; a change to one band's call should be made to the other.
	''' </summary>
	<Editor.CProperty("VTYB_UPPER", "VTIndi70.CVolatilityBreakoutBands", "Indicator", _
	  "", "", "H,L,C", CType(0, Editor.CProperty.enuLongsShorts))> _
	<Editor.COTLanguageFunctions()> _
	Public Function VolatilityBreakoutUpper(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByVal fRange As Single) As Single()
		Dim nStartBar As Integer
		Dim nEndBar As Integer
		Dim afUpper() As Single
		Dim afLower() As Single
		Dim strNativeException As String = String.Empty
		Try

			nStartBar = 0
			nEndBar = afHigh.Length

			If moIndicators.indVolatilityBreakoutRange(nStartBar, nEndBar, afHigh, afLow, afClose, nPeriods, fRange, afUpper, afLower, Nothing) Then
				' A CleanData failure on the upper band raises the flag even though the lower band
				' is not inspected.
				If VTIndi70.CIndicatorLib.CleanData(afUpper) = False Then
					_SetVBAFailure(True)
				End If
			Else
				_SetVBAFailure(True)
				ReDim afUpper(afHigh.Length - 1)
			End If

			VolatilityBreakoutUpper = afUpper

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeException, False)
		End Try
	End Function

	''' <summary>
	''' Forwards the high, low and close series with both period counts in the order given; swapping
	''' nPeriods1 and nPeriods2 changes the result.
	''' </summary>
	<Editor.CProperty("VTY_PRICE", "VTIndi70.CVolatilityPriceRatio", "Indicator", _
	  "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Short)> _
	<Editor.COTLanguageFunctions()> _
	Public Function VolatilityPriceRatio(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
		Dim strNativeException As String = String.Empty
		Try

			VolatilityPriceRatio = VolatilityPriceRatio(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods1, nPeriods2)

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeException, False)
		End Try
	End Function


	''' <summary>
	''' afHigh alone sets the range and fallback size; low and close are passed through as given.
	''' </summary>
	<Editor.CProperty("VTY_PRICE", "VTIndi70.CVolatilityPriceRatio", "Indicator", _
	  "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Short)> _
	<Editor.COTLanguageFunctions()> _
	Public Function VolatilityPriceRatio(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
		Dim nStartBar As Integer
		Dim nEndBar As Integer
		Dim afResults() As Single
		Dim strNativeException As String = String.Empty
		Try

			nStartBar = 0
			nEndBar = afHigh.Length

			' Both period counts reach indVolatilityPriceRatio untouched, with no range check in
			' this wrapper.
			If moIndicators.indVolatilityPriceRatio(nStartBar, nEndBar, afHigh, afLow, afClose, nPeriods1, nPeriods2, afResults) Then
				If VTIndi70.CIndicatorLib.CleanData(afResults) = False Then
					_SetVBAFailure(True)
				End If
			Else
				_SetVBAFailure(True)
				ReDim afResults(afHigh.Length - 1)
			End If

			VolatilityPriceRatio = afResults

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeException, False)
		End Try
	End Function

	''' <summary>
	''' Single-period wrapper over high, low and close from SymbolData.
	''' </summary>
	<Editor.CProperty("VTY_RATIO", "VTIndi70.CVolatilityRatio", "Indicator", _
	  "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Short)> _
	<Editor.COTLanguageFunctions()> _
	Public Function VolatilityRatio(ByVal nPeriods As Integer) As Single()
		Dim strNativeException As String = String.Empty
		Try

			VolatilityRatio = VolatilityRatio(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeException, False)
		End Try
	End Function


	''' <summary>
	''' Same pattern as the other array overloads: bar 0 to afHigh.Length, CleanData on success,
	''' zero array on failure.
	''' </summary>
	<Editor.CProperty("VTY_RATIO", "VTIndi70.CVolatilityRatio", "Indicator", _
	  "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Short)> _
	<Editor.COTLanguageFunctions()> _
	Public Function VolatilityRatio(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
		Dim nStartBar As Integer
		Dim nEndBar As Integer
		Dim afResults() As Single
		Dim strNativeException As String = String.Empty
		Try

			nStartBar = 0
			nEndBar = afHigh.Length

			' nPeriods is forwarded without validation, so a zero or negative count is left to the
			' routine, whose False return takes the zero-array path.
			If moIndicators.indVolatilityRatio(nStartBar, nEndBar, afHigh, afLow, afClose, nPeriods, afResults) Then
				If VTIndi70.CIndicatorLib.CleanData(afResults) = False Then
					_SetVBAFailure(True)
				End If
			Else
				_SetVBAFailure(True)
				ReDim afResults(afHigh.Length - 1)
			End If

			VolatilityRatio = afResults

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeException, False)
		End Try
	End Function

	''' <summary>
	''' Reads five series, including volume, from SymbolData, matching the O,H,L,C,V list in the
	''' attribute.
	''' </summary>
	<Editor.CProperty("VACC", "VTIndi70.CVolAccumulation", "Indicator", _
	  "", "", "O,H,L,C,V", Editor.CProperty.enuLongsShorts.Short)> _
	<Editor.COTLanguageFunctions()> _
	Public Function VolumeAccumulation(ByVal nPeriods As Integer) As Single()
		Dim strNativeException As String = String.Empty
		Try

			VolumeAccumulation = VolumeAccumulation(SymbolData.ArrOpen, SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, SymbolData.ArrVolume, nPeriods)

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeException, False)
		End Try
	End Function

	''' <summary>
	''' afOpen sets the bar range; the five series and nPeriods go to indVolAccumulation with nAvgBy
	''' fixed at 0.
	''' </summary>
	<Editor.CProperty("VACC", "VTIndi70.CVolAccumulation", "Indicator", _
	  "", "", "O,H,L,C,V", Editor.CProperty.enuLongsShorts.Short)> _
	<Editor.COTLanguageFunctions()> _
	Public Function VolumeAccumulation(ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal nPeriods As Integer) As Single()
		Dim nStartBar As Integer
		Dim nEndBar As Integer
		Dim afResults() As Single
		Dim nAvgBy As Integer
		Dim strNativeException As String = String.Empty

		Try
			' nAvgBy is not a parameter of either overload, so scripts cannot change the value the
			' routine receives.
			nAvgBy = 0
			nStartBar = 0
			nEndBar = afOpen.Length

			If moIndicators.indVolAccumulation(nStartBar, nEndBar, afOpen, afHigh, afLow, afClose, afVolume, nPeriods, nAvgBy, afResults) Then
				If VTIndi70.CIndicatorLib.CleanData(afResults) = False Then
					_SetVBAFailure(True)
				End If
			Else
				_SetVBAFailure(True)
				' The fallback is sized from afOpen, so a shorter afVolume does not change the
				' returned length on failure.
				ReDim afResults(afOpen.Length - 1)
			End If

			VolumeAccumulation = afResults

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeException, False)
		End Try
	End Function

	''' <summary>
	''' Reads only the volume series; the two period counts are passed on in the order given.
	''' </summary>
	<Editor.COTLanguageFunctions()> _
	<Editor.CProperty("VOSC", "VTIndi70.CVolOsc", "Indicator", _
	  "", "", "V", Editor.CProperty.enuLongsShorts.Short)> _
	Public Function VolumeOscillator(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
		Dim strNativeException As String = String.Empty
		Try

			VolumeOscillator = VolumeOscillator(SymbolData.ArrVolume, nPeriods1, nPeriods2)

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeException, False)
		End Try
	End Function


	''' <summary>
	''' Operates on any single series the caller supplies, not only volume.
	''' </summary>
	<Editor.CProperty("VOSC", "VTIndi70.CVolOsc", "Indicator", _
	  "", "", "V", Editor.CProperty.enuLongsShorts.Short)> _
	<Editor.COTLanguageFunctions()> _
	Public Function VolumeOscillator(ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
		Dim nStartBar As Integer
		Dim nEndBar As Integer
		Dim afResults() As Single
		Dim strNativeException As String = String.Empty
		Try

			nStartBar = 0
			nEndBar = afData.Length

			' nPeriods1 and nPeriods2 reach indVolOsc unchanged; swapping them changes the
			' oscillator.
			If moIndicators.indVolOsc(nStartBar, nEndBar, afData, nPeriods1, nPeriods2, afResults) Then
				If VTIndi70.CIndicatorLib.CleanData(afResults) = False Then
					_SetVBAFailure(True)
				End If
			Else
				_SetVBAFailure(True)
				ReDim afResults(afData.Length - 1)
			End If

			VolumeOscillator = afResults

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeException, False)
		End Try
	End Function

	''' <summary>
	''' Reads close and volume from SymbolData, matching the C,V list in the attribute.
	''' </summary>
	<Editor.CProperty("VPTR", "VTIndi70.CVolPriceTrend", "Indicator", _
	  "", "", "C,V", Editor.CProperty.enuLongsShorts.Short)> _
	<Editor.COTLanguageFunctions()> _
	Public Function VolumePriceTrend(ByVal nPeriods As Integer) As Single()
		Dim strNativeException As String = String.Empty
		Try

			VolumePriceTrend = VolumePriceTrend(SymbolData.ArrClose, SymbolData.ArrVolume, nPeriods)

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeException, False)
		End Try
	End Function

	''' <summary>
	''' afClose sets the bar range and fallback length; afVolume is passed through unchecked against
	''' it.
	''' </summary>
	<Editor.CProperty("VPTR", "VTIndi70.CVolPriceTrend", "Indicator", _
	  "", "", "C,V", Editor.CProperty.enuLongsShorts.Short)> _
	<Editor.COTLanguageFunctions()> _
	Public Function VolumePriceTrend(ByVal afClose() As Single, ByVal afVolume() As Single, ByVal nPeriods As Integer) As Single()
		Dim nStartBar As Integer
		Dim nEndBar As Integer
		Dim afResults() As Single
		Dim strNativeException As String = String.Empty
		Try

			nStartBar = 0
			nEndBar = afClose.Length

			' For 300 closes the routine gets bars 0 to 300 and one period count, and on failure
			' the caller receives 300 zeros.
			If moIndicators.indVolumePriceTrend(nStartBar, nEndBar, afClose, afVolume, nPeriods, afResults) Then
				If VTIndi70.CIndicatorLib.CleanData(afResults) = False Then
					_SetVBAFailure(True)
				End If
			Else
				_SetVBAFailure(True)
				ReDim afResults(afClose.Length - 1)
			End If

			VolumePriceTrend = afResults

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeException, False)
		End Try
	End Function

	''' <summary>
	''' Takes no period argument; the result depends only on the high, low and close series of the
	''' current symbol.
	''' </summary>
	<Editor.CProperty("WCLOSE", "VTIndi70.CWeightedClose", "Indicator", _
	  "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Short)> _
	<Editor.COTLanguageFunctions()> _
	Public Function WeightedClose() As Single()
		Dim strNativeException As String = String.Empty
		Try

			WeightedClose = WeightedClose(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose)

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeException, False)
		End Try
	End Function

	''' <summary>
	''' The array form follows the same flow but passes no period count to indWeightedClose.
	''' </summary>
	<Editor.CProperty("WCLOSE", "VTIndi70.CWeightedClose", "Indicator", _
	  "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Short)> _
	<Editor.COTLanguageFunctions()> _
	Public Function WeightedClose(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single) As Single()
		Dim nStartBar As Integer
		Dim nEndBar As Integer
		Dim afResults() As Single
		Dim strNativeException As String = String.Empty
		Try

			nStartBar = 0
			nEndBar = afHigh.Length

			' A True return is expected to leave afResults assigned; on False the zero array from
			' afHigh's length is used instead.
			If moIndicators.indWeightedClose(nStartBar, nEndBar, afHigh, afLow, afClose, afResults) Then
				If VTIndi70.CIndicatorLib.CleanData(afResults) = False Then
					_SetVBAFailure(True)
				End If
			Else
				_SetVBAFailure(True)
				ReDim afResults(afHigh.Length - 1)
			End If

			WeightedClose = afResults

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeException, False)
		End Try

	End Function

	''' <summary>
	''' Reads high, low and close from SymbolData and forwards nPeriods.
	''' </summary>
	<Editor.CProperty("ATR", "VTIndi70.CWildersVolatility", "Indicator", _
	  "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Short)> _
	<Editor.COTLanguageFunctions()> _
	Public Function WildersVolatility(ByVal nPeriods As Integer) As Single()
		Dim strNativeException As String = String.Empty
		Try

			WildersVolatility = WildersVolatility(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeException, False)
		End Try
	End Function


	''' <summary>
	''' afHigh alone sets the bar range and fallback size; low and close go to indWildersVolatility
	''' as given.
	''' </summary>
	<Editor.CProperty("ATR", "VTIndi70.CWildersVolatility", "Indicator", _
	  "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Short)> _
	<Editor.COTLanguageFunctions()> _
	Public Function WildersVolatility(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
		Dim nStartBar As Integer
		Dim nEndBar As Integer
		Dim afResults() As Single
		Dim strNativeException As String = String.Empty
		Try

			nStartBar = 0
			nEndBar = afHigh.Length

			' nPeriods is not checked here, so invalid counts reach the routine, and a False
			' return leads to the zero-filled result.
			If moIndicators.indWildersVolatility(nStartBar, nEndBar, afHigh, afLow, afClose, nPeriods, afResults) Then
				If VTIndi70.CIndicatorLib.CleanData(afResults) = False Then
					_SetVBAFailure(True)
				End If
			Else
				_SetVBAFailure(True)
				ReDim afResults(afHigh.Length - 1)
			End If

			WildersVolatility = afResults

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeException, False)
		End Try
	End Function

End Module
