' Exposes native indicator routines held in moIndicators as public functions tagged with Editor
' attributes. Most indicators have two overloads: one reads the current symbol's series from
' SymbolData and forwards them to one that takes explicit arrays. The array overload asks the
' native routine to fill an output array over the whole input range. A successful result passes
' through CleanData; on a failed call it sets the failure flag through _SetVBAFailure and returns
' a zero-filled array as long as the input. Exceptions that FilterNativeException accepts are
' logged with the native details it supplies, and the function then returns Nothing; any other
' exception propagates to the caller.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTIndi70.CIndicatorLib

Partial Public Module _modIndicators

  
  ''' <summary>
  ''' The last CProperty argument matches the series each parameterless overload reads: "C" goes
  ''' with ArrClose, "L" with ArrLow, "H,L" with high and low, and "H,L,V" with high, low and
  ''' volume. Each overload of an indicator carries the same attributes. This indicator has only an
  ''' array form, so the caller always supplies the data.
  ''' </summary>
  <Editor.CProperty("LNREG_SLOPE", _
                    "VTIndi70.CLinearRegressionSlope", _
                    "Indicator", "", "", "C")>
  <Editor.COTLanguageFunctions()> _
  Public Function LinearRegressionSlope(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()

    ' Handed to FilterNativeException in the Catch filter and appended to the logged stack trace
    ' under the native-info heading.
    Dim sNativeInfo As String = String.Empty

    ' The When filter runs before the stack unwinds, so Marshal.GetExceptionPointers still
    ' describes the failing exception when FilterNativeException inspects it. If the filter
    ' returns False, this handler does not catch the exception.
    Try
      Dim nStart As Integer, nEnd As Integer
      Dim adOutput() As Single
      Dim adOutput2() As Single

      ' Start 0 and an end equal to the element count request the whole array; for 250 bars the
      ' routine receives 0 and 250.
      nStart = 0
      nEnd = afData.Length

      ' Both output arrays are passed unallocated. The array this function returns is whatever the
      ' routine leaves in adOutput.
      If moIndicators.indLinearRegressionSlope(nStart, nEnd, nPeriods, afData, adOutput, adOutput2) = True Then
        ' A False from CleanData raises the failure flag, but the cleaned array is still returned,
        ' so the caller gets data together with the error state.
        If CleanData(adOutput) = False Then Call _SetVBAFailure(True)
      Else
        Call _SetVBAFailure(True)
        ' ReDim takes the last index, so this yields Length zeros: 250 inputs give indices 0 to
        ' 249, all 0. An empty input gives ReDim(-1), a zero-length array, so on this path the
        ' result length always equals the input length.
        ReDim adOutput(afData.Length - 1)
      End If
      ' Assigning to the function name sets the return value. This is the last statement in the
      ' Try, so when an exception is caught before it, the function returns Nothing.
      LinearRegressionSlope = adOutput

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      ' After logging, control reaches End Function with no value assigned, so the caller receives
      ' Nothing rather than an array.
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  '********************************************************************************
  
  <Editor.CProperty("LNREG_HIST", _
                    "VTIndi70.CLinearRegressionSlopeHist", _
                    "Indicator", "", "", "C")> _
  <Editor.COTLanguageFunctions()> _
  Public Function LinearRegressionSlopeHistogram(ByVal nPeriods As Integer, _
                                                 ByVal nMAPeriods1 As Integer, _
                                                 ByVal nMAPeriods2 As Integer) As Single()

    ' The close series feeds this overload. It keeps its own Try, so an exception raised while
    ' reading SymbolData is handled here as well.
    Dim sNativeInfo As String = String.Empty

    Try
      ' Overload resolution picks the four-argument array version below because the first argument
      ' is a Single array.
      Return LinearRegressionSlopeHistogram(SymbolData.ArrClose, nPeriods, nMAPeriods1, nMAPeriods2)

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  '********************************************************************************
  
  <Editor.CProperty("LNREG_HIST", _
                    "VTIndi70.CLinearRegressionSlopeHist", _
                    "Indicator", "", "", "C")> _
  <Editor.COTLanguageFunctions()> _
  Public Function LinearRegressionSlopeHistogram(ByVal afData() As Single, _
                                                 ByVal nPeriods As Integer, _
                                                 ByVal nMAPeriods1 As Integer, _
                                                 ByVal nMAPeriods2 As Integer) As Single()

    ' Same pattern as LinearRegressionSlope, with a single output array.
    Dim sNativeInfo As String = String.Empty

    Try
      Dim nStart As Integer, nEnd As Integer
      Dim adOutput() As Single

      nStart = 0
      nEnd = afData.Length

      ' The argument order differs from indLinearRegressionSlope: here the data array comes before
      ' nPeriods, then the two moving-average periods, then the output.
      If moIndicators.indLinearRegressionSlopeHistogram(nStart, nEnd, afData, nPeriods, nMAPeriods1, nMAPeriods2, adOutput) = True Then
        If CleanData(adOutput) = False Then Call _SetVBAFailure(True)
      Else
        Call _SetVBAFailure(True)
        ' On failure the fallback is sized from afData, giving one zero per input bar.
        ReDim adOutput(afData.Length - 1)
      End If
      LinearRegressionSlopeHistogram = adOutput

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  '********************************************************************************
  
  <Editor.CProperty("LLV", "VTIndi70.CLowestLow", "Indicator", "", "", "L")> _
  <Editor.COTLanguageFunctions()> _
  Public Function LowestLow(ByVal nPeriods As Integer) As Single()

    Dim sNativeInfo As String = String.Empty

    Try
      ' Lowest low reads the low series, matching the "L" code in its attribute, rather than the
      ' close series most other wrappers here use.
      Return LowestLow(SymbolData.ArrLow, nPeriods)

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  '********************************************************************************
  
  <Editor.CProperty("LLV", "VTIndi70.CLowestLow", "Indicator", "", "", "L")> _
  <Editor.COTLanguageFunctions()> _
  Public Function LowestLow(ByVal afData() As Single, _
                            ByVal nPeriods As Integer) As Single()

    Dim sNativeInfo As String = String.Empty

    Try
      Dim nStart As Integer, nEnd As Integer
      Dim adOutput() As Single

      nStart = 0
      ' The range again covers the full array, so the result has one entry per bar.
      nEnd = afData.Length

      ' The Boolean result is tested directly here; this behaves the same as the "= True"
      ' comparison used in the other overloads.
      If moIndicators.indLowestLow(nStart, nEnd, afData, nPeriods, adOutput) Then
        If CleanData(adOutput) = False Then Call _SetVBAFailure(True)
      Else
        Call _SetVBAFailure(True)
        ' The zero-filled fallback keeps the result aligned with the input bars even when the
        ' calculation fails.
        ReDim adOutput(afData.Length - 1)
      End If
      LowestLow = adOutput

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  '********************************************************************************
  
  <Editor.CProperty("MACD", "VTIndi70.CMACD", "Indicator", "", "", "C")> _
  <Editor.COTLanguageFunctions()> _
  Public Function MovingAverageConvergenceDivergence(ByVal nPeriods1 As Integer, _
                                                     ByVal nPeriods2 As Integer) As Single()

    Dim sNativeInfo As String = String.Empty

    Try
      ' MACD takes the close series and two periods.
      Return MovingAverageConvergenceDivergence(SymbolData.ArrClose, nPeriods1, nPeriods2)

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  '********************************************************************************
  
  <Editor.CProperty("MACD", "VTIndi70.CMACD", "Indicator", "", "", "C")> _
  <Editor.COTLanguageFunctions()> _
  Public Function MovingAverageConvergenceDivergence(ByVal afData() As Single, _
                                                     ByVal nPeriods1 As Integer, _
                                                     ByVal nPeriods2 As Integer) As Single()

    Dim sNativeInfo As String = String.Empty

    Try
      Dim nStart As Integer, nEnd As Integer
      Dim adOutput() As Single

      nStart = 0
      nEnd = afData.Length

      ' nPeriods1 and nPeriods2 reach indMACD in the caller's order; nothing here checks which one
      ' is shorter or that either is positive.
      If moIndicators.indMACD(nStart, nEnd, afData, nPeriods1, nPeriods2, adOutput) = True Then
        If CleanData(adOutput) = False Then Call _SetVBAFailure(True)
      Else
        Call _SetVBAFailure(True)
        ' The fallback has one zero per element of afData.
        ReDim adOutput(afData.Length - 1)
      End If
      MovingAverageConvergenceDivergence = adOutput

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  '********************************************************************************
  
  <Editor.CProperty("MACD_Trigger", "", "Indicator", "12,26,9", "", "C")> _
  <Editor.COTLanguageFunctions()> _
  Public Function MovingAverageConvergenceDivergenceTrigger(ByVal nPeriods1 As Integer, _
                                                            ByVal nPeriods2 As Integer, _
                                                            ByVal nPeriods3 As Integer) As Single()

    ' The default parameter string "12,26,9" lists three values for the three periods this
    ' function takes.
    Dim sNativeInfo As String = String.Empty

    Try
      ' Forwards the close series with all three periods.
      Return MovingAverageConvergenceDivergenceTrigger(SymbolData.ArrClose, nPeriods1, nPeriods2, nPeriods3)

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  '********************************************************************************
  
  <Editor.CProperty("MACD_Trigger", "", "Indicator", "12,26,9", "", "C")> _
  <Editor.COTLanguageFunctions()> _
  Public Function MovingAverageConvergenceDivergenceTrigger(ByVal afData() As Single, _
                                                            ByVal nPeriods1 As Integer, _
                                                            ByVal nPeriods2 As Integer, _
                                                            ByVal nPeriods3 As Integer) As Single()

    Dim sNativeInfo As String = String.Empty

    Try
      Dim nStart As Integer, nEnd As Integer
      Dim adMACD() As Single
      Dim adOutput() As Single

      nStart = 0
      nEnd = afData.Length

      ' The trigger line takes two steps: indMACD builds the MACD series into adMACD, then
      ' indExpMovAvg smooths that series with nPeriods3 over its full length, 0 to adMACD.Length.
      ' AndAlso stops after a failed MACD step, so the average never runs on an unfilled adMACD.
      ' With 12, 26 and 9, the closes become a 12/26 MACD line and then its 9-period exponential
      ' average.
      If moIndicators.indMACD(nStart, nEnd, afData, nPeriods1, nPeriods2, adMACD) AndAlso _
         moIndicators.indExpMovAvg(0, adMACD.Length, adMACD, nPeriods3, adOutput) = True Then

        ' Only the final averaged series is cleaned; the intermediate adMACD is never passed to
        ' CleanData.
        If CleanData(adOutput) = False Then Call _SetVBAFailure(True)

        ' The averaged series returns here, so the Return after End If runs only on the failure
        ' branch.
        Return adOutput
      Else
        Call _SetVBAFailure(True)
        ' The fallback size comes from afData, not adMACD, so it matches the input bar count
        ' whichever step failed.
        ReDim adOutput(afData.Length - 1)
      End If
      Return adOutput

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  '********************************************************************************
  
  <Editor.CProperty("MA_XOCOUNT", "", "Indicator", "14,100", "", "C")> _
  <Editor.COTLanguageFunctions()> _
  Public Function MACrossOverCount(ByVal nPeriods As Integer, _
                                   ByVal nLookBack As Integer) As Single()

    Dim sNativeInfo As String = String.Empty

    Try
      ' MACrossOverCount is a second public name for the same calculation. Both of its overloads
      ' delegate to MAXoverCount, and all four overloads share the MA_XOCOUNT attribute with the
      ' default "14,100".
      Return MAXoverCount(SymbolData.ArrClose, nPeriods, nLookBack)

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  '********************************************************************************
  
  <Editor.CProperty("MA_XOCOUNT", "", "Indicator", "14,100", "", "C")> _
  <Editor.COTLanguageFunctions()> _
  Public Function MACrossOverCount(ByVal afData() As Single, _
                                   ByVal nPeriods As Integer, _
                                   ByVal nLookBack As Integer) As Single()

    Dim sNativeInfo As String = String.Empty

    Try
      ' Even with explicit data, this overload does no work itself; it nests a second handler
      ' around the call to MAXoverCount.
      Return MAXoverCount(afData, nPeriods, nLookBack)

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  '********************************************************************************
  
  <Editor.CProperty("MA_XOCOUNT", "", "Indicator", "14,100", "", "C")> _
  <Editor.COTLanguageFunctions()> _
  Public Function MAXoverCount(ByVal nPeriods As Integer, _
                               ByVal nLookBack As Integer) As Single()

    Dim sNativeInfo As String = String.Empty

    Try
      ' Same close-series delegation as the parameterless MACrossOverCount above.
      Return MAXoverCount(SymbolData.ArrClose, nPeriods, nLookBack)

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  '********************************************************************************
  
  <Editor.CProperty("MA_XOCOUNT", "", "Indicator", "14,100", "", "C")> _
  <Editor.COTLanguageFunctions()> _
  Public Function MAXoverCount(ByVal afData() As Single, _
                               ByVal nPeriods As Integer, _
                               ByVal nLookBack As Integer) As Single()

    Dim sNativeInfo As String = String.Empty

    Try
      Dim nStart As Integer, nEnd As Integer
      Dim adOutput() As Single

      nStart = 0
      nEnd = afData.Length

      ' nPeriods and nLookBack go to the routine in that order, after the data and before the
      ' output array.
      If moIndicators.indMACrossOverCount(nStart, nEnd, afData, nPeriods, nLookBack, adOutput) = True Then
        If CleanData(adOutput) = False Then Call _SetVBAFailure(True)
      Else
        Call _SetVBAFailure(True)
        ReDim adOutput(afData.Length - 1)
      End If
      ' The function name is assigned last, so a caught exception leaves the result as Nothing.
      MAXoverCount = adOutput

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  '********************************************************************************
  
  <Editor.CProperty("MACD_HIST", "VTIndi70.CMACDHistogram", "Indicator", "", "", "C")> _
  <Editor.COTLanguageFunctions()> _
  Public Function MovingAverageConvergenceDivergenceHistogram(ByVal nPeriods1 As Integer, _
                                                              ByVal nPeriods2 As Integer, _
                                                              ByVal nPeriods3 As Integer) As Single()

    Dim sNativeInfo As String = String.Empty

    Try
      ' Forwards the close series and all three periods to the array overload.
      Return MovingAverageConvergenceDivergenceHistogram(SymbolData.ArrClose, nPeriods1, nPeriods2, nPeriods3)

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  '********************************************************************************
  
  <Editor.CProperty("MACD_HIST", "VTIndi70.CMACDHistogram", "Indicator", "", "", "C")> _
  <Editor.COTLanguageFunctions()> _
  Public Function MovingAverageConvergenceDivergenceHistogram(ByVal afData() As Single, _
                                                              ByVal nPeriods1 As Integer, _
                                                              ByVal nPeriods2 As Integer, _
                                                              ByVal nPeriods3 As Integer) As Single()

    Dim sNativeInfo As String = String.Empty

    Try
      Dim nStart As Integer, nEnd As Integer
      Dim adOutput() As Single

      nStart = 0
      nEnd = afData.Length

      ' The histogram comes from a single native call with all three periods, unlike the trigger
      ' function, which chains the MACD and moving-average routines itself.
      If moIndicators.indMACDHistogram(nStart, nEnd, afData, _
                                       nPeriods1, nPeriods2, nPeriods3, adOutput) = True Then

        If CleanData(adOutput) = False Then Call _SetVBAFailure(True)
      Else
        Call _SetVBAFailure(True)
        ' On a failed call the caller still gets one zero per input bar.
        ReDim adOutput(afData.Length - 1)
      End If
      MovingAverageConvergenceDivergenceHistogram = adOutput

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  '********************************************************************************
  
  <Editor.CProperty("MAFI", "VTIndi70.CMarketFacilitationIndex", _
                    "Indicator", "", "", "H,L,V")> _
  <Editor.COTLanguageFunctions()> _
  Public Function MarketFacilitationIndex() As Single()

    Dim sNativeInfo As String = String.Empty

    Try
      ' Three series are read, passed as high, low and volume to match the parameter order of the
      ' array overload.
      Return MarketFacilitationIndex(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrVolume)

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  '********************************************************************************
  
  <Editor.CProperty("MAFI", "VTIndi70.CMarketFacilitationIndex", _
                    "Indicator", "", "", "H,L,V")> _
  <Editor.COTLanguageFunctions()> _
  Public Function MarketFacilitationIndex(ByVal afHigh() As Single, _
                                          ByVal afLow() As Single, _
                                          ByVal afVolume() As Single) As Single()

    Dim sNativeInfo As String = String.Empty

    Try
      Dim nStart As Integer, nEnd As Integer
      Dim adOutput() As Single

      nStart = 0
      ' Only afHigh's length sets the range and the fallback size, so afLow and afVolume are
      ' treated as parallel arrays covering the same bars.
      nEnd = afHigh.Length

      ' The three arrays are passed together; the routine combines them bar by bar over the range
      ' from 0 to the high count.
      If moIndicators.indMarketFacilitationIndex(nStart, nEnd, afHigh, _
                                                 afLow, afVolume, adOutput) = True Then
        If CleanData(adOutput) = False Then Call _SetVBAFailure(True)
      Else
        Call _SetVBAFailure(True)
        ' The fallback is sized from afHigh, like the range.
        ReDim adOutput(afHigh.Length - 1)
      End If
      MarketFacilitationIndex = adOutput

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  '********************************************************************************
  
  <Editor.CProperty("MASSI", "VTIndi70.CMassIndex", "Indicator", "", "", "H,L")> _
  <Editor.COTLanguageFunctions()> _
  Public Function MassIndex(ByVal nPeriods1 As Integer, _
                            ByVal nPeriods2 As Integer) As Single()

    Dim sNativeInfo As String = String.Empty

    Try
      ' Mass Index reads high and low, matching its "H,L" attribute code, and takes two periods.
      Return MassIndex(SymbolData.ArrHigh, SymbolData.ArrLow, nPeriods1, nPeriods2)

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  '********************************************************************************
  
  <Editor.CProperty("MASSI", "VTIndi70.CMassIndex", "Indicator", "", "", "H,L")> _
  <Editor.COTLanguageFunctions()> _
  Public Function MassIndex(ByVal afHigh() As Single, _
                            ByVal afLow() As Single, _
                            ByVal nPeriods1 As Integer, _
                            ByVal nPeriods2 As Integer) As Single()

    Dim sNativeInfo As String = String.Empty

    Try
      Dim nStart As Integer, nEnd As Integer
      Dim adOutput() As Single

      nStart = 0
      ' As with the facilitation index, afHigh alone sets the range, so afLow should hold the same
      ' bars.
      nEnd = afHigh.Length

      ' The two periods follow the high and low arrays and precede the output.
      If moIndicators.indMassIndex(nStart, nEnd, afHigh, afLow, nPeriods1, nPeriods2, adOutput) = True Then
        If CleanData(adOutput) = False Then Call _SetVBAFailure(True)
      Else
        Call _SetVBAFailure(True)
        ' The zero-filled fallback has afHigh.Length entries.
        ReDim adOutput(afHigh.Length - 1)
      End If
      MassIndex = adOutput

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  '********************************************************************************
  
  <Editor.CProperty("MP", "VTIndi70.CMedianPrice", "Indicator", "", "", "H,L")> _
  <Editor.COTLanguageFunctions()> _
  Public Function MedianPrice() As Single()

    Dim sNativeInfo As String = String.Empty

    Try
      ' Median price has no period parameter; it needs only the high and low series.
      Return MedianPrice(SymbolData.ArrHigh, SymbolData.ArrLow)

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  '********************************************************************************
  
  <Editor.CProperty("MP", "VTIndi70.CMedianPrice", "Indicator", "", "", "H,L")> _
  <Editor.COTLanguageFunctions()> _
  Public Function MedianPrice(ByVal afHigh() As Single, _
                              ByVal afLow() As Single) As Single()

    Dim sNativeInfo As String = String.Empty

    Try
      Dim nStart As Integer, nEnd As Integer
      Dim adOutput() As Single

      nStart = 0
      ' afHigh's length drives the range, so afLow is read over the same indices.
      nEnd = afHigh.Length

      ' No period argument is passed; each output bar depends only on that bar's high and low.
      If moIndicators.indMedianPrice(nStart, nEnd, afHigh, afLow, adOutput) = True Then
        If CleanData(adOutput) = False Then Call _SetVBAFailure(True)
      Else
        Call _SetVBAFailure(True)
        ' On failure the fallback has one zero per high value.
        ReDim adOutput(afHigh.Length - 1)
      End If
      MedianPrice = adOutput

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  '********************************************************************************
  
  <Editor.CProperty("MOM", "VTIndi70.CMomentum", "Indicator", "", "", "C")> _
  <Editor.COTLanguageFunctions()> _
  Public Function Momentum(ByVal nPeriods As Integer) As Single()

    Dim sNativeInfo As String = String.Empty

    Try
      ' Momentum reads the close series with a single period.
      Return Momentum(SymbolData.ArrClose, nPeriods)

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  '********************************************************************************
  
  <Editor.CProperty("MOM", "VTIndi70.CMomentum", "Indicator", "", "", "C")> _
  <Editor.COTLanguageFunctions()> _
  Public Function Momentum(ByVal afClose() As Single, _
                           ByVal nPeriods As Integer) As Single()

    Dim sNativeInfo As String = String.Empty

    Try
      Dim nStart As Integer, nEnd As Integer
      Dim adOutput() As Single

      nStart = 0
      ' The full close array is the range, so the result has one entry per close.
      nEnd = afClose.Length

      ' nPeriods is the only setting passed besides the range and the data.
      If moIndicators.indMomentum(nStart, nEnd, afClose, nPeriods, adOutput) = True Then
        If CleanData(adOutput) = False Then Call _SetVBAFailure(True)
      Else
        Call _SetVBAFailure(True)
        ' The fallback keeps one zero per close, so the result stays aligned with the input bars.
        ReDim adOutput(afClose.Length - 1)
      End If
      Momentum = adOutput

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function


End Module
