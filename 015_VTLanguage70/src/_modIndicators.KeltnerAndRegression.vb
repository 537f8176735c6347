' Exposes chart indicators as script-callable functions, each as a pair of overloads: one reads
' the current symbol's price arrays from SymbolData and forwards them, the other takes the arrays
' explicitly and does the work. The explicit overload asks moIndicators to fill an output array
' starting at bar 0, then passes that array through CIndicatorLib.CleanData. Problems are reported
' through _SetVBAFailure(True) rather than thrown. A failed calculation still returns a
' zero-filled array as long as the input, so callers always get a bar-aligned series. Where one
' library call yields two series (Keltner bands, Klinger oscillator and trigger), each function of
' the pair keeps one series and drops the other.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports VTIndi70
Imports VTBase70
Imports Editor

Partial Public Module _modIndicators
#Region " Function wrappers for standard indicators "

    ''' <summary>
    ''' Entry point with no data arguments: it always works on the open, high, low and close arrays
    ''' of the symbol currently held in SymbolData. Both overloads carry the same attribute values.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("GAP_DOWN", "", "Indicator", "50,2,3,14", "", "O,H,L,C", CProperty.enuLongsShorts.DirectXOnly)> _
    Function GapCounterDown(ByVal nPeriods As Integer, ByVal fValue As Single, _
          ByVal enuUnits As enuPriceUnit, ByVal nATRPeriods As Integer) As Single()
        ' Holds the extra native-exception text that goes into the log entry. It starts empty so
        ' the log line is well formed even if the filter adds nothing.
        Dim sNS As String = String.Empty

        Try
            ' Any failure flag or zero-filled fallback comes from the array overload. This method
            ' only adds its own exception guard around the forwarding call.
            GapCounterDown = _
               GapCounterDown(SymbolData.ArrOpen, SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, _
                  nPeriods, fValue, enuUnits, nATRPeriods)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNS)

            ' Only exceptions that FilterNativeException accepts reach this log call; others
            ' propagate to the script caller. After logging, the function result was never
            ' assigned, so the caller receives Nothing instead of an array.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + _
                  vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNS, False)
        End Try

    End Function

    ''' <summary>
    ''' Does the gap calculation on caller-supplied arrays. The scripting layer can then feed it any
    ''' series, not only the current symbol's prices.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("GAP_DOWN", "", "Indicator", "50,2,3,14", "", "O,H,L,C", CProperty.enuLongsShorts.DirectXOnly)> _
    Function GapCounterDown(ByVal afOpen() As Single, ByVal afHigh() As Single, _
          ByVal afLow() As Single, ByVal afClose() As Single, _
          ByVal nPeriods As Integer, ByVal fValue As Single, ByVal enuUnits As enuPriceUnit, _
          ByVal nATRPeriods As Integer) As Single()
        Dim sNS As String = String.Empty

        Try
            ' The two direction flags choose which side of the gap counter the library computes.
            ' This overload asks for the short side only, and GapCounterUp asks for the long side
            ' only.
            Dim bLongs As Boolean
            Dim bShorts As Boolean
            Dim nLastBar As Integer
            Dim nFirstBar As Integer
            Dim afData() As Single

            nFirstBar = 0
            ' The bar range runs from 0 up to the number of opens, so a 250-bar series is passed
            ' as 0 and 250. The open array sets the size, so the high, low and close arrays are
            ' expected to be at least as long.
            nLastBar = afOpen.Length
            bLongs = False
            bShorts = True

            ' The library returns True on success and fills afData as its output. Every value
            ' below depends on that result, so no other code path may read afData before this
            ' call.
            If moIndicators.indGapCounter(nFirstBar, nLastBar, afOpen, _
                afHigh, afLow, afClose, nPeriods, fValue, enuUnits, nATRPeriods, bLongs, bShorts, afData) _
                Then
                ' If the calculation succeeded but CleanData returns False, the failure flag is
                ' still raised. The array is still returned so the script has values to work with.
                If Not CIndicatorLib.CleanData(afData) Then _SetVBAFailure(True)
            Else
                ' On a library failure the output may be unset, so the flag is raised and a fresh
                ' array is built in its place.
                _SetVBAFailure(True)
                ' The upper bound is Length - 1, which gives exactly one element per input bar,
                ' all zero: 250 opens give indices 0 to 249. With an empty input this becomes
                ' ReDim afData(-1), which produces an empty array.
                ReDim afData(afOpen.Length - 1)
            End If

            ' If afOpen is Nothing, the earlier .Length access throws before the library is ever
            ' called. That exception is handled only if the native-exception filter accepts it; in
            ' that case the result is Nothing.
            Return afData

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNS)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + _
                  vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNS, False)
        End Try

    End Function
    ''' <summary>
    ''' Upward counterpart of GapCounterDown. It has the same parameters and data source, and
    ''' differs only in the direction flags used in its array overload.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("GAP_UP", "", "Indicator", "50,2,3,14", "", "O,H,L,C", CProperty.enuLongsShorts.DirectXOnly)> _
    Function GapCounterUp(ByVal nPeriods As Integer, ByVal fValue As Single, _
          ByVal enuUnits As enuPriceUnit, ByVal nATRPeriods As Integer) As Single()
        Dim sNS As String = String.Empty

        Try
            GapCounterUp = _
               GapCounterUp(SymbolData.ArrOpen, SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, _
                  nPeriods, fValue, enuUnits, nATRPeriods)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNS)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + _
                  vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNS, False)
        End Try

    End Function
    ''' <summary>
    ''' Array form of the upward gap counter. It mirrors the downward version step for step, apart
    ''' from the long/short selection.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("GAP_UP", "", "Indicator", "50,2,3,14", "", "O,H,L,C", CProperty.enuLongsShorts.DirectXOnly)> _
    Function GapCounterUp(ByVal afOpen() As Single, ByVal afHigh() As Single, _
          ByVal afLow() As Single, ByVal afClose() As Single, _
          ByVal nPeriods As Integer, ByVal fValue As Single, ByVal enuUnits As enuPriceUnit, _
          ByVal nATRPeriods As Integer) As Single()
        Dim sNS As String = String.Empty

        Try
            Dim bLongs As Boolean
            Dim bShorts As Boolean
            Dim nLastBar As Integer
            Dim nFirstBar As Integer
            Dim afData() As Single

            nFirstBar = 0
            nLastBar = afOpen.Length
            ' Long side only, which is the reverse of GapCounterDown's selection.
            bLongs = True
            bShorts = False

            ' The range is written inline as 0 and afOpen.Length, the same values held in
            ' nFirstBar and nLastBar. If the range is ever changed, both places must be updated
            ' together.
            If moIndicators.indGapCounter(0, afOpen.Length, afOpen, _
                afHigh, afLow, afClose, nPeriods, fValue, enuUnits, nATRPeriods, bLongs, bShorts, afData) _
                Then
                ' Same rule as the other indicators: a CleanData rejection marks the script as
                ' failed but still hands back the computed series.
                If Not CIndicatorLib.CleanData(afData) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' The fallback length follows the open array, matching the bar range passed to the
                ' library.
                ReDim afData(afOpen.Length - 1)
            End If

            Return afData

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNS)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + _
                  vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNS, False)
        End Try

    End Function
    ''' <summary>
    ''' Highest-high series built from the current symbol's highs only. The period count goes to the
    ''' array overload unchanged.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("HHV", "VTIndi70.CHighestHigh", "Indicator", "", "", "H", CProperty.enuLongsShorts.DirectXOnly)> _
    Function HighestHigh(ByVal nPeriods As Integer) As Single()
        Dim sNS As String = String.Empty

        Try
            HighestHigh = HighestHigh(SymbolData.ArrHigh, nPeriods)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNS)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + _
                  vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNS, False)
        End Try

    End Function
    ''' <summary>
    ''' Accepts any single series, not just highs. For example, passing closes gives the highest
    ''' close over nPeriods bars.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("HHV", "VTIndi70.CHighestHigh", "Indicator", "", "", "H", CProperty.enuLongsShorts.DirectXOnly)> _
    Function HighestHigh(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim sNS As String = String.Empty

        Try
            Dim nLastBar As Integer
            Dim nFirstBar As Integer
            Dim afHighestHigh() As Single

            nFirstBar = 0
            ' The range end equals the series length; for a 20-element input the library receives
            ' 0 and 20.
            nLastBar = afData.Length

            ' afHighestHigh is filled by the library only on success. The failure branch replaces
            ' it with a zero array of the same length.
            If moIndicators.indHighestHigh(nFirstBar, nLastBar, afData, _
                nPeriods, afHighestHigh) Then
                If Not CIndicatorLib.CleanData(afHighestHigh) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim afHighestHigh(afData.Length - 1)
            End If

            Return afHighestHigh

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNS)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + _
                  vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNS, False)
        End Try

    End Function
    ''' <summary>
    ''' Reads highs and lows from SymbolData. The three tuning values are forwarded to the array
    ''' overload in the same order.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("INERTIA", "VTIndi70.CInertia", "Indicator", "", "", "H,L", CProperty.enuLongsShorts.DirectXOnly)> _
    Function Inertia(ByVal nRVIPeriods As Integer, ByVal nStdDevs As Integer, _
          ByVal nMovAvgPeriods As Integer) As Single()
        Dim sNS As String = String.Empty

        Try
            Inertia = _
               Inertia(SymbolData.ArrHigh, SymbolData.ArrLow, nRVIPeriods, nStdDevs, nMovAvgPeriods)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNS)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + _
                  vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNS, False)
        End Try

    End Function
    ''' <summary>
    ''' The high array alone sets the bar range and the fallback length, so the low array must cover
    ''' at least as many bars.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("INERTIA", "VTIndi70.CInertia", "Indicator", "", "", "H,L", CProperty.enuLongsShorts.DirectXOnly)> _
    Function Inertia(ByVal afHigh() As Single, ByVal afLow() As Single, _
          ByVal nRVIPeriods As Integer, ByVal nStdDevs As Integer, _
          ByVal nMovAvgPeriods As Integer) As Single()
        Dim sNS As String = String.Empty

        Try
            Dim nLastBar As Integer
            Dim nFirstBar As Integer
            Dim afData() As Single

            nFirstBar = 0
            nLastBar = afHigh.Length

            ' One library call turns the RVI period, standard-deviation count and moving-average
            ' period into a single output series.
            If moIndicators. _
                indInertia(nFirstBar, nLastBar, afHigh, afLow, nRVIPeriods, nStdDevs, _
                    nMovAvgPeriods, afData) Then

                If Not CIndicatorLib.CleanData(afData) Then _SetVBAFailure(True)
            Else
                ' The failure flag is set before the zero fallback is built, so the script is
                ' marked as failed even though it still receives a full-length array.
                _SetVBAFailure(True)
                ReDim afData(afHigh.Length - 1)
            End If

            Return afData

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNS)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + _
                  vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNS, False)
        End Try

    End Function

#End Region

#Region "Application Specific Indicators"
    ''' <summary>
    ''' Lower Keltner band for the current symbol. It uses high, low and close and one period
    ''' setting.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("KLT_LOWER", "VTIndi70.CKeltnerChannel", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.SharedOnly)> _
    Function KeltnerChannelLower(ByVal nPeriods As Integer) As Single()
        Dim sNS As String = String.Empty

        Try
            KeltnerChannelLower = _
               KeltnerChannelLower(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, _
                  nPeriods)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNS)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + _
                  vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNS, False)
        End Try

    End Function
    ''' <summary>
    ''' Asks for both bands but keeps only the lower one. The upper band's array is computed and
    ''' then discarded.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("KLT_LOWER", "VTIndi70.CKeltnerChannel", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.SharedOnly)> _
    Function KeltnerChannelLower(ByVal afHigh() As Single, ByVal afLow() As Single, _
       ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
        Dim sNS As String = String.Empty

        Try
            Dim nLastBar As Integer
            Dim nFirstBar As Integer
            Dim afLower() As Single
            Dim afUpper() As Single

            nFirstBar = 0
            nLastBar = afHigh.Length

            ' afUpper and afLower are filled together by a single call. The upper-band function
            ' makes the same call, so a script that plots both bands runs the calculation twice.
            If moIndicators.indKeltnerChannel(nFirstBar, nLastBar, afHigh, afLow, afClose, _
                nPeriods, afUpper, afLower) Then

                ' Only the lower band is cleaned and checked. A problem that CleanData would
                ' report in the upper band does not raise the failure flag here.
                If Not CIndicatorLib.CleanData(afLower) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim afLower(afHigh.Length - 1)
            End If

            ' The result is assigned by function name instead of Return. If an exception is caught
            ' before this line, the function falls through and returns Nothing.
            KeltnerChannelLower = afLower

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNS)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + _
                  vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNS, False)
        End Try

    End Function
    ''' <summary>
    ''' Upper Keltner band for the current symbol, with the same inputs and period as the lower-band
    ''' function.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("KLT_UPPER", "VTIndi70.CKeltnerChannel", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Both)> _
    Function KeltnerChannelUpper(ByVal nPeriods As Integer) As Single()
        Dim sNS As String = String.Empty

        Try
            KeltnerChannelUpper = _
               KeltnerChannelUpper(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, _
                  nPeriods)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNS)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + _
                  vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNS, False)
        End Try

    End Function
    ''' <summary>
    ''' Same library call as KeltnerChannelLower, but here the lower band is the one discarded.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("KLT_UPPER", "VTIndi70.CKeltnerChannel", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Both)> _
    Function KeltnerChannelUpper(ByVal afHigh() As Single, ByVal afLow() As Single, _
       ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
        Dim sNS As String = String.Empty

        Try
            Dim nLastBar As Integer
            Dim nFirstBar As Integer
            Dim afLower() As Single
            Dim afUpper() As Single

            nFirstBar = 0
            nLastBar = afHigh.Length

            If moIndicators.indKeltnerChannel(nFirstBar, nLastBar, afHigh, afLow, afClose, _
                nPeriods, afUpper, afLower) Then

                ' CleanData checks only the upper band returned by this function.
                If Not CIndicatorLib.CleanData(afUpper) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim afUpper(afHigh.Length - 1)
            End If

            ' A zero-filled upper band on failure keeps the result the same length as afHigh.
            KeltnerChannelUpper = afUpper

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNS)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + _
                  vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNS, False)
        End Try

    End Function
    ''' <summary>
    ''' Klinger oscillator for the current symbol. Volume is added to high, low and close for this
    ''' calculation.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("KVO", "VTIndi70.CKlingerOscillator", "Indicator", "", "", "H,L,C,V", CProperty.enuLongsShorts.DirectXOnly)> _
    Function KlingerOscillator(ByVal nPeriods As Integer) As Single()
        Dim sNS As String = String.Empty

        Try
            KlingerOscillator = _
               KlingerOscillator(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, _
                  SymbolData.ArrVolume, nPeriods)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNS)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + _
                  vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNS, False)
        End Try

    End Function
    ''' <summary>
    ''' Keeps the main oscillator line. The trigger line produced by the same call is dropped.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("KVO", "VTIndi70.CKlingerOscillator", "Indicator", "", "", "H,L,C,V", CProperty.enuLongsShorts.DirectXOnly)> _
    Function KlingerOscillator(ByVal afHigh() As Single, ByVal afLow() As Single, _
       ByVal afClose() As Single, ByVal afVolume() As Single, ByVal nPeriods As Integer) As Single()
        Dim sNS As String = String.Empty

        Try
            Dim nLastBar As Integer
            Dim nFirstBar As Integer
            Dim afData() As Single
            Dim afTrigger() As Single

            nFirstBar = 0
            ' The close array's length sets the range; here the last bar passed is Length - 1, so
            ' 100 closes give 0 and 99. The other wrappers in this module pass the full length.
            nLastBar = afClose.Length - 1

            ' The period count comes before the price arrays in this library call, unlike the
            ' other calls in this module. Both output arrays are filled by the library.
            If moIndicators.indKlingerOscillator(nFirstBar, nLastBar, nPeriods, afHigh, afLow, _
                  afClose, afVolume, afData, afTrigger) Then
                If Not CIndicatorLib.CleanData(afData) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim afData(afClose.Length - 1)
            End If

            ' The fallback array is sized from afClose even though the library range ended one bar
            ' earlier, so the result always has one element per close.
            KlingerOscillator = afData

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNS)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + _
                  vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNS, False)
        End Try

    End Function
    ''' <summary>
    ''' Trigger line of the Klinger oscillator for the current symbol. Its inputs are the same as
    ''' KlingerOscillator's.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("KVO_TRIGGER", "VTIndi70.CKlingerOscillator", "Indicator", "", "", "H,L,C,V", CProperty.enuLongsShorts.Neither)> _
    Function KlingerOscillatorTrigger(ByVal nPeriods As Integer) As Single()
        Dim sNS As String = String.Empty

        Try
            KlingerOscillatorTrigger = _
               KlingerOscillatorTrigger(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, _
                  SymbolData.ArrVolume, nPeriods)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNS)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + _
                  vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNS, False)
        End Try

    End Function
    ''' <summary>
    ''' Repeats the full oscillator calculation and returns the trigger output instead of the main
    ''' line.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("KVO_TRIGGER", "VTIndi70.CKlingerOscillator", "Indicator", "", "", "H,L,C,V", CProperty.enuLongsShorts.Neither)> _
    Function KlingerOscillatorTrigger(ByVal afHigh() As Single, ByVal afLow() As Single, _
       ByVal afClose() As Single, ByVal afVolume() As Single, ByVal nPeriods As Integer) As Single()
        Dim sNS As String = String.Empty

        Try
            Dim nLastBar As Integer
            Dim nFirstBar As Integer
            Dim afData() As Single
            Dim afTrigger() As Single

            nFirstBar = 0
            nLastBar = afClose.Length - 1

            If moIndicators.indKlingerOscillator(nFirstBar, nLastBar, nPeriods, afHigh, afLow, _
                  afClose, afVolume, afData, afTrigger) Then
                ' Only the trigger series is checked. A bad value in the main line does not set
                ' the failure flag here.
                If Not CIndicatorLib.CleanData(afTrigger) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' The zero fallback matches the close count, the same sizing used by
                ' KlingerOscillator.
                ReDim afTrigger(afClose.Length - 1)
            End If

            KlingerOscillatorTrigger = afTrigger

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNS)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + _
                  vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNS, False)
        End Try

    End Function
    ''' <summary>
    ''' Linear regression curve over the current symbol's closes, with the period count forwarded
    ''' unchanged.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("LNREG", "VTIndi70.CLinearRegressionCurve", "Indicator", "", "", "C", CProperty.enuLongsShorts.DirectXOnly)> _
    Function LinearRegressionCurve(ByVal nPeriods As Integer) As Single()
        Dim sNS As String = String.Empty

        Try
            LinearRegressionCurve = LinearRegressionCurve(SymbolData.ArrClose, nPeriods)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNS)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + _
                  vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNS, False)
        End Try

    End Function
    ''' <summary>
    ''' Works on any single series, and that series' length sets both the bar range and the fallback
    ''' size.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("LNREG", "VTIndi70.CLinearRegressionCurve", "Indicator", "", "", "C", CProperty.enuLongsShorts.DirectXOnly)> _
    Function LinearRegressionCurve(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim sNS As String = String.Empty

        Try
            Dim nLastBar As Integer
            Dim nFirstBar As Integer
            Dim afLRCurve() As Single
            nFirstBar = 0
            nLastBar = afData.Length

            ' The library writes the curve into afLRCurve. Before this call the variable has no
            ' array.
            If moIndicators. _
                indLinearRegressionCurve(nFirstBar, nLastBar, afData, nPeriods, afLRCurve) Then

                If Not CIndicatorLib.CleanData(afLRCurve) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim afLRCurve(afData.Length - 1)
            End If

            LinearRegressionCurve = afLRCurve

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNS)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + _
                  vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNS, False)
        End Try

    End Function
    ''' <summary>
    ''' Regression line over closes. It is a separate indicator from the curve, with its own library
    ''' routine.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("LNREG_LINE", "VTIndi70.CLinearRegressionLine", "Indicator", "", "", "C", CProperty.enuLongsShorts.DirectXOnly)> _
    Function LinearRegressionLine(ByVal nPeriods As Integer) As Single()
        Dim sNS As String = String.Empty

        Try
            LinearRegressionLine = LinearRegressionLine(SymbolData.ArrClose, nPeriods)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNS)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + _
                  vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNS, False)
        End Try

    End Function
    ''' <summary>
    ''' The series argument can be any single-value array. For example, an array of 60 values gives
    ''' a 60-element result, or 60 zeros if the calculation fails.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("LNREG_LINE", "VTIndi70.CLinearRegressionLine", "Indicator", "", "", "C", CProperty.enuLongsShorts.DirectXOnly)> _
    Function LinearRegressionLine(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim sNS As String = String.Empty

        Try
            Dim nLastBar As Integer
            Dim nFirstBar As Integer
            Dim afLRLine() As Single
            nFirstBar = 0
            nLastBar = afData.Length

            ' indLinearRegressionLine fills afLRLine only when it returns True.
            If moIndicators. _
                indLinearRegressionLine(nFirstBar, nLastBar, afData, nPeriods, afLRLine) Then

                If Not CIndicatorLib.CleanData(afLRLine) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim afLRLine(afData.Length - 1)
            End If

            LinearRegressionLine = afLRLine

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNS)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + _
                  vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNS, False)
        End Try

    End Function
    ''' <summary>
    ''' Regression slope over the current symbol's closes.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("LNREG_SLOPE", "VTIndi70.CLinearRegressionSlope", "Indicator", "", "", "C", CProperty.enuLongsShorts.DirectXOnly)> _
    Function LinearRegressionSlope(ByVal nPeriods As Integer) As Single()
        Dim sNS As String = String.Empty

        Try
            ' Forwards the close series and period count to the two-argument slope overload. Any
            ' failure flag and fallback array come from that overload.
            LinearRegressionSlope = LinearRegressionSlope(SymbolData.ArrClose, nPeriods)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNS)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + _
                  vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNS, False)
        End Try

    End Function
#End Region


End Module
