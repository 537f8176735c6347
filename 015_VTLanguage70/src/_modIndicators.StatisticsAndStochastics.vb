' Exposes statistical and stochastic indicators to the scripting language as functions that return
' one Single value per bar. Most indicators come as a pair of overloads. One reads the current
' symbol's price arrays from SymbolData and forwards them. The other takes explicit arrays and
' calls the matching method on the shared moIndicators object. A successful call runs its output
' through CleanData, while a failed call or a failed clean raises the shared failure flag through
' _SetVBAFailure instead of throwing. Native exceptions accepted by FilterNativeException are
' logged with the collected native stack, and the function then returns Nothing.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70.modOTError
Imports VTIndi70.CIndicatorLib


Partial Public Module _modIndicators

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	'**********************   INDICATOR FUNCTIONS   ***********************
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''


	<Editor.COTLanguageFunctions()> _
	 <Editor.CProperty("RSI", "VTIndi70.CRelStrengthIndex", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
	Public Function RelativeStrengthIndex(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()

		' sStack starts empty and is handed to FilterNativeException inside the catch filter;
		' whatever text it holds afterwards is appended to the logged trace under the native-stack
		' heading.
		Dim sStack As String = String.Empty

		Try
			Dim arrInd() As Single
			' The boolean result of the library call picks the path: True means arrInd was filled
			' and only needs cleaning, False means arrInd cannot be relied on and is rebuilt
			' below.
			If (moIndicators.indRelStrengthIndex(0, afData.Length, afData, nPeriods, arrInd)) Then
				' CleanData runs only on a successfully computed array; if it returns False the
				' run is marked as failed, but the cleaned array is still returned to the script.
				If (Not CIndicatorLib.CleanData(arrInd)) Then _SetVBAFailure(True)
			Else
				' Failure is recorded in shared state rather than thrown, so the script keeps
				' running and still receives an array it can index.
				_SetVBAFailure(True)
				' ReDim with upper bound Length - 1 gives one zero per input bar, e.g. 100 closes
				' give arrInd(0 To 99) all zero, and an empty input gives an empty array, so the
				' result always lines up with the input series.
				ReDim arrInd(afData.Length - 1)
			End If
			RelativeStrengthIndex = arrInd

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
			' Only exceptions the filter accepts reach this handler; any other exception
			' propagates to the caller. The result was never assigned on this path, so the
			' function returns Nothing rather than an array.
			LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStack, False)
		End Try

	End Function

	''' <summary>
	''' Applies the relative volatility index to the current symbol's closing prices by delegating
	''' to the array overload, which does its own failure flagging and zero fill.
	''' </summary>
	<Editor.COTLanguageFunctions()> _
     <Editor.CProperty("RVI", "VTIndi70.CRelativeVolatilityIndex", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function RelativeVolatilityIndex(ByVal nPeriods As Integer, ByVal lStdDevPeriods As Integer) As Single()
        Dim sStack As String = String.Empty

        Try
            ' Exceptions raised while reading SymbolData.ArrClose() are covered by this handler;
            ' the array overload catches its own.
            RelativeVolatilityIndex = RelativeVolatilityIndex(SymbolData.ArrClose(), nPeriods, lStdDevPeriods)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStack, False)
        End Try
    End Function

    <Editor.COTLanguageFunctions()> _
     <Editor.CProperty("RVI", "VTIndi70.CRelativeVolatilityIndex", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function RelativeVolatilityIndex(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal lStdDevPeriods As Integer) As Single()
        Dim sStack As String = String.Empty

        Try
            Dim arrInd() As Single
            ' No range check is made here on nPeriods or lStdDevPeriods; the library's boolean
            ' result is the only validation this code sees.
            If (moIndicators.indRelativeVolatilityIndex(0, afData.Length, afData, nPeriods, lStdDevPeriods, arrInd)) Then
                If (Not CIndicatorLib.CleanData(arrInd)) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' The fallback is sized by afData, so a failed RVI on 50 bars still returns 50
                ' zeros.
                ReDim arrInd(afData.Length - 1)
            End If
            RelativeVolatilityIndex = arrInd

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStack, False)
        End Try

    End Function

	''' <summary>
	''' Running average price over the current symbol's closes; it takes no period, so only the
	''' price series shapes the result.
	''' </summary>
	<Editor.CProperty("RAP", "VTIndi70.CRunningAveragePrice", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
	 <Editor.COTLanguageFunctions()> _
	Public Function RunningAveragePrice() As Single()
		Dim sStack As String = String.Empty

		Try
			RunningAveragePrice = RunningAveragePrice(SymbolData.ArrClose())

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStack, False)
		End Try

	End Function

	<Editor.COTLanguageFunctions()> _
     <Editor.CProperty("RAP", "VTIndi70.CRunningAveragePrice", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function RunningAveragePrice(ByVal afData() As Single) As Single()

        Dim sStack As String = String.Empty

        Try
            Dim arrInd() As Single
            ' indRunningAveragePrice receives only the data and its length, unlike the other
            ' library calls in this module, which also take a period count.
            If (moIndicators.indRunningAveragePrice(0, afData.Length, afData, arrInd)) Then
                If (Not CIndicatorLib.CleanData(arrInd)) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim arrInd(afData.Length - 1)
            End If
            RunningAveragePrice = arrInd

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Correlates the current symbol's closes with the closes of sSymbol fetched through GetClose;
    ''' here nPeriods comes before the symbol name, but in the array overload it comes last.
    ''' </summary>
    <Editor.CProperty("CORRNORM", "VTIndi70.CCorrelationNormalized", "Indicator", "", "", "", Editor.CProperty.enuLongsShorts.Both)> _
     <Editor.COTLanguageFunctions()> _
    Public Function CorrelationNormalized(ByVal nPeriods As Integer, ByVal sSymbol As String) As Single()

        Dim sStack As String = String.Empty

        Try
            ' GetClose(sSymbol) supplies the second series, and the array overload sizes its
            ' fallback from the first series only.
            CorrelationNormalized = CorrelationNormalized(SymbolData.ArrClose(), GetClose(sSymbol), nPeriods)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStack, False)
        End Try

    End Function

    <Editor.CProperty("CORRNORM", "VTIndi70.CCorrelationNormalized", "Indicator", "", "", "", Editor.CProperty.enuLongsShorts.Both)> _
     <Editor.COTLanguageFunctions()> _
    Public Function CorrelationNormalized(ByVal afData1() As Single, ByVal afData2() As Single, ByVal nPeriods As Integer) As Single()

        Dim sStack As String = String.Empty

        Try
            Dim arrInd() As Single
            ' The result length follows afData1; afData2's length is not compared here, so any
            ' mismatch between the two series is left to the library to accept or reject.
            If (moIndicators.indCorrelationNormalized(0, afData1.Length, afData1, afData2, nPeriods, arrInd)) Then
                If (Not CIndicatorLib.CleanData(arrInd)) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' For example, 200 bars of the current symbol against 180 bars of the other give a
                ' 200-element zero array on failure.
                ReDim arrInd(afData1.Length - 1)
            End If
            CorrelationNormalized = arrInd

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Same two-series contract as CorrelationNormalized, but it calls indCorrelation and has no
    ''' overload that reads SymbolData, so callers must pass both series themselves.
    ''' </summary>
    <Editor.CProperty("CORR", "", "Indicator", "C, GetClose(""$SPX""), 50", "", "", Editor.CProperty.enuLongsShorts.Both)> _
     <Editor.COTLanguageFunctions()> _
    Public Function Correlation(ByVal afData1() As Single, ByVal afData2() As Single, ByVal nPeriods As Integer) As Single()

        Dim sStack As String = String.Empty

        Try
            Dim arrInd() As Single
            If (moIndicators.indCorrelation(0, afData1.Length, afData1, afData2, nPeriods, arrInd)) Then
                If (Not CIndicatorLib.CleanData(arrInd)) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' The fallback length again follows afData1 and ignores afData2.
                ReDim arrInd(afData1.Length - 1)
            End If
            Correlation = arrInd

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Covariance of two series over nPeriods bars, following the same success, clean and fallback
    ''' path as Correlation; only the array form exists, so both series are passed explicitly.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
     <Editor.CProperty("COV", "", "Indicator", "C, C, 50", "", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function CoVariance(ByVal afData1() As Single, ByVal afData2() As Single, ByVal nPeriods As Integer) As Single()

        Dim sStack As String = String.Empty

        Try
            Dim arrInd() As Single
            If (moIndicators.indCoVariance(0, afData1.Length, afData1, afData2, nPeriods, arrInd)) Then
                If (Not CIndicatorLib.CleanData(arrInd)) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' A failed covariance returns zeros, which a script cannot tell apart from a
                ' genuine zero covariance except through the failure flag.
                ReDim arrInd(afData1.Length - 1)
            End If
            CoVariance = arrInd

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStack, False)
        End Try

    End Function

	''' <summary>
	''' Standard deviation of the current symbol's closes over nPeriods bars, forwarded to the array
	''' overload.
	''' </summary>
	<Editor.CProperty("STD", "VTIndi70.CStandardDev", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
	 <Editor.COTLanguageFunctions()> _
   Public Function StandardDeviation(ByVal nPeriods As Integer) As Single()
      Dim sStack As String = String.Empty

      Try
         StandardDeviation = StandardDeviation(SymbolData.ArrClose(), nPeriods)

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStack, False)
      End Try
   End Function

   <Editor.CProperty("STD", "VTIndi70.CStandardDev", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
    <Editor.COTLanguageFunctions()> _
  Public Function StandardDeviation(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
		Dim sStack As String = String.Empty

		Try
			Dim arrInd() As Single
			' indStdDev fills arrInd only when it returns True; otherwise arrInd is replaced
			' below, so the array the library produced on failure never reaches the script.
			If (moIndicators.indStdDev(0, afData.Length, afData, nPeriods, arrInd)) Then
				If (Not CIndicatorLib.CleanData(arrInd)) Then _SetVBAFailure(True)
			Else
				_SetVBAFailure(True)
				ReDim arrInd(afData.Length - 1)
			End If
			StandardDeviation = arrInd

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStack, False)
		End Try

	End Function

	''' <summary>
	''' Lower band over the current symbol's closes. All three band functions call
	''' indStandardErrorBands with the same arguments and each keeps only one of its three outputs,
	''' so asking for all three bands runs the computation three times. The attributes differ in
	''' their enuLongsShorts value: Short for the lower band, Both for the middle and Long for the
	''' upper.
	''' </summary>
	<Editor.CProperty("SEB_LOWER", "", "Indicator", "14, 14, 0", "", "C", Editor.CProperty.enuLongsShorts.Short)> _
   <Editor.COTLanguageFunctions()> _
   Public Function StandardErrorBandLower(ByVal nLRPeriods As Integer,
                                          ByVal nSmoothingPeriods As Integer,
                                          ByVal nOffset As Integer) As Single()
      Dim sStack As String = String.Empty

      Try
         StandardErrorBandLower = StandardErrorBandLower(SymbolData.ArrClose(),
                                    nLRPeriods, nSmoothingPeriods, nOffset)

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStack, False)
      End Try
   End Function

   <Editor.CProperty("SEB_LOWER", "", "Indicator", "14, 14, 0", "", "C", Editor.CProperty.enuLongsShorts.Short)> _
   <Editor.COTLanguageFunctions()> _
   Public Function StandardErrorBandLower(ByVal afData() As Single,
                                          ByVal nLRPeriods As Integer,
                                          ByVal nSmoothingPeriods As Integer,
                                          ByVal nOffset As Integer) As Single()
      Dim sStack As String = String.Empty

      Try
         Dim arrInd() As Single, arrMid() As Single,
             arrUpper() As Single

         ' arrMid and arrUpper are needed only as output targets for the library call and are
         ' discarded once arrInd is chosen.
         If moIndicators.indStandardErrorBands(0, afData.Length, afData,
               nLRPeriods, nSmoothingPeriods, nOffset,
               arrInd, arrMid, arrUpper) Then
            ' Only the returned band is cleaned; the other two outputs are never inspected, so a
            ' problem confined to them does not set the failure flag here.
            If (Not CleanData(arrInd)) Then _SetVBAFailure(True)
         Else
            _SetVBAFailure(True)
            ' On failure only the lower band is rebuilt, as Length zeros.
            ReDim arrInd(afData.Length - 1)
         End If
         StandardErrorBandLower = arrInd

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStack, False)
      End Try

   End Function

   ''' <summary>
   ''' Middle band over the current symbol's closes, forwarded to the array overload with the
   ''' regression periods, smoothing periods and offset unchanged.
   ''' </summary>
   <Editor.COTLanguageFunctions()> _
   <Editor.CProperty("SEB_MIDDLE", "", "Indicator", "14, 14, 0", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
   Public Function StandardErrorBandMid(ByVal nLRPeriods As Integer,
                                        ByVal nSmoothingPeriods As Integer,
                                        ByVal nOffset As Integer) As Single()
      Dim sStack As String = String.Empty

      Try
         StandardErrorBandMid = StandardErrorBandMid(SymbolData.ArrClose(),
                                    nLRPeriods, nSmoothingPeriods, nOffset)

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStack, False)
      End Try
   End Function

   <Editor.CProperty("SEB_MIDDLE", "", "Indicator", "14, 14, 0", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
   <Editor.COTLanguageFunctions()> _
   Public Function StandardErrorBandMid(ByVal afData() As Single,
                                        ByVal nLRPeriods As Integer,
                                        ByVal nSmoothingPeriods As Integer,
                                        ByVal nOffset As Integer) As Single()
		Dim sStack As String = String.Empty

		Try
         Dim arrInd() As Single, arrMid() As Single,
             arrUpper() As Single

			' Same call and argument order as the lower band; the middle output is the one kept.
			If (moIndicators.indStandardErrorBands(0, afData.Length, afData,
               nLRPeriods, nSmoothingPeriods, nOffset,
               arrInd, arrMid, arrUpper)) Then
            ' Here arrMid is cleaned and returned, while arrInd and arrUpper are discarded.
            If (Not CleanData(arrMid)) Then _SetVBAFailure(True)
         Else
            _SetVBAFailure(True)
            ' The zero fill targets arrMid, the array this function returns, so the other two
            ' outputs stay unset on failure.
            ReDim arrMid(afData.Length - 1)
         End If
         StandardErrorBandMid = arrMid

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStack, False)
		End Try

	End Function

	''' <summary>
	''' Upper band over the current symbol's closes, forwarded to the array overload.
	''' </summary>
	<Editor.CProperty("SEB_UPPER", "", "Indicator", "14, 14, 0", "", "C", Editor.CProperty.enuLongsShorts.Long)> _
     <Editor.COTLanguageFunctions()> _
	Public Function StandardErrorBandUpper(ByVal nLRPeriods As Integer, ByVal nSmoothingPeriods As Integer, ByVal nOffset As Integer) As Single()
		Dim sStack As String = String.Empty

		Try
			StandardErrorBandUpper = StandardErrorBandUpper(SymbolData.ArrClose(), nLRPeriods, nSmoothingPeriods, nOffset)

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStack, False)
		End Try
	End Function

	<Editor.COTLanguageFunctions()> _
	<Editor.CProperty("SEB_UPPER", "", "Indicator", "14, 14, 0", "", "C", Editor.CProperty.enuLongsShorts.Long)> _
	Public Function StandardErrorBandUpper(ByVal afData() As Single, ByVal nLRPeriods As Integer, ByVal nSmoothingPeriods As Integer, ByVal nOffset As Integer) As Single()
		Dim sStack As String = String.Empty

		Try
			Dim arrInd() As Single, arrMid() As Single, arrUpper() As Single

			' Same band computation again; only the third output is used below.
			If (moIndicators.indStandardErrorBands(0, afData.Length, afData, nLRPeriods, nSmoothingPeriods, nOffset, arrInd, arrMid, arrUpper)) Then
				' arrUpper is the array cleaned and returned; arrInd and arrMid are left unused.
				If (Not CleanData(arrUpper)) Then _SetVBAFailure(True)
			Else
				_SetVBAFailure(True)
				' A failed upper band returns afData.Length zeros in arrUpper.
				ReDim arrUpper(afData.Length - 1)
			End If
			StandardErrorBandUpper = arrUpper

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStack, False)
		End Try

	End Function

   ''' <summary>
   ''' Stochastics over the current symbol's high, low and close arrays, passed in that order to the
   ''' array overload along with the three period counts.
   ''' </summary>
   <Editor.COTLanguageFunctions()> _
   <Editor.CProperty("STO", "VTIndi70.CStochastics", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
   Public Function Stochastics(ByVal nPeriodK As Integer, ByVal nPeriodKslow As Integer, ByVal nPeriodD As Integer) As Single()
      Dim sStack As String = String.Empty

      Try
         Stochastics = Stochastics(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose,
                                   nPeriodK, nPeriodKslow, nPeriodD)

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStack, False)
      End Try
   End Function

   <Editor.CProperty("STO", "VTIndi70.CStochastics", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
   <Editor.COTLanguageFunctions()> _
   Public Function Stochastics(ByVal afHigh() As Single, ByVal afLow() As Single,
                               ByVal afClose() As Single,
                               ByVal nPeriodK As Integer, ByVal nPeriodKslow As Integer,
                               ByVal nPeriodD As Integer) As Single()
      Dim sStack As String = String.Empty

      Try
         Dim arrK() As Single, arrD() As Single

         ' indStochastic takes arrD before arrK as its two outputs. This function returns the arrD
         ' slot and StochasticDPerc returns the arrK slot, so reordering these arguments would
         ' swap what each function yields.
         If (moIndicators.indStochastic(0, afHigh.Length, afHigh, afLow, afClose,
                           nPeriodK, nPeriodKslow, nPeriodD, arrD, arrK)) Then
            If (Not CleanData(arrD)) Then _SetVBAFailure(True)
         Else
            _SetVBAFailure(True)
            ' The fallback is sized by afHigh alone; afLow and afClose are not compared with it.
            ReDim arrD(afHigh.Length - 1)
         End If
         Stochastics = arrD

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStack, False)
      End Try

   End Function

   ''' <summary>
   ''' STO_D form over the current symbol's high, low and close, forwarded to its array overload
   ''' with the three period counts.
   ''' </summary>
   <Editor.COTLanguageFunctions()> _
   <Editor.CProperty("STO_D", "VTIndi70.CStochastics", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
   Public Function StochasticDPerc(ByVal lPeriodK As Integer, ByVal lPeriodKslow As Integer, ByVal lPeriodD As Integer) As Single()
      Dim sStack As String = String.Empty

      Try
         StochasticDPerc = StochasticDPerc(SymbolData.ArrHigh, SymbolData.ArrLow,
                                           SymbolData.ArrClose, lPeriodK, lPeriodKslow, lPeriodD)

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStack, False)
      End Try
   End Function

   <Editor.CProperty("STO_D", "VTIndi70.CStochastics", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
   <Editor.COTLanguageFunctions()> _
   Public Function StochasticDPerc(ByVal afHigh() As Single, ByVal afLow() As Single,
                                   ByVal afClose() As Single,
                                   ByVal lPeriodK As Integer, ByVal lPeriodKslow As Integer,
                                   ByVal lPeriodD As Integer) As Single()
      Dim sStack As String = String.Empty

      Try
         Dim arrK() As Single, arrD() As Single

         ' Same call with the same output order as in Stochastics, but here the second output,
         ' arrK, is the one cleaned and returned, and arrD is discarded.
         If (moIndicators.indStochastic(0, afHigh.Length, afHigh, afLow,
                           afClose, lPeriodK, lPeriodKslow, lPeriodD, arrD, arrK)) Then
            If (Not CleanData(arrK)) Then _SetVBAFailure(True)
         Else
            _SetVBAFailure(True)
            ' As in Stochastics, the zero fill follows afHigh.Length, e.g. 120 highs give 120
            ' zeros in arrK.
            ReDim arrK(afHigh.Length - 1)
         End If
         StochasticDPerc = arrK

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStack, False)
      End Try
   End Function

   ''' <summary>
   ''' Time series forecast of the current symbol's closes, forwarded with nPeriods to the overload
   ''' that takes a data array; that overload handles failure flagging and any fallback.
   ''' </summary>
   <Editor.COTLanguageFunctions()> _
   <Editor.CProperty("TSF", "VTIndi70.CTimeSeriesForecast", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function TimeSeriesForecast(ByVal nPeriods As Integer) As Single()
      Dim sStack As String = String.Empty

      Try
         TimeSeriesForecast = TimeSeriesForecast(SymbolData.ArrClose, nPeriods)

      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStack, False)
      End Try
   End Function

End Module
