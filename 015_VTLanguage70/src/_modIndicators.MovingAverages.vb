Option Strict Off
Option Explicit On

Imports VTBase70
Imports VTIndi70
Imports Editor

''' <summary>
''' The Indicators module
''' </summary>
''' <remarks></remarks>
Partial Public Module _modIndicators

    ''' <summary>
    ''' Returns the ratio of increasing volume to decreasing volume over a specified period of time.
    ''' </summary>
    ''' <param name="nPeriods">The number of periods used in the moving average, exponential moving average and MFI values</param>
    ''' <returns>The Money Flow Index value</returns>
    ''' <remarks></remarks>
    <COTLanguageFunctions()> _
    <CProperty("MFI", _
        "VTIndi70.CMoneyFlowIndex", "Indicator", _
        "", "", _
        "H,L,C,V", CProperty.enuLongsShorts.Short)> _
        Public Function MoneyFlowIndex(ByVal nPeriods As Integer) As Single()
        ' This is passed to the exception filter and appended to the log text under the
        ' native-exception heading. It starts empty so the log text is still well formed if
        ' nothing is added.
        Dim sStack As String = String.Empty
        ' The When filter runs before the stack unwinds, which is why the exception pointers are
        ' read there and not in the Catch body. If the filter returns False, nothing is logged
        ' here and the exception passes to the caller.
        Try
            ' This reads the active symbol's series and hands them to the array overload, which
            ' flags its own failures. This Try only sees exceptions that the inner filter did not
            ' accept, and the filter is evaluated again here.
            Return MoneyFlowIndex(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), SymbolData.ArrVolume(), nPeriods)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
            ' Inside this Catch, Err.Number and Err.Description reflect ex. After logging, control
            ' reaches End Function without a Return, so the caller gets Nothing rather than an
            ' array.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the ratio of increasing volume to decreasing volume over a specified period of time.
    ''' </summary>
    ''' <param name="afHigh">Specifies the array of High values</param>
    ''' <param name="afLow">Specifies the array of Low values</param>
    ''' <param name="afClose">Specifies the array of Close values</param>
    ''' <param name="afVolume">Specifies the array of Volume values</param>
    ''' <param name="nPeriods">Specifies the time frame for the average</param>
    ''' <returns>The Money Flow Index data</returns>
    ''' <remarks>
    '''          <para>The Money Flow Index (MFI) measures volume flow as a ratio 
    '''          of the total volume traded each day. This, in turn, tells traders about increasing volume in 
    '''          the direction of the current trend and decreasing volume in the opposite direction of the 
    '''          current trend.</para>
    '''          <para>If the price rises from the previous day, all the money flow for that day is viewed 
    '''          as a positive volume. If the price falls, all the money flow for that day is seen as negative 
    '''          volume. Based on this concept, a ratio is formed and a moving average is taken of the total 
    '''          positive volume and the total negative volume.</para>
    ''' </remarks>
    <COTLanguageFunctions()> _
    <CProperty("MFI", _
        "VTIndi70.CMoneyFlowIndex", "Indicator", _
        "", "", _
        "H,L,C,V", CProperty.enuLongsShorts.Short)> _
        Public Function MoneyFlowIndex(ByVal afHigh() As Single, _
                            ByVal afLow() As Single, _
                            ByVal afClose() As Single, _
                            ByVal afVolume() As Single, _
                            ByVal nPeriods As Integer) As Single()
        Dim sStack As String = String.Empty
        Try

        ' This holds the indicator output. On the failure path it is replaced with a zeroed array.
        Dim aRSI() As Single
        Dim nFirstValidBar, nTotalDataPoints As Integer

        ' The calculation is requested from the first bar of the input.
        nFirstValidBar = 0
        ' Only the length of afHigh is passed as the bar count, so afLow, afClose and afVolume
        ' must be at least as long.
        nTotalDataPoints = afHigh.Length

        ' Only a True result means aRSI was produced and is ready to be cleaned.
        If moIndicators.indMoneyFlowIndex(nFirstValidBar, nTotalDataPoints, afHigh, afLow, afClose, afVolume, nPeriods, aRSI) = True Then
            ' A False result from CleanData only raises the failure flag. aRSI is still returned
            ' as it is.
            If CIndicatorLib.CleanData(aRSI) = False Then
                ' The failure flag is raised for the script, but the function still returns data.
                Call _SetVBAFailure(True)
            End If
        Else
            Call _SetVBAFailure(True)
            ' A zero-filled array the same length as the input keeps per-bar indexing valid for
            ' the script. For example, 250 input bars give indices 0 to 249, all 0. With no input
            ' bars, ReDim to -1 yields an empty array.
            ReDim aRSI(afHigh.Length - 1)
        End If

        ' This is either the indicator output or the zeroed placeholder, never Nothing on this
        ' path.
        Return aRSI
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
            ' As in the wrapper above: this is logged, and then Nothing is returned.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function


    ''' <summary>
    ''' Returns the simple, exponential, triangular, or zero-lag moving average based on the specified smoothing type.
    ''' </summary>
    ''' <param name="nPeriods">The number of periods in the moving average</param>
    ''' <param name="sType">Moving average type: <c>S</c>imple, <c>E</c>xponential, <c>T</c>riangular, 
    ''' <c>W</c>eighted or <c>Z</c>ero-lag exponential</param>
    ''' <returns>The moving average data</returns>
    ''' <remarks></remarks>
    <CProperty("MOV", _
        "VTIndi70.CSimpleMovAvg", "Indicator", _
        """S""", "", _
        "C", CProperty.enuLongsShorts.Neither)> _
        <COTLanguageFunctions()> _
        Public Function MovingAverage(ByVal nPeriods As Integer, _
                                      ByVal sType As String) As Single()
        Dim sStack As String = String.Empty
        Try

            ' Only closing prices are used. The average type is passed on unchanged for the array
            ' overload to resolve.
            Return MovingAverage(SymbolData.ArrClose(), nPeriods, sType)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function


    ''' <summary>
    ''' Returns the simple, exponential, triangular, zero-lag exponential or weighted moving average based on the active Moving Average type.
    ''' </summary>
    ''' <param name="afData">Specifies the array of close values to use in the calculation</param>
    ''' <param name="nPeriods">Specifies the time frame for the average</param>
    ''' <param name="sType">Moving average type: <c>S</c>imple, <c>E</c>xponential, <c>T</c>riangular, 
    ''' <c>W</c>eighted or <c>Z</c>ero-lag exponential</param>
    ''' <returns>The moving average data</returns>
    ''' <remarks>
    '''          <para>A simple moving average is formed by computing the average price of a commodity over a specific number of periods. 
    '''          Most moving averages are based on closing prices; for example, a 5-day simple moving average is the five-day 
    '''          sum of closing prices divided by five. As its name implies, a moving average is an average that moves. Old data 
    '''          is dropped as new data comes available. This causes the average to move along the time scale.
    '''          </para>
    '''          <para>The advantage of an exponential moving average is you can choose whether or not to include the entire 
    '''          price history in your calculation. Because the exponential moving average takes into account all data, it will 
    '''          respond slightly faster than the simple moving average to the most recent data; this is important, using 
    '''          moving averages to identify trends or to trigger trades. </para>
    '''          <para>From within your indicators list, you can toggle between the simple and exponential calculations as you 
    '''          wish, based on the data you are studying and the number of periods for each average, when running your back test. 
    '''          You will also find differences between the exponential and simple moving averages. The upside is the exponential 
    '''          moving average will return more trades as it looks at more data and is not as sensitive as the simple moving 
    '''          average to data used to calculate the moving average.   </para>
    ''' </remarks>
    <CProperty("MOV", _
    "VTIndi70.CSimpleMovAvg", "Indicator", _
    """S""", "", _
    "C", CProperty.enuLongsShorts.Neither)> _
    <COTLanguageFunctions()> _
    Public Function MovingAverage(ByVal afData() As Single, _
                                  ByVal nPeriods As Integer, _
                                  ByVal sType As String) As Single()

        Dim sStack As String = String.Empty
        Try

            ' Each letter is listed in both cases so the match does not rely on the compare mode.
            ' Only the single letters match, so values such as "Simple", "" or Nothing fall to
            ' Case Else.
            Select Case sType

                Case "E", "e"
                    ' The typed overloads set the failure flag themselves, so these branches
                    ' return their result unchanged.
                    Return MovingAverageExponential(afData, nPeriods)

                Case "S", "s"
                    Return MovingAverageSimple(afData, nPeriods)

                Case "T", "t"
                    Return MovingAverageTriangular(afData, nPeriods)

                Case "W", "w"
                    Return MovingAverageWeighted(afData, nPeriods)

                Case "Z", "z"
                    Return MovingAverageZeroLagExponential(afData, nPeriods)
                ' An unrecognised type is handled like a failed calculation: the failure flag is
                ' set and a zero-filled array of the input length is returned.
                Case Else
                    'Error condition
                    Call _SetVBAFailure(True)
                    Dim aResult() As Single
                    ' Sizing from afData.Length matches the failure result of the typed overloads.
                    ReDim aResult(afData.Length - 1)
                    Return aResult
            End Select
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
            ' An exception raised inside a typed overload and rejected by its filter is evaluated
            ' again here.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function


    ''' <summary>
    ''' Returns a dynamic moving average based on the Efficiency Ratio of dynamic prices. The Efficiency Ratio is a statistic 
    ''' that indicates the efficiency with which the price has moved in the direction of the change in price over the last
    ''' nEffPeriods periods. nEffPeriods is the Efficiency Periods. For example, if the price has traveled in a straight
    ''' line over the nEffPeriods days, it would represent the maximum efficiency with which a price could have made an 
    ''' nEffPeriods period movement. 
    ''' </summary>
    ''' <param name="nFastPeriods">Specifies the time frame for the fast moving average</param>
    ''' <param name="nSlowPeriods">Specifies the time frame for the slow moving average</param>
    ''' <param name="nEffPeriods">Specifies the efficiency ratio applied to determine the movement of the price </param>
    ''' <returns>The Moving Average Adaptive data</returns>
    ''' <remarks></remarks>
    <CProperty("AMA", _
    "", "Indicator", _
    "14, 14, 14", "", _
    "C", CProperty.enuLongsShorts.Short)> _
    <COTLanguageFunctions()> _
    Public Function MovingAverageAdaptive(ByVal nFastPeriods As Integer, _
                            ByVal nSlowPeriods As Integer, _
                            ByVal nEffPeriods As Integer) As Single()

        Dim sStack As String = String.Empty
        Try

            ' Closes only. The three period counts are forwarded in the same order as the array
            ' overload's parameters.
            Return MovingAverageAdaptive(SymbolData.ArrClose(), nFastPeriods, nSlowPeriods, nEffPeriods)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function


    ''' <summary>
    ''' Returns a dynamic moving average based on the Efficiency Ratio of dynamic prices. The Efficiency Ratio is 
    ''' computed by a statistic that indicates the efficiency with which the price has moved in the direction 
    ''' of the change in price over the last nEffPeriods periods. nEffPeriods is the Efficiency Periods. For example, 
    ''' if the price has traveled in a straight line over the nEffPeriods days, this represents the maximum efficiency 
    ''' with which a price could have made an nEffPeriods period movement.
    ''' </summary>
    ''' <param name="afData">Specifies the array of close values to use in the calculation</param>
    ''' <param name="nFastPeriods">Specifies the time frame for the fast moving average</param>
    ''' <param name="nSlowPeriods">Specifies the time frame for the slow moving average</param>
    ''' <param name="nEffPeriods">Specifies the efficiency ratio applied to determine the movement of the price </param>
    ''' <returns>The Moving Average Adaptive data</returns>
    ''' <remarks>
    '''         <para>The moving average adaptive removes much of the 'noise' of price action to reflect the 
    '''         'true' price action in the moving average, similar to an exponential moving average. This has 
    '''         the effect of highlighting directional price movement for easy detection of the trend.</para>
    '''         <para>The adaptive moving average has two additional parameters that are applied to the 
    '''         calculation of the exponential moving average. The parameters are periods for the efficiency 
    '''         ratio, periods for the fast and slow exponential moving average.</para>
    '''         <para> The Adaptive Moving Average is based on periods for efficiency ratio, fast
    '''         and slow EMAs. The efficiency ratio provides a measure of volatility. Values close 
    '''         to 1.00 indicate a weak trend, while values close to 0.00 indicate a strong trend.
    '''         </para>
    '''         <para>When the Efficiency Ratio is close to 0.00, the AMA will speed up and the price 
    '''         will radically change in a not so smooth way. When the Efficiency Ratio is closer to 1.00 
    '''         the AMA will not respond much to price changes and turn into a very smooth line. So, by using 
    '''         the AMA, there is a smooth transition of the moving average from fast to slow.</para>
    ''' </remarks>
    <CProperty("AMA", _
    "", "Indicator", _
    "14, 14, 14", "", _
    "C", CProperty.enuLongsShorts.Short)> _
    <COTLanguageFunctions()> _
    Public Function MovingAverageAdaptive(ByVal afData() As Single, _
                            ByVal nFastPeriods As Integer, _
                            ByVal nSlowPeriods As Integer, _
                            ByVal nEffPeriods As Integer) As Single()

        Dim sStack As String = String.Empty
        Try
            Dim aMAA() As Single
            Dim nFirstValidBar As Integer
            Dim nTotalDataPoints As Integer

            nFirstValidBar = 0
            ' The bar count comes from the close series alone.
            nTotalDataPoints = afData.Length

            ' nFastPeriods, nSlowPeriods and nEffPeriods are forwarded without range checks, so
            ' any validation is left to the indicator routine.
            If moIndicators.indMovingAverageAdaptive _
                (nFirstValidBar, nTotalDataPoints, afData, nFastPeriods, _
                nSlowPeriods, nEffPeriods, aMAA) = True Then
                ' A False result from CleanData still returns aMAA, with the failure flag set.
                If CIndicatorLib.CleanData(aMAA) = False Then
                    Call _SetVBAFailure(True)
                End If
            Else
                Call _SetVBAFailure(True)
                ' This keeps the result the same length as the input, as the other indicators do
                ' on failure.
                ReDim aMAA(afData.Length - 1)
            End If

            Return aMAA
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Function


    ''' <summary>
    ''' Returns the Lower Moving Average Envelope to define the lower boundary of trading ranges.
    ''' </summary>
    ''' <param name="nPeriods">Specifies the time frame for the moving average</param>
    ''' <param name="nOffset">Specifies the number of periods to use to offset the envelope percentages</param>
    ''' <param name="fPctAbove">Specifies the envelope percentage above the average price</param>
    ''' <param name="fPctBelow">Specifies the envelope percentage below the average price</param>
    ''' <returns>The Moving Average Envelope data</returns>
    ''' <remarks></remarks>
    <CProperty("ENV_LOWER", _
    "", "Indicator", _
    "9,1,1,0", "", _
    "H,L", CProperty.enuLongsShorts.Both)> _
    <COTLanguageFunctions()> _
    Public Function MovingAverageEnvelopeLower(ByVal nPeriods As Integer, _
                            ByVal nOffset As Integer, _
                            ByVal fPctAbove As Single, _
                            ByVal fPctBelow As Single) As Single()

        Dim sStack As String = String.Empty
        Try

            ' Both highs and lows of the active symbol are needed because the envelope routine
            ' takes the two series together.
            Return MovingAverageEnvelopeLower(SymbolData.ArrHigh(), SymbolData.ArrLow(), nPeriods, nOffset, fPctAbove, fPctBelow)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function


    ''' <summary>
    ''' Returns the Lower Moving Average Envelope to define the lower boundary of trading ranges.
    ''' </summary>
    ''' <param name="afHigh">Specifies the array of High values</param>
    ''' <param name="afLow">Specifies the array of Low values</param>
    ''' <param name="nPeriods">Specifies the time frame for the moving average</param>
    ''' <param name="nOffset">Specifies the number of periods to use to offset the envelope percentages</param>
    ''' <param name="fPctAbove">Specifies the envelope percentage above the average price</param>
    ''' <param name="fPctBelow">Specifies the envelope percentage below the average price</param>
    ''' <returns>The Moving Average Envelope data</returns>
    ''' <remarks>
    '''          <para>Moving average envelopes are envelopes based on a fixed percent set above and below the 
    '''          moving average. Moving average envelopes are popular mechanical indicators for trading range 
    '''          identification. One example of envelope use is trading divergences from the overbought/oversold 
    '''          bands of the envelope.</para>
    ''' </remarks>
    <CProperty("ENV_LOWER", _
    "", "Indicator", _
    "9,1,1,0", "", _
    "H,L", CProperty.enuLongsShorts.Both)> _
    <COTLanguageFunctions()> _
    Public Function MovingAverageEnvelopeLower(ByVal afHigh() As Single, _
                            ByVal afLow() As Single, _
                            ByVal nPeriods As Integer, _
                            ByVal nOffset As Integer, _
                            ByVal fPctAbove As Single, _
                            ByVal fPctBelow As Single) As Single()
        Dim sStack As String = String.Empty
        Try

        ' One routine call produces both bands, and this overload keeps only the lower one. A
        ' script that asks for both the upper and the lower envelope runs the calculation twice.
        Dim aMAUpper(), aMALower() As Single
        Dim nFirstValidBar, nTotalDataPoints As Integer

        nFirstValidBar = 0
        ' afLow is expected to be at least as long as afHigh, since only the length of afHigh is
        ' passed.
        nTotalDataPoints = afHigh.Length

        If moIndicators.indMovingAverageEnvelope(nFirstValidBar, nTotalDataPoints, _
                afHigh, afLow, nPeriods, nOffset, fPctAbove, fPctBelow, aMAUpper, aMALower) = True Then
            ' Only the returned band goes through CleanData. aMAUpper is discarded, and its state
            ' never affects the failure flag.
            If CIndicatorLib.CleanData(aMALower) = False Then
                Call _SetVBAFailure(True)
            End If
        Else
            Call _SetVBAFailure(True)
            ' The placeholder is sized from afHigh, the same length used for the calculation.
            ReDim aMALower(afHigh.Length - 1)
        End If

        Return aMALower
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Function


    ''' <summary>
    ''' Returns the Upper Moving Average Envelope to define the upper boundary of trading ranges.
    ''' </summary>
    ''' <param name="nPeriods">Specifies the time frame for the moving average</param>
    ''' <param name="nOffset">Specifies the number of periods to use to offset the envelope percentages</param>
    ''' <param name="fPctAbove">Specifies the envelope percentage above the average price</param>
    ''' <param name="fPctBelow">Specifies the envelope percentage below the average price</param>
    ''' <returns>The Moving Average Envelope data</returns>
    ''' <remarks></remarks>
    <CProperty("ENV_UPPER", _
    "", "Indicator", _
    "9,1,1,0", "", _
    "H,L", CProperty.enuLongsShorts.Long)> _
    <COTLanguageFunctions()> _
    Public Function MovingAverageEnvelopeUpper(ByVal nPeriods As Integer, _
                            ByVal nOffset As Integer, _
                            ByVal fPctAbove As Single, _
                            ByVal fPctBelow As Single) As Single()

        Dim sStack As String = String.Empty
        Try

            ' Same inputs as the lower envelope. Only the selected band differs.
            Return MovingAverageEnvelopeUpper(SymbolData.ArrHigh(), SymbolData.ArrLow(), nPeriods, nOffset, fPctAbove, fPctBelow)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function


    ''' <summary>
    ''' Returns the Upper Moving Average Envelope to define the upper boundary of trading ranges.
    ''' </summary>
    ''' <param name="afHigh">Specifies the array of High values</param>
    ''' <param name="afLow">Specifies the array of Low values</param>
    ''' <param name="nPeriods">Specifies the time frame for the moving average</param>
    ''' <param name="nOffset">Specifies the number of periods to use to offset the envelope percentages</param>
    ''' <param name="fPctAbove">Specifies the envelope percentage above the average price</param>
    ''' <param name="fPctBelow">Specifies the envelope percentage below the average price</param>
    ''' <returns>The Moving Average Envelope data</returns>
    ''' <remarks></remarks>
    <CProperty("ENV_UPPER", _
    "", "Indicator", _
    "9,1,1,0", "", _
    "H,L", CProperty.enuLongsShorts.Long)> _
    <COTLanguageFunctions()> _
    Public Function MovingAverageEnvelopeUpper(ByVal afHigh() As Single, _
                            ByVal afLow() As Single, _
                            ByVal nPeriods As Integer, _
                            ByVal nOffset As Integer, _
                            ByVal fPctAbove As Single, _
                            ByVal fPctBelow As Single) As Single()
        Dim sStack As String = String.Empty
        Try

        ' As in the lower envelope, both bands are computed and only one is kept.
        Dim aMAUpper(), aMALower() As Single
        Dim nFirstValidBar, nTotalDataPoints As Integer

        nFirstValidBar = 0
        nTotalDataPoints = afHigh.Length

        If moIndicators.indMovingAverageEnvelope(nFirstValidBar, nTotalDataPoints, _
                afHigh, afLow, nPeriods, nOffset, fPctAbove, fPctBelow, aMAUpper, aMALower) = True Then
            ' Only aMAUpper is cleaned and checked here, and aMALower is discarded.
            If CIndicatorLib.CleanData(aMAUpper) = False Then
                Call _SetVBAFailure(True)
            End If
        Else
            Call _SetVBAFailure(True)
            ' The zeroed placeholder has the length of afHigh.
            ReDim aMAUpper(afHigh.Length - 1)
        End If

        Return aMAUpper
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the smoothing of data into an average to filter out noise.
    ''' </summary>
    ''' <param name="nPeriods">Specifies the time frame for the average</param>
    ''' <returns>The Exponential Moving Average data</returns>
    ''' <remarks></remarks>
    <CProperty("EMA", _
        "VTIndi70.CExpMovAvg", "Indicator", _
        "", "", _
        "C", CProperty.enuLongsShorts.Short)> _
        <COTLanguageFunctions()> _
        Public Function MovingAverageExponential(ByVal nPeriods As Integer) As Single()

        Dim sStack As String = String.Empty
        Try

            Return MovingAverageExponential(SymbolData.ArrClose(), nPeriods)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the smoothing of data into an average to filter out noise.
    ''' </summary>
    ''' <param name="afData">Specifies the array of close values to use in the calculation</param>
    ''' <param name="nPeriods">Specifies the time frame for the average</param>
    ''' <returns>The Exponential Moving Average data</returns>
    ''' <remarks></remarks>
    <CProperty("EMA", _
        "VTIndi70.CExpMovAvg", "Indicator", _
        "", "", _
        "C", CProperty.enuLongsShorts.Short)> _
        <COTLanguageFunctions()> _
        Public Function MovingAverageExponential(ByVal afData() As Single, _
                            ByVal nPeriods As Integer) As Single()
        Dim sStack As String = String.Empty
        Try

        Dim aEMA() As Single
        Dim nFirstValidBar, nTotalDataPoints As Integer

        nFirstValidBar = 0
        ' The bar count comes from afData, so the result length matches the input.
        nTotalDataPoints = afData.Length

        ' This follows the same pattern as the other averages: a False return means no usable
        ' output.
        If moIndicators.indExpMovAvg(nFirstValidBar, nTotalDataPoints, afData, nPeriods, aEMA) = True Then
            If CIndicatorLib.CleanData(aEMA) = False Then
                Call _SetVBAFailure(True)
            End If
        Else
            Call _SetVBAFailure(True)
            ' On failure, this gives zeros rather than Nothing, so a script can still index every
            ' bar.
            ReDim aEMA(afData.Length - 1)
        End If

        Return aEMA
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function


    ''' <summary>
    ''' Returns the average price of a commodity over a specific number of periods.
    ''' </summary>
    ''' <param name="nPeriods">Specifies the time frame for the average</param>
    ''' <returns>The Simple Moving Average data</returns>
    ''' <remarks></remarks>
    <CProperty("SMA", _
        "VTIndi70.CSimpleMovAvg", "Indicator", _
        "", "", _
        "C", CProperty.enuLongsShorts.Short)> _
        <COTLanguageFunctions()> _
        Public Function MovingAverageSimple(ByVal nPeriods As Integer) As Single()
        Dim sStack As String = String.Empty
        Try

            Return MovingAverageSimple(SymbolData.ArrClose(), nPeriods)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function


    ''' <summary>
    ''' Returns the average price of a commodity over a specific number of periods.
    ''' </summary>
    ''' <param name="afData">Specifies the array of close values to use in the calculation</param>
    ''' <param name="nPeriods">Specifies the time frame for the average</param>
    ''' <returns>The Simple Moving Average data</returns>
    ''' <remarks></remarks>
    <CProperty("SMA", _
        "VTIndi70.CSimpleMovAvg", "Indicator", _
        "", "", _
        "C", CProperty.enuLongsShorts.Short)> _
        <COTLanguageFunctions()> _
        Public Function MovingAverageSimple(ByVal afData() As Single, _
                            ByVal nPeriods As Integer) As Single()
        Dim sStack As String = String.Empty
        Try

        Dim aSMA() As Single
        Dim nFirstValidBar, nTotalDataPoints As Integer

        nFirstValidBar = 0
        nTotalDataPoints = afData.Length

        ' A True result is required before aSMA is used at all.
        If moIndicators.indSimpleMovAvg(nFirstValidBar, nTotalDataPoints, afData, nPeriods, aSMA) = True Then
            ' A failed clean still returns aSMA, with the flag raised.
            If CIndicatorLib.CleanData(aSMA) = False Then
                Call _SetVBAFailure(True)
            End If
        Else
            Call _SetVBAFailure(True)
            ' The placeholder has the same length as afData. An empty input gives an empty array.
            ReDim aSMA(afData.Length - 1)
        End If

        Return aSMA
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns a double smoothed moving average. Some say that continuously adding periods to the 
    ''' simple moving average causes a 'fat tail array' of the older data.  This type of moving average 
    ''' fattens the tail in the center of the data and effectively removes the largest high and the lowest
    ''' low value by using two different periods of a simple moving average to generate the 'fattening'.
    ''' </summary>
    ''' <param name="nPeriods">Specifies the time frame for the average</param>
    ''' <returns>The Triangular Moving Average data</returns>
    ''' <remarks></remarks>
    <CProperty("TMA", _
        "VTIndi70.CTriangularMovingAverage", "Indicator", _
        "", "", _
        "C", CProperty.enuLongsShorts.Short)> _
        <COTLanguageFunctions()> _
        Public Function MovingAverageTriangular(ByVal nPeriods As Integer) As Single()
        Dim sStack As String = String.Empty
        Try

            Return MovingAverageTriangular(SymbolData.ArrClose(), nPeriods)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function


    ''' <summary>
    ''' Returns a double smoothed moving average. Some say that continuously adding periods to the 
    ''' simple moving average causes a 'fat tail array' of the older data.  This type of moving average 
    ''' fattens the tail in the center of the data and effectively removes the largest high and the lowest
    ''' low value by using two different periods of a simple moving average to generate the 'fattening'.
    ''' </summary>
    ''' <param name="afData">Specifies the array of close values to use in the calculation</param>
    ''' <param name="nPeriods">Specifies the time frame for the average</param>
    ''' <returns>The Triangular Moving Average data</returns>
    ''' <remarks></remarks>
    <CProperty("TMA", _
        "VTIndi70.CTriangularMovingAverage", "Indicator", _
        "", "", _
        "C", CProperty.enuLongsShorts.Short)> _
        <COTLanguageFunctions()> _
        Public Function MovingAverageTriangular(ByVal afData() As Single, _
                            ByVal nPeriods As Integer) As Single()
        Dim sStack As String = String.Empty
        Try

        Dim aTMA() As Single
        Dim nFirstValidBar, nTotalDataPoints As Integer

        nFirstValidBar = 0
        nTotalDataPoints = afData.Length

        ' nPeriods is forwarded without range checks, so the routine's own result decides success.
        If moIndicators.indTriangularMovingAverage(nFirstValidBar, nTotalDataPoints, afData, nPeriods, aTMA) = True Then
            If CIndicatorLib.CleanData(aTMA) = False Then
                Call _SetVBAFailure(True)
            End If
        Else
            Call _SetVBAFailure(True)
            ' This keeps the failure output the same shape as the success output.
            ReDim aTMA(afData.Length - 1)
        End If

        Return aTMA
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function


    ''' <summary>
    ''' Returns a moving average that multiplies each of the periods by a weighting factor.
    ''' </summary>
    ''' <param name="nPeriods">Specifies the time frame for the average</param>
    ''' <returns>The Weighted Moving Average data</returns>
    ''' <remarks></remarks>
    <CProperty("WMA", _
        "VTIndi70.CWeightedMovAvg", "Indicator", _
        "", "", _
        "C", CProperty.enuLongsShorts.Short)> _
        <COTLanguageFunctions()> _
        Public Function MovingAverageWeighted(ByVal nPeriods As Integer) As Single()
        Dim sStack As String = String.Empty
        Try

            Return MovingAverageWeighted(SymbolData.ArrClose(), nPeriods)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns a moving average that multiplies each of the periods by a weighting factor.
    ''' </summary>
    ''' <param name="afData">Specifies the array of close values to use in the calculation</param>
    ''' <param name="nPeriods">Specifies the time frame for the average</param>
    ''' <returns>The Weighted Moving Average data</returns>
    ''' <remarks></remarks>
    <CProperty("WMA", _
        "VTIndi70.CWeightedMovAvg", "Indicator", _
        "", "", _
        "C", CProperty.enuLongsShorts.Short)> _
        <COTLanguageFunctions()> _
        Public Function MovingAverageWeighted(ByVal afData() As Single, _
                            ByVal nPeriods As Integer) As Single()

        Dim sStack As String = String.Empty
        Try

        Dim aWMA() As Single
        Dim nFirstValidBar, nTotalDataPoints As Integer

        nFirstValidBar = 0
        nTotalDataPoints = afData.Length

        ' The weighted average uses the same success, clean and fallback sequence as the other
        ' averages.
        If moIndicators.indWeightedMovAvg(nFirstValidBar, nTotalDataPoints, afData, nPeriods, aWMA) = True Then
            If CIndicatorLib.CleanData(aWMA) = False Then
                Call _SetVBAFailure(True)
            End If
        Else
            Call _SetVBAFailure(True)
            ' The zeroed array keeps the output length equal to the input length.
            ReDim aWMA(afData.Length - 1)
        End If
        Return aWMA
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function


    ''' <summary>
    ''' Returns a zero-lag exponential moving average that attempts to eliminate the lag generated by the exponential formula.
    ''' </summary>
    ''' <param name="nPeriods">Specifies the time frame for the average</param>
    ''' <returns>The Zero Lag Exponential Moving Average data</returns>
    ''' <remarks></remarks>
    <CProperty("ZMA", _
    "VTIndi70.CZeroLagExpMovAvg", "Indicator", _
    "", "", _
    "C", CProperty.enuLongsShorts.Short)> _
    <COTLanguageFunctions()> _
    Public Function MovingAverageZeroLagExponential(ByVal nPeriods As Integer) As Single()
        Dim sStack As String = String.Empty
        Try

            Return MovingAverageZeroLagExponential(SymbolData.ArrClose(), nPeriods)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns a zero-lag exponential moving average that attempts to eliminate the lag generated by the exponential formula.
    ''' </summary>
    ''' <param name="afData">Specifies the array of close values to use in the calculation</param>
    ''' <param name="nPeriods">Specifies the time frame for the average</param>
    ''' <returns>The Zero Lag Exponential Moving Average data</returns>
    ''' <remarks></remarks>
    <CProperty("ZMA", _
    "VTIndi70.CZeroLagExpMovAvg", "Indicator", _
    "", "", _
    "C", CProperty.enuLongsShorts.Short)> _
    <COTLanguageFunctions()> _
    Public Function MovingAverageZeroLagExponential(ByVal afData() As Single, _
                        ByVal nPeriods As Integer) As Single()

        Dim sStack As String = String.Empty
        Try

            Dim aZMA() As Single
            Dim nFirstValidBar, nTotalDataPoints As Integer

            nFirstValidBar = 0
            nTotalDataPoints = afData.Length

            ' The zero-lag average is computed over all of afData, starting from the first bar.
            If moIndicators.indZeroLagExponentialMovingAverage(nFirstValidBar, nTotalDataPoints, afData, nPeriods, aZMA) = True Then
                If CIndicatorLib.CleanData(aZMA) = False Then
                    Call _SetVBAFailure(True)
                End If
            Else
                Call _SetVBAFailure(True)
                ' The placeholder has the same length as afData.
                ReDim aZMA(afData.Length - 1)
            End If

            Return aZMA
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function


    ''' <summary>
    ''' Used during periods of stable volume and reflects possible buying by savvy investors/traders.
    ''' </summary>
    ''' <returns>The Negative Volume Index data</returns>
    ''' <remarks></remarks>
    <CProperty("NVI", _
        "VTIndi70.CNegVolIndex", "Indicator", _
        "", "", _
        "C,V", CProperty.enuLongsShorts.Short)> _
        <COTLanguageFunctions()> _
        Public Function NegativeVolumeIndex() As Single()
        Dim sStack As String = String.Empty
        Try

            ' Passes the active symbol's closes and volumes, in that order, to the array overload.
            Return NegativeVolumeIndex(SymbolData.ArrClose(), SymbolData.ArrVolume())
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)
            ' As in the other wrappers: this is logged, and then Nothing is returned.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function

End Module
