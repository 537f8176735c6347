Option Strict Off
Option Explicit On

''' <summary>
''' The routines of the library from indBollingerBands on. As in the other part, a routine reads
''' the slice of records from lStartRec (lNumRec records, or to lEndRec where the routine takes
''' that) and writes its outputs at the same record numbers, ReDimming an output that is too short
''' and keeping its values outside the slice. A window reaches no further back than lStartRec:
''' before a full period it covers the records there are. A routine returns False when an input is
''' missing, the slice is empty or a period is below 1.
''' </summary>
Partial Public Class CIndicatorLib

    ''' <summary>
    ''' Bollinger bands: afDest1 the upper band, afDest3 the simple moving average, afDest4 the
    ''' lower band, fDeviations (population) standard deviations of lPeriods closes from it;
    ''' afDest2 is %b, where the close lies between the bands (0 at the lower, 1 at the upper).
    ''' </summary>
    Public Overrides Function indBollingerBands(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal fDeviations As Single, ByRef afDest1() As Single, ByRef afDest2() As Single, ByRef afDest3() As Single, ByRef afDest4() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lNumRec, afClose)
            Dim afMid() As Single = Nothing
            Dim fWidth As Single

            If lEnd < lStartRec OrElse lPeriods < 1 Then Return False
            SMA(afClose, lStartRec, lEnd, lPeriods, afMid)
            FitOutput(afDest1, lEnd)
            FitOutput(afDest2, lEnd)
            FitOutput(afDest3, lEnd)
            FitOutput(afDest4, lEnd)
            For j As Integer = lStartRec To lEnd
                fWidth = fDeviations * StdDev(afClose, Math.Max(lStartRec, j - lPeriods + 1), j)
                afDest1(j) = afMid(j) + fWidth
                afDest3(j) = afMid(j)
                afDest4(j) = afMid(j) - fWidth
                afDest2(j) = If(fWidth > 0, (afClose(j) - afDest4(j)) / (2 * fWidth), 0.5F)
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The choppiness index, 0 to 100: 100 log10(sum of the true ranges / (highest high - lowest
    ''' low)) / log10(n) over the n = lPeriods records; 50 where it is not defined (one record, or no
    ''' range).
    ''' </summary>
    Public Overrides Function indChoppiness(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afChoppiness() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow, afClose)
            Dim lFrom As Integer
            Dim dSumTR As Double
            Dim dRange As Double

            If lEnd < lStartRec OrElse lPeriods < 1 Then Return False
            FitOutput(afChoppiness, lEnd)
            For j As Integer = lStartRec To lEnd
                lFrom = Math.Max(lStartRec, j - lPeriods + 1)
                dSumTR = 0
                For k As Integer = lFrom To j
                    dSumTR = dSumTR + TrueRange(afHigh, afLow, afClose, k)
                Next k
                dRange = Highest(afHigh, lFrom, j) - Lowest(afLow, lFrom, j)
                If j > lFrom AndAlso dRange > 0 AndAlso dSumTR > 0 Then
                    afChoppiness(j) = CSng(100 * Math.Log10(dSumTR / dRange) / Math.Log10(j - lFrom + 1))
                Else
                    afChoppiness(j) = 50
                End If
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' How the target did against the reference over lPeriods records: enuUnitPrice the ratio of
    ''' their growth (target close / close lPeriods before, divided by the same of the reference; 1
    ''' is level), enuUnitReturn (and any other unit) the target's percent return less the
    ''' reference's. 0 while there is no close lPeriods before.
    ''' </summary>
    Public Overrides Function indRelativeStrength(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByVal nUnitType As enuUnitType, ByRef afTargetClose() As Single, ByRef afReferenceClose() As Single, ByRef afRelativeStrength() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lNumRec, afTargetClose, afReferenceClose)
            Dim lFrom As Integer
            Dim dTarget As Double
            Dim dReference As Double

            If lEnd < lStartRec OrElse lPeriods < 1 Then Return False
            FitOutput(afRelativeStrength, lEnd)
            For j As Integer = lStartRec To lEnd
                lFrom = j - lPeriods
                If lFrom < lStartRec Then
                    afRelativeStrength(j) = 0
                    Continue For
                End If
                dTarget = If(afTargetClose(lFrom) <> 0, afTargetClose(j) / afTargetClose(lFrom), 0)
                dReference = If(afReferenceClose(lFrom) <> 0, afReferenceClose(j) / afReferenceClose(lFrom), 0)
                If nUnitType = enuUnitType.enuUnitPrice Then
                    afRelativeStrength(j) = CSng(If(dReference <> 0, dTarget / dReference, 0))
                Else
                    afRelativeStrength(j) = CSng(100 * (dTarget - dReference))
                End If
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The average of all the closes from lStartRec to the record.
    ''' </summary>
    Public Overrides Function indRunningAveragePrice(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afRunAvgPrice() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lNumRec, afClose)
            Dim dSum As Double

            If lEnd < lStartRec Then Return False
            FitOutput(afRunAvgPrice, lEnd)
            For j As Integer = lStartRec To lEnd
                dSum = dSum + afClose(j)
                afRunAvgPrice(j) = CSng(dSum / (j - lStartRec + 1))
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Standard error bands: the middle band is the lLRPeriods linear regression end point averaged
    ''' over lSmoothingPeriods, the bands two standard errors of the regression (averaged the same
    ''' way) above and below it; all three are moved lOffSet records on.
    ''' </summary>
    Public Overrides Function indStandardErrorBands(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lLRPeriods As Integer, ByVal lSmoothingPeriods As Integer, ByVal lOffSet As Integer, ByRef afLower() As Single, ByRef afMid() As Single, ByRef afUpper() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lNumRec, afPrice)
            Dim afEndPoint() As Single = Nothing
            Dim afSlope() As Single = Nothing
            Dim afForecast() As Single = Nothing
            Dim afStdErr() As Single = Nothing
            Dim afMidBand() As Single = Nothing
            Dim afError() As Single = Nothing

            If lEnd < lStartRec OrElse lLRPeriods < 1 OrElse lSmoothingPeriods < 1 Then Return False
            RegressionSeries(afPrice, lStartRec, lEnd, lLRPeriods, afEndPoint, afSlope, afForecast, afStdErr)
            SMA(afEndPoint, lStartRec, lEnd, lSmoothingPeriods, afMidBand)
            SMA(afStdErr, lStartRec, lEnd, lSmoothingPeriods, afError)
            Dim afLowerBand(lEnd) As Single
            Dim afUpperBand(lEnd) As Single
            For j As Integer = lStartRec To lEnd
                afLowerBand(j) = afMidBand(j) - 2 * afError(j)
                afUpperBand(j) = afMidBand(j) + 2 * afError(j)
            Next j
            ShiftSeries(afLowerBand, lStartRec, lEnd, lOffSet, afLower)
            ShiftSeries(afMidBand, lStartRec, lEnd, lOffSet, afMid)
            ShiftSeries(afUpperBand, lStartRec, lEnd, lOffSet, afUpper)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The end point of the least-squares line through the last lPeriods values, record by record.
    ''' </summary>
    Public Overrides Function indLinearRegressionCurve(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByRef afLinRegCurve() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lNumRec, afData)
            Dim afEndPoint() As Single = Nothing
            Dim afSlope() As Single = Nothing
            Dim afForecast() As Single = Nothing
            Dim afStdErr() As Single = Nothing

            If lEnd < lStartRec OrElse lPeriods < 1 Then Return False
            RegressionSeries(afData, lStartRec, lEnd, lPeriods, afEndPoint, afSlope, afForecast, afStdErr)
            ShiftSeries(afEndPoint, lStartRec, lEnd, 0, afLinRegCurve)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The one least-squares line through the last lPeriods values of the slice, drawn over those
    ''' records; the records before it get 0.
    ''' </summary>
    Public Overrides Function indLinearRegressionLine(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByRef afLinRegCurve() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lNumRec, afData)
            Dim lFrom As Integer
            Dim dSlope As Double
            Dim dIntercept As Double

            If lEnd < lStartRec OrElse lPeriods < 1 Then Return False
            lFrom = Math.Max(lStartRec, lEnd - lPeriods + 1)
            LinearFit(afData, Nothing, lFrom, lEnd, dSlope, dIntercept)
            FitOutput(afLinRegCurve, lEnd)
            For j As Integer = lStartRec To lEnd
                afLinRegCurve(j) = If(j < lFrom, 0, CSng(dIntercept + dSlope * (j - lFrom)))
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The simple moving average over lMAPeriods of the lPeriods linear regression end point.
    ''' </summary>
    Public Overrides Function indLinearRegressionMovingAverage(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByVal lMAPeriods As Integer, ByRef afLinRegMA() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lNumRec, afData)
            Dim afEndPoint() As Single = Nothing
            Dim afSlope() As Single = Nothing
            Dim afForecast() As Single = Nothing
            Dim afStdErr() As Single = Nothing

            If lEnd < lStartRec OrElse lPeriods < 1 OrElse lMAPeriods < 1 Then Return False
            RegressionSeries(afData, lStartRec, lEnd, lPeriods, afEndPoint, afSlope, afForecast, afStdErr)
            SMA(afEndPoint, lStartRec, lEnd, lMAPeriods, afLinRegMA)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The histogram of the lPeriods regression slope, as MACD is of the price: its exponential
    ''' average over lMAPeriods1 less that over lMAPeriods2.
    ''' </summary>
    Public Overrides Function indLinearRegressionSlopeHistogram(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByVal lMAPeriods1 As Integer, ByVal lMAPeriods2 As Integer, ByRef afLinRegSlopeHist() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lNumRec, afData)
            Dim afEndPoint() As Single = Nothing
            Dim afSlope() As Single = Nothing
            Dim afForecast() As Single = Nothing
            Dim afStdErr() As Single = Nothing
            Dim afFast() As Single = Nothing
            Dim afSlow() As Single = Nothing

            If lEnd < lStartRec OrElse lPeriods < 1 OrElse lMAPeriods1 < 1 OrElse lMAPeriods2 < 1 Then Return False
            RegressionSeries(afData, lStartRec, lEnd, lPeriods, afEndPoint, afSlope, afForecast, afStdErr)
            EMA(afSlope, lStartRec, lEnd, lMAPeriods1, afFast)
            EMA(afSlope, lStartRec, lEnd, lMAPeriods2, afSlow)
            FitOutput(afLinRegSlopeHist, lEnd)
            For j As Integer = lStartRec To lEnd
                afLinRegSlopeHist(j) = afFast(j) - afSlow(j)
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Wilder's commodity selection index: ADXR * ATR (both over lPeriods) * (dPriceFactor, the
    ''' value of a point, / the square root of dMargin) / (150 + fCommission) * 100. Needs a margin.
    ''' </summary>
    Public Overrides Function indCommoditySelectionIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal dMargin As Double, ByVal dPriceFactor As Double, ByVal lPeriods As Integer, ByVal fCommission As Single, ByRef afCommSelIndex() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow, afClose)
            Dim afADX() As Single = Nothing
            Dim afADXR() As Single = Nothing
            Dim afPlusDI() As Single = Nothing
            Dim afMinusDI() As Single = Nothing
            Dim afATR() As Single
            Dim dFactor As Double

            If lEnd < lStartRec OrElse lPeriods < 1 OrElse dMargin <= 0 Then Return False
            If Not indADX(lStartRec, lEnd - lStartRec + 1, afHigh, afLow, afClose, lPeriods, afADX, afADXR, afPlusDI, afMinusDI) Then Return False
            afATR = AverageTrueRange(afHigh, afLow, afClose, lStartRec, lEnd, lPeriods)
            dFactor = dPriceFactor / Math.Sqrt(dMargin) / (150 + fCommission) * 100
            FitOutput(afCommSelIndex, lEnd)
            For j As Integer = lStartRec To lEnd
                afCommSelIndex(j) = CSng(afADXR(j) * afATR(j) * dFactor)
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Donchian channels: the highest high and the lowest low of lPeriods records, moved lOffset
    ''' records on (1 gives the channel of the records before).
    ''' </summary>
    Public Overrides Function indDonchianChannels(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lPeriods As Integer, ByVal lOffset As Integer, ByRef afHighResult() As Single, ByRef afLowResult() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow)
            Dim lFrom As Integer

            If lEnd < lStartRec OrElse lPeriods < 1 Then Return False
            Dim afUpper(lEnd) As Single
            Dim afLower(lEnd) As Single
            For j As Integer = lStartRec To lEnd
                lFrom = Math.Max(lStartRec, j - lPeriods + 1)
                afUpper(j) = Highest(afHigh, lFrom, j)
                afLower(j) = Lowest(afLow, lFrom, j)
            Next j
            ShiftSeries(afUpper, lStartRec, lEnd, lOffset, afHighResult)
            ShiftSeries(afLower, lStartRec, lEnd, lOffset, afLowResult)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Dorsey's inertia: the linear regression end point over lMovAvgPeriods of the relative
    ''' volatility index (the mean of indRelativeVolatilityIndex of the highs and of the lows,
    ''' lStdDevs records of standard deviation smoothed over lRVIPeriods).
    ''' </summary>
    Public Overrides Function indInertia(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lRVIPeriods As Integer, ByVal lStdDevs As Integer, ByVal lMovAvgPeriods As Integer, ByRef afInertia() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow)
            Dim afRVIHigh() As Single = Nothing
            Dim afRVILow() As Single = Nothing
            Dim afEndPoint() As Single = Nothing
            Dim afSlope() As Single = Nothing
            Dim afForecast() As Single = Nothing
            Dim afStdErr() As Single = Nothing

            If lEnd < lStartRec OrElse lRVIPeriods < 1 OrElse lStdDevs < 1 OrElse lMovAvgPeriods < 1 Then Return False
            If Not indRelativeVolatilityIndex(lStartRec, lEnd - lStartRec + 1, afHigh, lRVIPeriods, lStdDevs, afRVIHigh) Then Return False
            If Not indRelativeVolatilityIndex(lStartRec, lEnd - lStartRec + 1, afLow, lRVIPeriods, lStdDevs, afRVILow) Then Return False
            For j As Integer = lStartRec To lEnd
                afRVIHigh(j) = (afRVIHigh(j) + afRVILow(j)) / 2
            Next j
            RegressionSeries(afRVIHigh, lStartRec, lEnd, lMovAvgPeriods, afEndPoint, afSlope, afForecast, afStdErr)
            ShiftSeries(afEndPoint, lStartRec, lEnd, 0, afInertia)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Bill Williams' market facilitation index: (high - low) / volume; 0 without volume.
    ''' </summary>
    Public Overrides Function indMarketFacilitationIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afVolume() As Single, ByRef afMarketFacIndex() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow, afVolume)

            If lEnd < lStartRec Then Return False
            FitOutput(afMarketFacIndex, lEnd)
            For j As Integer = lStartRec To lEnd
                afMarketFacIndex(j) = If(afVolume(j) <> 0, (afHigh(j) - afLow(j)) / afVolume(j), 0)
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Dorsey's mass index: the sum over lMIPeriods of the lMAPeriods exponential average of the
    ''' range (high - low) divided by the same average of that average.
    ''' </summary>
    Public Overrides Function indMassIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lMAPeriods As Integer, ByVal lMIPeriods As Integer, ByRef afMassIndex() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow)
            Dim afSingle() As Single = Nothing
            Dim afDouble() As Single = Nothing

            If lEnd < lStartRec OrElse lMAPeriods < 1 OrElse lMIPeriods < 1 Then Return False
            Dim afRange(lEnd) As Single
            For j As Integer = lStartRec To lEnd
                afRange(j) = afHigh(j) - afLow(j)
            Next j
            EMA(afRange, lStartRec, lEnd, lMAPeriods, afSingle)
            EMA(afSingle, lStartRec, lEnd, lMAPeriods, afDouble)
            For j As Integer = lStartRec To lEnd
                afRange(j) = If(afDouble(j) <> 0, afSingle(j) / afDouble(j), 0)
            Next j
            MovingSum(afRange, lStartRec, lEnd, lMIPeriods, afMassIndex)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Kaufman's adaptive moving average: it moves toward the price by the square of a smoothing
    ''' between that of lSlowPeriods and that of lFastPeriods, set by the efficiency (net change /
    ''' sum of the changes) of the last lEffPeriods records. It starts at the first price.
    ''' </summary>
    Public Overrides Function indMovingAverageAdaptive(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lFastPeriods As Integer, ByVal lSlowPeriods As Integer, ByVal lEffPeriods As Integer, ByRef afMovAvgAdapt() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lNumRec, afPrice)
            Dim dFast As Double = 2 / (lFastPeriods + 1)
            Dim dSlow As Double = 2 / (lSlowPeriods + 1)
            Dim lFrom As Integer
            Dim dChanges As Double
            Dim dEfficiency As Double
            Dim dAverage As Double

            If lEnd < lStartRec OrElse lFastPeriods < 1 OrElse lSlowPeriods < 1 OrElse lEffPeriods < 1 Then Return False
            FitOutput(afMovAvgAdapt, lEnd)
            dAverage = afPrice(lStartRec)
            afMovAvgAdapt(lStartRec) = afPrice(lStartRec)
            For j As Integer = lStartRec + 1 To lEnd
                lFrom = Math.Max(lStartRec, j - lEffPeriods)
                dChanges = 0
                For k As Integer = lFrom + 1 To j
                    dChanges = dChanges + Math.Abs(afPrice(k) - afPrice(k - 1))
                Next k
                dEfficiency = If(dChanges > 0, Math.Abs(afPrice(j) - afPrice(lFrom)) / dChanges, 0)
                dAverage = dAverage + (dEfficiency * (dFast - dSlow) + dSlow) ^ 2 * (afPrice(j) - dAverage)
                afMovAvgAdapt(j) = CSng(dAverage)
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The moving average envelope: the lMAPeriods simple average of the highs fPctAbove percent
    ''' higher and that of the lows fPctBelow percent lower, moved lOffset records on.
    ''' </summary>
    Public Overrides Function indMovingAverageEnvelope(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lMAPeriods As Integer, ByVal lOffset As Integer, ByVal fPctAbove As Single, ByVal fPctBelow As Single, ByRef afEnvHigh() As Single, ByRef afEnvLow() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow)
            Dim afUpper() As Single = Nothing
            Dim afLower() As Single = Nothing

            If lEnd < lStartRec OrElse lMAPeriods < 1 Then Return False
            SMA(afHigh, lStartRec, lEnd, lMAPeriods, afUpper)
            SMA(afLow, lStartRec, lEnd, lMAPeriods, afLower)
            For j As Integer = lStartRec To lEnd
                afUpper(j) = afUpper(j) * (1 + fPctAbove / 100)
                afLower(j) = afLower(j) * (1 - fPctBelow / 100)
            Next j
            ShiftSeries(afUpper, lStartRec, lEnd, lOffset, afEnvHigh)
            ShiftSeries(afLower, lStartRec, lEnd, lOffset, afEnvLow)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The sum of the last lPeriods values.
    ''' </summary>
    Public Overrides Function indMovingSum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByRef afMovingSum() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lNumRec, afData)

            If lEnd < lStartRec OrElse lPeriods < 1 Then Return False
            MovingSum(afData, lStartRec, lEnd, lPeriods, afMovingSum)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Wilder's parabolic stop and reverse: the stop follows the extreme point by an acceleration
    ''' factor that starts at fSARStep and grows by it with each new extreme up to fSARMax; when the
    ''' price crosses the stop the position turns and the stop starts at the last extreme. The
    ''' first record, whose direction comes from the next close, holds its own low or high.
    ''' </summary>
    Public Overrides Function indParabolicSAR(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal fSARStep As Single, ByVal fSARMax As Single, ByRef afParabolicSAR() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow, afClose)
            Dim bLong As Boolean
            Dim fSAR As Single
            Dim fExtreme As Single
            Dim fFactor As Single

            If lEnd < lStartRec OrElse fSARStep <= 0 Then Return False
            FitOutput(afParabolicSAR, lEnd)
            bLong = lEnd = lStartRec OrElse afClose(lStartRec + 1) >= afClose(lStartRec)
            fSAR = If(bLong, afLow(lStartRec), afHigh(lStartRec))
            fExtreme = If(bLong, afHigh(lStartRec), afLow(lStartRec))
            fFactor = fSARStep
            afParabolicSAR(lStartRec) = fSAR
            For j As Integer = lStartRec + 1 To lEnd
                ' The stop for this record, from the one before.
                fSAR = fSAR + fFactor * (fExtreme - fSAR)
                If bLong Then
                    fSAR = Math.Min(fSAR, Math.Min(afLow(j - 1), afLow(Math.Max(lStartRec, j - 2))))
                Else
                    fSAR = Math.Max(fSAR, Math.Max(afHigh(j - 1), afHigh(Math.Max(lStartRec, j - 2))))
                End If
                If bLong AndAlso afLow(j) < fSAR Then
                    bLong = False
                    fSAR = Math.Max(fExtreme, afHigh(j))
                    fExtreme = afLow(j)
                    fFactor = fSARStep
                ElseIf Not bLong AndAlso afHigh(j) > fSAR Then
                    bLong = True
                    fSAR = Math.Min(fExtreme, afLow(j))
                    fExtreme = afHigh(j)
                    fFactor = fSARStep
                ElseIf bLong AndAlso afHigh(j) > fExtreme Then
                    fExtreme = afHigh(j)
                    fFactor = Math.Min(fFactor + fSARStep, fSARMax)
                ElseIf Not bLong AndAlso afLow(j) < fExtreme Then
                    fExtreme = afLow(j)
                    fFactor = Math.Min(fFactor + fSARStep, fSARMax)
                End If
                afParabolicSAR(j) = fSAR
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Poulos' random walk index: for each lookback n from lLBMin to lLBMax, (high - low n records
    ''' before) and (high n records before - low) in units of the average true range of n records
    ''' times the square root of n; the highest of each goes to afRWIHigh and afRWILow, and
    ''' afRWISum is the high index less the low one (above 0 while the rise dominates).
    ''' </summary>
    Public Overrides Function indRandomWalk(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lLBMin As Integer, ByVal lLBMax As Integer, ByRef afRWIHigh() As Single, ByRef afRWILow() As Single, ByRef afRWISum() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow, afClose)
            Dim dRange As Double
            Dim dHigh As Double
            Dim dLow As Double

            If lEnd < lStartRec OrElse lLBMin < 1 OrElse lLBMax < lLBMin Then Return False
            Dim adSumTR(lEnd) As Double
            For j As Integer = lStartRec To lEnd
                adSumTR(j) = If(j > lStartRec, adSumTR(j - 1), 0) + TrueRange(afHigh, afLow, afClose, j)
            Next j
            FitOutput(afRWIHigh, lEnd)
            FitOutput(afRWILow, lEnd)
            FitOutput(afRWISum, lEnd)
            For j As Integer = lStartRec To lEnd
                dHigh = 0
                dLow = 0
                For lBack As Integer = lLBMin To Math.Min(lLBMax, j - lStartRec)
                    dRange = (adSumTR(j) - adSumTR(j - lBack)) / lBack * Math.Sqrt(lBack)
                    If dRange > 0 Then
                        dHigh = Math.Max(dHigh, (afHigh(j) - afLow(j - lBack)) / dRange)
                        dLow = Math.Max(dLow, (afHigh(j - lBack) - afLow(j)) / dRange)
                    End If
                Next lBack
                afRWIHigh(j) = CSng(dHigh)
                afRWILow(j) = CSng(dLow)
                afRWISum(j) = CSng(dHigh - dLow)
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The true range of each record.
    ''' </summary>
    Public Overrides Function indTrueRange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afTrueRange() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow, afClose)

            If lEnd < lStartRec Then Return False
            FitOutput(afTrueRange, lEnd)
            For j As Integer = lStartRec To lEnd
                afTrueRange(j) = TrueRange(afHigh, afLow, afClose, j)
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Price envelopes (trading bands): the lPeriods simple average of the highs fPercent percent
    ''' higher and that of the lows fPercent percent lower.
    ''' </summary>
    Public Overrides Function indPriceEnvelopes(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lPeriods As Integer, ByVal fPercent As Single, ByRef afHighResult() As Single, ByRef afLowResult() As Single) As Boolean
        Return indMovingAverageEnvelope(lStartRec, lNumRec, afHigh, afLow, lPeriods, 0, fPercent, fPercent, afHighResult, afLowResult)
    End Function

    ''' <summary>
    ''' The range of each record, high - low.
    ''' </summary>
    Public Overrides Function indTradingRange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afTradingRange() As Single) As Boolean
        Return MapSeries(lStartRec, lStartRec + lNumRec - 1, afHigh, afLow, afTradingRange, Function(dHigh, dLow) dHigh - dLow)
    End Function

    ''' <summary>
    ''' The range of each record in percent of its close, 100 (high - low) / close; 0 without a
    ''' close.
    ''' </summary>
    Public Overrides Function indTradingRangeToClose(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afTradingRange() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow, afClose)

            If lEnd < lStartRec Then Return False
            FitOutput(afTradingRange, lEnd)
            For j As Integer = lStartRec To lEnd
                afTradingRange(j) = If(afClose(j) <> 0, 100 * (afHigh(j) - afLow(j)) / afClose(j), 0)
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The weighted close of each record, (high + low + 2 close) / 4.
    ''' </summary>
    Public Overrides Function indWeightedClose(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afWeightedClose() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow, afClose)

            If lEnd < lStartRec Then Return False
            FitOutput(afWeightedClose, lEnd)
            For j As Integer = lStartRec To lEnd
                afWeightedClose(j) = (afHigh(j) + afLow(j) + 2 * afClose(j)) / 4
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The levels between the last peak and the last valley up to each record (anPeaks and
    ''' anValleys mark them with a value other than 0): the peak's high, the valley's low, and 3/8,
    ''' 4/8 and 5/8 of the way up from the low. The records before both are known get 0.
    ''' </summary>
    Public Overrides Function indFibonacciRetracements(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef anPeaks() As Integer, ByRef anValleys() As Integer, ByRef afUpperLevel() As Single, ByRef afLowerLevel() As Single, ByRef afThreeEights() As Single, ByRef afFourEights() As Single, ByRef afFiveEights() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow)
            Dim lPeak As Integer = -1
            Dim lValley As Integer = -1
            Dim fUpper As Single
            Dim fLower As Single

            If lEnd < lStartRec OrElse anPeaks Is Nothing OrElse anValleys Is Nothing Then Return False
            FitOutput(afUpperLevel, lEnd)
            FitOutput(afLowerLevel, lEnd)
            FitOutput(afThreeEights, lEnd)
            FitOutput(afFourEights, lEnd)
            FitOutput(afFiveEights, lEnd)
            For j As Integer = lStartRec To lEnd
                If anPeaks(j) <> 0 Then lPeak = j
                If anValleys(j) <> 0 Then lValley = j
                fUpper = 0
                fLower = 0
                If lPeak >= 0 AndAlso lValley >= 0 Then
                    fUpper = afHigh(lPeak)
                    fLower = afLow(lValley)
                End If
                afUpperLevel(j) = fUpper
                afLowerLevel(j) = fLower
                afThreeEights(j) = fLower + (fUpper - fLower) * 3 / 8
                afFourEights(j) = fLower + (fUpper - fLower) * 4 / 8
                afFiveEights(j) = fLower + (fUpper - fLower) * 5 / 8
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The slope (change per record) and the end point of the least-squares line through the last
    ''' lPeriods closes.
    ''' </summary>
    Public Overrides Function indLinearRegressionSlope(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afClose() As Single, ByRef afSLope() As Single, ByRef afLinRegression() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lNumRec, afClose)
            Dim afEndPoint() As Single = Nothing
            Dim afSlopes() As Single = Nothing
            Dim afForecast() As Single = Nothing
            Dim afStdErr() As Single = Nothing

            If lEnd < lStartRec OrElse lPeriods < 1 Then Return False
            RegressionSeries(afClose, lStartRec, lEnd, lPeriods, afEndPoint, afSlopes, afForecast, afStdErr)
            ShiftSeries(afSlopes, lStartRec, lEnd, 0, afSLope)
            ShiftSeries(afEndPoint, lStartRec, lEnd, 0, afLinRegression)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Chaikin money flow, -1 to 1: the volume weighted by where the close lies in the range
    ''' ((close - low) - (high - close)) / (high - low), summed over lPeriods and divided by the
    ''' volume of those records.
    ''' </summary>
    Public Overrides Function indChaikinMoneyFlow(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVol() As Single, ByRef afChaikinMoney() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow, afClose, afVol)
            Dim dFlow As Double
            Dim dVolume As Double

            If lEnd < lStartRec OrElse lPeriods < 1 Then Return False
            Dim afFlow(lEnd) As Single
            For j As Integer = lStartRec To lEnd
                If afHigh(j) > afLow(j) Then afFlow(j) = ((afClose(j) - afLow(j)) - (afHigh(j) - afClose(j))) / (afHigh(j) - afLow(j)) * afVol(j)
            Next j
            FitOutput(afChaikinMoney, lEnd)
            For j As Integer = lStartRec To lEnd
                dFlow = dFlow + afFlow(j)
                dVolume = dVolume + afVol(j)
                If j - lPeriods >= lStartRec Then
                    dFlow = dFlow - afFlow(j - lPeriods)
                    dVolume = dVolume - afVol(j - lPeriods)
                End If
                afChaikinMoney(j) = CSng(If(dVolume <> 0, dFlow / dVolume, 0))
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Chande's momentum oscillator, -100 to 100: 100 (sum of the rises - sum of the falls) / (sum
    ''' of both) of the closes over the last lPeriods changes.
    ''' </summary>
    Public Overrides Function indChandeMomentumOscillator(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afClose() As Single, ByRef afChandeMomentumOscillator() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lEndRec - lStartRec + 1, afClose)
            Dim dUp As Double
            Dim dDown As Double
            Dim dChange As Double

            If lEnd < lStartRec OrElse lPeriods < 1 Then Return False
            FitOutput(afChandeMomentumOscillator, lEnd)
            For j As Integer = lStartRec To lEnd
                dUp = 0
                dDown = 0
                For k As Integer = Math.Max(lStartRec + 1, j - lPeriods + 1) To j
                    dChange = afClose(k) - afClose(k - 1)
                    If dChange > 0 Then dUp = dUp + dChange Else dDown = dDown - dChange
                Next k
                afChandeMomentumOscillator(j) = CSng(If(dUp + dDown > 0, 100 * (dUp - dDown) / (dUp + dDown), 0))
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Wilder's minus directional indicator, 0 to 100, over lPeriods (that of indADX).
    ''' </summary>
    Public Overrides Function indDirectionalIndexMinus(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afMinusDI() As Single) As Boolean
        Dim afADX() As Single = Nothing
        Dim afADXR() As Single = Nothing
        Dim afPlusDI() As Single = Nothing

        Return indADX(lStartRec, lEndRec - lStartRec + 1, afHigh, afLow, afClose, lPeriods, afADX, afADXR, afPlusDI, afMinusDI)
    End Function

    ''' <summary>
    ''' Wilder's plus directional indicator, 0 to 100, over lPeriods (that of indADX).
    ''' </summary>
    Public Overrides Function indDirectionalIndexPlus(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afPlusDI() As Single) As Boolean
        Dim afADX() As Single = Nothing
        Dim afADXR() As Single = Nothing
        Dim afMinusDI() As Single = Nothing

        Return indADX(lStartRec, lEndRec - lStartRec + 1, afHigh, afLow, afClose, lPeriods, afADX, afADXR, afPlusDI, afMinusDI)
    End Function

    ''' <summary>
    ''' Chande's forecast oscillator: how far, in percent of the close, the close lies from the
    ''' lPeriods1 time series forecast made for it the record before; afTrigger is its simple
    ''' average over lPeriods2. The first record, with no forecast, gets 0.
    ''' </summary>
    Public Overrides Function indForecastOscillator(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods1 As Integer, ByVal lPeriods2 As Integer, ByRef afClose() As Single, ByRef afForecastOscillator() As Single, ByRef afTrigger() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lEndRec - lStartRec + 1, afClose)
            Dim afEndPoint() As Single = Nothing
            Dim afSlope() As Single = Nothing
            Dim afForecast() As Single = Nothing
            Dim afStdErr() As Single = Nothing

            If lEnd < lStartRec OrElse lPeriods1 < 1 OrElse lPeriods2 < 1 Then Return False
            RegressionSeries(afClose, lStartRec, lEnd, lPeriods1, afEndPoint, afSlope, afForecast, afStdErr)
            Dim afOscillator(lEnd) As Single
            For j As Integer = lStartRec + 1 To lEnd
                If afClose(j) <> 0 Then afOscillator(j) = 100 * (afClose(j) - afForecast(j - 1)) / afClose(j)
            Next j
            ShiftSeries(afOscillator, lStartRec, lEnd, 0, afForecastOscillator)
            SMA(afOscillator, lStartRec, lEnd, lPeriods2, afTrigger)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Klinger's volume oscillator: the 34 record exponential average of the volume force less
    ''' its 55 record average; afTrigger is the exponential average of that over lPeriods. The
    ''' volume force is the volume, signed by whether high + low + close rose, times |2 dm / cm -
    ''' 1| * 100 (dm the record's range, cm the ranges summed while the trend holds).
    ''' </summary>
    Public Overrides Function indKlingerOscillator(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afKlingerOscillator() As Single, ByRef afTrigger() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lEndRec - lStartRec + 1, afHigh, afLow, afClose, afVolume)
            Dim afFast() As Single = Nothing
            Dim afSlow() As Single = Nothing
            Dim nTrend As Integer
            Dim nTrendBefore As Integer
            Dim dRange As Double
            Dim dRangeBefore As Double
            Dim dCumulative As Double

            If lEnd < lStartRec OrElse lPeriods < 1 Then Return False
            Dim afForce(lEnd) As Single
            dRangeBefore = afHigh(lStartRec) - afLow(lStartRec)
            dCumulative = dRangeBefore
            For j As Integer = lStartRec + 1 To lEnd
                dRange = afHigh(j) - afLow(j)
                nTrend = If(afHigh(j) + afLow(j) + afClose(j) > afHigh(j - 1) + afLow(j - 1) + afClose(j - 1), 1, -1)
                dCumulative = If(nTrend = nTrendBefore, dCumulative, dRangeBefore) + dRange
                afForce(j) = CSng(afVolume(j) * nTrend * Math.Abs(2 * If(dCumulative <> 0, dRange / dCumulative, 0) - 1) * 100)
                nTrendBefore = nTrend
                dRangeBefore = dRange
            Next j
            EMA(afForce, lStartRec, lEnd, 34, afFast)
            EMA(afForce, lStartRec, lEnd, 55, afSlow)
            For j As Integer = lStartRec To lEnd
                afForce(j) = afFast(j) - afSlow(j)
            Next j
            ShiftSeries(afForce, lStartRec, lEnd, 0, afKlingerOscillator)
            EMA(afForce, lStartRec, lEnd, lPeriods, afTrigger)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The time series forecast: the least-squares line through the last lPeriods closes carried
    ''' one record on.
    ''' </summary>
    Public Overrides Function indTimeSeriesForecast(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afClose() As Single, ByRef afTimeSeriesForecast() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lEndRec - lStartRec + 1, afClose)
            Dim afEndPoint() As Single = Nothing
            Dim afSlope() As Single = Nothing
            Dim afForecast() As Single = Nothing
            Dim afStdErr() As Single = Nothing

            If lEnd < lStartRec OrElse lPeriods < 1 Then Return False
            RegressionSeries(afClose, lStartRec, lEnd, lPeriods, afEndPoint, afSlope, afForecast, afStdErr)
            ShiftSeries(afForecast, lStartRec, lEnd, 0, afTimeSeriesForecast)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The lowest of the last lPeriods values, in a new array; Nothing when it cannot be worked out.
    ''' </summary>
    Public Overrides Function indMovingMinimum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afValues() As Single) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lNumRec, afValues)

            If lEnd < lStartRec OrElse lPeriods < 1 Then Return Nothing
            Dim afMinimum(lEnd) As Single
            For j As Integer = lStartRec To lEnd
                afMinimum(j) = Lowest(afValues, Math.Max(lStartRec, j - lPeriods + 1), j)
            Next j
            Return afMinimum

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' How many times in the last lLookBack records the close crossed its lPeriod simple moving
    ''' average, either way.
    ''' </summary>
    Public Overrides Function indMACrossOverCount(ByVal lStartRec As Integer, ByVal nNumRec As Integer, ByRef afClose() As Single, ByVal lPeriod As Integer, ByVal lLookBack As Integer, ByRef afMAXOverCountValues() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, nNumRec, afClose)
            Dim afAverage() As Single = Nothing

            If lEnd < lStartRec OrElse lPeriod < 1 OrElse lLookBack < 1 Then Return False
            SMA(afClose, lStartRec, lEnd, lPeriod, afAverage)
            Dim afCross(lEnd) As Single
            For j As Integer = lStartRec + 1 To lEnd
                If (afClose(j) < afAverage(j)) <> (afClose(j - 1) < afAverage(j - 1)) Then afCross(j) = 1
            Next j
            MovingSum(afCross, lStartRec, lEnd, lLookBack, afMAXOverCountValues)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The highest of the last lPeriods values, in a new array; Nothing when it cannot be worked
    ''' out.
    ''' </summary>
    Public Overrides Function indMovingMaximum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afValues() As Single) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lNumRec, afValues)

            If lEnd < lStartRec OrElse lPeriods < 1 Then Return Nothing
            Dim afMaximum(lEnd) As Single
            For j As Integer = lStartRec To lEnd
                afMaximum(j) = Highest(afValues, Math.Max(lStartRec, j - lPeriods + 1), j)
            Next j
            Return afMaximum

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' The sum of the last lPeriods values (indMovingSum bounded by lEndRec).
    ''' </summary>
    Public Overrides Function indSummation(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afData() As Single, ByRef afSummation() As Single) As Boolean
        Return indMovingSum(lStartRec, lEndRec - lStartRec + 1, afData, lPeriods, afSummation)
    End Function

    ''' <summary>
    ''' The sum of all the values from lStartRec to the record.
    ''' </summary>
    Public Overrides Function indCumulativeSum(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afCumuSum() As Single) As Boolean
        Return indMovingSum(lStartRec, lEndRec - lStartRec + 1, afData, Integer.MaxValue, afCumuSum)
    End Function

    ''' <summary>
    ''' The fractional part of each value (with its sign), value - Fix(value).
    ''' </summary>
    Public Overrides Function indFracPortion(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afFraction() As Single) As Boolean
        Return MapSeries(lStartRec, lEndRec, afData, afFraction, Function(d) d - Fix(d))
    End Function

    ''' <summary>
    ''' The integer part of each value, cut toward 0.
    ''' </summary>
    Public Overrides Function indInteger(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef anInteger() As Integer) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lEndRec - lStartRec + 1, afData)

            If lEnd < lStartRec Then Return False
            If anInteger Is Nothing Then
                ReDim anInteger(lEnd)
            ElseIf UBound(anInteger) < lEnd Then
                ReDim Preserve anInteger(lEnd)
            End If
            For j As Integer = lStartRec To lEnd
                anInteger(j) = CInt(Fix(afData(j)))
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The natural logarithm of each value.
    ''' </summary>
    Public Overrides Function indLog(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afLog() As Single) As Boolean
        Return MapSeries(lStartRec, lEndRec, afData, afLog, Function(d) Math.Log(d))
    End Function

    Public Overrides Function indAbsoluteValue(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afAbsolute() As Single) As Boolean
        Return MapSeries(lStartRec, lEndRec, afData, afAbsolute, Function(d) Math.Abs(d))
    End Function

    ''' <summary>
    ''' e raised to each value.
    ''' </summary>
    Public Overrides Function indExponential(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afExp() As Single) As Boolean
        Return MapSeries(lStartRec, lEndRec, afData, afExp, Function(d) Math.Exp(d))
    End Function

    ''' <summary>
    ''' Each value raised to dblPow.
    ''' </summary>
    Public Overrides Function indRaiseToPower(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal dblPow As Double, ByRef afData() As Single, ByRef afResult() As Single) As Boolean
        Return MapSeries(lStartRec, lEndRec, afData, afResult, Function(d) Math.Pow(d, dblPow))
    End Function

    ''' <summary>
    ''' Each value rounded to the nearest whole number, halves away from 0.
    ''' </summary>
    Public Overrides Function indRoundTheArray(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afRound() As Single) As Boolean
        Return MapSeries(lStartRec, lEndRec, afData, afRound, Function(d) Math.Round(d, MidpointRounding.AwayFromZero))
    End Function

    ''' <summary>
    ''' The midpoint of the last lPeriods values, (highest + lowest) / 2.
    ''' </summary>
    Public Overrides Function indMidPoint(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afData() As Single, ByRef afMid() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lEndRec - lStartRec + 1, afData)
            Dim lFrom As Integer

            If lEnd < lStartRec OrElse lPeriods < 1 Then Return False
            FitOutput(afMid, lEnd)
            For j As Integer = lStartRec To lEnd
                lFrom = Math.Max(lStartRec, j - lPeriods + 1)
                afMid(j) = (Highest(afData, lFrom, j) + Lowest(afData, lFrom, j)) / 2
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    Public Overrides Function indNegateTheArray(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afNeg() As Single) As Boolean
        Return MapSeries(lStartRec, lEndRec, afData, afNeg, Function(d) -d)
    End Function

    Public Overrides Function indSquareRoot(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afSqRoot() As Single) As Boolean
        Return MapSeries(lStartRec, lEndRec, afData, afSqRoot, Function(d) Math.Sqrt(d))
    End Function

    ''' <summary>
    ''' The trigonometric routines take and give angles in radians.
    ''' </summary>
    Public Overrides Function indSine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afSine() As Single) As Boolean
        Return MapSeries(lStartRec, lEndRec, afData, afSine, Function(d) Math.Sin(d))
    End Function

    Public Overrides Function indCoSine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afCoSine() As Single) As Boolean
        Return MapSeries(lStartRec, lEndRec, afData, afCoSine, Function(d) Math.Cos(d))
    End Function

    Public Overrides Function indTan(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afTan() As Single) As Boolean
        Return MapSeries(lStartRec, lEndRec, afData, afTan, Function(d) Math.Tan(d))
    End Function

    Public Overrides Function indAddArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afAddition() As Single) As Boolean
        Return MapSeries(lStartRec, lEndRec, afData1, afData2, afAddition, Function(d1, d2) d1 + d2)
    End Function

    Public Overrides Function indSubtractArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afSubtract() As Single) As Boolean
        Return MapSeries(lStartRec, lEndRec, afData1, afData2, afSubtract, Function(d1, d2) d1 - d2)
    End Function

    Public Overrides Function indMultiplyArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afMultiply() As Single) As Boolean
        Return MapSeries(lStartRec, lEndRec, afData1, afData2, afMultiply, Function(d1, d2) d1 * d2)
    End Function

    Public Overrides Function indDivideArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afDivide() As Single) As Boolean
        Return MapSeries(lStartRec, lEndRec, afData1, afData2, afDivide, Function(d1, d2) d1 / d2)
    End Function

    ''' <summary>
    ''' The remainder of afData1 divided by afData2, with the sign of afData1 (Mod).
    ''' </summary>
    Public Overrides Function indRemainder(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afMod() As Single) As Boolean
        Return MapSeries(lStartRec, lEndRec, afData1, afData2, afMod, Function(d1, d2) d1 Mod d2)
    End Function

    ''' <summary>
    ''' The value met most often among the last lPeriods values; where several are met as often,
    ''' lType 0 takes the lowest of them and any other lType the highest.
    ''' </summary>
    Public Overrides Function indMode(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByVal lType As Integer, ByRef afData() As Single, ByRef afMode() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lEndRec - lStartRec + 1, afData)
            Dim colCount As New Dictionary(Of Single, Integer)
            Dim nCount As Integer
            Dim nBest As Integer
            Dim fMode As Single

            If lEnd < lStartRec OrElse lPeriods < 1 Then Return False
            FitOutput(afMode, lEnd)
            For j As Integer = lStartRec To lEnd
                colCount.Clear()
                For k As Integer = Math.Max(lStartRec, j - lPeriods + 1) To j
                    colCount.TryGetValue(afData(k), nCount)
                    colCount(afData(k)) = nCount + 1
                Next k
                nBest = 0
                For Each oEntry As KeyValuePair(Of Single, Integer) In colCount
                    If oEntry.Value > nBest OrElse (oEntry.Value = nBest AndAlso If(lType = 0, oEntry.Key < fMode, oEntry.Key > fMode)) Then
                        nBest = oEntry.Value
                        fMode = oEntry.Key
                    End If
                Next
                afMode(j) = fMode
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    Public Overrides Function indACoSine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afACoSine() As Single) As Boolean
        Return MapSeries(lStartRec, lEndRec, afData, afACoSine, Function(d) Math.Acos(d))
    End Function

    Public Overrides Function indASine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afASine() As Single) As Boolean
        Return MapSeries(lStartRec, lEndRec, afData, afASine, Function(d) Math.Asin(d))
    End Function

    Public Overrides Function indATan(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afATan() As Single) As Boolean
        Return MapSeries(lStartRec, lEndRec, afData, afATan, Function(d) Math.Atan(d))
    End Function

    ''' <summary>
    ''' The angle of the point (afData2, afData1): the arc tangent of afData1 / afData2 in the
    ''' quadrant the two signs give.
    ''' </summary>
    Public Overrides Function indATan2(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afATan2() As Single) As Boolean
        Return MapSeries(lStartRec, lEndRec, afData1, afData2, afATan2, Function(d1, d2) Math.Atan2(d1, d2))
    End Function

    Public Overrides Function indCoSineH(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afCoSineH() As Single) As Boolean
        Return MapSeries(lStartRec, lEndRec, afData, afCoSineH, Function(d) Math.Cosh(d))
    End Function

    Public Overrides Function indSineH(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afSineH() As Single) As Boolean
        Return MapSeries(lStartRec, lEndRec, afData, afSineH, Function(d) Math.Sinh(d))
    End Function

    Public Overrides Function indTanH(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afTanH() As Single) As Boolean
        Return MapSeries(lStartRec, lEndRec, afData, afTanH, Function(d) Math.Tanh(d))
    End Function

    Public Overrides Function indLog10(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afLogTen() As Single) As Boolean
        Return MapSeries(lStartRec, lEndRec, afData, afLogTen, Function(d) Math.Log10(d))
    End Function

    ''' <summary>
    ''' Volatility breakout bands: afRange is the lPeriods average true range (Wilder's), and the
    ''' bands of a record lie fRange percent of the range before above and below the close before
    ''' (0 on the first record, which has none).
    ''' </summary>
    Public Overrides Function indVolatilityBreakoutRange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal fRange As Single, ByRef afUpper() As Single, ByRef afLower() As Single, ByRef afRange() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow, afClose)
            Dim afAverage() As Single

            If lEnd < lStartRec OrElse lPeriods < 1 Then Return False
            afAverage = AverageTrueRange(afHigh, afLow, afClose, lStartRec, lEnd, lPeriods)
            FitOutput(afUpper, lEnd)
            FitOutput(afLower, lEnd)
            afUpper(lStartRec) = 0
            afLower(lStartRec) = 0
            For j As Integer = lStartRec + 1 To lEnd
                afUpper(j) = afClose(j - 1) + fRange / 100 * afAverage(j - 1)
                afLower(j) = afClose(j - 1) - fRange / 100 * afAverage(j - 1)
            Next j
            ShiftSeries(afAverage, lStartRec, lEnd, 0, afRange)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

#Region "Helpers of the routines above"

    ''' <summary>
    ''' Writes fnMap of each value of afData from lStartRec to lEndRec into afResult.
    ''' </summary>
    Private Function MapSeries(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal afData() As Single, ByRef afResult() As Single, ByVal fnMap As Func(Of Double, Double)) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lEndRec - lStartRec + 1, afData)

            If lEnd < lStartRec Then Return False
            FitOutput(afResult, lEnd)
            For j As Integer = lStartRec To lEnd
                afResult(j) = CSng(fnMap(afData(j)))
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Writes fnMap of each pair of values of afData1 and afData2 from lStartRec to lEndRec into
    ''' afResult.
    ''' </summary>
    Private Function MapSeries(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal afData1() As Single, ByVal afData2() As Single, ByRef afResult() As Single, ByVal fnMap As Func(Of Double, Double, Double)) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEnd As Integer = LastRec(lStartRec, lEndRec - lStartRec + 1, afData1, afData2)

            If lEnd < lStartRec Then Return False
            FitOutput(afResult, lEnd)
            For j As Integer = lStartRec To lEnd
                afResult(j) = CSng(fnMap(afData1(j), afData2(j)))
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Writes the values of af from lStart to lEnd lOffset records on (back for a negative
    ''' offset) into afOut; the records the move leaves without a value get 0.
    ''' </summary>
    Private Sub ShiftSeries(ByVal af() As Single, ByVal lStart As Integer, ByVal lEnd As Integer, ByVal lOffset As Integer, ByRef afOut() As Single)
        Dim lFrom As Integer

        FitOutput(afOut, lEnd)
        For j As Integer = lStart To lEnd
            lFrom = j - lOffset
            afOut(j) = If(lFrom >= lStart AndAlso lFrom <= lEnd, af(lFrom), 0)
        Next j
    End Sub

    ''' <summary>
    ''' The least-squares line through the last nPeriods values of af, record by record from
    ''' lStart to lEnd: its end point, its slope, its value one record on (the forecast) and the
    ''' standard error of the values about it (0 for fewer than 3 values).
    ''' </summary>
    Private Sub RegressionSeries(ByVal af() As Single, ByVal lStart As Integer, ByVal lEnd As Integer, ByVal nPeriods As Integer, ByRef afEndPoint() As Single, ByRef afSlope() As Single, ByRef afForecast() As Single, ByRef afStdErr() As Single)
        Dim lFrom As Integer
        Dim nCount As Integer
        Dim dSlope As Double
        Dim dIntercept As Double
        Dim dResidual As Double
        Dim dSumSq As Double

        ReDim afEndPoint(lEnd)
        ReDim afSlope(lEnd)
        ReDim afForecast(lEnd)
        ReDim afStdErr(lEnd)
        For j As Integer = lStart To lEnd
            lFrom = Math.Max(lStart, j - nPeriods + 1)
            nCount = j - lFrom + 1
            LinearFit(af, Nothing, lFrom, j, dSlope, dIntercept)
            afEndPoint(j) = CSng(dIntercept + dSlope * (nCount - 1))
            afSlope(j) = CSng(dSlope)
            afForecast(j) = CSng(dIntercept + dSlope * nCount)
            If nCount > 2 Then
                dSumSq = 0
                For k As Integer = 0 To nCount - 1
                    dResidual = af(lFrom + k) - (dIntercept + dSlope * k)
                    dSumSq = dSumSq + dResidual * dResidual
                Next k
                afStdErr(j) = CSng(Math.Sqrt(dSumSq / (nCount - 2)))
            End If
        Next j
    End Sub

#End Region

End Class
