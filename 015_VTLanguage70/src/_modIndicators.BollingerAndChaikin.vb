' Wraps indicator routines of moIndicators as public functions, mostly in overload pairs. The
' short form reads the current symbol's bar arrays from SymbolData and forwards them to the long
' form. The long form runs the routine over the whole input, from index 0 up to the array length,
' then passes the output through CIndicatorLib.CleanData. If the routine or the clean fails,
' _SetVBAFailure(True) is called. After a failed routine the function returns a zero-filled array
' of the input length instead, so callers still get one value per bar. Exceptions accepted by
' FilterNativeException are logged with native trace text, and the function then returns Nothing.
Imports System.Runtime.InteropServices
Imports Editor
Imports Editor.CProperty
Imports VTBase70
Imports VTIndi70
Partial Public Module _modIndicators


#Region " Indicator Functions "
    ''' <summary>
    ''' Computes the indicator for afData against the closing prices of sRefSymbol, which GetClose
    ''' supplies as the second series; the whole afData range is processed.
    ''' </summary>
    <CProperty("BETA", "VTIndi70.CBeta", "Indicator", "", "", "", enuLongsShorts.Long)> _
<COTLanguageFunctions()> _
    Public Function Beta(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal sRefSymbol As String) As Single()
        ' Declared outside Try because a variable declared inside Try is out of scope in the Catch
        ' filter and body; it carries whatever text FilterNativeException leaves in it into the
        ' log message.
        Dim sTrace As String = String.Empty
        Try


            Dim nStart As Integer = 0
            ' The end bound is the element count, so every bar is covered; a Nothing array throws
            ' here, before any indicator work starts.
            Dim nEnd As Integer = afData.Length

            Dim sResult() As Single = Nothing

            ' Success is reported only through the Boolean return; sResult starts as Nothing and
            ' is read only after the call.
            If moIndicators.indBeta(nStart, nEnd, nPeriods, afData, GetClose(sRefSymbol), sResult) Then
                ' A False from CleanData only raises the failure flag; the array is still returned
                ' below.
                If Not CIndicatorLib.CleanData(sResult) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' ReDim on a Nothing array allocates new Single elements that are all 0, so a
                ' 50-bar input yields 50 zeros and the caller keeps one value per bar despite the
                ' flagged failure.
                ReDim sResult(0 To afData.Length - 1)
            End If

            Return sResult

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTrace)
            ' The When clause runs before the stack unwinds, which is when
            ' Marshal.GetExceptionPointers describes the live exception; if the filter returns
            ' False, the exception passes on to the caller without being logged. After logging,
            ' execution falls past End Try and the function returns Nothing.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' Short form: uses the current symbol's closing prices as the input series and returns the
    ''' lower band; the C in the attribute matches that single series.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("BOL_LOWER", "VTIndi70.CBollingerBands", "Indicator", "", "", "C", enuLongsShorts.Short)> _
    Public Function BollingerBandLower(ByVal nPeriods As Integer, ByVal fDeviations As Single) As Single()
        Dim sTrace As String = String.Empty
        Try
            ' Exceptions that the inner overload's filter declines propagate out of this call and
            ' are tested again by this function's own filter.
            Return BollingerBandLower(SymbolData.ArrClose, nPeriods, fDeviations)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' Computes every Bollinger output in one call and keeps only the lower band; the Middle and
    ''' Upper functions repeat the same computation, so reading all three bands costs three full
    ''' runs.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("BOL_LOWER", "VTIndi70.CBollingerBands", "Indicator", "", "", "C", enuLongsShorts.Short)> _
    Public Function BollingerBandLower(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal fDeviations As Single) As Single()
        Dim sTrace As String = String.Empty
        Try
            Dim nStart As Integer = 0
            Dim nEnd As Integer = afData.Length

            Dim sResult() As Single = Nothing
            Dim sMiddle() As Single = Nothing
            Dim sUpper() As Single = Nothing
            Dim sLower() As Single = Nothing

            ' Argument order matters: the routine receives sUpper, sResult, sMiddle and sLower in
            ' that order, and sResult is passed along but never returned by any of the three band
            ' functions.
            If moIndicators.indBollingerBands(nStart, nEnd, afData, nPeriods, fDeviations, sUpper, sResult, sMiddle, sLower) Then
                ' Only the selected band is cleaned; the other output arrays are dropped when the
                ' function returns.
                If Not CIndicatorLib.CleanData(sLower) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' Replaces whatever the failed routine left in the lower band with zeros of the
                ' input length.
                ReDim sLower(0 To afData.Length - 1)
            End If

            Return sLower

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the middle band of the close series; fDeviations is still required because the
    ''' shared routine computes the outer bands in the same run.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("BOL_MIDDLE", "VTIndi70.CBollingerBands", "Indicator", "", "", "C", enuLongsShorts.Both)> _
    Public Function BollingerBandMiddle(ByVal nPeriods As Integer, ByVal fDeviations As Single) As Single()
        Dim sTrace As String = String.Empty
        Try
            Return BollingerBandMiddle(SymbolData.ArrClose, nPeriods, fDeviations)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sTrace, False)
        End Try
    End Function

    <COTLanguageFunctions(), CProperty("BOL_MIDDLE", "VTIndi70.CBollingerBands", "Indicator", "", "", "C", enuLongsShorts.Both)> _
    Public Function BollingerBandMiddle(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal fDeviations As Single) As Single()
        Dim sTrace As String = String.Empty
        Try
            Dim nStart As Integer = 0
            Dim nEnd As Integer = afData.Length

            Dim sResult() As Single = Nothing
            Dim sMiddle() As Single = Nothing
            Dim sUpper() As Single = Nothing
            Dim sLower() As Single = Nothing

            ' Same call as in the lower and upper band functions; only the array that is cleaned
            ' and returned differs.
            If moIndicators.indBollingerBands(nStart, nEnd, afData, nPeriods, fDeviations, sUpper, sResult, sMiddle, sLower) Then
                If Not CIndicatorLib.CleanData(sMiddle) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim sMiddle(0 To afData.Length - 1)
            End If

            Return sMiddle

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' Upper band of closing prices; it follows the same forwarding pattern as the other band
    ''' wrappers.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("BOL_UPPER", "VTIndi70.CBollingerBands", "Indicator", "", "", "C", enuLongsShorts.Neither)> _
    Public Function BollingerBandUpper(ByVal nPeriods As Integer, ByVal fDeviations As Single) As Single()
        Dim sTrace As String = String.Empty
        Try
            Return BollingerBandUpper(SymbolData.ArrClose, nPeriods, fDeviations)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' Array overload for the upper band; afData alone sets the range and the length of the
    ''' fallback array.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("BOL_UPPER", "VTIndi70.CBollingerBands", "Indicator", "", "", "C", enuLongsShorts.Neither)> _
    Public Function BollingerBandUpper(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal fDeviations As Single) As Single()
        Dim sTrace As String = String.Empty
        Try

            Dim nStart As Integer = 0
            Dim nEnd As Integer = afData.Length

            Dim sResult() As Single = Nothing
            Dim sMiddle() As Single = Nothing
            Dim sUpper() As Single = Nothing
            Dim sLower() As Single = Nothing


            If moIndicators.indBollingerBands(nStart, nEnd, afData, nPeriods, fDeviations, sUpper, sResult, sMiddle, sLower) Then
                If Not CIndicatorLib.CleanData(sUpper) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' Zero fill of afData.Length entries, the same fallback as the other two bands.
                ReDim sUpper(0 To afData.Length - 1)
            End If

            Return sUpper

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' Short form reads both the highs and the closes of the current symbol, matching the H,C
    ''' listed in the attribute.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("BULL", "VTIndi70.CBullPower", "Indicator", "", "", "H,C", enuLongsShorts.Long)> _
    Public Function BullPower(ByVal nPeriods As Integer) As Single()
        Dim sTrace As String = String.Empty
        Try
            Return BullPower(SymbolData.ArrHigh, SymbolData.ArrClose, nPeriods)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sTrace, False)
        End Try
    End Function


    ''' <summary>
    ''' afHigh alone sets the end bound and the fallback length, so afClose is expected to hold at
    ''' least as many elements.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("BULL", "VTIndi70.CBullPower", "Indicator", "", "", "H,C", enuLongsShorts.Long)> _
    Public Function BullPower(ByVal afHigh() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
        Dim sTrace As String = String.Empty
        Try
            Dim nStart As Integer = 0
            Dim nEnd As Integer = afHigh.Length


            Dim sResult() As Single = Nothing
            ' The arrays go to indBullPower in high, close order, followed by nPeriods; swapping
            ' afHigh and afClose would still compile but would compute a different series.
            If moIndicators.indBullPower(nStart, nEnd, afHigh, afClose, nPeriods, sResult) Then
                If Not CIndicatorLib.CleanData(sResult) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim sResult(0 To afHigh.Length - 1)
            End If

            Return sResult

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' Short form passes the high, low, close and volume arrays of the current symbol, matching
    ''' H,L,C,V.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("CHMF", "VTIndi70.CChaikinMoneyFlow", "Indicator", "", "", "H,L,C,V", enuLongsShorts.Long)> _
    Public Function ChaikinMoneyFlow(ByVal nPeriods As Integer) As Single()
        Dim sTrace As String = String.Empty
        Try
            Return ChaikinMoneyFlow(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, SymbolData.ArrVolume, nPeriods)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sTrace, False)
        End Try
    End Function


    ''' <summary>
    ''' Takes four input series plus nPeriods; every series must be index-aligned with afHigh,
    ''' because only afHigh's length defines the range.
    ''' </summary>
    <COTLanguageFunctions(), _
    CProperty("CHMF", "VTIndi70.CChaikinMoneyFlow", "Indicator", "", "", "H,L,C,V", enuLongsShorts.Long)> _
    Public Function ChaikinMoneyFlow(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal nPeriods As Integer) As Single()
        Dim sTrace As String = String.Empty
        Try
            Dim nStart As Integer = 0
            Dim nEnd As Integer = afHigh.Length


            Dim sResult() As Single = Nothing
            ' Unlike most routines here, indChaikinMoneyFlow takes nPeriods before the arrays;
            ' keep this order when editing the call.
            If moIndicators.indChaikinMoneyFlow(nStart, nEnd, nPeriods, afHigh, afLow, afClose, afVolume, sResult) Then
                If Not CIndicatorLib.CleanData(sResult) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim sResult(0 To afHigh.Length - 1)
            End If

            Return sResult

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' Neither overload has a period parameter, so only the four series are forwarded.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("CHOSC", "VTIndi70.CChaikinOsc", "Indicator", "", "", "H,L,C,V", enuLongsShorts.Long)> _
        Public Function ChaikinOscillator() As Single()
        Dim sTrace As String = String.Empty
        Try
            Return ChaikinOscillator(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, SymbolData.ArrVolume)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sTrace, False)
        End Try
    End Function


    <CProperty("CHOSC", "VTIndi70.CChaikinOsc", "Indicator", "", "", "H,L,C,V", enuLongsShorts.Long), _
COTLanguageFunctions()> _
    Public Function ChaikinOscillator(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single) As Single()
        Dim sTrace As String = String.Empty
        Try

            Dim nStart As Integer = 0
            Dim nEnd As Integer = afHigh.Length


            Dim sResult() As Single = Nothing
            ' Only the range and the four series go in, so the caller has nothing to tune.
            If moIndicators.indChaikinOsc(nStart, nEnd, afHigh, afLow, afClose, afVolume, sResult) Then
                If Not CIndicatorLib.CleanData(sResult) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim sResult(0 To afHigh.Length - 1)
            End If

            Return sResult

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' Short form over highs and lows only; closes and volume are not read.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("CHVTY", "VTIndi70.CChaikinVolatility", "Indicator", "", "", "H,L", enuLongsShorts.Long)> _
        Public Function ChaikinVolatility(ByVal nPeriods As Integer) As Single()
        Dim sTrace As String = String.Empty
        Try
            Return ChaikinVolatility(SymbolData.ArrHigh, SymbolData.ArrLow, nPeriods)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sTrace, False)
        End Try
    End Function


    <COTLanguageFunctions(), CProperty("CHVTY", "VTIndi70.CChaikinVolatility", "Indicator", "", "", "H,L", enuLongsShorts.Long)> _
    Public Function ChaikinVolatility(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer) As Single()
        Dim sTrace As String = String.Empty
        Try

            Dim nStart As Integer = 0
            Dim nEnd As Integer = afHigh.Length


            Dim sResult() As Single = Nothing
            ' nPeriods comes after the two arrays here, whereas indChandeMomentumOscillator and
            ' indBeta take it before their data.
            If moIndicators.indChaikinVolatility(nStart, nEnd, afHigh, afLow, nPeriods, sResult) Then
                If Not CIndicatorLib.CleanData(sResult) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim sResult(0 To afHigh.Length - 1)
            End If

            Return sResult

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sTrace, False)
        End Try
    End Function
    ''' <summary>
    ''' Single-series oscillator computed over the current symbol's closes.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("CMO", "VTIndi70.CChandeMomentum", "Indicator", "", "", "C", enuLongsShorts.Long)> _
        Public Function ChandeMomentumOscillator(ByVal nPeriods As Integer) As Single()
        Dim sTrace As String = String.Empty
        Try
            Return ChandeMomentumOscillator(SymbolData.ArrClose, nPeriods)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sTrace, False)
        End Try
    End Function


    <CProperty("CMO", "VTIndi70.CChandeMomentum", "Indicator", "", "", "C", enuLongsShorts.Long), COTLanguageFunctions()> _
    Public Function ChandeMomentumOscillator(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim sTrace As String = String.Empty
        Try
            Dim nStart As Integer = 0
            Dim nEnd As Integer = afData.Length

            Dim sResult() As Single = Nothing
            ' The period comes before the data, as in indBeta and indChaikinMoneyFlow.
            If moIndicators.indChandeMomentumOscillator(nStart, nEnd, nPeriods, afData, sResult) Then
                If Not CIndicatorLib.CleanData(sResult) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim sResult(0 To afData.Length - 1)
            End If

            Return sResult

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sTrace, False)
        End Try
    End Function
   
    ''' <summary>
    ''' Short form forwards the highs, lows and closes of the current symbol together with nPeriods.
    ''' </summary>
    <CProperty("CHP", "VTIndi70.CChoppiness", "Indicator", "", "", "H,L,C", enuLongsShorts.Long), COTLanguageFunctions()> _
    Public Function Choppiness(ByVal nPeriods As Integer) As Single()
        Dim sTrace As String = String.Empty
        Try
            Return Choppiness(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' The high, low and close arrays must be aligned by bar, because the end bound comes from
    ''' afHigh alone.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("CHP", "VTIndi70.CChoppiness", "Indicator", "", "", "H,L,C", enuLongsShorts.Long)> _
    Public Function Choppiness(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
        Dim sTrace As String = String.Empty
        Try
            Dim nStart As Integer = 0
            Dim nEnd As Integer = afHigh.Length


            Dim sResult() As Single = Nothing
            ' The clean and fallback steps after indChoppiness are the same as for every other
            ' routine in this module.
            If moIndicators.indChoppiness(nStart, nEnd, afHigh, afLow, afClose, nPeriods, sResult) Then
                If Not CIndicatorLib.CleanData(sResult) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim sResult(0 To afHigh.Length - 1)
            End If

            Return sResult

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' Commodity channel index over the highs, lows and closes of the current symbol.
    ''' </summary>
    <CProperty("CCI", "VTIndi70.CCCI", "Indicator", "", "", "H,L,C", enuLongsShorts.Long), COTLanguageFunctions()> _
    Public Function CommodityChannelIndex(ByVal nPeriods As Integer) As Single()
        Dim sTrace As String = String.Empty
        Try
            Return CommodityChannelIndex(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sTrace, False)
        End Try
    End Function


    <CProperty("CCI", "VTIndi70.CCCI", "Indicator", "", "", "H,L,C", enuLongsShorts.Long), COTLanguageFunctions()> _
    Public Function CommodityChannelIndex(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
        Dim sTrace As String = String.Empty
        Try
            Dim nStart As Integer = 0
            Dim nEnd As Integer = afHigh.Length


            Dim sResult() As Single = Nothing
            ' indCCI takes the three series and then nPeriods; on failure the result is zeros of
            ' afHigh's length.
            If moIndicators.indCCI(nStart, nEnd, afHigh, afLow, afClose, nPeriods, sResult) Then
                If Not CIndicatorLib.CleanData(sResult) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim sResult(0 To afHigh.Length - 1)
            End If

            Return sResult
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sTrace, False)
        End Try
    End Function


    ''' <summary>
    ''' Short form with an extra fCommission argument, which is forwarded unchanged beside the
    ''' period to the array overload.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("CSI", "VTIndi70.CCommoditySelectionIndex", "Indicator", "", "", "H,L,C", enuLongsShorts.Long)> _
    Public Function CommoditySelectionIndex(ByVal nPeriods As Integer, ByVal fCommission As Single) As Single()
        Dim sTrace As String = String.Empty
        Try
            ' Resolves to the five-argument overload with explicit high, low and close arrays,
            ' with fCommission passed last.
            Return CommoditySelectionIndex(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods, fCommission)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sTrace, False)
        End Try
    End Function

#End Region


End Module
