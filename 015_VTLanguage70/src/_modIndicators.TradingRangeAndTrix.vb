' Exposes a set of price-series indicators to the scripting language, most of them as a pair of
' overloads: one reads high, low or close arrays from SymbolData and forwards them, and the other
' takes the arrays explicitly and passes the whole range to a matching method on moIndicators.
' After a successful computation the output goes through VTIndi70.CIndicatorLib.CleanData. Either
' a failed computation or a False from CleanData raises the shared failure flag through
' _SetVBAFailure. When the computation fails, the caller still gets an array as long as the input,
' filled with zeros. An exception is caught and logged only when FilterNativeException accepts it,
' and the function then returns Nothing.
Imports System.Runtime.InteropServices
Imports VTBase70
Imports Editor

Partial Public Module _modIndicators

  ''' <summary>
  ''' Unlike the paired functions below, this one receives the series as an argument and does not
  ''' read SymbolData.
  ''' </summary>
  <Editor.COTLanguageFunctions()> _
  <Editor.CProperty("TSF", "VTIndi70.CTimeSeriesForecast", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
  Public Function TimeSeriesForecast(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()

    ' sStack starts empty so the log text always has a defined value; FilterNativeException
    ' receives it together with the exception pointers, and whatever it holds afterwards is
    ' appended under the native-stack heading.
    Dim sStack As String = String.Empty

    Try
      Dim nBeg As Integer
      Dim nEnd As Integer
      ' afOutData is left unassigned here; it is filled either by indTimeSeriesForecast on success
      ' or by the ReDim on failure before being returned.
      Dim afOutData() As Single

      ' Starting at 0 processes every bar from the first one. If afData is Nothing, reading its
      ' Length throws before any computation, and that exception goes to the filter below.
      nBeg = 0
      ' Here nEnd is the array length, one past the last index, so 100 values give 0..99.
      nEnd = afData.Length

      ' The Boolean result reports success and afOutData comes back through the output argument;
      ' nPeriods is passed on without any check here.
      If (moIndicators.indTimeSeriesForecast(nBeg, nEnd, nPeriods, afData, afOutData)) Then
        ' A successful computation still counts as a failure when CleanData returns False, but
        ' afOutData is returned as is in that case and is not replaced with zeros.
        If (VTIndi70.CIndicatorLib.CleanData(afOutData) = False) Then Call _SetVBAFailure(True)
      Else
        ' Raising the flag does not stop execution; the method goes on to return a placeholder
        ' array.
        Call _SetVBAFailure(True)

        ' The placeholder matches the input length, so callers reading bar by bar stay in range:
        ' 100 input values give a zeroed array indexed 0 to 99, and an empty input gives
        ' ReDim(-1), which is an empty array.
        ReDim afOutData(afData.Length - 1)
      End If

      Return afOutData

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
      ' Entering this Catch fills the Err object from ex. The entry combines the managed stack
      ' trace with the filter's text, and control then reaches End Function, which returns Nothing
      ' instead of an array.
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
    End Try

  End Function

  ''' <summary>
  ''' Reads highs and lows from SymbolData and forwards them. Both lower-band overloads are tagged
  ''' Short, while the upper-band ones are tagged Long.
  ''' </summary>
  <Editor.COTLanguageFunctions()> _
  <Editor.CProperty("TB_LOWER", "VTIndi70.CPriceEnvelopes", "Indicator", "", "", "H,L", Editor.CProperty.enuLongsShorts.Short)> _
  Public Function TradingBandLower(ByVal nPeriods As Integer, ByVal fPercent As Integer) As Single()

    ' Exceptions from the inner overload are handled there first, so this handler mainly sees
    ' errors raised while reading SymbolData or ones the inner filter does not accept.
    Dim sStack As String = String.Empty

    Try
      ' fPercent is declared Integer, so only whole-number percentages reach the envelope
      ' calculation.
      Return TradingBandLower(SymbolData.ArrHigh, SymbolData.ArrLow, nPeriods, fPercent)

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
    End Try

  End Function

  ''' <summary>
  ''' One indPriceEnvelopes call computes both bands; this overload keeps the lower band and
  ''' discards afUpper.
  ''' </summary>
  <Editor.CProperty("TB_LOWER", "VTIndi70.CPriceEnvelopes", "Indicator", "", "", "H,L", Editor.CProperty.enuLongsShorts.Short)> _
  <Editor.COTLanguageFunctions()> _
  Public Function TradingBandLower(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByVal fPercent As Integer) As Single()

    Dim sStack As String = String.Empty

    Try
      Dim nBeg As Integer
      Dim nEnd As Integer
      ' Both band arrays are output arguments of the call, even though only one of them is
      ' returned.
      Dim afUpper() As Single
      Dim afLower() As Single

      nBeg = 0
      ' The range end comes from afHigh alone; afLow's length is not checked here.
      nEnd = afHigh.Length

      If (moIndicators.indPriceEnvelopes(nBeg, nEnd, afHigh, afLow, nPeriods, fPercent, afUpper, afLower)) Then
        ' Only the returned band is passed to CleanData; the discarded upper band is never
        ' checked.
        If (VTIndi70.CIndicatorLib.CleanData(afLower) = False) Then Call _SetVBAFailure(True)
      Else
        Call _SetVBAFailure(True)

        ' The fallback is sized from afHigh: 50 highs give a zeroed 50-element lower band,
        ' whatever the length of afLow.
        ReDim afLower(afHigh.Length - 1)
      End If

      Return afLower

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
    End Try

  End Function

  ''' <summary>
  ''' Upper-band counterpart of the SymbolData wrapper above, with the same high and low inputs and
  ''' the same integer percent.
  ''' </summary>
  <Editor.COTLanguageFunctions()> _
  <Editor.CProperty("TB_UPPER", "VTIndi70.CPriceEnvelopes", "Indicator", "", "", "H,L", Editor.CProperty.enuLongsShorts.Long)> _
  Public Function TradingBandUpper(ByVal nPeriods As Integer, ByVal fPercent As Integer) As Single()

    Dim sStack As String = String.Empty

    Try
      Return TradingBandUpper(SymbolData.ArrHigh, SymbolData.ArrLow, nPeriods, fPercent)

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
    End Try

  End Function

  ''' <summary>
  ''' Makes the same indPriceEnvelopes call as the lower-band overload but returns afUpper. A change
  ''' to the call's arguments has to be made in both overloads, or the two bands will be computed
  ''' differently.
  ''' </summary>
  <Editor.CProperty("TB_UPPER", "VTIndi70.CPriceEnvelopes", "Indicator", "", "", "H,L", Editor.CProperty.enuLongsShorts.Long)> _
  <Editor.COTLanguageFunctions()> _
  Public Function TradingBandUpper(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByVal fPercent As Integer) As Single()

    Dim sStack As String = String.Empty

    Try
      Dim nBeg As Integer
      Dim nEnd As Integer
      Dim afUpper() As Single
      Dim afLower() As Single

      nBeg = 0
      nEnd = afHigh.Length

      If (moIndicators.indPriceEnvelopes(nBeg, nEnd, afHigh, afLow, nPeriods, fPercent, afUpper, afLower)) Then
        ' CleanData runs on afUpper only, so a problem in the lower band does not raise the flag
        ' here.
        If (VTIndi70.CIndicatorLib.CleanData(afUpper) = False) Then Call _SetVBAFailure(True)
      Else
        Call _SetVBAFailure(True)

        ReDim afUpper(afHigh.Length - 1)
      End If

      Return afUpper

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
    End Try

  End Function

  ''' <summary>
  ''' Forwards SymbolData highs, lows and closes together with both period counts in the order they
  ''' were received.
  ''' </summary>
  <Editor.COTLanguageFunctions()> _
  <Editor.CProperty("TRCI", "VTIndi70.CTradingChannelIndex", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
  Public Function TradingChannelIndex(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()

    Dim sStack As String = String.Empty

    Try
      Return TradingChannelIndex(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods1, nPeriods2)

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
    End Try

  End Function

  ''' <summary>
  ''' The three price arrays come before the period counts, and nPeriods1 and nPeriods2 reach
  ''' indTradingChannelIndex in that order, so swapping them at the call changes which period is
  ''' used where.
  ''' </summary>
  <Editor.CProperty("TRCI", "VTIndi70.CTradingChannelIndex", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
  <Editor.COTLanguageFunctions()> _
  Public Function TradingChannelIndex(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()

    Dim sStack As String = String.Empty

    Try
      Dim nBeg As Integer
      Dim nEnd As Integer
      Dim afOutData() As Single

      nBeg = 0
      ' Only afHigh sets the range end; the lengths of afLow and afClose are not checked.
      nEnd = afHigh.Length

      If (moIndicators.indTradingChannelIndex(nBeg, nEnd, afHigh, afLow, afClose, nPeriods1, nPeriods2, afOutData)) Then
        If (VTIndi70.CIndicatorLib.CleanData(afOutData) = False) Then Call _SetVBAFailure(True)
      Else
        Call _SetVBAFailure(True)

        ' The fallback follows afHigh's length, like the envelope functions.
        ReDim afOutData(afHigh.Length - 1)
      End If

      Return afOutData

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
    End Try

  End Function

  ''' <summary>
  ''' Takes no arguments, so the result depends only on the SymbolData highs and lows at the moment
  ''' of the call.
  ''' </summary>
  <Editor.CProperty("TRA", "VTIndi70.CTradingRange", "Indicator", "", "", "H,L", Editor.CProperty.enuLongsShorts.Both)> _
  <Editor.COTLanguageFunctions()> _
  Public Function TradingRange() As Single()

    Dim sStack As String = String.Empty

    Try
      Return TradingRange(SymbolData.ArrHigh, SymbolData.ArrLow)

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
    End Try

  End Function

  ''' <summary>
  ''' No period argument is involved; indTradingRange receives only the range and the two arrays.
  ''' </summary>
  <Editor.CProperty("TRA", "VTIndi70.CTradingRange", "Indicator", "", "", "H,L", Editor.CProperty.enuLongsShorts.Both)> _
  <Editor.COTLanguageFunctions()> _
  Public Function TradingRange(ByVal afHigh() As Single, ByVal afLow() As Single) As Single()

    Dim sStack As String = String.Empty

    Try
      Dim nBeg As Integer
      Dim nEnd As Integer
      Dim afOutData() As Single

      nBeg = 0
      nEnd = afHigh.Length

      If (moIndicators.indTradingRange(nBeg, nEnd, afHigh, afLow, afOutData)) Then
        If (VTIndi70.CIndicatorLib.CleanData(afOutData) = False) Then Call _SetVBAFailure(True)
      Else
        Call _SetVBAFailure(True)

        ' With an empty afHigh the fallback is an empty array, as ReDim(-1) produces no elements.
        ReDim afOutData(afHigh.Length - 1)
      End If

      Return afOutData

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
    End Try

  End Function

  ''' <summary>
  ''' Forwards the SymbolData highs, lows and closes with no period argument.
  ''' </summary>
  <Editor.COTLanguageFunctions()> _
  <Editor.CProperty("TRC", "VTIndi70.CTradingRangeToClose", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
  Public Function TradingRangeToClose() As Single()

    Dim sStack As String = String.Empty

    Try
      Return TradingRangeToClose(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose)

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
    End Try

  End Function

  ''' <summary>
  ''' Has the same three-array, no-period shape as TypicalPrice below; only the moIndicators method
  ''' differs.
  ''' </summary>
  <Editor.COTLanguageFunctions()> _
  <Editor.CProperty("TRC", "VTIndi70.CTradingRangeToClose", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
  Public Function TradingRangeToClose(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single) As Single()

    Dim sStack As String = String.Empty

    Try
      Dim nBeg As Integer
      Dim nEnd As Integer
      Dim afOutData() As Single

      nBeg = 0
      nEnd = afHigh.Length

      If (moIndicators.indTradingRangeToClose(nBeg, nEnd, afHigh, afLow, afClose, afOutData)) Then
        If (VTIndi70.CIndicatorLib.CleanData(afOutData) = False) Then Call _SetVBAFailure(True)
      Else
        Call _SetVBAFailure(True)

        ReDim afOutData(afHigh.Length - 1)
      End If

      Return afOutData

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
    End Try

  End Function

  ''' <summary>
  ''' Reads closes only and forwards both period counts unchanged.
  ''' </summary>
  <Editor.COTLanguageFunctions()> _
  <Editor.CProperty("TRII", "VTIndi70.CTrendIntensityIndex", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
  Public Function TrendIntensityIndex(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()

    Dim sStack As String = String.Empty

    Try
      Return TrendIntensityIndex(SymbolData.ArrClose, nPeriods1, nPeriods2)

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
    End Try

  End Function

  <Editor.COTLanguageFunctions()> _
  <Editor.CProperty("TRII", "VTIndi70.CTrendIntensityIndex", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
  Public Function TrendIntensityIndex(ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()

    Dim sStack As String = String.Empty

    Try
      Dim nBeg As Integer
      Dim nEnd As Integer
      Dim afOutData() As Single

      nBeg = 0
      nEnd = afData.Length

      ' nPeriods1 and nPeriods2 follow the data array in the order given, with no check on either
      ' value here.
      If (moIndicators.indTrendIntensityIndex(nBeg, nEnd, afData, nPeriods1, nPeriods2, afOutData)) Then
        If (VTIndi70.CIndicatorLib.CleanData(afOutData) = False) Then Call _SetVBAFailure(True)
      Else
        Call _SetVBAFailure(True)

        ' The placeholder length follows afData, the single input series.
        ReDim afOutData(afData.Length - 1)
      End If

      Return afOutData

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
    End Try

  End Function

  ''' <summary>
  ''' The script name TRIX maps to this function, which forwards the closes.
  ''' </summary>
  <Editor.COTLanguageFunctions()> _
  <Editor.CProperty("TRIX", "VTIndi70.CTrix", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
  Public Function TripleExponentialAverage(ByVal nPeriods As Integer) As Single()

    Dim sStack As String = String.Empty

    Try
      Return TripleExponentialAverage(SymbolData.ArrClose, nPeriods)

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
    End Try

  End Function

  <Editor.COTLanguageFunctions()> _
  <Editor.CProperty("TRIX", "VTIndi70.CTrix", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
  Public Function TripleExponentialAverage(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()

    Dim sStack As String = String.Empty

    Try
      Dim nBeg As Integer
      Dim nEnd As Integer
      Dim afOutData() As Single

      nBeg = 0
      nEnd = afData.Length

      ' The output array is produced by indTrix; its length on success depends on that call, while
      ' the failure path always returns afData.Length zeros.
      If (moIndicators.indTrix(nBeg, nEnd, afData, nPeriods, afOutData)) Then
        If (VTIndi70.CIndicatorLib.CleanData(afOutData) = False) Then Call _SetVBAFailure(True)
      Else
        Call _SetVBAFailure(True)

        ReDim afOutData(afData.Length - 1)
      End If

      Return afOutData

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
    End Try

  End Function

  ''' <summary>
  ''' Forwards the closes and a single period count to the array-taking overload.
  ''' </summary>
  <Editor.CProperty("TRIX_MOM", "VTIndi70.CTrixMomentum", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
  <Editor.COTLanguageFunctions()> _
  Public Function TrixMomentum(ByVal nPeriods As Integer) As Single()

    Dim sStack As String = String.Empty

    Try
      Return TrixMomentum(SymbolData.ArrClose, nPeriods)

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
    End Try

  End Function

  <Editor.CProperty("TRIX_MOM", "VTIndi70.CTrixMomentum", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
  <Editor.COTLanguageFunctions()> _
  Public Function TrixMomentum(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()

    Dim sStack As String = String.Empty

    Try
      Dim nBeg As Integer
      Dim nEnd As Integer
      Dim afOutData() As Single

      nBeg = 0
      nEnd = afData.Length

      ' Same single-series pattern as TripleExponentialAverage, calling indTrixMomentum instead of
      ' indTrix.
      If (moIndicators.indTrixMomentum(nBeg, nEnd, afData, nPeriods, afOutData)) Then
        If (VTIndi70.CIndicatorLib.CleanData(afOutData) = False) Then Call _SetVBAFailure(True)
      Else
        Call _SetVBAFailure(True)

        ReDim afOutData(afData.Length - 1)
      End If

      Return afOutData

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
    End Try

  End Function

  ''' <summary>
  ''' Reads highs, lows and closes from SymbolData and takes no period argument.
  ''' </summary>
  <Editor.COTLanguageFunctions()> _
  <Editor.CProperty("TYPICAL", "VTIndi70.CTypicalPrice", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
  Public Function TypicalPrice() As Single()

    Dim sStack As String = String.Empty

    Try
      Return TypicalPrice(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose)

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
    End Try

  End Function

  <Editor.COTLanguageFunctions()> _
  <Editor.CProperty("TYPICAL", "VTIndi70.CTypicalPrice", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
  Public Function TypicalPrice(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single) As Single()

    Dim sStack As String = String.Empty

    Try
      Dim nBeg As Integer
      Dim nEnd As Integer
      Dim afOutData() As Single

      nBeg = 0
      nEnd = afHigh.Length

      ' The three arrays are passed in high, low, close order, matching the "H,L,C" listed in the
      ' attribute.
      If (moIndicators.indTypicalPrice(nBeg, nEnd, afHigh, afLow, afClose, afOutData)) Then
        If (VTIndi70.CIndicatorLib.CleanData(afOutData) = False) Then Call _SetVBAFailure(True)
      Else
        Call _SetVBAFailure(True)

        ReDim afOutData(afHigh.Length - 1)
      End If

      Return afOutData

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
    End Try

  End Function

  ''' <summary>
  ''' Forwards the three period counts unchanged, in the order they were received.
  ''' </summary>
  <Editor.COTLanguageFunctions()> _
  <Editor.CProperty("ULT", "VTIndi70.CUltimateOscillator", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
  Public Function UltimateOscillator(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByVal nPeriods3 As Integer) As Single()

    Dim sStack As String = String.Empty

    Try
      Return UltimateOscillator(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods1, nPeriods2, nPeriods3)

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
    End Try

  End Function

  <Editor.CProperty("ULT", "VTIndi70.CUltimateOscillator", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
  <Editor.COTLanguageFunctions()> _
  Public Function UltimateOscillator(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByVal nPeriods3 As Integer) As Single()

    Dim sStack As String = String.Empty

    Try
      Dim nBeg As Integer
      Dim nEnd As Integer
      Dim afOutData() As Single

      nBeg = 0
      nEnd = afHigh.Length

      ' The three period counts come after the three price arrays; reordering them at the call
      ' changes which period each calculation uses.
      If (moIndicators.indUltimateOscillator(nBeg, nEnd, afHigh, afLow, afClose, nPeriods1, nPeriods2, nPeriods3, afOutData)) Then
        If (VTIndi70.CIndicatorLib.CleanData(afOutData) = False) Then Call _SetVBAFailure(True)
      Else
        Call _SetVBAFailure(True)

        ' On failure a 200-bar afHigh yields a zeroed 200-element result, even if afLow or afClose
        ' has a different length.
        ReDim afOutData(afHigh.Length - 1)
      End If

      Return afOutData

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
    End Try

  End Function

  ''' <summary>
  ''' Forwards the SymbolData closes to the VerticalHorizontalFilter overload that takes the series
  ''' explicitly; that overload's result is returned unchanged.
  ''' </summary>
  <Editor.CProperty("VHF", "VTIndi70.CVerticalHorizontalFilter", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
  <Editor.COTLanguageFunctions()> _
  Public Function VerticalHorizontalFilter(ByVal nPeriods As Integer) As Single()

    Dim sStack As String = String.Empty

    Try
      Return VerticalHorizontalFilter(SymbolData.ArrClose, nPeriods)

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
      ' Logs in the same way as the other wrappers and then returns Nothing.
      Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
    End Try

  End Function

End Module
