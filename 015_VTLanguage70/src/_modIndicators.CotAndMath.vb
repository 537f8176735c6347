' Exposes indicator and math functions to the scripting language; the Editor attributes on each
' function carry its code, backing class and category. Every function runs one computation over a
' whole series, either through the shared moIndicators library or through a cached plottable
' object, and then passes the result to CIndicatorLib.CleanData. When the computation fails, the
' function calls _SetVBAFailure(True) and returns a zero-filled array with one slot per input bar,
' so callers still get a series of the expected length. Parameterless overloads read their input
' from the current SymbolData and forward it to the array overloads. Exceptions are caught only
' when modOTError.FilterNativeException accepts them; they are then logged with any native
' details, and the function returns Nothing because no result was assigned.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTIndi70

Partial Public Module _modIndicators

    ' these classes contain implementation of self-contained indicator functions
    ' that exceed the ability to be modelled as a calculation on eXaminer display

    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("WILR", "VTIndi70.CWILLR", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Short)> _
    Public Function WilliamsPercentR(ByVal nPeriods As Integer) As Single()
        ' Parameterless overload that passes the current symbol's high, low and close arrays to
        ' the array overload below. sSaveError is handed to the exception filter, and whatever it
        ' holds is appended to the logged stack trace.
        Dim sSaveError As String

        sSaveError = String.Empty
        Try
            ' The array overload catches its own exceptions, so this handler mainly sees errors
            ' raised while reading SymbolData. If the filter accepts such an error, nothing is
            ' assigned and the caller receives Nothing.
            WilliamsPercentR = WilliamsPercentR(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sSaveError)
            ' Joins the managed stack trace and the native exception text into one log entry.
            ' Execution then leaves the function without a result.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSaveError, False)
        End Try
    End Function

    ''' <summary>
    ''' Computes the indicator with moIndicators.indWillR over the whole series. afHigh sets both
    ''' the range passed to the library and the size of the fallback array, so afLow and afClose are
    ''' expected to line up with it bar by bar.
    ''' </summary>
    <Editor.CProperty("WILR", "VTIndi70.CWILLR", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Short)> _
    <Editor.COTLanguageFunctions()> _
    Public Function WilliamsPercentR(ByVal afHigh() As Single, ByVal afLow() As Single, _
                                       ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
        Dim sSaveError As String
        Dim afWillR() As Single

        sSaveError = String.Empty
        Try
            Dim lI As Integer = 0
            Dim lN As Integer

            ' lN is passed as an element count, not a last index. For 250 bars the call gets lI =
            ' 0 and lN = 250, whereas the math functions further down pass an inclusive end of
            ' Length - 1.
            lN = afHigh.Length

            ' indWillR returns success as a Boolean and writes the series into afWillR through its
            ' output argument.
            If moIndicators.indWillR(lI, lN, afHigh, afLow, afClose, nPeriods, afWillR) = True Then

                ' If CleanData returns False, only the failure flag is raised; the computed array
                ' is still returned.
                If (VTIndi70.CIndicatorLib.CleanData(afWillR) = False) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' Fallback gives one zero per bar, so 250 bars yield indices 0 to 249, all 0. An
                ' empty afHigh gives ReDim afWillR(-1), which is a zero-length array.
                ReDim afWillR(afHigh.Length - 1)
            End If

            WilliamsPercentR = afWillR
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sSaveError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSaveError, False)
        End Try
    End Function

    ''' <summary>
    ''' Parameterless overload; it feeds the closing prices to the array overload.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("MAX", "", "Indicator", "250", "", "H", Editor.CProperty.enuLongsShorts.Short)> _
    Public Function Maximum(ByVal nDaysBack As Integer) As Single()
        Dim sSaveError As String

        sSaveError = String.Empty
        Try
            Maximum = Maximum(SymbolData.ArrClose, nDaysBack)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sSaveError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSaveError, False)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the Boolean-returning library calls, indMovingMaximum returns the result array
    ''' directly, and Nothing signals failure.
    ''' </summary>
    <Editor.CProperty("MAX", "", "Indicator", "250", "", "H", Editor.CProperty.enuLongsShorts.Short)> _
    <Editor.COTLanguageFunctions()> _
    Public Function Maximum(ByVal afData() As Single, ByVal nDaysBack As Integer) As Single()
        Dim sSaveError As String

        sSaveError = String.Empty
        Try
            Dim fMax() As Single
            Dim lI As Integer = 0
            Dim lN As Integer

            ' Passed as a count starting at lI = 0, in the same way as indWillR.
            lN = afData.Length

            fMax = moIndicators.indMovingMaximum(lI, lN, nDaysBack, afData)

            ' On a Nothing result, a zero-filled array of afData's length stands in for the
            ' series, so the output length still matches the input.
            If fMax Is Nothing Then
                ReDim fMax(afData.Length - 1)
                _SetVBAFailure(True)
            ElseIf (VTIndi70.CIndicatorLib.CleanData(fMax) = False) Then
                _SetVBAFailure(True)
            End If

            Maximum = fMax
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sSaveError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSaveError, False)
        End Try
    End Function

    ''' <summary>
    ''' Parameterless overload; it feeds the closing prices to the array overload.
    ''' </summary>
    <Editor.CProperty("MIN", "", "Indicator", "250", "", "L", Editor.CProperty.enuLongsShorts.Short)> _
    <Editor.COTLanguageFunctions()> _
    Public Function Minimum(ByVal nDaysBack As Integer) As Single()
        Dim sSaveError As String

        sSaveError = String.Empty
        Try
            Minimum = Minimum(SymbolData.ArrClose, nDaysBack)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sSaveError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSaveError, False)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors Maximum, using indMovingMinimum. A Nothing result leads to the same zero-filled
    ''' fallback and failure flag.
    ''' </summary>
    <Editor.CProperty("MIN", "", "Indicator", "250", "", "L", Editor.CProperty.enuLongsShorts.Short)> _
    <Editor.COTLanguageFunctions()> _
    Public Function Minimum(ByVal afData() As Single, ByVal nDaysBack As Integer) As Single()
        Dim sSaveError As String

        sSaveError = String.Empty
        Try
            Dim fMin() As Single

            Dim lI As Integer = 0
            Dim lN As Integer

            lN = afData.Length

            fMin = moIndicators.indMovingMinimum(lI, lN, nDaysBack, afData)

            If fMin Is Nothing Then
                _SetVBAFailure(True)
                ReDim fMin(afData.Length - 1)
            ElseIf (VTIndi70.CIndicatorLib.CleanData(fMin) = False) Then
                _SetVBAFailure(True)
            End If

            Minimum = fMin
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sSaveError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSaveError, False)
        End Try
    End Function

    ''' <summary>
    ''' Parameterless overload; it feeds the closing prices to the array overload.
    ''' </summary>
    <Editor.CProperty("AVG", "VTIndi70.CSimpleMovAvg", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Floats)> _
    <Editor.COTLanguageFunctions()> _
    Public Function Average(ByVal nDaysBack As Integer) As Single()
        Dim sSaveError As String

        sSaveError = String.Empty
        Try
            Average = Average(SymbolData.ArrClose, nDaysBack)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sSaveError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSaveError, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns MovingAverageSimple's result unchanged. No CleanData call and no failure flag are
    ''' applied here, so any such handling is left to that function.
    ''' </summary>
    <Editor.CProperty("AVG", "VTIndi70.CSimpleMovAvg", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Floats)> _
    <Editor.COTLanguageFunctions()> _
    Public Function Average(ByVal afData() As Single, ByVal nDaysBack As Integer) As Single()
        Dim sSaveError As String

        sSaveError = String.Empty
        Try
            'Call indicator (code) library
            Average = MovingAverageSimple(afData, nDaysBack)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sSaveError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSaveError, False)
        End Try
    End Function

    ''' <summary>
    ''' Produces the seasonality series from a plottable object that is created on first use and
    ''' kept in moSeasonality for later calls. Only future symbols are processed.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("SEAFUT", "VTIndi70.CSeasonalityIndicator", "Indicator", "", "", "", Editor.CProperty.enuLongsShorts.Short)> _
    Public Function SeasonalityFutures() As Single()
        Dim sSaveError As String,
            fOutput() As Single,
            fFilter() As Single,
            bFilterOnFields As Boolean

        sSaveError = String.Empty
        Try
            ' The object is created by class name only once; later calls reuse the same instance
            ' and whatever state it holds.
            If moSeasonality Is Nothing Then moSeasonality = gdelCreatePlottable("VTIndi70.CSeasonalityIndicator")
            ' AndAlso keeps GetEntryFilterData from running for non-future symbols. The call fills
            ' fOutput, fFilter and bFilterOnFields, but only fOutput is returned.
            If SymbolData.SymbolType = enuSymbolType.enuSymbolTypeFuture AndAlso _
                moSeasonality.GetEntryFilterData(SymbolData, moIndicators, fOutput, fFilter, bFilterOnFields) Then
                ' The CleanData result is not checked here, so the failure flag comes only from
                ' the Else branch: a non-future symbol or a failed fetch.
                VTIndi70.CIndicatorLib.CleanData(fOutput)
            Else
                _SetVBAFailure(True)
                ' There is no input array, so the fallback is sized from the symbol's high series,
                ' one zero per bar.
                ReDim fOutput(SymbolData.ArrHigh.Length - 1)
            End If

            SeasonalityFutures = fOutput
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sSaveError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSaveError, False)
        End Try
    End Function

    ''' <summary>
    ''' Same cached-plottable pattern as SeasonalityFutures, using moCOTIndex, plus one period
    ''' parameter.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("COT_INDEX", "VTIndi70.CCOTIndex", "Indicator", "", "", "", Editor.CProperty.enuLongsShorts.Short)> _
    Public Function COTIndex(ByVal nPeriods As Integer) As Single()
        Dim sSaveError As String,
            fOutput() As Single,
            fFilter() As Single,
            bFilterOnFields As Boolean

        sSaveError = String.Empty
        Try
            If moCOTIndex Is Nothing Then moCOTIndex = gdelCreatePlottable("VTIndi70.CCOTIndex")
            ' The cached object is shared between calls, so the period must be written before
            ' every fetch. After COTIndex(26), a call to COTIndex(52) must overwrite the stored
            ' 26, or the earlier period would be used.
            moCOTIndex.ParameterValue(0) = nPeriods

            ' As in SeasonalityFutures, non-future symbols skip the fetch and go straight to the
            ' zero-filled fallback.
            If SymbolData.SymbolType = enuSymbolType.enuSymbolTypeFuture AndAlso _
                moCOTIndex.GetEntryFilterData(SymbolData, moIndicators, fOutput, fFilter, bFilterOnFields) Then
                VTIndi70.CIndicatorLib.CleanData(fOutput)
            Else
                _SetVBAFailure(True)
                ReDim fOutput(SymbolData.ArrHigh.Length - 1)
            End If

            COTIndex = fOutput
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sSaveError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSaveError, False)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern with moNetLongs and no parameters. The object is created once and reused, and
    ''' only futures are computed.
    ''' </summary>
    <Editor.CProperty("COT_NET", "VTIndi70.CCOTNetLongs", "Indicator", "", "", "", Editor.CProperty.enuLongsShorts.Short)> _
    <Editor.COTLanguageFunctions()> _
    Public Function COTNetLongs() As Single()
        Dim sSaveError As String,
            fOutput() As Single,
            fFilter() As Single,
            bFilterOnFields As Boolean

        sSaveError = String.Empty
        Try
            If moNetLongs Is Nothing Then moNetLongs = gdelCreatePlottable("VTIndi70.CCOTNetLongs")
            ' The short-circuit means non-future symbols never reach GetEntryFilterData.
            If SymbolData.SymbolType = enuSymbolType.enuSymbolTypeFuture AndAlso _
                moNetLongs.GetEntryFilterData(SymbolData, moIndicators, fOutput, fFilter, bFilterOnFields) Then
                VTIndi70.CIndicatorLib.CleanData(fOutput)
            Else
                _SetVBAFailure(True)
                ReDim fOutput(SymbolData.ArrHigh.Length - 1)
            End If

            COTNetLongs = fOutput
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sSaveError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSaveError, False)
        End Try
    End Function

    ''' <summary>
    ''' Element-wise math functions, from here to the end of the file, share one shape: call the
    ''' library over indices nP to nR inclusive, clean the result, or fall back to zeros of the
    ''' input's length.
    ''' </summary>
    <Editor.CProperty("ABS", "", "Math", "", "", "", Editor.CProperty.enuLongsShorts.Short)> _
    <Editor.COTLanguageFunctions()> _
    Public Function Absolute(ByVal afData() As Single) As Single()
        Dim sSaveError As String,
            fOutput() As Single

        sSaveError = String.Empty
        Try
            Dim nR As Integer
            Dim nP As Integer

            nP = 0
            ' nR is the inclusive last index. For 100 values the range is 0 to 99; for an empty
            ' array it is 0 to -1.
            nR = afData.Length - 1

            ' The library reports success as a Boolean and writes fOutput through its output
            ' argument.
            If (moIndicators.indAbsoluteValue(nP, nR, afData, fOutput) = True) Then

                If (VTIndi70.CIndicatorLib.CleanData(fOutput) = False) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' The fallback has the input's length, so callers can combine it bar by bar with
                ' other series.
                ReDim fOutput(afData.Length - 1)
            End If

            Absolute = fOutput
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sSaveError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSaveError, False)
        End Try
    End Function

    ''' <summary>
    ''' Same shape as Absolute, using indACoSine.
    ''' </summary>
    <Editor.CProperty("ACOS", "", "Math", "", "", "", Editor.CProperty.enuLongsShorts.Short)> _
    <Editor.COTLanguageFunctions()> _
    Public Function Acosine(ByVal afData() As Single) As Single()
        Dim sSaveError As String,
            fOutput() As Single

        sSaveError = String.Empty
        Try
            Dim nR As Integer
            Dim nP As Integer

            nP = 0
            nR = afData.Length - 1

            If (moIndicators.indACoSine(nP, nR, afData, fOutput) = True) Then

                If (VTIndi70.CIndicatorLib.CleanData(fOutput) = False) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim fOutput(afData.Length - 1)
            End If

            Acosine = fOutput
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sSaveError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSaveError, False)
        End Try
    End Function

    ''' <summary>
    ''' Same shape as Absolute, using indASine.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("ASIN", "", "Math", "", "", "", Editor.CProperty.enuLongsShorts.Short)> _
    Public Function Asine(ByVal afData() As Single) As Single()
        Dim sSaveError As String,
            fOutput() As Single

        sSaveError = String.Empty
        Try
            Dim nR As Integer
            Dim nP As Integer

            nP = 0
            nR = afData.Length - 1

            If (moIndicators.indASine(nP, nR, afData, fOutput) = True) Then

                If (VTIndi70.CIndicatorLib.CleanData(fOutput) = False) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim fOutput(afData.Length - 1)
            End If

            Asine = fOutput
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sSaveError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSaveError, False)
        End Try
    End Function

    ''' <summary>
    ''' Same shape as Absolute, using indATan.
    ''' </summary>
    <Editor.CProperty("ATAN", "", "Math", "", "", "", Editor.CProperty.enuLongsShorts.Short)> _
    <Editor.COTLanguageFunctions()> _
    Public Function Atangent(ByVal afData() As Single) As Single()
        Dim sSaveError As String,
            fOutput() As Single

        sSaveError = String.Empty
        Try
            Dim nR As Integer
            Dim nP As Integer

            nP = 0
            nR = afData.Length - 1

            If (moIndicators.indATan(nP, nR, afData, fOutput) = True) Then

                If (VTIndi70.CIndicatorLib.CleanData(fOutput) = False) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim fOutput(afData.Length - 1)
            End If

            Atangent = fOutput
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sSaveError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSaveError, False)
        End Try
    End Function

    ''' <summary>
    ''' Takes two series, but the index range and the fallback size both come from afData1 alone, so
    ''' afData2 is expected to cover at least the same indices.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("ATAN2", "", "Math", "", "", "", Editor.CProperty.enuLongsShorts.Short)> _
    Public Function Atangent2(ByVal afData1() As Single, ByVal afData2() As Single) As Single()
        Dim sSaveError As String,
            fOutput() As Single

        sSaveError = String.Empty
        Try
            Dim nR As Integer
            Dim nP As Integer

            nP = 0
            ' Inclusive end index of afData1. For 100 values the range is 0 to 99.
            nR = afData1.Length - 1

            If (moIndicators.indATan2(nP, nR, afData1, afData2, fOutput) = True) Then

                If (VTIndi70.CIndicatorLib.CleanData(fOutput) = False) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim fOutput(afData1.Length - 1)
            End If

            Atangent2 = fOutput
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sSaveError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSaveError, False)
        End Try
    End Function

    ''' <summary>
    ''' Same shape as Absolute, using indCoSine.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("COS", "", "Math", "", "", "", Editor.CProperty.enuLongsShorts.Short)> _
    Public Function CoSine(ByVal afData() As Single) As Single()
        Dim sSaveError As String,
            fOutput() As Single

        sSaveError = String.Empty
        Try
            Dim nR As Integer
            Dim nP As Integer

            nP = 0
            nR = afData.Length - 1

            If (moIndicators.indCoSine(nP, nR, afData, fOutput) = True) Then

                If (VTIndi70.CIndicatorLib.CleanData(fOutput) = False) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim fOutput(afData.Length - 1)
            End If

            CoSine = fOutput
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sSaveError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSaveError, False)
        End Try
    End Function

    ''' <summary>
    ''' Same shape as Absolute, using indCoSineH.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("COSH", "", "Math", "", "", "", Editor.CProperty.enuLongsShorts.Short)> _
    Public Function CoSineH(ByVal afData() As Single) As Single()
        Dim sSaveError As String,
            fOutput() As Single

        sSaveError = String.Empty
        Try
            Dim nR As Integer
            Dim nP As Integer

            nP = 0
            nR = afData.Length - 1

            If (moIndicators.indCoSineH(nP, nR, afData, fOutput) = True) Then

                If (VTIndi70.CIndicatorLib.CleanData(fOutput) = False) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim fOutput(afData.Length - 1)
            End If

            CoSineH = fOutput
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sSaveError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSaveError, False)
        End Try
    End Function

    ''' <summary>
    ''' Parameterless overload; it feeds the closing prices to the array overload.
    ''' </summary>
    <Editor.CProperty("CUMSUM", "", "Math", "", "", "", Editor.CProperty.enuLongsShorts.Short)> _
    <Editor.COTLanguageFunctions()> _
    Public Function CumulativeSum() As Single()
        Dim sSaveError As String

        sSaveError = String.Empty
        Try
            CumulativeSum = CumulativeSum(SymbolData.ArrClose)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sSaveError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSaveError, False)
        End Try
    End Function

    ''' <summary>
    ''' Same shape as Absolute, using indCumulativeSum over the full range starting at index 0.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("CUMSUM", "", "Math", "", "", "", Editor.CProperty.enuLongsShorts.Short)> _
    Public Function CumulativeSum(ByVal afData() As Single) As Single()
        Dim sSaveError As String,
            fOutput() As Single

        sSaveError = String.Empty
        Try
            Dim nR As Integer
            Dim nP As Integer

            nP = 0
            nR = afData.Length - 1

            If (moIndicators.indCumulativeSum(nP, nR, afData, fOutput) = True) Then

                If (VTIndi70.CIndicatorLib.CleanData(fOutput) = False) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim fOutput(afData.Length - 1)
            End If

            CumulativeSum = fOutput
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sSaveError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSaveError, False)
        End Try
    End Function

    ''' <summary>
    ''' Same shape as Absolute, using indExponential.
    ''' </summary>
    <Editor.CProperty("EXP", "", "Math", "", "", "", Editor.CProperty.enuLongsShorts.Short)> _
    <Editor.COTLanguageFunctions()> _
    Public Function Exponential(ByVal afData() As Single) As Single()
        Dim sSaveError As String,
            fOutput() As Single

        sSaveError = String.Empty
        Try
            Dim nR As Integer
            Dim nP As Integer

            nP = 0
            nR = afData.Length - 1

            If (moIndicators.indExponential(nP, nR, afData, fOutput) = True) Then

                If (VTIndi70.CIndicatorLib.CleanData(fOutput) = False) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim fOutput(afData.Length - 1)
            End If

            Exponential = fOutput
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sSaveError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSaveError, False)
        End Try
    End Function

    ''' <summary>
    ''' Same shape as Absolute, using indFracPortion.
    ''' </summary>
    <Editor.CProperty("FRAC", "", "Math", "", "", "", Editor.CProperty.enuLongsShorts.Short)> _
    <Editor.COTLanguageFunctions()> _
    Public Function Fraction(ByVal afData() As Single) As Single()
        Dim sSaveError As String,
            fOutput() As Single

        sSaveError = String.Empty
        Try
            Dim nR As Integer
            Dim nP As Integer

            nP = 0
            nR = afData.Length - 1

            If (moIndicators.indFracPortion(nP, nR, afData, fOutput) = True) Then

                ' A cleaning failure raises the flag but still returns the computed fractions.
                If (VTIndi70.CIndicatorLib.CleanData(fOutput) = False) Then _SetVBAFailure(True)

            Else
                _SetVBAFailure(True)
                ' On failure the result is one zero per input value; empty input gives a
                ' zero-length array.
                ReDim fOutput(afData.Length - 1)
            End If

            Fraction = fOutput
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sSaveError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSaveError, False)
        End Try
    End Function

End Module
