' Exposes technical indicators to the scripting language as pairs of overloads over one shared
' indicator library instance that _Initialize must store before any indicator is called. The short
' overload of each pair reads the current symbol's price series from SymbolData and forwards them
' to the overload that takes explicit arrays. That overload asks the library to compute into
' output arrays, then cleans the chosen output or flags a failure through _SetVBAFailure. A keyed
' store of parameter descriptions sits alongside, and errors are logged through modOTError rather
' than shown to the caller.
Imports VTBase70
Imports Editor
<System.CLSCompliant(False)>
Partial Public Module _modIndicators
    ''' <summary>
    ''' Equals the negative of Single.MaxValue, the lowest finite Single value.
    ''' </summary>
    Private Const FLT_FLOOR As Single = -3.4028235E+38F
    ''' <summary>
    ''' Every indicator call is delegated to this instance, so it stays Nothing, and each indicator
    ''' call fails, until _Initialize has run.
    ''' </summary>
    Private moIndicators As CIndicatorLibBase
    Private moSeasonality As CIndicatorBase
    Private moNetLongs As CIndicatorBase
    Private moCOTIndex As CIndicatorBase
    ''' <summary>
    ''' Keys are strings kept in sorted order and values are ParameterInfo arrays; the ParamsInfo
    ''' property is the only reader and writer.
    ''' </summary>
    Private moParamsList As New System.Collections.SortedList

    ''' <summary>
    ''' A key is stored once: the setter never overwrites, and the getter returns Nothing for a key
    ''' that was never set.
    ''' </summary>
    Public Property ParamsInfo(ByVal sKey As String) As ParameterInfo()
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Item returns Object, which is converted back to ParameterInfo() on return. A
                ' Nothing key makes SortedList.ContainsKey throw, so that case goes to the Catch
                ' below.
                If moParamsList.ContainsKey(sKey) Then Return moParamsList.Item(sKey)
                Return Nothing

            Catch ex As System.Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

                ' Catches only exceptions that FilterNativeException accepts, and fills
                ' sNativeInfo with native details for the log. After logging, control leaves the
                ' Get without a Return, so the caller receives Nothing. This is the same result as
                ' a missing key.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

            End Try
        End Get
        Set(ByVal Value As ParameterInfo())
            ' The first value set for a key wins; a later set for the same key is silently
            ' ignored. What gets stored is the result of CopyParamInfo(Value), not the caller's
            ' array reference.
            If moParamsList.ContainsKey(sKey) = False Then moParamsList.Add(sKey, CopyParamInfo(Value))
        End Set
    End Property 'ParamsInfo	

#Region "Public Methods"
#Region "Public Methods - Standard Indicators"
    ' =================================================
    ' SYMBOLDATA_ONLY FUNCTIONS
    ' =================================================
#Region "Public Methods - Standard Indicators - Symboldata Only"
    ' =================================================
    ' SOO - AD
    ' =================================================
    <COTLanguageFunctions()>
    <CProperty("AD", "VTIndi70.CAccumDist", "Indicator", "", "", "H,L,C,V", CProperty.enuLongsShorts.Neither)>
    Public Function AccumulationDistribution() As Single()
        ' Short overload: takes the high, low, close and volume series from SymbolData, in the
        ' order listed in the attribute's "H,L,C,V" string, and forwards them to the array
        ' overload below.
        Dim sNativeInfo As String = String.Empty
        Try
            Return AccumulationDistribution(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, SymbolData.ArrVolume)

        Catch ex As System.Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            ' If an accepted exception reaches here, it is logged and the function ends without a
            ' Return, so the script receives Nothing instead of an array.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Function

    ''' <summary>
    ''' Array overload shared by the short form and by scripts that pass their own series. Its
    ''' result is either the library's cleaned output or a zero-filled array as long as afHigh.
    ''' </summary>
    <COTLanguageFunctions()>
    <CProperty("AD", "VTIndi70.CAccumDist", "Indicator", "", "", "H,L,C,V", CProperty.enuLongsShorts.Neither)>
    Public Function AccumulationDistribution(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single) As Single()
        Dim sNativeInfo As String = String.Empty
        Dim afResult() As Single = Nothing
        Try
            Dim nCount As Integer
            Dim nStart As Integer = 0
            ' The bar count comes from afHigh alone, and the range always starts at bar 0, so the
            ' other three series need at least as many elements. A Nothing afHigh throws here,
            ' before the library is reached.
            nCount = afHigh.Length
            ' afResult starts as Nothing and is handed to the library to receive the output; the
            ' Boolean return says whether the computation succeeded.
            If moIndicators.indAccumDist(nStart, nCount, afHigh, afLow, afClose, afVolume, afResult) Then
                ' A CleanData failure sets the failure flag, but the library's array is still
                ' returned.
                If Not VTIndi70.CIndicatorLib.CleanData(afResult) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' Failure path: the result is rebuilt as zeros of input length, so the caller
                ' still gets one value per bar. For example, 100 bars gives ReDim afResult(99),
                ' which holds 100 zeros.
                ReDim afResult(afHigh.Length - 1)
            End If
            Return afResult

        Catch ex As System.Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Function

    ' =================================================
    ' SOO - ASWING
    ' =================================================
    <COTLanguageFunctions()>
    <CProperty("ASWING", "VTIndi70.CAccumulationSwingIndex", "Indicator", "", "", "O,H,L,C", CProperty.enuLongsShorts.Neither)>
    Public Function AccumulationSwingIndex(ByVal nPeriods As Integer, ByVal fLimitMove As Single) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            ' Forwards open, high, low and close (the "O,H,L,C" list) along with both numeric
            ' arguments unchanged.
            Return AccumulationSwingIndex(SymbolData.ArrOpen, SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods, fLimitMove)

        Catch ex As System.Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Function

    <CProperty("ASWING", "VTIndi70.CAccumulationSwingIndex", "Indicator", "", "", "O,H,L,C", CProperty.enuLongsShorts.Neither)>
    <COTLanguageFunctions()>
    Public Function AccumulationSwingIndex(ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByVal fLimitMove As Single) As Single()
        Dim sNativeInfo As String = String.Empty
        Dim afResult() As Single = Nothing
        Try
            Dim nCount As Integer
            Dim nStart As Integer = 0
            ' Length comes from afOpen, the first series passed, following the same rule as
            ' AccumulationDistribution.
            nCount = afOpen.Length
            ' nPeriods and fLimitMove go straight to the library; no range check happens on this
            ' side.
            If moIndicators.indAccumulationSwingIndex(nStart, nCount, afOpen, afHigh, afLow, afClose, nPeriods, fLimitMove, afResult) Then
                If Not VTIndi70.CIndicatorLib.CleanData(afResult) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' Zero-filled fallback sized to afOpen, so it matches the count that was
                ' requested.
                ReDim afResult(afOpen.Length - 1)
            End If
            Return afResult

        Catch ex As System.Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Function

    ' =================================================
    ' SOO - ADX
    ' =================================================
    <CProperty("ADX", "VTIndi70.CADX", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Neither)>
    <COTLanguageFunctions()>
    Public Function AverageDirectionalMovementIndex(ByVal nPeriods As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            ' Forwards high, low and close, matching the "H,L,C" list in the attribute.
            Return AverageDirectionalMovementIndex(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)

        Catch ex As System.Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Function

    <COTLanguageFunctions()>
    <CProperty("ADX", "VTIndi70.CADX", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Neither)>
    Public Function AverageDirectionalMovementIndex(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Dim afADX() As Single = Nothing
        Dim afADXR() As Single = Nothing
        Dim afMinusDI() As Single = Nothing
        Dim afPlusDI() As Single = Nothing
        Try
            Dim nCount As Integer
            Dim nStart As Integer = 0
            nCount = afHigh.Length
            ' indADX fills four outputs in one pass, in this argument order: ADX, ADXR, +DI, -DI.
            ' This function keeps only afADX and discards the other three.
            If moIndicators.indADX(nStart, nCount, afHigh, afLow, afClose, nPeriods, afADX, afADXR, afPlusDI, afMinusDI) Then
                ' Only afADX is cleaned. The other outputs are discarded, so they are neither
                ' cleaned nor flagged.
                If Not VTIndi70.CIndicatorLib.CleanData(afADX) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim afADX(afHigh.Length - 1)
            End If
            Return afADX

        Catch ex As System.Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Function

    ' =================================================
    ' SOO - ADX_R
    ' =================================================
    <COTLanguageFunctions()>
    <CProperty("ADX_R", "VTIndi70.CADX", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Both)>
    Public Function AverageDirectionalMovementRating(ByVal nPeriods As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            ' Uses the same series as AverageDirectionalMovementIndex; only the output picked
            ' later differs.
            Return AverageDirectionalMovementRating(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)

        Catch ex As System.Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Function

    <CProperty("ADX_R", "VTIndi70.CADX", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Both)>
    <COTLanguageFunctions()>
    Public Function AverageDirectionalMovementRating(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Dim afADX() As Single = Nothing
        Dim afADXR() As Single = Nothing
        Dim afMinusDI() As Single = Nothing
        Dim afPlusDI() As Single = Nothing
        Try
            Dim nCount As Integer
            Dim nStart As Integer = 0
            nCount = afHigh.Length
            ' Identical to the call in AverageDirectionalMovementIndex, so a script that asks for
            ' both ADX and ADXR runs the full calculation twice.
            If moIndicators.indADX(nStart, nCount, afHigh, afLow, afClose, nPeriods, afADX, afADXR, afPlusDI, afMinusDI) Then
                ' Here afADXR is the output returned and the only one cleaned.
                If Not VTIndi70.CIndicatorLib.CleanData(afADXR) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' The fallback resizes afADXR, the array this function returns, and not afADX.
                ReDim afADXR(afHigh.Length - 1)
            End If
            Return afADXR

        Catch ex As System.Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Function

    ' =================================================
    ' SOO - AROON_DOWN
    ' =================================================
    <COTLanguageFunctions()>
    <CProperty("AR_DOWN", "VTIndi70.CAroon", "Indicator", "", "", "C", CProperty.enuLongsShorts.Short)>
    Public Function AroonDown(ByVal nPeriods As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            ' Uses only the close series, passed to the shared Aroon calculation.
            Return AroonDown(SymbolData.ArrClose, nPeriods)

        Catch ex As System.Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Function

    <CProperty("AR_DOWN", "VTIndi70.CAroon", "Indicator", "", "", "C", CProperty.enuLongsShorts.Short)>
    <COTLanguageFunctions()>
    Public Function AroonDown(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Dim afAroonDown() As Single = Nothing
        Dim afAroonUp() As Single = Nothing
        Dim afOscillator() As Single = Nothing
        Try
            Dim nCount As Integer
            Dim nStart As Integer = 0
            nCount = afData.Length
            ' indAroonOscillator fills the up, down and oscillator series together. AroonDown,
            ' AroonUp and AroonOscillator each make this same call and keep a different output.
            If moIndicators.indAroonOscillator(nStart, nCount, afData, nPeriods, afAroonUp, afAroonDown, afOscillator) Then
                If Not VTIndi70.CIndicatorLib.CleanData(afAroonDown) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' Zero-filled fallback with one element per input bar, sized to afData.
                ReDim afAroonDown(afData.Length - 1)
            End If
            Return afAroonDown

        Catch ex As System.Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Function

    ' =================================================
    ' SOO - AROON_UP
    ' =================================================
    <CProperty("AR_UP", "VTIndi70.CAroon", "Indicator", "", "", "C", CProperty.enuLongsShorts.Long)>
    <COTLanguageFunctions()>
    Public Function AroonUp(ByVal nPeriods As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            ' Close-only forwarding; the attribute marks this one Long, where AroonDown is marked
            ' Short.
            Return AroonUp(SymbolData.ArrClose, nPeriods)

        Catch ex As System.Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Function

    <CProperty("AR_UP", "VTIndi70.CAroon", "Indicator", "", "", "C", CProperty.enuLongsShorts.Long)>
    <COTLanguageFunctions()>
    Public Function AroonUp(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Dim afAroonDown() As Single = Nothing
        Dim afAroonUp() As Single = Nothing
        Dim afOscillator() As Single = Nothing
        Try
            Dim nCount As Integer
            Dim nStart As Integer = 0
            nCount = afData.Length
            ' Same three-output call as AroonDown; afAroonUp is the one cleaned and returned.
            If moIndicators.indAroonOscillator(nStart, nCount, afData, nPeriods, afAroonUp, afAroonDown, afOscillator) Then
                If Not VTIndi70.CIndicatorLib.CleanData(afAroonUp) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim afAroonUp(afData.Length - 1)
            End If
            Return afAroonUp

        Catch ex As System.Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Function

    ' =================================================
    ' SOO - AROONOSC
    ' =================================================
    <COTLanguageFunctions()>
    <CProperty("AROSC", "VTIndi70.CAroonOscillator", "Indicator", "", "", "C", CProperty.enuLongsShorts.Neither)>
    Public Function AroonOscillator(ByVal nPeriods As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            ' Close-only forwarding to the array overload below.
            Return AroonOscillator(SymbolData.ArrClose, nPeriods)

        Catch ex As System.Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Function

    <COTLanguageFunctions()>
    <CProperty("AROSC", "VTIndi70.CAroonOscillator", "Indicator", "", "", "C", CProperty.enuLongsShorts.Neither)>
    Public Function AroonOscillator(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Dim afAroonDown() As Single = Nothing
        Dim afAroonUp() As Single = Nothing
        Dim afOscillator() As Single = Nothing
        Try
            Dim nCount As Integer
            Dim nStart As Integer = 0
            nCount = afData.Length
            ' Same shared call once more; afOscillator is the output kept here.
            If moIndicators.indAroonOscillator(nStart, nCount, afData, nPeriods, afAroonUp, afAroonDown, afOscillator) Then
                If Not VTIndi70.CIndicatorLib.CleanData(afOscillator) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim afOscillator(afData.Length - 1)
            End If
            Return afOscillator

        Catch ex As System.Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Function

    ' =================================================
    ' SOO - BOP
    ' =================================================
    <COTLanguageFunctions()>
    <CProperty("BOP", "VTIndi70.CBalanceOfPower", "Indicator", "", "", "O,H,L,C", CProperty.enuLongsShorts.Neither)>
    Public Function BalanceOfPower(ByVal nPeriods As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            ' Forwards all four price series plus nPeriods, matching the attribute's "O,H,L,C"
            ' list.
            Return BalanceOfPower(SymbolData.ArrOpen, SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)

        Catch ex As System.Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Function

    <CProperty("BOP", "VTIndi70.CBalanceOfPower", "Indicator", "", "", "O,H,L,C", CProperty.enuLongsShorts.Neither)>
    <COTLanguageFunctions()>
    Public Function BalanceOfPower(ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Dim afResult() As Single = Nothing
        Try
            Dim nCount As Integer
            Dim nStart As Integer = 0
            ' The count is taken from afOpen, as in AccumulationSwingIndex.
            nCount = afOpen.Length
            ' The computed series arrives in afResult, and the Boolean return decides between
            ' cleaning it and falling back to zeros.
            If moIndicators.indBalanceOfPower(nStart, nCount, afOpen, afHigh, afLow, afClose, nPeriods, afResult) Then
                If Not VTIndi70.CIndicatorLib.CleanData(afResult) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim afResult(afOpen.Length - 1)
            End If
            Return afResult

        Catch ex As System.Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Function

    ' =================================================
    ' SOO - BEAR
    ' =================================================
    <COTLanguageFunctions()>
    <CProperty("BEAR", "VTIndi70.CBearPower", "Indicator", "", "", "L,C", CProperty.enuLongsShorts.Neither)>
    Public Function BearPower(ByVal nPeriods As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            ' Passes only low and close, the "L,C" list in the attribute.
            Return BearPower(SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)

        Catch ex As System.Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Function

    <CProperty("BEAR", "VTIndi70.CBearPower", "Indicator", "", "", "L,C", CProperty.enuLongsShorts.Neither)>
    <COTLanguageFunctions()>
    Public Function BearPower(ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Dim afResult() As Single = Nothing
        Try
            Dim nCount As Integer
            Dim nStart As Integer = 0
            ' afLow sets the count, so afClose needs at least as many bars.
            nCount = afLow.Length
            If moIndicators.indBearPower(nStart, nCount, afLow, afClose, nPeriods, afResult) Then
                If Not VTIndi70.CIndicatorLib.CleanData(afResult) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' On failure the result is zeros, one per element of afLow.
                ReDim afResult(afLow.Length - 1)
            End If
            Return afResult

        Catch ex As System.Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Function

    ' =================================================
    ' SOO - BETA
    ' =================================================
    <COTLanguageFunctions()>
    <CProperty("BETA", "VTIndi70.CBeta", "Indicator", "", "", "", CProperty.enuLongsShorts.Neither)>
    Public Function Beta(ByVal nPeriods As Integer, ByVal sRefSymbol As String) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            ' Forwards the close series together with nPeriods and the reference symbol name,
            ' unchanged, to the three-argument overload.
            Return Beta(SymbolData.ArrClose, nPeriods, sRefSymbol)

        Catch ex As System.Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Function

#End Region
#End Region
#End Region

    <System.CLSCompliant(False)>
    Public Sub _Initialize(ByVal oIndicators As CIndicatorLibBase)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Stores the reference used by every indicator function in this module. A later call
            ' replaces it for all subsequent calculations, and passing Nothing leaves the module
            ' unable to compute.
            moIndicators = oIndicators

        Catch ex As System.Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Sub

    <System.CLSCompliant(False)>
    Public ReadOnly Property _IndicatorLibBase() As CIndicatorLibBase
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Returns the same instance that _Initialize stored, or Nothing if _Initialize has
                ' not run.
                Return moIndicators
            Catch ex As System.Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

            End Try
        End Get
    End Property

End Module 'modIndicators
