' Wraps a native indicator library so that script code can call Commodity Selection Index,
' Detrended Price Oscillator, DI-, DI+, Donchian bands, Ease Of Movement, Force Index, Forecast
' Oscillator and Gap Counter as functions returning one Single value per bar. Most indicators come
' in pairs: a short overload reads the current symbol's price arrays from SymbolData and forwards
' them to a second overload that takes the arrays explicitly. The array overload calls the
' matching moIndicators.ind* routine, passes the output through CIndicatorLib.CleanData, and on
' any failure raises the shared script failure flag through _SetVBAFailure and returns a
' zero-filled array the length of the input. Native exceptions are caught by a filter, then
' logged.
Imports System.Runtime.InteropServices
Imports VTIndi70
Imports VTBase70
Imports Editor
Imports Editor.CProperty


Partial Public Module _modIndicators



#Region " Specific Indicator Declarations"

    '----------------------------------------------------------------------------------
    '       COMMODITY SELECTION INDEX
    '----------------------------------------------------------------------------------
    ' 1	Commodity Selection Index (CSI)
    <COTLanguageFunctions()> _
    <CProperty("CSI", "VTIndi70.CCommoditySelectionIndex", "Indicator", "", "", "H,L,C", enuLongsShorts.Both)> _
    Public Function CommoditySelectionIndex(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByVal fCommission As Single) As Single()
        ' ------------------------------------------------------------------------------------
        ' This indicator must be initialized during the config function

        Dim sSource As String = String.Empty

        ' Every block below follows the same pattern. sSource is declared above the Try so the
        ' Catch filter can use it, because variables declared inside a Try block are not visible
        ' in its Catch clause.
        Try
            Dim nDataLength As Integer
            Dim nErrorCode As Integer = 0

            Dim afCSI() As Single

            ' Passes the full bar count, not the last index. For 250 bars the library receives
            ' 250.
            nDataLength = afHigh.Length

            ' The symbol object supplies the contract Margin and PriceFactor that the CSI
            ' calculation needs. It is held only for the duration of this block and released in
            ' the Finally below.
            With CType(SymbolData, IOTDP).GetSymbolObject
                ' The library is called only for futures. Because AndAlso short-circuits, a stock
                ' or any other symbol type never reaches indCommoditySelectionIndex and drops
                ' straight into the Else branch, so its result is all zeros with the failure flag
                ' set.
                Try
                    ' Valid function call
                    If SymbolData.SymbolType = enuSymbolType.enuSymbolTypeFuture AndAlso moIndicators.indCommoditySelectionIndex(nErrorCode, nDataLength, afHigh, afLow, afClose, .Margin, .PriceFactor, nPeriods, fCommission, afCSI) Then
                        ' The library call succeeded, but CleanData may still reject the output.
                        ' When it does, the failure flag is raised, yet the
                        ' uncleaned-or-partly-cleaned array is still returned below.
                        If Not CIndicatorLib.CleanData(afCSI) Then _SetVBAFailure(True)
                    Else
                        ' Covers both a non-future symbol and a library call that returned False.
                        _SetVBAFailure(True)
                        ' Replaces whatever the failed call left in afCSI with a fresh array of
                        ' input length, every element 0. For 250 bars this gives indices 0 to 249,
                        ' so callers indexing by bar never go out of range.
                        ReDim afCSI(afHigh.Length - 1)
                    End If
                Finally
                    ' Runs whether or not the library call or CleanData throws, so the symbol
                    ' object is disposed on every path out of the With block.
                    .Dispose()
                End Try
            End With

            ' On the success path this is the library output; on the failure path it is the zero
            ' array built above.
            Return afCSI

        Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers, sSource)
            ' A native exception accepted by FilterNativeException is logged with the managed
            ' stack followed by the text in sSource. Execution then leaves the Try without
            ' reaching a Return, so the function yields Nothing rather than an array.
            ' Marshal.GetExceptionPointers is called inside the filter because that is where the
            ' exception record is still available.
            Call LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sSource, False)
        End Try
    End Function

    '----------------------------------------------------------------------------------
    '       DETRENDED PRICE OSCILLATOR (DPO)
    '----------------------------------------------------------------------------------
    ' 2	Detrended Price Oscillator (DPO)
    <CProperty("DPO", "VTIndi70.CDetrendedPriceOscillator", "Indicator", "", "", "C", enuLongsShorts.Both)> _
    <COTLanguageFunctions()> _
    Public Function DetrendedPriceOscillator(ByVal nPeriods As Integer) As Single()
        ' Exceptions raised inside the array overload are already handled there. This outer Try
        ' therefore only sees failures in reading SymbolData or in the call itself.
        Dim sSource As String = String.Empty

        Try
            ' The price series is the current symbol's closes. Any other series, such as another
            ' indicator's output, can be passed directly to the array overload.
            Return DetrendedPriceOscillator(SymbolData.ArrClose, nPeriods)
        Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers, sSource)
            Call LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sSource, False)
        End Try
    End Function

    ' 2	Detrended Price Oscillator (DPO)
    <COTLanguageFunctions()> _
    <CProperty("DPO", "VTIndi70.CDetrendedPriceOscillator", "Indicator", "", "", "C", enuLongsShorts.Both)> _
    Public Function DetrendedPriceOscillator(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim sSource As String = String.Empty

        Try
            Dim nDataLength As Integer
            Dim nErrorCode As Integer = 0

            Dim afDPO() As Single

            ' Full count of values in afData is passed as the data length.
            nDataLength = afData.Length

            ' Valid function call
            If moIndicators.indDetrendedPriceOscillator(nErrorCode, nDataLength, afData, nPeriods, afDPO) Then
                ' Success path: the output is cleaned before it is returned. A CleanData rejection
                ' sets the failure flag but keeps the array.
                If Not CIndicatorLib.CleanData(afDPO) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' Fallback result: one zero per input value, so the output length always matches
                ' afData.
                ReDim afDPO(afData.Length - 1)
            End If

            ' The caller gets either the cleaned library output or the zero array. Nothing is
            ' returned only if the Catch below runs.
            Return afDPO

        Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers, sSource)
            Call LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sSource, False)
        End Try
    End Function

    '----------------------------------------------------------------------------------
    '       DIRECTIONAL INDEX MINUS (DI-)
    '----------------------------------------------------------------------------------
    ' 3	Directional Index Minus
    <CProperty("DI_MINUS", "VTIndi70.CDirectionalIndexMinus", "Indicator", "", "", "H,L,C", enuLongsShorts.Both)> _
    <COTLanguageFunctions()> _
    Public Function DirectionalIndexMinus(ByVal nPeriods As Integer) As Single()
        Dim sSource As String = String.Empty

        Try
            ' DI- needs three series, so the short form passes the symbol's highs, lows and closes
            ' in that order, matching the array overload's parameter order.
            Return DirectionalIndexMinus(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)
        Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers, sSource)
            Call LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sSource, False)
        End Try
    End Function

    ' 3	Directional Index Minus
    <CProperty("DI_MINUS", "VTIndi70.CDirectionalIndexMinus", "Indicator", "", "", "H,L,C", enuLongsShorts.Both)> _
    <COTLanguageFunctions()> _
    Public Function DirectionalIndexMinus(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
        Dim sSource As String = String.Empty

        Try
            Dim nDataLength As Integer
            Dim nErrorCode As Integer = 0

            Dim afDIM() As Single

            ' Unlike CSI and DPO, this wrapper passes the last index rather than the count. For
            ' 100 bars nDataLength is 99. The fallback ReDim below still uses afHigh.Length,
            ' giving 100 zeros.
            nDataLength = afHigh.Length - 1

            ' Valid function call
            If moIndicators.indDirectionalIndexMinus(nErrorCode, nDataLength, nPeriods, afHigh, afLow, afClose, afDIM) Then
                ' Only afDIM is cleaned. The flag is raised but the array is still returned when
                ' CleanData reports a problem.
                If Not CIndicatorLib.CleanData(afDIM) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' Zero-filled replacement sized from afHigh. afLow and afClose are assumed to be
                ' the same length; nothing here checks that.
                ReDim afDIM(afHigh.Length - 1)
            End If

            ' Returns the DI- series, or the zero array when the library call failed.
            Return afDIM

        Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers, sSource)
            Call LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sSource, False)
        End Try
    End Function


    '----------------------------------------------------------------------------------
    '       DIRECTIONAL INDEX PLUS (DI+)
    '----------------------------------------------------------------------------------
    ' 4	Directional Index Plus (DI+)
    <COTLanguageFunctions()> _
    <CProperty("DI_PLUS", "VTIndi70.CDirectionalIndexPlus", "Indicator", "", "", "H,L,C", enuLongsShorts.Both)> _
    Public Function DirectionalIndexPlus(ByVal nPeriods As Integer) As Single()
        Dim sSource As String = String.Empty

        Try
            ' Same three symbol series as DI-, forwarded in high, low, close order.
            Return DirectionalIndexPlus(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)
        Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers, sSource)
            Call LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sSource, False)
        End Try
    End Function

    ' 4	Directional Index Plus (DI+)
    <COTLanguageFunctions()> _
    <CProperty("DI_PLUS", "VTIndi70.CDirectionalIndexPlus", "Indicator", "", "", "H,L,C", enuLongsShorts.Both)> _
    Public Function DirectionalIndexPlus(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
        Dim sSource As String = String.Empty

        Try
            Dim nDataLength As Integer
            Dim nErrorCode As Integer = 0

            Dim afDIP() As Single

            ' As with DI-, the library receives Length - 1. For 100 bars it receives 99, while any
            ' zero fallback has 100 elements.
            nDataLength = afHigh.Length - 1

            ' Valid function call
            If moIndicators.indDirectionalIndexPlus(nErrorCode, nDataLength, nPeriods, afHigh, afLow, afClose, afDIP) Then
                ' Cleaning and the failure flag work exactly as in DirectionalIndexMinus.
                If Not CIndicatorLib.CleanData(afDIP) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' Fallback array of afHigh.Length zeros keeps the output aligned with the input
                ' bars.
                ReDim afDIP(afHigh.Length - 1)
            End If

            ' Returns the DI+ series, or the zero array when the library call failed.
            Return afDIP

        Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers, sSource)
            Call LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sSource, False)
        End Try
    End Function

    '----------------------------------------------------------------------------------
    '       DONCHIAN CHANNELS (DC)
    '----------------------------------------------------------------------------------
    ' 5	Donchian Channels - Upper Band (DCU)
    <CProperty("DC_UPPER", "VTIndi70.CDonchianChannels", "Indicator", "", "", "H,L", enuLongsShorts.Long)> _
    <COTLanguageFunctions()> _
    Public Function DonchianChannelUpper(ByVal nPeriods As Integer, ByVal nOffset As Integer) As Single()
        ' This function returns the Upper Band of a Donchian Channel

        ' ----------------------------------------------------------------------------------------
        ' Do not call this function "DonchianUpper" because then symbol array gets out of sync
        ' because the ProcessIndicator() detects "DonchianUpper(" as a new pattern to process

        Dim sSource As String = String.Empty

        Try
            ' Both highs and lows are forwarded, because the single library routine behind these
            ' functions builds the upper and lower bands together.
            Return DonchianChannelUpper(SymbolData.ArrHigh, SymbolData.ArrLow, nPeriods, nOffset)
        Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers, sSource)
            Call LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sSource, False)
        End Try
    End Function

    ' 5	Donchian Channels - Upper Band (DCU)
    <CProperty("DC_UPPER", "VTIndi70.CDonchianChannels", "Indicator", "", "", "H,L", enuLongsShorts.Long)> _
    <COTLanguageFunctions()> _
    Public Function DonchianChannelUpper(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByVal nOffset As Integer) As Single()
        ' This function returns the Upper Band of a Donchian Channel

        ' ----------------------------------------------------------------------------------------
        ' Do not call this function "DonchianUpper" because then symbol array gets out of sync
        ' because the ProcessIndicator() detects "DonchianUpper(" as a new pattern to process

        Dim sSource As String = String.Empty

        Try
            Dim nDataLength As Integer
            Dim nErrorCode As Integer = 0

            Dim afDCU() As Single
            Dim afDCL() As Single

            ' Full bar count is passed here, unlike the directional indicators above.
            nDataLength = afHigh.Length

            ' Valid function call
            If moIndicators.indDonchianChannels(nErrorCode, nDataLength, afHigh, afLow, nPeriods, nOffset, afDCU, afDCL) Then
                ' indDonchianChannels fills both afDCU and afDCL. Only the upper band is cleaned
                ' and returned, and the lower band is discarded. A script that asks for both bands
                ' therefore runs the channel calculation twice.
                If Not CIndicatorLib.CleanData(afDCU) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' On failure, only the returned band is rebuilt as zeros of input length.
                ReDim afDCU(afHigh.Length - 1)
            End If

            ' Returns the upper band, or zeros on failure.
            Return afDCU

        Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers, sSource)
            Call LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sSource, False)
        End Try
    End Function

    ' 6	Donchian Channels - Lower Band (DCL)
    <CProperty("DC_LOWER", "VTIndi70.CDonchianChannels", "Indicator", "", "", "H,L", enuLongsShorts.Short)> _
    <COTLanguageFunctions()> _
    Public Function DonchianChannelLower(ByVal nPeriods As Integer, ByVal nOffset As Integer) As Single()
        ' This function returns the Lower Band of a Donchian Channel

        ' ----------------------------------------------------------------------------------------
        ' Do not call this function "DonchianLower" because then symbol array gets out of sync
        ' because the ProcessIndicator() detects "DonchianLower(" as a new pattern to process
        Dim sSource As String = String.Empty

        Try
            ' Forwards the same high and low series as the upper-band wrapper. The two functions
            ' differ only in which output they keep.
            Return DonchianChannelLower(SymbolData.ArrHigh, SymbolData.ArrLow, nPeriods, nOffset)
        Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers, sSource)
            Call LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sSource, False)
        End Try
    End Function

    ' 6	Donchian Channels - Lower Band (DCL)
    <COTLanguageFunctions()> _
    <CProperty("DC_LOWER", "VTIndi70.CDonchianChannels", "Indicator", "", "", "H,L", enuLongsShorts.Short)> _
    Public Function DonchianChannelLower(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByVal nOffset As Integer) As Single()
        ' This function returns the Lower Band of a Donchian Channel

        ' ----------------------------------------------------------------------------------------
        ' Do not call this function "DonchianLower" because then symbol array gets out of sync
        ' because the ProcessIndicator() detects "DonchianLower(" as a new pattern to process
        Dim sSource As String = String.Empty

        Try
            Dim nDataLength As Integer
            Dim nErrorCode As Integer = 0

            Dim afDCU() As Single
            Dim afDCL() As Single

            nDataLength = afHigh.Length

            ' Valid function call
            If moIndicators.indDonchianChannels(nErrorCode, nDataLength, afHigh, afLow, nPeriods, nOffset, afDCU, afDCL) Then
                ' Mirror of DonchianChannelUpper: the same call and inputs, but afDCL is cleaned
                ' and returned while afDCU is dropped.
                If Not CIndicatorLib.CleanData(afDCL) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' Zero-filled lower band sized from afHigh, so it lines up with the upper band's
                ' fallback.
                ReDim afDCL(afHigh.Length - 1)
            End If

            ' Returns the lower band, or zeros on failure.
            Return afDCL

        Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers, sSource)
            Call LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sSource, False)
        End Try
    End Function

    '----------------------------------------------------------------------------------
    '       EASE OF MOVEMENT
    '----------------------------------------------------------------------------------
    ' 7	Ease Of Movement (EOM)
    <CProperty("EOM", "VTIndi70.CEaseofMovement", "Indicator", "", "", "H,L,V", enuLongsShorts.Both)> _
    <COTLanguageFunctions()> _
    Public Function EaseOfMovement(ByVal nPeriods As Integer) As Single()
        Dim sSource As String = String.Empty

        Try
            ' Ease Of Movement uses highs, lows and volume but not closes.
            Return EaseOfMovement(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrVolume, nPeriods)
        Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers, sSource)
            Call LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sSource, False)
        End Try
    End Function

    ' 7	Ease Of Movement (EOM)
    <COTLanguageFunctions()> _
    <CProperty("EOM", "VTIndi70.CEaseofMovement", "Indicator", "", "", "H,L,V", enuLongsShorts.Both)> _
    Public Function EaseOfMovement(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afVolume As Single(), ByVal nPeriods As Integer) As Single()
        Dim sSource As String = String.Empty

        Try
            Dim nDataLength As Integer
            Dim nErrorCode As Integer = 0

            Dim afEOM() As Single

            ' Full bar count, taken from afHigh.
            nDataLength = afHigh.Length

            ' Valid function call
            If moIndicators.indEaseOfMovement(nErrorCode, nDataLength, afHigh, afLow, afVolume, nPeriods, afEOM) Then
                ' Success path: cleaned output, with the failure flag raised if CleanData rejects
                ' it.
                If Not CIndicatorLib.CleanData(afEOM) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' Failure path: zeros sized from afHigh.
                ReDim afEOM(afHigh.Length - 1)
            End If

            ' Returns the EOM series, or zeros on failure.
            Return afEOM

        Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers, sSource)
            Call LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sSource, False)
        End Try
    End Function

    '----------------------------------------------------------------------------------
    '       FORCE INDEX
    '----------------------------------------------------------------------------------
    ' 8	Force Index (FORCE)
    <CProperty("FORCE", "VTIndi70.CForceIndex", "Indicator", "", "", "C,V", enuLongsShorts.Both)> _
    <COTLanguageFunctions()> _
    Public Function ForceIndex() As Single()
        Dim sSource As String = String.Empty

        Try
            ' Force Index takes no period argument. It is driven only by closes and volume.
            Return ForceIndex(SymbolData.ArrClose, SymbolData.ArrVolume)
        Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers, sSource)
            Call LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sSource, False)
        End Try
    End Function

    ' 8	Force Index (FORCE)
    <CProperty("FORCE", "VTIndi70.CForceIndex", "Indicator", "", "", "C,V", enuLongsShorts.Both)> _
    <COTLanguageFunctions()> _
    Public Function ForceIndex(ByVal afClose() As Single, ByVal afVolume() As Single) As Single()
        Dim sSource As String = String.Empty

        Try
            Dim nDataLength As Integer
            Dim nErrorCode As Integer = 0

            Dim afFORCE() As Single

            ' Full bar count, taken from afClose.
            nDataLength = afClose.Length

            ' Valid function call
            If moIndicators.indForceIndex(nErrorCode, nDataLength, afClose, afVolume, afFORCE) Then
                ' The same clean-then-flag rule as the other indicators.
                If Not CIndicatorLib.CleanData(afFORCE) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' Zero array sized from afClose when the library call fails.
                ReDim afFORCE(afClose.Length - 1)
            End If

            Return afFORCE

        Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers, sSource)
            Call LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sSource, False)
        End Try
    End Function

    '----------------------------------------------------------------------------------
    '       FORECAST OSCILLATOR (FOSC)
    '----------------------------------------------------------------------------------
    ' 9	Forecast Oscillator (FOSC)
    <COTLanguageFunctions()> _
    <CProperty("FOSC", "VTIndi70.CForecastOscillator", "Indicator", "", "", "C", enuLongsShorts.Both)> _
    Public Function ForecastOscillator(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Dim sSource As String = String.Empty

        Try
            ' Both period arguments are passed through unchanged. How they are used is decided
            ' inside indForecastOscillator.
            Return ForecastOscillator(SymbolData.ArrClose, nPeriods1, nPeriods2)
        Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers, sSource)
            Call LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sSource, False)
        End Try
    End Function

    ' 9	Forecast Oscillator (FOSC)
    <CProperty("FOSC", "VTIndi70.CForecastOscillator", "Indicator", "", "", "C", enuLongsShorts.Both)> _
    <COTLanguageFunctions()> _
    Public Function ForecastOscillator(ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Dim sSource As String = String.Empty

        Try
            Dim nDataLength As Integer
            Dim nErrorCode As Integer = 0

            ' The library routine returns both the oscillator and its trigger line, so both
            ' outputs must be supplied even though only afFOSC is returned.
            Dim afTrigger() As Single
            Dim afFOSC() As Single

            ' Passes the last index, as the directional wrappers do. For 100 closes the library
            ' gets 99, while the fallback below still has 100 zeros.
            nDataLength = afData.Length - 1

            ' Valid function call
            If moIndicators.indForecastOscillator(nErrorCode, nDataLength, nPeriods1, nPeriods2, afData, afFOSC, afTrigger) Then
                ' Only the oscillator line is cleaned and returned. afTrigger is computed and
                ' discarded.
                If Not CIndicatorLib.CleanData(afFOSC) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' Zero fallback for the oscillator, sized from afData.
                ReDim afFOSC(afData.Length - 1)
            End If

            Return afFOSC

        Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers, sSource)
            Call LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sSource, False)
        End Try
    End Function

    ' 10	Forecast Oscillator - Trigger (FOSC_TRIGGER)
    <CProperty("FOSC_TRIGGER", "VTIndi70.CForecastOscillator", "Indicator", "", "", "C", enuLongsShorts.Neither)> _
    <COTLanguageFunctions()> _
    Public Function ForecastOscillatorTrigger(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Dim sSource As String = String.Empty

        Try
            ' Forwards closes and the same two periods. Using matching periods here and in
            ' ForecastOscillator yields the pair of lines from one configuration.
            Return ForecastOscillatorTrigger(SymbolData.ArrClose, nPeriods1, nPeriods2)
        Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers, sSource)
            Call LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sSource, False)
        End Try
    End Function


    ' 10	Forecast Oscillator - Trigger (FOSC_TRIGGER)
    <COTLanguageFunctions()> _
    <CProperty("FOSC_TRIGGER", "VTIndi70.CForecastOscillator", "Indicator", "", "", "C", enuLongsShorts.Neither)> _
    Public Function ForecastOscillatorTrigger(ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Dim sSource As String = String.Empty

        Try
            Dim nDataLength As Integer
            Dim nErrorCode As Integer = 0

            Dim afTrigger() As Single
            Dim afFOSC() As Single

            ' The same Length - 1 convention as ForecastOscillator.
            nDataLength = afData.Length - 1

            ' Valid function call
            If moIndicators.indForecastOscillator(nErrorCode, nDataLength, nPeriods1, nPeriods2, afData, afFOSC, afTrigger) Then
                ' Same library call as ForecastOscillator, but here the trigger line is kept and
                ' afFOSC is discarded. Requesting both lines computes the oscillator twice.
                If Not CIndicatorLib.CleanData(afTrigger) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' Zero fallback for the trigger, sized from afData.
                ReDim afTrigger(afData.Length - 1)
            End If

            ' Returns the trigger line, or zeros on failure.
            Return afTrigger

        Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers, sSource)
            Call LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sSource, False)
        End Try
    End Function



#End Region

#Region "GAP COUNTER"
    '--------------------------------------------------------------------
    '   GAP COUNTER
    '--------------------------------------------------------------------
    ' 11	Gap Counter (GAP)
    <CProperty("GAP", "", "Indicator", "50,2,3,14", "", "O,H,L,C", enuLongsShorts.Both)> _
    <COTLanguageFunctions()> _
    Public Function GapCounter(ByVal nPeriods As Integer, ByVal fValue As Single, ByVal enuUnits As enuPriceUnit, ByVal nATRPeriods As Integer) As Single()
        Dim sSource As String = String.Empty

        Try
            ' Forwards the symbol's open, high, low and close series together with all four
            ' settings, in the same order as the array overload.
            Return GapCounter(SymbolData.ArrOpen, SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods, fValue, enuUnits, nATRPeriods)
        Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers, sSource)
            Call LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sSource, False)
        End Try
    End Function

    ''' <summary>
    ''' Array overload of the gap counter. Its attribute carries the same four-value default string
    ''' and O,H,L,C input list as the short form above.
    ''' </summary>
    <CProperty("GAP", "", "Indicator", "50,2,3,14", "", "O,H,L,C", enuLongsShorts.Both)> _
    <COTLanguageFunctions()> _
    Public Function GapCounter(ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByVal fValue As Single, ByVal enuUnits As enuPriceUnit, ByVal nATRPeriods As Integer) As Single()
        Dim sSource As String = String.Empty

        Try
            Dim bShowGapFillArrow As Boolean
            Dim bShowGapValueArrow As Boolean
            Dim nDataLength As Integer
            Dim nErrorCode As Integer = 0
            ' Full bar count, taken from afOpen.
            nDataLength = afOpen.Length
            ' Both arrow options are fixed to True here, so script callers cannot switch them off
            ' through either overload.
            bShowGapValueArrow = True
            bShowGapFillArrow = True

            Dim afGap() As Single

            ' Valid function call
            If moIndicators.indGapCounter(nErrorCode, nDataLength, afOpen, afHigh, afLow, afClose, nPeriods, fValue, enuUnits, nATRPeriods, bShowGapValueArrow, bShowGapFillArrow, afGap) Then
                ' Only afGap comes back from the library as a series. It is cleaned the same way
                ' as the other indicators.
                If Not CIndicatorLib.CleanData(afGap) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' Zero fallback sized from afOpen, so the result lines up with the input bars.
                ReDim afGap(afOpen.Length - 1)
            End If

            ' Returns the gap series, or zeros on failure. Nothing is returned only when a native
            ' exception is caught.
            Return afGap

        Catch oEX As Exception When FilterNativeException(Marshal.GetExceptionPointers, sSource)
            ' Same logging path as every other wrapper: after logging, the function returns
            ' Nothing.
            Call LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sSource, False)
        End Try
    End Function

#End Region

End Module
