' Exposes a set of price and volume indicators to the scripting language as functions that return
' one Single per bar, with the work done by the shared moIndicators library object. Most
' indicators come in pairs: a form without data arrays reads the current symbol's high, low, close
' or volume arrays from SymbolData and forwards them to a form that takes explicit arrays. The
' array form asks the library for the range 0 to the input length, passes the filled output
' through CIndicatorLib.CleanData, and raises the shared script failure flag through
' _SetVBAFailure(True) if either step reports failure. When the library call fails, a zero-filled
' array as long as the input is returned instead. Exceptions accepted by
' modOTError.FilterNativeException are logged with native trace text, and the function then
' returns Nothing.
Imports VTBase70
Imports VTIndi70
Imports Editor
Imports System.Runtime.InteropServices

Partial Public Module _modIndicators

#Region "Private Members"

#End Region

    ' ************************************************************************************************
    ' Negative volume index
    ' ************************************************************************************************
    <COTLanguageFunctions()>
    <CProperty("NVI", "VTIndi70.CNegVolIndex", "Indicator", "", _
        "", "C,V", CProperty.enuLongsShorts.Both)>
    Public Function NegativeVolumeIndex(ByVal afClose() As Single, ByVal afVolume() As Single) As Single()
        ' sTrace is declared outside the Try so the Catch filter and the handler share it; the
        ' filter receives it, and its text is appended after the managed stack trace in the log
        ' entry.
        Dim sTrace As String = String.Empty
        ' afVol stays unallocated until either the library call fills it as an output argument or
        ' the failure branch sizes it.
        Dim afVol() As Single

        Try
            Dim nFirstIndex, nLastIndex As Integer
            nFirstIndex = 0
            ' The last index is the element count, not count minus one, and the same count sizes
            ' the fallback array: 250 closes give the range 0..250 and a 250-element fallback.
            nLastIndex = afClose.Length

            ' indNegVolumeIndex reports success as a Boolean and fills afVol. Only afClose's
            ' length sets the range, so afVolume is expected to be aligned with it bar for bar.
            If moIndicators.indNegVolumeIndex(nFirstIndex, nLastIndex, _
                    afClose, afVolume, afVol) Then
                ' Success
                If Not CIndicatorLib.CleanData(afVol) Then
                    ' CleanData runs only after a successful calculation. A False from it raises
                    ' the failure flag, but the array it worked on is still returned rather than
                    ' being replaced with zeros.
                    _SetVBAFailure(True)
                End If
            Else
                ' Failure
                _SetVBAFailure(True)

                ' A failed calculation still yields an array with one element per close, all zero,
                ' so callers that index by bar do not receive Nothing. An empty close array gives
                ' an empty result, because ReDim (0 To -1) creates zero elements.
                ReDim afVol(0 To afClose.Length - 1)
            End If

            ' Successfully sized - return
            NegativeVolumeIndex = afVol

        Catch ex As Exception When modOTError.FilterNativeException( _
                Marshal.GetExceptionPointers(), sTrace)
            ' The filter runs before the stack unwinds, so Marshal.GetExceptionPointers still
            ' describes the faulting exception. If the filter returns False, the exception
            ' propagates to the caller unhandled. On this path the function value is never
            ' assigned, so the caller receives Nothing instead of an array.
            modOTError.LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function
    ' ************************************************************************************************
    ' onbalancevolume
    ' ************************************************************************************************
    <COTLanguageFunctions()>
    <CProperty("OBV", "VTIndi70.COnBalanceVolume", "Indicator", "", _
        "", "C,V", CProperty.enuLongsShorts.Both)>
    Public Function OnBalanceVolume() As Single()
        ' The form without arrays reads SymbolData.ArrClose and ArrVolume at call time, so its
        ' result follows whichever symbol SymbolData currently holds.
        Dim sTrace As String = String.Empty

        ' Sizing, cleaning and failure flagging all happen in the array overload. This wrapper
        ' only adds its own exception guard around the SymbolData reads and the forwarded call.
        Try
            ' Fetch the indicator data
            OnBalanceVolume = OnBalanceVolume(SymbolData.ArrClose, SymbolData.ArrVolume)

        Catch ex As Exception When modOTError.FilterNativeException( _
                Marshal.GetExceptionPointers(), sTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function
    ''' <summary>
    ''' This array overload computes OBV with the same steps as NegativeVolumeIndex: range 0 to
    ''' length, then the library call, then CleanData, then the zero fallback. It calls
    ''' indOnBalanceVol instead.
    ''' </summary>
    <COTLanguageFunctions()>
    <CProperty("OBV", "VTIndi70.COnBalanceVolume", "Indicator", "", _
        "", "C,V", CProperty.enuLongsShorts.Both)>
    Public Function OnBalanceVolume(ByVal afClose() As Single, ByVal afVolume() As Single) As Single()
        Dim sTrace As String = String.Empty
        Dim afVol() As Single

        Try
            Dim nFirstIndex, nLastIndex As Integer
            nFirstIndex = 0
            ' 100 closes give nLastIndex = 100 here, and the fallback below then has indexes
            ' 0..99.
            nLastIndex = afClose.Length

            If moIndicators.indOnBalanceVol(nFirstIndex, nLastIndex, _
                afClose, afVolume, afVol) Then
                ' success
                If Not CIndicatorLib.CleanData(afVol) Then
                    _SetVBAFailure(True)
                End If
            Else
                ' failure
                _SetVBAFailure(True)
                ' The fallback length comes from afClose, not afVolume, matching the range passed
                ' to the library.
                ReDim afVol(0 To afClose.Length - 1)
            End If

            ' Successfully sized return
            OnBalanceVolume = afVol

        Catch ex As Exception When modOTError.FilterNativeException( _
                Marshal.GetExceptionPointers(), sTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function
    ' ************************************************************************************************
    ' Parabolic SAR
    ' ************************************************************************************************
    <COTLanguageFunctions()>
    <CProperty("SAR", "VTIndi70.CParabolicSAR", "Indicator", "", _
        "", "H,L,C", CProperty.enuLongsShorts.Both)>
    Public Function ParabolicSAR(ByVal fSARStep As Single, ByVal fSARMax As Single) As Single()
        ' SAR takes high, low and close together. This form pulls all three from SymbolData and
        ' passes the step and maximum through unchanged.
        Dim sTrace As String = String.Empty

        Try
            ' Fetch the indicator data
            ParabolicSAR = ParabolicSAR(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, _
                    fSARStep, fSARMax)

        Catch ex As Exception When modOTError.FilterNativeException( _
                Marshal.GetExceptionPointers(), sTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function
    ''' <summary>
    ''' fSARStep and fSARMax are not range-checked here. Values the library rejects only show up as
    ''' a False return, which leads to the failure flag and a zero-filled result.
    ''' </summary>
    <COTLanguageFunctions()>
    <CProperty("SAR", "VTIndi70.CParabolicSAR", "Indicator", "", _
        "", "H,L,C", CProperty.enuLongsShorts.Both)>
    Public Function ParabolicSAR( _
        ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, _
                ByVal fSARStep As Single, ByVal fSARMax As Single) As Single()
        Dim sTrace As String = String.Empty
        Dim afSAR() As Single

        Try
            Dim nFirstIndex, nLastIndex As Integer
            nFirstIndex = 0
            ' The high series alone decides both the computed range and the fallback length. The
            ' low and close arrays play no part in sizing.
            nLastIndex = afHigh.Length

            ' afSAR is an output argument that the library allocates and fills when it returns
            ' True.
            If moIndicators.indParabolicSAR(nFirstIndex, nLastIndex, _
                afHigh, afLow, afClose, _
                    fSARStep, fSARMax, afSAR) Then
                ' success
                If Not CIndicatorLib.CleanData(afSAR) Then
                    _SetVBAFailure(True)
                End If
            Else
                ' failure
                _SetVBAFailure(True)
                ' On failure, 300 highs give a 300-element array of zeros, so the SAR series keeps
                ' the bar count of its inputs.
                ReDim afSAR(0 To afHigh.Length - 1)
            End If

            ' Successfully sized return
            ParabolicSAR = afSAR

        Catch ex As Exception When modOTError.FilterNativeException( _
                Marshal.GetExceptionPointers(), sTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function
    ' ************************************************************************************************
    ' Percentage volume oscilator (VM)
    ' ************************************************************************************************
    <COTLanguageFunctions()>
    <CProperty("PCTVOL", "VTIndi70.CPercVolOscillator", "Indicator", "", _
        "", "V", CProperty.enuLongsShorts.Both)>
    Public Function PercentageVolumeOscillator(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) _
            As Single()
        ' Percentage volume oscillator on the current symbol's volume. The two period counts are
        ' forwarded in the order given.
        Dim sTrace As String = String.Empty

        Try
            ' Fetch the indicator data
            PercentageVolumeOscillator = PercentageVolumeOscillator(SymbolData.ArrVolume, _
                    nPeriods1, nPeriods2)

        Catch ex As Exception When modOTError.FilterNativeException( _
                Marshal.GetExceptionPointers(), sTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function
    <COTLanguageFunctions()>
    <CProperty("PCTVOL", "VTIndi70.CPercVolOscillator", "Indicator", "", _
        "", "V", CProperty.enuLongsShorts.Both)>
    Public Function PercentageVolumeOscillator(ByVal afVolume() As Single, _
            ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        ' afVWO receives the oscillator values produced by the library call below.
        Dim sTrace As String = String.Empty
        Dim afVWO() As Single

        Try
            Dim nFirstIndex, nLastIndex As Integer
            nFirstIndex = 0
            nLastIndex = afVolume.Length

            ' nPeriods1 and nPeriods2 go to indPercentageVolumeOscillator exactly as received.
            ' Nothing here checks their order or sign, so any rejection comes back as a False from
            ' the library.
            If moIndicators.indPercentageVolumeOscillator(nFirstIndex, nLastIndex, _
                    afVolume, nPeriods1, nPeriods2, afVWO) Then
                ' success
                If Not CIndicatorLib.CleanData(afVWO) Then
                    _SetVBAFailure(True)
                End If
            Else
                ' failure
                _SetVBAFailure(True)
                ' The zero fallback is sized from afVolume, the only input series for this
                ' indicator.
                ReDim afVWO(0 To afVolume.Length - 1)
            End If

            ' Successfully sized return
            PercentageVolumeOscillator = afVWO

        Catch ex As Exception When modOTError.FilterNativeException( _
                Marshal.GetExceptionPointers(), sTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function
    ' ************************************************************************************************
    ' Positive volume index
    ' ************************************************************************************************
    <COTLanguageFunctions()>
    <CProperty("PVI", "VTIndi70.CPosVolIndex", "Indicator", "", _
        "", "C,V", CProperty.enuLongsShorts.Both)>
    Public Function PositiveVolumeIndex() As Single()
        ' Positive volume index on the current symbol's closes and volumes, mirroring
        ' NegativeVolumeIndex's array form but calling indPosVolumeIndex.
        Dim sTrace As String = String.Empty

        Try
            ' Fetch the indicator data
            PositiveVolumeIndex = PositiveVolumeIndex(SymbolData.ArrClose, _
                    SymbolData.ArrVolume)

        Catch ex As Exception When modOTError.FilterNativeException( _
                Marshal.GetExceptionPointers(), sTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function
    <COTLanguageFunctions()>
    <CProperty("PVI", "VTIndi70.CPosVolIndex", "Indicator", "", _
        "", "C,V", CProperty.enuLongsShorts.Both)>
    Public Function PositiveVolumeIndex(ByVal afClose() As Single, ByVal afVolume() As Single) As Single()
        Dim sTrace As String = String.Empty
        Dim afVol() As Single

        Try
            Dim nFirstIndex, nLastIndex As Integer
            nFirstIndex = 0
            nLastIndex = afClose.Length

            ' Same contract as the NVI call: a Boolean result, with afVol filled on success and
            ' the range taken from afClose.
            If moIndicators.indPosVolumeIndex( _
                    nFirstIndex, nLastIndex, afClose, afVolume, afVol) Then
                ' Success
                If Not CIndicatorLib.CleanData(afVol) Then
                    _SetVBAFailure(True)
                End If
            Else
                ' Failure
                _SetVBAFailure(True)

                ' A failed PVI still returns one zero per close, so a chart or script sees a flat
                ' series rather than a missing one.
                ReDim afVol(0 To afClose.Length - 1)
            End If

            ' Successfully sized - return
            PositiveVolumeIndex = afVol

        Catch ex As Exception When modOTError.FilterNativeException( _
                Marshal.GetExceptionPointers(), sTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function
    ' ************************************************************************************************
    ' Price oscillator / MACD (PPO)
    ' ************************************************************************************************
    <COTLanguageFunctions()>
    <CProperty("PRO", "VTIndi70.CPriceOscillator", "Indicator", "", _
        "", "C", CProperty.enuLongsShorts.Both)>
    Public Function PriceOscillator(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        ' This form always runs the price oscillator on closes. Use the array overload to apply it
        ' to another series.
        Dim sTrace As String = String.Empty

        Try
            ' Fetch the indicator data
            PriceOscillator = PriceOscillator(SymbolData.ArrClose, nPeriods1, nPeriods2)

        Catch ex As Exception When modOTError.FilterNativeException( _
                Marshal.GetExceptionPointers(), sTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function
    ''' <summary>
    ''' afData can be any Single series, such as volume or another indicator's output. Its length
    ''' alone sets the range and the fallback size.
    ''' </summary>
    <COTLanguageFunctions()>
    <CProperty("PRO", "VTIndi70.CPriceOscillator", "Indicator", "", _
        "", "C", CProperty.enuLongsShorts.Both)>
    Public Function PriceOscillator(ByVal afData() As Single, ByVal nPeriods1 As Integer, _
            ByVal nPeriods2 As Integer) As Single()
        Dim sTrace As String = String.Empty
        Dim afPrO() As Single

        Try
            Dim nFirstIndex, nLastIndex As Integer
            nFirstIndex = 0
            nLastIndex = afData.Length

            ' Both periods are forwarded unchanged to indPriceOscillator, which fills afPrO on
            ' success.
            If moIndicators.indPriceOscillator(nFirstIndex, nLastIndex, _
                    afData, nPeriods1, nPeriods2, afPrO) Then
                ' success
                If Not CIndicatorLib.CleanData(afPrO) Then
                    _SetVBAFailure(True)
                End If
            Else
                ' failure
                _SetVBAFailure(True)
                ' For example, 120 input values with a failed calculation give afPrO(0 To 119) of
                ' zeros.
                ReDim afPrO(0 To afData.Length - 1)
            End If

            ' Successfully sized return
            PriceOscillator = afPrO

        Catch ex As Exception When modOTError.FilterNativeException( _
                Marshal.GetExceptionPointers(), sTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function
    ' ************************************************************************************************
    ' Price rate of change (RC)
    ' ************************************************************************************************
    <COTLanguageFunctions()>
    <CProperty("ROC", "VTIndi70.CPriceRateChange", "Indicator", "", _
        "", "C", CProperty.enuLongsShorts.Both)>
    Public Function PriceRateOfChange(ByVal nPeriods As Integer) As Single()
        ' Rate of change of the current symbol's closes over nPeriods bars, delegated to the array
        ' overload.
        Dim sTrace As String = String.Empty

        Try
            ' Fetch the indicator data
            PriceRateOfChange = PriceRateOfChange(SymbolData.ArrClose, nPeriods)

        Catch ex As Exception When modOTError.FilterNativeException( _
                Marshal.GetExceptionPointers(), sTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function
    <COTLanguageFunctions()>
    <CProperty("ROC", "VTIndi70.CPriceRateChange", "Indicator", "", _
        "", "C", CProperty.enuLongsShorts.Both)>
    Public Function PriceRateOfChange(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        ' sTrace and afROC follow the same lifetime as in the other array overloads: declared
        ' before the Try and assigned inside it.
        Dim sTrace As String = String.Empty
        Dim afROC() As Single

        Try
            Dim nFirstIndex, nLastIndex As Integer
            nFirstIndex = 0
            nLastIndex = afData.Length

            ' nPeriods goes to the library as is. A value the library cannot use surfaces only as
            ' a False return.
            If moIndicators.indPriceRateOfChange(nFirstIndex, nLastIndex, _
                    afData, nPeriods, afROC) Then
                ' success
                If Not CIndicatorLib.CleanData(afROC) Then
                    _SetVBAFailure(True)
                End If
            Else
                ' failure
                _SetVBAFailure(True)
                ' The zero-filled fallback keeps the result's length equal to afData's, for
                ' example 60 zeros for 60 inputs.
                ReDim afROC(0 To afData.Length - 1)
            End If

            ' Successfully sized return
            PriceRateOfChange = afROC

        Catch ex As Exception When modOTError.FilterNativeException( _
                Marshal.GetExceptionPointers(), sTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function
    ' ************************************************************************************************
    ' Random walk index - high (RI)
    ' ************************************************************************************************
    <COTLanguageFunctions()>
    <CProperty("RWI_HIGH", "VTIndi70.CRandomWalk", "Indicator", "", _
        "", "H,L,C", CProperty.enuLongsShorts.Long)>
    Public Function RandomWalkHigh(ByVal nLBMin As Integer, ByVal nLBMax As Integer) As Single()
        ' This is the high side of the random walk index, tagged for longs in its attribute. It
        ' reads high, low and close from SymbolData and passes the lookback bounds nLBMin and
        ' nLBMax through.
        Dim sTrace As String = String.Empty

        Try
            ' Fetch the indicator data
            RandomWalkHigh = RandomWalkHigh( _
                    SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, _
                        nLBMin, nLBMax)

        Catch ex As Exception When modOTError.FilterNativeException( _
                Marshal.GetExceptionPointers(), sTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function
    <COTLanguageFunctions()>
    <CProperty("RWI_HIGH", "VTIndi70.CRandomWalk", "Indicator", "", _
        "", "H,L,C", CProperty.enuLongsShorts.Long)>
    Public Function RandomWalkHigh( _
            ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, _
                ByVal nLBMin As Integer, ByVal nLBMax As Integer) As Single()
        Dim sTrace As String = String.Empty
        ' One library call fills three outputs at once. This function returns only afRIBuy from
        ' them.
        Dim afRIBuy() As Single, afRISell() As Single, abTrend() As Single

        Try
            Dim nFirstIndex, nLastIndex As Integer
            nFirstIndex = 0
            nLastIndex = afHigh.Length

            ' indRandomWalk computes the full set for both directions. Requesting both RWI_HIGH
            ' and RWI_LOW therefore runs the whole calculation twice.
            If moIndicators.indRandomWalk(nFirstIndex, nLastIndex, _
                afHigh, afLow, afClose, nLBMin, nLBMax, _
                        afRIBuy, afRISell, abTrend) Then
                ' success
                If Not CIndicatorLib.CleanData(afRIBuy) Then
                    ' Only afRIBuy, the array handed back, goes through CleanData; afRISell and
                    ' abTrend are left as the library produced them.
                    _SetVBAFailure(True)
                End If
            Else
                ' failure
                _SetVBAFailure(True)
                ' Only the returned array is sized on failure. afRISell and abTrend may still be
                ' unallocated at this point, which is harmless because neither leaves the
                ' function.
                ReDim afRIBuy(0 To afHigh.Length - 1)
            End If

            ' Successfully sized return
            RandomWalkHigh = afRIBuy

        Catch ex As Exception When modOTError.FilterNativeException( _
                Marshal.GetExceptionPointers(), sTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function
    ' ************************************************************************************************
    ' Random walk index - low (RI)
    ' ************************************************************************************************
    <COTLanguageFunctions()>
    <CProperty("RWI_LOW", "VTIndi70.CRandomWalk", "Indicator", "", _
        "", "H,L,C", CProperty.enuLongsShorts.Short)>
    Public Function RandomWalkLow(ByVal nLBMin As Integer, ByVal nLBMax As Integer) As Single()
        ' The low side is tagged for shorts in its attribute. It makes the same SymbolData reads
        ' and forwards the same lookback bounds as RandomWalkHigh.
        Dim sTrace As String = String.Empty

        Try
            ' Fetch the indicator data
            RandomWalkLow = RandomWalkLow( _
                    SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, _
                        nLBMin, nLBMax)

        Catch ex As Exception When modOTError.FilterNativeException( _
                Marshal.GetExceptionPointers(), sTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function
    <COTLanguageFunctions()>
    <CProperty("RWI_LOW", "VTIndi70.CRandomWalk", "Indicator", "", _
        "", "H,L,C", CProperty.enuLongsShorts.Short)>
    Public Function RandomWalkLow( _
            ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, _
                ByVal nLBMin As Integer, ByVal nLBMax As Integer) As Single()
        Dim sTrace As String = String.Empty
        ' The declarations match RandomWalkHigh because the same library call fills all three
        ' arrays. The difference is which one is returned.
        Dim afRIBuy() As Single, afRISell() As Single, abTrend() As Single

        Try
            Dim nFirstIndex, nLastIndex As Integer
            nFirstIndex = 0
            nLastIndex = afHigh.Length

            ' The arguments are identical to RandomWalkHigh's call; the outputs afRIBuy, afRISell
            ' and abTrend come back in that order.
            If moIndicators.indRandomWalk(nFirstIndex, nLastIndex, _
                afHigh, afLow, afClose, nLBMin, nLBMax, _
                        afRIBuy, afRISell, abTrend) Then
                ' success
                If Not CIndicatorLib.CleanData(afRISell) Then
                    ' Here afRISell is the array cleaned and checked, since it is the one
                    ' returned.
                    _SetVBAFailure(True)
                End If
            Else
                ' failure
                _SetVBAFailure(True)
                ' On failure the sell array gets the zero fallback, sized from afHigh like the
                ' range passed above.
                ReDim afRISell(0 To afHigh.Length - 1)
            End If

            ' Successfully sized return
            RandomWalkLow = afRISell

        Catch ex As Exception When modOTError.FilterNativeException( _
                Marshal.GetExceptionPointers(), sTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function
    ' ************************************************************************************************
    ' Relative strength
    ' ************************************************************************************************
    <COTLanguageFunctions()>
    <CProperty("RS", "VTIndi70.CRelativeStrength", "Indicator", "", _
        "", "", CProperty.enuLongsShorts.Both)>
    Public Function RelativeStrength(ByVal nPeriods As Integer, ByVal sRefSymbol As String) As Single()
        ' Relative strength of the current symbol's closes against the symbol named by sRefSymbol.
        ' The unit is fixed at enuUnitReturn by the array overload this form calls.
        Dim sTrace As String = String.Empty

        Try
            ' Fetch the indicator data
            RelativeStrength = RelativeStrength(SymbolData.ArrClose, nPeriods, sRefSymbol)

        Catch ex As Exception When modOTError.FilterNativeException( _
                Marshal.GetExceptionPointers(), sTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function
    <COTLanguageFunctions()>
    <CProperty("RS", "VTIndi70.CRelativeStrength", "Indicator", "", _
        "", "", CProperty.enuLongsShorts.Both)>
    Public Function RelativeStrength(ByVal afData() As Single, ByVal nPeriods As Integer, _
            ByVal sRefSymbol As String) As Single()
        ' afVol here holds relative strength values, not volume. It is sized by the library, or by
        ' the fallback below.
        Dim sTrace As String = String.Empty
        Dim afVol() As Single

        Try
            Dim nFirstIndex, nLastIndex As Integer
            nFirstIndex = 0
            nLastIndex = afData.Length

            ' GetClose(sRefSymbol) is evaluated as an argument before indRelativeStrength runs,
            ' and its result is passed alongside afData. Note the argument order: nPeriods comes
            ' before the unit, and the subject series comes before the reference series.
            If moIndicators.indRelativeStrength(nFirstIndex, nLastIndex, nPeriods, _
                    enuUnitType.enuUnitReturn, afData, GetClose(sRefSymbol), afVol) Then
                ' success
                If Not CIndicatorLib.CleanData(afVol) Then
                    _SetVBAFailure(True)
                End If
            Else
                ' failure
                _SetVBAFailure(True)
                ' Only afData's length sizes the fallback. The reference symbol's close array does
                ' not affect the result length.
                ReDim afVol(0 To afData.Length - 1)
            End If

            ' Successfully sized return
            RelativeStrength = afVol

        Catch ex As Exception When modOTError.FilterNativeException( _
                Marshal.GetExceptionPointers(), sTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function
    ''' <summary>
    ''' This pair differs from the one above only in that the caller chooses the unit through nUnit
    ''' instead of always getting enuUnitReturn.
    ''' </summary>
    <COTLanguageFunctions()>
    <CProperty("RS", "VTIndi70.CRelativeStrength", "Indicator", """$SPX""", _
        "", "", CProperty.enuLongsShorts.Both)>
    Public Function RelativeStrength(ByVal nPeriods As Integer, ByVal sRefSymbol As String, _
            ByVal nUnit As enuUnitType) As Single()
        Dim sTrace As String = String.Empty

        Try
            ' Fetch the indicator data
            RelativeStrength = RelativeStrength(SymbolData.ArrClose, nPeriods, sRefSymbol, nUnit)

        Catch ex As Exception When modOTError.FilterNativeException( _
                Marshal.GetExceptionPointers(), sTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function
    ''' <summary>
    ''' The array overload with a caller-chosen unit follows the same steps as the fixed-unit one,
    ''' forwarding nUnit in place of enuUnitType.enuUnitReturn.
    ''' </summary>
    <COTLanguageFunctions()>
    <CProperty("RS", "VTIndi70.CRelativeStrength", "Indicator", """$SPX""", _
        "", "", CProperty.enuLongsShorts.Both)>
    Public Function RelativeStrength(ByVal afData() As Single, ByVal nPeriods As Integer, _
            ByVal sRefSymbol As String, ByVal nUnit As enuUnitType) As Single()
        Dim sTrace As String = String.Empty
        Dim afVol() As Single

        Try
            Dim nFirstIndex, nLastIndex As Integer
            nFirstIndex = 0
            nLastIndex = afData.Length

            ' An exception raised while fetching the reference closes in GetClose is handled by
            ' the same filter and Catch as one raised inside the library call.
            If moIndicators.indRelativeStrength(nFirstIndex, nLastIndex, nPeriods, _
                    nUnit, afData, GetClose(sRefSymbol), afVol) Then
                ' success
                If Not CIndicatorLib.CleanData(afVol) Then
                    _SetVBAFailure(True)
                End If
            Else
                ' failure
                _SetVBAFailure(True)
                ' For example, 40 subject values with a failed calculation return 40 zeros,
                ' whatever the length of the reference series.
                ReDim afVol(0 To afData.Length - 1)
            End If

            ' Successfully sized return
            RelativeStrength = afVol

        Catch ex As Exception When modOTError.FilterNativeException( _
                Marshal.GetExceptionPointers(), sTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function
    ' ************************************************************************************************
    ' Relative strength index (RSI) (default)
    ' ************************************************************************************************
    <COTLanguageFunctions()>
    <CProperty("RSI", "VTIndi70.CRelStrengthIndex", "Indicator", "", _
        "", "C", CProperty.enuLongsShorts.Both)>
    Public Function RelativeStrengthIndex(ByVal nPeriods As Integer) As Single()
        ' RSI on the current symbol's closes over nPeriods bars. It reads SymbolData.ArrClose and
        ' forwards to an overload that takes a close array and the period.
        Dim sTrace As String = String.Empty

        ' Any exception accepted by the filter here is logged, and the caller receives Nothing
        ' instead of an RSI array.
        Try
            ' Fetch the indicator data
            RelativeStrengthIndex = RelativeStrengthIndex(SymbolData.ArrClose, nPeriods)

        Catch ex As Exception When modOTError.FilterNativeException( _
                Marshal.GetExceptionPointers(), sTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function

End Module
