Option Strict Off
Option Explicit On

''' <summary>
''' The indicator library, in managed code. A routine computes records lStartRec to
''' lStartRec + lNumRec - 1 (held within the arrays it is given) and writes them into its output
''' arrays, which it ReDims, keeping their values, when they are Nothing or too short; records
''' before lStartRec are left as they are. The data starts at lStartRec: windows and averages
''' there use the records there are, so the output has no warm-up gap, and a value that needs a
''' record before lStartRec (a change, a value periods back) is 0 there. A ratio of nothing to
''' nothing (a flat range, no gains and no losses) is the middle of its scale. A routine returns
''' False, writing nothing, when there is no record to compute or a period is below 1.
''' </summary>
<ComClass(CIndicatorLibClassId, CIndicatorLibInterfaceId)> _
Partial Public Class CIndicatorLib
    Inherits VTBase70.CIndicatorLibBase

    ''' <summary>
    ''' COM clients create the class through this parameterless constructor, which is needed for the
    ''' ComClass registration above; all setup is left to the base constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Replaces NaN and infinite values of afData with 0. False when there is no array, or when
    ''' values had to be replaced (e.g. the square root of a negative number); the array is usable
    ''' either way.
    ''' </summary>
    Public Shared Function CleanData(ByRef afData() As Single) As Boolean
        ' bClean starts True and any single replacement clears it, so one bad value makes the
        ' result False while the loop still goes on to repair every later value.
        Dim bClean As Boolean = True

        ' With no array at all there is nothing to repair, so the result is False. An empty array
        ' has a UBound of -1, so the loop never runs and the result is True.
        If afData Is Nothing Then Return False
        ' The scan covers the whole array from index 0, not a record range. For example, {1, NaN,
        ' +Infinity} becomes {1, 0, 0} and the result is False.
        For j As Integer = 0 To UBound(afData)
            ' IsInfinity catches both signs, so negative infinity is zeroed too.
            If Single.IsNaN(afData(j)) OrElse Single.IsInfinity(afData(j)) Then
                afData(j) = 0
                bClean = False
            End If
        Next j
        Return bClean
    End Function

    ''' <summary>
    ''' The accumulation/distribution line: the running sum, from lStartRec, of the volume weighted
    ''' by where the close lies in the bar's range (+1 at the high, -1 at the low).
    ''' </summary>
    Public Overrides Function indAccumDist(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afAccumDist() As Single) As Boolean
        ' This variable is filled by the exception filter below with the native exception text, so
        ' it must exist before the Try begins.
        Dim sNativeInfo As String = String.Empty
        Try
            ' LastRec is given every input the routine reads, so the last record computed is one
            ' that all four arrays hold; a value below lStartRec means there is nothing to
            ' compute.
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow, afClose, afVolume)
            ' Exit Function leaves the Boolean result at its default False and leaves the output
            ' array untouched.
            If lEndRec < lStartRec Then Exit Function

            ' The running sum restarts from 0 at lStartRec on every call, so the line's level
            ' depends on where the caller starts, not only on the data.
            AccumDistLine(afHigh, afLow, afClose, afVolume, lStartRec, lEndRec, afAccumDist)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Inside the Catch, Err holds the caught exception's number and description. After
            ' logging, control falls out of the Try and the function returns its default False.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Wilder's directional movement: +DI and -DI (0 to 100) from the Wilder averages of the
    ''' directional movements and the true range, ADX the Wilder average of DX, and ADXR the mean
    ''' of the ADX and the ADX lPeriods records before. The first record has no movement and
    ''' holds 0.
    ''' </summary>
    Public Overrides Function indADX(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afADX() As Single, ByRef afADXR() As Single, ByRef afPlusDIp() As Single, ByRef afMinusDIp() As Single) As Boolean
        ' This is the same native-info holder as in every routine; it stays empty unless the
        ' filter fills it.
        Dim sNativeInfo As String = String.Empty
        Try
            ' Close is part of the range check because TrueRange reads it, even though the
            ' directional movements use only highs and lows.
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow, afClose)
            ' A period below 1 is rejected before any array is sized, so a bad period never
            ' resizes the outputs.
            If lEndRec < lStartRec Or lPeriods < 1 Then Exit Function

            ' These four work arrays are sized to lEndRec and start at 0. A record where neither
            ' movement qualifies keeps its 0 in the movement arrays, and afDX keeps 0 where both
            ' DIs are 0.
            Dim afTR(lEndRec) As Single
            Dim afPlusDM(lEndRec) As Single
            Dim afMinusDM(lEndRec) As Single
            Dim afDX(lEndRec) As Single
            Dim fUp As Single
            Dim fDown As Single
            Dim fSum As Single

            ' All four outputs are fitted before the start record is written, because even a
            ' one-record call must write its zeros.
            FitOutput(afADX, lEndRec)
            FitOutput(afADXR, lEndRec)
            FitOutput(afPlusDIp, lEndRec)
            FitOutput(afMinusDIp, lEndRec)
            ' The start record has no record before it, so it holds 0 in every output instead of a
            ' movement.
            afADX(lStartRec) = 0
            afADXR(lStartRec) = 0
            afPlusDIp(lStartRec) = 0
            afMinusDIp(lStartRec) = 0
            ' With one record there is no movement to average, so the zeros just written are the
            ' whole result.
            If lEndRec = lStartRec Then Return True

            ' The loop starts one past lStartRec because every step reads record j - 1, and the
            ' class keeps data before lStartRec out of the result.
            For j As Integer = lStartRec + 1 To lEndRec
                afTR(j) = TrueRange(afHigh, afLow, afClose, j)
                ' For example, a high that goes from 10 to 12 and a low that goes from 8.5 to 9
                ' give fUp 2 and fDown -0.5, so +DM is 2 and -DM stays 0.
                fUp = afHigh(j) - afHigh(j - 1)
                fDown = afLow(j - 1) - afLow(j)
                ' When fUp equals fDown, neither test passes and both movements stay 0; that is
                ' how an inside or equal bar is treated.
                If fUp > fDown And fUp > 0 Then afPlusDM(j) = fUp
                If fDown > fUp And fDown > 0 Then afMinusDM(j) = fDown
            Next j
            ' The source and destination are the same array, so the raw true ranges are replaced
            ' by their Wilder average. The average starts at lStartRec + 1 so that the start
            ' record's empty 0 never enters it.
            WilderMA(afTR, lStartRec + 1, lEndRec, lPeriods, afTR)
            WilderMA(afPlusDM, lStartRec + 1, lEndRec, lPeriods, afPlusDM)
            WilderMA(afMinusDM, lStartRec + 1, lEndRec, lPeriods, afMinusDM)
            For j As Integer = lStartRec + 1 To lEndRec
                ' A zero averaged true range would make the division meaningless, so both DIs are
                ' set to 0 there.
                If afTR(j) > 0 Then
                    ' For example, an averaged +DM of 1.5 against an averaged true range of 5
                    ' gives a +DI of 30.
                    afPlusDIp(j) = 100 * afPlusDM(j) / afTR(j)
                    afMinusDIp(j) = 100 * afMinusDM(j) / afTR(j)
                Else
                    afPlusDIp(j) = 0
                    afMinusDIp(j) = 0
                End If
                ' The DX needs the sum of both DIs; when the sum is 0 there is no direction, and
                ' afDX keeps its initial 0.
                fSum = afPlusDIp(j) + afMinusDIp(j)
                ' For example, a +DI of 30 and a -DI of 10 give a DX of 100 * 20 / 40 = 50.
                If fSum > 0 Then afDX(j) = 100 * Math.Abs(afPlusDIp(j) - afMinusDIp(j)) / fSum
            Next j
            ' The ADX is written straight into the caller's afADX and is averaged from lStartRec +
            ' 1, like its inputs.
            WilderMA(afDX, lStartRec + 1, lEndRec, lPeriods, afADX)
            For j As Integer = lStartRec + 1 To lEndRec
                ' The earlier ADX index is clamped to lStartRec + 1 so nothing before the data is
                ' read. With lPeriods 14, record lStartRec + 20 averages with lStartRec + 6, while
                ' record lStartRec + 5 averages with lStartRec + 1.
                afADXR(j) = (afADX(j) + afADX(Math.Max(lStartRec + 1, j - lPeriods))) / 2
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Elder's bear power: the low less the exponential average of the closes.
    ''' </summary>
    Public Overrides Function indBearPower(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afBearPower() As Single) As Boolean
        ' This holder lets the filter pass native details to the log.
        Dim sNativeInfo As String = String.Empty
        Try
            ' Only low and close are read, so only they bound the range.
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afLow, afClose)
            If lEndRec < lStartRec Or lPeriods < 1 Then Exit Function

            ' The average starts as Nothing; EMA sizes and fills it, and the loop then reads
            ' afEMA(j) for every computed record.
            Dim afEMA() As Single = Nothing
            ' The average starts at lStartRec, so its first value rests on the first close alone,
            ' with no warm-up.
            EMA(afClose, lStartRec, lEndRec, lPeriods, afEMA)
            FitOutput(afBearPower, lEndRec)
            For j As Integer = lStartRec To lEndRec
                ' For example, a low of 48 against an average close of 50 gives a bear power of
                ' -2.
                afBearPower(j) = afLow(j) - afEMA(j)
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Elder's bull power: the high less the exponential average of the closes.
    ''' </summary>
    Public Overrides Function indBullPower(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afBullPower() As Single) As Boolean
        ' This holder is filled only when the filter sees an exception.
        Dim sNativeInfo As String = String.Empty
        Try
            ' Only high and close are read, so only they bound the range.
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afHigh, afClose)
            If lEndRec < lStartRec Or lPeriods < 1 Then Exit Function

            ' EMA allocates this local array, so the caller's arrays are never used as scratch
            ' space.
            Dim afEMA() As Single = Nothing
            EMA(afClose, lStartRec, lEndRec, lPeriods, afEMA)
            FitOutput(afBullPower, lEndRec)
            For j As Integer = lStartRec To lEndRec
                ' For example, a high of 53 against an average close of 50 gives a bull power of
                ' 3.
                afBullPower(j) = afHigh(j) - afEMA(j)
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The commodity channel index of the typical price over lPeriods records.
    ''' </summary>
    Public Overrides Function indCCI(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afCCI() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            ' All three prices go into the typical price, so all three bound the range.
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow, afClose)
            If lEndRec < lStartRec Or lPeriods < 1 Then Exit Function

            ' The whole computation, typical prices included, happens in CommodityChannelIndex;
            ' this method only checks the input and guards against errors.
            CommodityChannelIndex(afHigh, afLow, afClose, lStartRec, lEndRec, lPeriods, afCCI)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The same commodity channel index as indCCI.
    ''' </summary>
    Public Overrides Function indCCIDalriza(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal nPeriods As Integer, ByRef afCCI() As Single) As Boolean
        ' nPeriods is passed on as lPeriods, so the checks, the result and any error logging all
        ' belong to indCCI.
        Return indCCI(lStartRec, lNumRec, afHigh, afLow, afClose, nPeriods, afCCI)
    End Function

    ''' <summary>
    ''' Chaikin's oscillator: the 3-record less the 10-record exponential average of the
    ''' accumulation/distribution line.
    ''' </summary>
    Public Overrides Function indChaikinOsc(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afChaikinOsc() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow, afClose, afVolume)
            ' No period check is needed because both averaging periods are the fixed values 3 and
            ' 10.
            If lEndRec < lStartRec Then Exit Function

            Dim afAD() As Single = Nothing
            Dim afFast() As Single = Nothing
            Dim afSlow() As Single = Nothing
            ' The accumulation/distribution line goes into a local array, so the caller's output
            ' never holds the intermediate line.
            AccumDistLine(afHigh, afLow, afClose, afVolume, lStartRec, lEndRec, afAD)
            ' Both averages read the same line from the same start record, so they are aligned
            ' record for record when subtracted.
            EMA(afAD, lStartRec, lEndRec, 3, afFast)
            EMA(afAD, lStartRec, lEndRec, 10, afSlow)
            FitOutput(afChaikinOsc, lEndRec)
            For j As Integer = lStartRec To lEndRec
                ' For example, a 3-record average of 120 and a 10-record average of 100 give 20.
                afChaikinOsc(j) = afFast(j) - afSlow(j)
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Writes the exponential average of afValues over lPeriods records into afExpMovAvg; the
    ''' averaging itself is EMA's, and this method only checks the range and the period and logs
    ''' errors.
    ''' </summary>
    Public Overrides Function indExpMovAvg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afExpMovAvg() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' Only the input series bounds the range; the output is fitted by EMA.
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afValues)
            If lEndRec < lStartRec Or lPeriods < 1 Then Exit Function

            ' The output is passed straight to EMA, so its values before lStartRec stay as the
            ' caller left them.
            EMA(afValues, lStartRec, lEndRec, lPeriods, afExpMovAvg)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The MACD line: the lPeriod1 less the lPeriod2 exponential average (fast, then slow).
    ''' </summary>
    Public Overrides Function indMACD(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByRef afMACD() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            ' The parameter afHigh is simply the single series that is averaged; no other price is
            ' read.
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afHigh)
            ' Both periods are checked, but their order is not, so a first period longer than the
            ' second just flips the sign of the line.
            If lEndRec < lStartRec Or lPeriod1 < 1 Or lPeriod2 < 1 Then Exit Function

            ' False asks for the plain difference of the two averages rather than a percentage.
            AverageDifference(afHigh, lStartRec, lEndRec, lPeriod1, lPeriod2, False, afMACD)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The close less the close lPeriods records before.
    ''' </summary>
    Public Overrides Function indMomentum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afMomentum() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afClose)
            If lEndRec < lStartRec Or lPeriods < 1 Then Exit Function

            ' The output is fitted before the loop, because every record from lStartRec is
            ' written, the zeros included.
            FitOutput(afMomentum, lEndRec)
            For j As Integer = lStartRec To lEndRec
                ' For example, with lPeriods 3, record lStartRec + 2 gets 0 because its base would
                ' fall before the data, while lStartRec + 3 gets close(j) less close(lStartRec).
                If j - lPeriods >= lStartRec Then afMomentum(j) = afClose(j) - afClose(j - lPeriods) Else afMomentum(j) = 0
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The money flow index (0 to 100): the share of the rising records' money flow (typical
    ''' price times volume) in the money flow of the records that moved, over lPeriods records.
    ''' </summary>
    Public Overrides Function indMoneyFlowIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByVal lPeriods As Integer, ByRef afAccumDist() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            ' Volume bounds the range together with the prices, because each record's money flow
            ' multiplies the two.
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow, afClose, afVolume)
            If lEndRec < lStartRec Or lPeriods < 1 Then Exit Function

            Dim afTypical() As Single = Nothing
            Dim dPositive As Double
            Dim dNegative As Double

            ' The typical prices go into a local array that starts at lStartRec, like every value
            ' read below.
            TypicalPrices(afHigh, afLow, afClose, lStartRec, lEndRec, afTypical)
            ' The output is named afAccumDist, but it receives the money flow index.
            FitOutput(afAccumDist, lEndRec)
            ' The start record has no earlier typical price to compare with, so it holds 0 instead
            ' of the neutral 50.
            afAccumDist(lStartRec) = 0
            For j As Integer = lStartRec + 1 To lEndRec
                dPositive = 0
                dNegative = 0
                ' The window is clamped to lStartRec + 1 because each step compares with record k
                ' - 1. With lPeriods 14, record lStartRec + 3 sums only 3 records.
                For k As Integer = Math.Max(lStartRec + 1, j - lPeriods + 1) To j
                    ' A typical price equal to the one before counts in neither sum, so it adds
                    ' nothing to the total.
                    If afTypical(k) > afTypical(k - 1) Then
                        ' The product of price and volume is formed in Double, so large volumes do
                        ' not lose precision in Single arithmetic.
                        dPositive = dPositive + CDbl(afTypical(k)) * afVolume(k)
                    ElseIf afTypical(k) < afTypical(k - 1) Then
                        dNegative = dNegative + CDbl(afTypical(k)) * afVolume(k)
                    End If
                Next k
                ' For example, a positive flow of 300 and a negative flow of 100 give 75. A window
                ' with no movement gives Ratio's 50.
                afAccumDist(j) = CSng(Ratio(dPositive, dPositive + dNegative))
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The same negative volume index as indNegVolumeIndex.
    ''' </summary>
    Public Overrides Function indNegVolumeIndexExp(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afNegVolume() As Single) As Boolean
        ' The arguments pass through unchanged, so the result and any error logging are
        ' indNegVolumeIndex's.
        Return indNegVolumeIndex(lStartRec, lNumRec, afClose, afVolume, afNegVolume)
    End Function

    ''' <summary>
    ''' The same positive volume index as indPosVolumeIndex.
    ''' </summary>
    Public Overrides Function indPosVolumeIndexExp(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afPosVolume() As Single) As Boolean
        ' The arguments pass through unchanged, so the result and any error logging are
        ' indPosVolumeIndex's.
        Return indPosVolumeIndex(lStartRec, lNumRec, afClose, afVolume, afPosVolume)
    End Function

    ''' <summary>
    ''' On balance volume: the running sum, from 0 at lStartRec, of the volume of the records that
    ''' closed up less that of the records that closed down.
    ''' </summary>
    Public Overrides Function indOnBalanceVol(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOBVolume() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afClose, afVolume)
            If lEndRec < lStartRec Then Exit Function

            ' The running total is a Double starting at 0, so long series keep their precision
            ' until each value is narrowed on write.
            Dim dOBV As Double
            FitOutput(afOBVolume, lEndRec)
            ' The start record is the zero point of the line, whatever its volume.
            afOBVolume(lStartRec) = 0
            For j As Integer = lStartRec + 1 To lEndRec
                ' For example, closes 10, 11, 11, 10.5 with volumes 100, 200, 300, 400 give 0,
                ' 200, 200, -200; an unchanged close leaves the total as it was.
                If afClose(j) > afClose(j - 1) Then
                    dOBV = dOBV + afVolume(j)
                ElseIf afClose(j) < afClose(j - 1) Then
                    dOBV = dOBV - afVolume(j)
                End If
                ' The Double total is narrowed to Single on each record, but the next step goes on
                ' adding to the full Double value.
                afOBVolume(j) = CSng(dOBV)
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The change of the close over lPeriods records, in percent of the earlier close.
    ''' </summary>
    Public Overrides Function indPriceRateOfChange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afROC() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afClose)
            If lEndRec < lStartRec Or lPeriods < 1 Then Exit Function

            ' The output is fitted before the loop, which writes every record from lStartRec.
            FitOutput(afROC, lEndRec)
            For j As Integer = lStartRec To lEndRec
                ' Setting 0 first covers both early records and a zero base close, so the division
                ' below only runs on a nonzero base.
                afROC(j) = 0
                If j - lPeriods >= lStartRec AndAlso afClose(j - lPeriods) <> 0 Then
                    ' For example, with lPeriods 2, a close of 55 against 50 two records before
                    ' gives 100 * 5 / 50 = 10.
                    afROC(j) = 100 * (afClose(j) - afClose(j - lPeriods)) / afClose(j - lPeriods)
                End If
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The least-squares line of the closes against the TBO numbers over lPeriods records: its
    ''' slope per TBO and its value at TBO 0.
    ''' </summary>
    Public Overrides Function indLeastSquaresFit(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anTBO() As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afSlope() As Single, ByRef afIntercept() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            ' LastRec checks only the closes, because anTBO is an Integer array and is checked by
            ' hand on the next line.
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afClose)
            ' With no anTBO, or one shorter than the closes, lEndRec is forced below lStartRec, so
            ' the next test returns False without writing anything.
            If anTBO Is Nothing OrElse UBound(anTBO) < lEndRec Then lEndRec = lStartRec - 1
            If lEndRec < lStartRec Or lPeriods < 1 Then Exit Function

            ' LinearFit returns the slope and the intercept through these two Double variables on
            ' every step.
            Dim dSlope As Double
            Dim dIntercept As Double
            FitOutput(afSlope, lEndRec)
            FitOutput(afIntercept, lEndRec)
            For j As Integer = lStartRec To lEndRec
                ' The window is clamped to lStartRec, so early records fit the shorter run of
                ' records there is. With lPeriods 10, record lStartRec + 2 fits 3 points.
                LinearFit(afClose, anTBO, Math.Max(lStartRec, j - lPeriods + 1), j, dSlope, dIntercept)
                ' The fit's Double results are narrowed to Single only when written.
                afSlope(j) = CSng(dSlope)
                afIntercept(j) = CSng(dIntercept)
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Wilder's relative strength index (0 to 100), with the gains and losses averaged by Wilder's
    ''' smoothing over lPeriods records. The first record has no change and holds 0.
    ''' </summary>
    Public Overrides Function indRelStrengthIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afRSI() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afClose)
            If lEndRec < lStartRec Or lPeriods < 1 Then Exit Function

            ' The gains and losses are local arrays sized to lEndRec, starting at 0; the start
            ' record and anything before it keep that 0.
            Dim afGain(lEndRec) As Single
            Dim afLoss(lEndRec) As Single

            FitOutput(afRSI, lEndRec)
            ' The start record has no change, so it is written as 0 instead of the neutral 50.
            afRSI(lStartRec) = 0
            ' With one record no change exists, so the single 0 is the whole result.
            If lEndRec = lStartRec Then Return True
            For j As Integer = lStartRec + 1 To lEndRec
                ' For example, a close going from 10 to 12 gives a gain of 2 and a loss of 0; an
                ' unchanged close gives 0 to both.
                afGain(j) = Math.Max(afClose(j) - afClose(j - 1), 0)
                afLoss(j) = Math.Max(afClose(j - 1) - afClose(j), 0)
            Next j
            ' The source and destination are the same array, so each raw gain is replaced by its
            ' Wilder average. The average starts at lStartRec + 1 to keep the start record's empty
            ' 0 out.
            WilderMA(afGain, lStartRec + 1, lEndRec, lPeriods, afGain)
            WilderMA(afLoss, lStartRec + 1, lEndRec, lPeriods, afLoss)
            For j As Integer = lStartRec + 1 To lEndRec
                ' For example, an average gain of 1 and an average loss of 0.5 give 100 * 1 / 1.5
                ' ≈ 66.67. A stretch with no gains and no losses gives 50.
                afRSI(j) = CSng(Ratio(afGain(j), CDbl(afGain(j)) + afLoss(j)))
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Writes the simple average of afValues over lPeriods records into afMovAvg; the averaging is
    ''' SMA's, and this method only checks the range and the period and logs errors.
    ''' </summary>
    Public Overrides Function indSimpleMovAvg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afMovAvg() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' Only the input series bounds the range; the output is fitted by SMA.
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afValues)
            If lEndRec < lStartRec Or lPeriods < 1 Then Exit Function

            ' The output is passed straight to SMA, so records before lStartRec are left as the
            ' caller had them.
            SMA(afValues, lStartRec, lEndRec, lPeriods, afMovAvg)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The (population) standard deviation over lPeriods records.
    ''' </summary>
    Public Overrides Function indStdDev(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afStdDev() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afValues)
            If lEndRec < lStartRec Or lPeriods < 1 Then Exit Function

            ' The output is fitted before the loop, which writes each record from lStartRec.
            FitOutput(afStdDev, lEndRec)
            For j As Integer = lStartRec To lEndRec
                ' Each record gets a fresh StdDev call over its own window, clamped to lStartRec.
                ' With lPeriods 20, record lStartRec + 4 uses 5 values.
                afStdDev(j) = StdDev(afValues, Math.Max(lStartRec, j - lPeriods + 1), j)
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The standard error of the least-squares line over lPeriods records: the root of the
    ''' squared residuals over the count less 2 (0 with fewer than 3 records).
    ''' </summary>
    Public Overrides Function indStdErrReg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afStdErr() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afValues)
            If lEndRec < lStartRec Or lPeriods < 1 Then Exit Function

            Dim lFrom As Integer
            Dim dSlope As Double
            Dim dIntercept As Double
            Dim dResidual As Double
            Dim dSum As Double

            ' The output is fitted before the loop, which writes every record from lStartRec.
            FitOutput(afStdErr, lEndRec)
            For j As Integer = lStartRec To lEndRec
                ' The window is clamped to lStartRec, so early records use the values there are.
                lFrom = Math.Max(lStartRec, j - lPeriods + 1)
                ' The default of 0 stands for windows too short to leave any degrees of freedom.
                afStdErr(j) = 0
                ' j - lFrom >= 2 means at least 3 records. With only 2 records the line passes
                ' through both points, and the count less 2 would be 0.
                If j - lFrom >= 2 Then
                    ' LinearFit is given no x array here, and the residuals below use x = k -
                    ' lFrom, so the fit is taken as running over offsets 0, 1, 2 from the window's
                    ' first record.
                    LinearFit(afValues, Nothing, lFrom, j, dSlope, dIntercept)
                    dSum = 0
                    For k As Integer = lFrom To j
                        ' The residual is measured against the fitted line at the same offset, k -
                        ' lFrom, that the fit was read with.
                        dResidual = afValues(k) - (dIntercept + dSlope * (k - lFrom))
                        dSum = dSum + dResidual * dResidual
                    Next k
                    ' The window has j - lFrom + 1 records, so j - lFrom - 1 is the count less 2.
                    ' For example, 5 records with a residual square sum of 6 give the root of 6 /
                    ' 3, about 1.41.
                    afStdErr(j) = CSng(Math.Sqrt(dSum / (j - lFrom - 1)))
                End If
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Stochastics (0 to 100): %K is where the close lies in the high-low range of lPeriodK
    ''' records, averaged (simple) over lPeriodKSlow records; %D is the simple average of %K over
    ''' lPeriodD records.
    ''' </summary>
    Public Overrides Function indStochastic(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriodK As Integer, ByVal lPeriodKSlow As Integer, ByVal lPeriodD As Integer, ByRef afKPerc() As Single, ByRef afDPerc() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow, afClose)
            ' All three periods must be at least 1, because each of them sets a window size or an
            ' averaging period.
            If lEndRec < lStartRec Or lPeriodK < 1 Or lPeriodKSlow < 1 Or lPeriodD < 1 Then Exit Function

            ' The raw %K goes into a local array sized to lEndRec, so only the smoothed lines
            ' reach the caller.
            Dim afFastK(lEndRec) As Single
            Dim lFrom As Integer
            Dim fHighest As Single
            Dim fLowest As Single

            For j As Integer = lStartRec To lEndRec
                ' The high-low window is clamped to lStartRec, so early records use the range
                ' there is.
                lFrom = Math.Max(lStartRec, j - lPeriodK + 1)
                fHighest = Highest(afHigh, lFrom, j)
                fLowest = Lowest(afLow, lFrom, j)
                ' For example, a high of 20, a low of 10 and a close of 17 give 70. A flat range
                ' gives Ratio's 50.
                afFastK(j) = CSng(Ratio(CDbl(afClose(j)) - fLowest, CDbl(fHighest) - fLowest))
            Next j
            ' The slow %K is the simple average of the raw %K, written straight into the caller's
            ' afKPerc.
            SMA(afFastK, lStartRec, lEndRec, lPeriodKSlow, afKPerc)
            ' %D is averaged from afKPerc, so it must come after the line above has filled that
            ' array.
            SMA(afKPerc, lStartRec, lEndRec, lPeriodD, afDPerc)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' TRIX: the one-record change, in percent, of the triple exponential average of the closes.
    ''' </summary>
    Public Overrides Function indTrix(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afTrix() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afClose)
            If lEndRec < lStartRec Or lPeriods < 1 Then Exit Function

            ' TripleEMA returns a new array, so the closes are never overwritten.
            Dim afTriple() As Single = TripleEMA(afClose, lStartRec, lEndRec, lPeriods)
            FitOutput(afTrix, lEndRec)
            ' The start record has no earlier average to compare with, so it holds 0.
            afTrix(lStartRec) = 0
            For j As Integer = lStartRec + 1 To lEndRec
                ' For example, a triple average going from 100 to 101 gives 1. A zero earlier
                ' average gives 0 instead of a division by zero.
                If afTriple(j - 1) <> 0 Then afTrix(j) = 100 * (afTriple(j) - afTriple(j - 1)) / afTriple(j - 1) Else afTrix(j) = 0
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The one-record change, in price, of the triple exponential average of the closes (TRIX
    ''' as a momentum rather than a rate).
    ''' </summary>
    Public Overrides Function indTrixMomentum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afTrixMomentum() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afClose)
            If lEndRec < lStartRec Or lPeriods < 1 Then Exit Function

            ' The triple average is built in a new array that TripleEMA returns, so the caller's
            ' closes stay as they are.
            Dim afTriple() As Single = TripleEMA(afClose, lStartRec, lEndRec, lPeriods)
            FitOutput(afTrixMomentum, lEndRec)
            ' The start record has no earlier average, so it holds 0.
            afTrixMomentum(lStartRec) = 0
            For j As Integer = lStartRec + 1 To lEndRec
                ' This is a plain difference in price units with no division, so a zero average
                ' needs no guard. For example, 100 then 101.5 gives 1.5.
                afTrixMomentum(j) = afTriple(j) - afTriple(j - 1)
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The (population) variance over lPeriods records.
    ''' </summary>
    Public Overrides Function indVariance(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afVariance() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afValues)
            If lEndRec < lStartRec Or lPeriods < 1 Then Exit Function

            Dim lFrom As Integer
            ' The output is fitted before the loop, which writes every record from lStartRec.
            FitOutput(afVariance, lEndRec)
            For j As Integer = lStartRec To lEndRec
                lFrom = Math.Max(lStartRec, j - lPeriods + 1)
                ' The covariance of a series with itself is its variance. Math.Max clamps the
                ' small negative results that the sum-of-products formula can give on
                ' near-constant data.
                afVariance(j) = CSng(Math.Max(Covariance(afValues, afValues, lFrom, j), 0))
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Volume accumulation: the volume weighted by the bar's move from open to close in its range
    ''' ((close - open) / (high - low)), averaged over lPeriods records: simple for lType 0,
    ''' exponential for 1, weighted for 2.
    ''' </summary>
    Public Overrides Function indVolAccumulation(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByVal lPeriods As Integer, ByVal lType As Integer, ByRef afVolAccumulation() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            ' Every one of the five inputs is read, so each of them bounds the range.
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afOpen, afHigh, afLow, afClose, afVolume)
            If lEndRec < lStartRec Or lPeriods < 1 Then Exit Function

            ' The per-record values start at 0, so a record with a flat bar keeps 0.
            Dim afBar(lEndRec) As Single
            For j As Integer = lStartRec To lEndRec
                ' For example, a volume of 1000 with open 10, close 11, high 12 and low 9 gives
                ' 1000 * 1 / 3 ≈ 333.3. A bar where high equals low adds nothing.
                If afHigh(j) > afLow(j) Then afBar(j) = afVolume(j) * (afClose(j) - afOpen(j)) / (afHigh(j) - afLow(j))
            Next j
            ' Only 1 and 2 pick other averages; 0, and any other value, falls through to the
            ' simple average.
            Select Case lType
                Case 1
                    EMA(afBar, lStartRec, lEndRec, lPeriods, afVolAccumulation)
                Case 2
                    WMA(afBar, lStartRec, lEndRec, lPeriods, afVolAccumulation)
                Case Else
                    SMA(afBar, lStartRec, lEndRec, lPeriods, afVolAccumulation)
            End Select
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The volume oscillator: the lPeriods1 less the lPeriods2 simple average of the volume.
    ''' </summary>
    Public Overrides Function indVolOsc(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afVolume() As Single, ByVal lPeriods1 As Integer, ByVal lPeriods2 As Integer, ByRef afVolOsc() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afVolume)
            ' Both periods are checked, but their order is not, so swapping them flips the sign.
            If lEndRec < lStartRec Or lPeriods1 < 1 Or lPeriods2 < 1 Then Exit Function

            ' The two averages live in local arrays that SMA allocates, so the caller's output
            ' holds only the difference.
            Dim afShort() As Single = Nothing
            Dim afLong() As Single = Nothing
            SMA(afVolume, lStartRec, lEndRec, lPeriods1, afShort)
            SMA(afVolume, lStartRec, lEndRec, lPeriods2, afLong)
            FitOutput(afVolOsc, lEndRec)
            For j As Integer = lStartRec To lEndRec
                ' For example, a short average of 1200 and a long average of 1000 give 200.
                afVolOsc(j) = afShort(j) - afLong(j)
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Writes the weighted average of afValues over lPeriods records into afWeightedMovAvg; the
    ''' weighting is WMA's, and this method only checks the range and the period and logs errors.
    ''' </summary>
    Public Overrides Function indWeightedMovAvg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriods As Integer, ByRef afWeightedMovAvg() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' Only the input series bounds the range; the output is fitted by WMA.
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afValues)
            If lEndRec < lStartRec Or lPeriods < 1 Then Exit Function

            ' The output is passed straight to WMA, which writes from lStartRec.
            WMA(afValues, lStartRec, lEndRec, lPeriods, afWeightedMovAvg)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Williams' %R (-100 to 0): how far the close lies below the highest high of lPeriods
    ''' records, in percent of their high-low range.
    ''' </summary>
    Public Overrides Function indWillR(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afWILLR() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow, afClose)
            If lEndRec < lStartRec Or lPeriods < 1 Then Exit Function

            Dim lFrom As Integer
            Dim fHighest As Single
            Dim fLowest As Single

            ' The output is fitted before the loop, which writes every record from lStartRec.
            FitOutput(afWILLR, lEndRec)
            For j As Integer = lStartRec To lEndRec
                ' The window is clamped to lStartRec, so early records use the range there is.
                lFrom = Math.Max(lStartRec, j - lPeriods + 1)
                fHighest = Highest(afHigh, lFrom, j)
                fLowest = Lowest(afLow, lFrom, j)
                ' For example, a highest high of 20, a lowest low of 10 and a close of 17 give
                ' -30. A flat range gives -50, the negated middle of Ratio's scale.
                afWILLR(j) = CSng(-Ratio(CDbl(fHighest) - afClose(j), CDbl(fHighest) - fLowest))
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The zigzag of highs and lows that turns on a reversal of fPercentAdjusted percent:
    ''' anPeaks(j) is 1 where record j holds a turning high, anValleys(j) 1 where it holds a turning
    ''' low, and both are 0 elsewhere. The last leg, not yet reversed, has no turning point.
    ''' </summary>
    Public Overrides Function indZigZagOld(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal fPercentAdjusted As Single, ByRef anPeaks() As Integer, ByRef anValleys() As Integer) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow)
            ' A reversal of zero or less would turn on every tick, so such a percentage is
            ' rejected like a bad period.
            If lEndRec < lStartRec Or fPercentAdjusted <= 0 Then Exit Function

            ' The direction starts at 0, which passes both the >= 0 and the <= 0 tests, so the
            ' first turn can be either a peak or a valley.
            Dim nDirection As Integer
            Dim lHighRec As Integer = lStartRec
            Dim lLowRec As Integer = lStartRec
            ' For example, a reversal of 5 percent gives a factor of 0.05.
            Dim fFactor As Single = fPercentAdjusted / 100

            ' These Integer outputs are sized here rather than through FitOutput, growing with
            ' ReDim Preserve so any values already present are kept.
            If anPeaks Is Nothing Then
                ReDim anPeaks(lEndRec)
            ElseIf UBound(anPeaks) < lEndRec Then
                ReDim Preserve anPeaks(lEndRec)
            End If
            If anValleys Is Nothing Then
                ReDim anValleys(lEndRec)
            ElseIf UBound(anValleys) < lEndRec Then
                ReDim Preserve anValleys(lEndRec)
            End If
            ' Only the computed range is cleared, so stale marks there go away, while records
            ' before lStartRec keep their old values.
            For j As Integer = lStartRec To lEndRec
                anPeaks(j) = 0
                anValleys(j) = 0
            Next j

            For j As Integer = lStartRec + 1 To lEndRec
                ' While not falling, the candidate peak moves to any higher high; the strict >
                ' keeps the earlier record when highs are equal.
                If nDirection >= 0 AndAlso afHigh(j) > afHigh(lHighRec) Then lHighRec = j
                ' While not rising, the candidate valley moves to any lower low, keeping the
                ' earlier of equal lows.
                If nDirection <= 0 AndAlso afLow(j) < afLow(lLowRec) Then lLowRec = j
                ' lHighRec < j keeps a bar from confirming its own high. For example, a high of
                ' 100 with 5 percent is confirmed as a peak by a later low of 95 or less.
                If nDirection >= 0 AndAlso lHighRec < j AndAlso afLow(j) <= afHigh(lHighRec) * (1 - fFactor) Then
                    ' The fall from the high confirms it as a peak; the leg down starts here.
                    anPeaks(lHighRec) = 1
                    ' The direction turns down, and the valley search restarts at the confirming
                    ' record, so the next valley can only lie from here on.
                    nDirection = -1
                    lLowRec = j
                ElseIf nDirection <= 0 AndAlso lLowRec < j AndAlso afHigh(j) >= afLow(lLowRec) * (1 + fFactor) Then
                    ' The confirmed valley is marked at its own record, not at the record that
                    ' confirmed it.
                    anValleys(lLowRec) = 1
                    nDirection = 1
                    ' The peak search restarts at the confirming record, whose high is the first
                    ' candidate of the new leg.
                    lHighRec = j
                End If
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The lowest value of the records; 0 when there is none.
    ''' </summary>
    Public Overrides Function indMin(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single) As Single
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afValues)
            ' With no record, Exit Function returns the Single default 0, the same value a logged
            ' error gives.
            If lEndRec < lStartRec Then Exit Function

            ' The minimum is taken over the whole computed range at once, with no window.
            Return Lowest(afValues, lStartRec, lEndRec)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The highest value of the records; 0 when there is none.
    ''' </summary>
    Public Overrides Function indMax(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single) As Single
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afValues)
            ' With no record, the Single default 0 is returned, so 0 cannot be told apart from a
            ' real maximum of 0.
            If lEndRec < lStartRec Then Exit Function

            ' The maximum is taken over the whole computed range at once.
            Return Highest(afValues, lStartRec, lEndRec)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' A new array, record by record the lower of the two values; Nothing when there is no record.
    ''' </summary>
    Public Overrides Function indMinArray(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues1() As Single, ByRef afValues2() As Single) As Single()
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afValues1, afValues2)
            ' Exit Function here returns Nothing, the default for an array result.
            If lEndRec < lStartRec Then Exit Function

            ' The new array runs from 0 to lEndRec, so the slots before lStartRec hold 0 and not
            ' the inputs.
            Dim afMin(lEndRec) As Single
            For j As Integer = lStartRec To lEndRec
                ' For example, 5 and 3 give 3, record by record.
                afMin(j) = Math.Min(afValues1(j), afValues2(j))
            Next j
            Return afMin

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' A new array, record by record the higher of the two values; Nothing when there is no
    ''' record.
    ''' </summary>
    Public Overrides Function indMaxArray(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues1() As Single, ByRef afValues2() As Single) As Single()
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afValues1, afValues2)
            ' Exit Function here returns Nothing, the same value a logged error gives.
            If lEndRec < lStartRec Then Exit Function

            ' The fresh array holds 0 before lStartRec; only the computed range carries maxima.
            Dim afMax(lEndRec) As Single
            For j As Integer = lStartRec To lEndRec
                ' For example, 5 and 3 give 5.
                afMax(j) = Math.Max(afValues1(j), afValues2(j))
            Next j
            Return afMax

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Arms' ease of movement: the move of the bar's midpoint divided by its box ratio (volume
    ''' in 10,000s over the high-low range), averaged (simple) over lNumPeriods records.
    ''' </summary>
    Public Overrides Function indEaseOfMovement(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afVol() As Single, ByVal lNumPeriods As Integer, ByRef afEOM() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow, afVol)
            If lEndRec < lStartRec Or lNumPeriods < 1 Then Exit Function

            ' The per-record moves start at 0, which is what the start record and any zero-volume
            ' record keep.
            Dim afMove(lEndRec) As Single
            FitOutput(afEOM, lEndRec)
            ' The start record has no midpoint before it, so it holds 0.
            afEOM(lStartRec) = 0
            ' With a single record there is no move, so the 0 just written is the whole result.
            If lEndRec = lStartRec Then Return True
            For j As Integer = lStartRec + 1 To lEndRec
                ' A zero volume would divide by zero, so such a record keeps a move of 0.
                If afVol(j) <> 0 Then
                    ' For example, a midpoint rising from 10 to 10.5 with a range of 2 and a
                    ' volume of 20000 gives 0.5 * 2 * 10000 / 20000 = 0.5.
                    afMove(j) = CSng(((CDbl(afHigh(j)) + afLow(j)) / 2 - (CDbl(afHigh(j - 1)) + afLow(j - 1)) / 2) * (CDbl(afHigh(j)) - afLow(j)) * 10000 / afVol(j))
                End If
            Next j
            ' The average starts at lStartRec + 1, so the start record's placeholder 0 is neither
            ' averaged nor overwritten.
            SMA(afMove, lStartRec + 1, lEndRec, lNumPeriods, afEOM)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The negative volume index: from 1000 at lStartRec, it follows the close's percent change
    ''' on the records whose volume fell, and stays put on the others.
    ''' </summary>
    Public Overrides Function indNegVolumeIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVol() As Single, ByRef afVI() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afClose, afVol)
            If lEndRec < lStartRec Then Exit Function

            ' False selects the records whose volume fell.
            VolumeIndex(afClose, afVol, lStartRec, lEndRec, False, afVI)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The positive volume index: like the negative one, on the records whose volume rose.
    ''' </summary>
    Public Overrides Function indPosVolumeIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVol() As Single, ByRef afVI() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afClose, afVol)
            If lEndRec < lStartRec Then Exit Function

            ' True selects the records whose volume rose.
            VolumeIndex(afClose, afVol, lStartRec, lEndRec, True, afVI)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The volume price trend over lNumPeriods records: the sum of each record's volume times the
    ''' close's change as a fraction of the close before.
    ''' </summary>
    Public Overrides Function indVolumePriceTrend(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVol() As Single, ByVal lNumPeriods As Integer, ByRef afVPT() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afClose, afVol)
            If lEndRec < lStartRec Or lNumPeriods < 1 Then Exit Function

            ' The per-record values start at 0, and the start record keeps it because there is no
            ' close before it.
            Dim afBar(lEndRec) As Single
            For j As Integer = lStartRec + 1 To lEndRec
                ' For example, a volume of 1000 with the close going from 50 to 51 gives 1000 * 1
                ' / 50 = 20. A zero earlier close leaves 0.
                If afClose(j - 1) <> 0 Then afBar(j) = afVol(j) * (afClose(j) - afClose(j - 1)) / afClose(j - 1)
            Next j
            ' The moving sum starts at lStartRec, so it includes the start record's 0.
            MovingSum(afBar, lStartRec, lEndRec, lNumPeriods, afVPT)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' How far the close has broken away from its median over lPeriodsMedian records, in units
    ''' of the Wilder average true range over lPeriodsATR records.
    ''' </summary>
    Public Overrides Function indVolatilityBreakout(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriodsATR As Integer, ByVal lPeriodsMedian As Integer, ByRef afVolatilityBreak() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            ' The opens bound the range although they are never read in the computation.
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afOpen, afHigh, afLow, afClose)
            If lEndRec < lStartRec Or lPeriodsATR < 1 Or lPeriodsMedian < 1 Then Exit Function

            ' The Wilder average true range comes back as a new array, starting at lStartRec.
            Dim afATR() As Single = AverageTrueRange(afHigh, afLow, afClose, lStartRec, lEndRec, lPeriodsATR)
            Dim lFrom As Integer
            Dim afWindow() As Single
            Dim fMedian As Single

            FitOutput(afVolatilityBreak, lEndRec)
            For j As Integer = lStartRec To lEndRec
                lFrom = Math.Max(lStartRec, j - lPeriodsMedian + 1)
                ' The window copy holds j - lFrom + 1 closes; it is sized again on each record
                ' because early windows are shorter.
                ReDim afWindow(j - lFrom)
                ' Sorting happens on the copy, so the caller's closes keep their order.
                Array.Copy(afClose, lFrom, afWindow, 0, afWindow.Length)
                Array.Sort(afWindow)
                ' For example, sorted {1, 2, 3} gives 2, and sorted {1, 2, 3, 4} gives the mean of
                ' the two middle values, 2.5.
                If afWindow.Length Mod 2 = 1 Then
                    fMedian = afWindow(afWindow.Length \ 2)
                Else
                    fMedian = (afWindow(afWindow.Length \ 2 - 1) + afWindow(afWindow.Length \ 2)) / 2
                End If
                ' For example, a close of 55 over a median of 50 with an average true range of 2
                ' gives 2.5. A zero average true range gives 0.
                If afATR(j) > 0 Then afVolatilityBreak(j) = (afClose(j) - fMedian) / afATR(j) Else afVolatilityBreak(j) = 0
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Wilder's accumulation swing index, summed over lPeriods records (see indSwingIndex).
    ''' </summary>
    Public Overrides Function indAccumulationSwingIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal fLimitMove As Single, ByRef afAccSwingIndex() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afOpen, afHigh, afLow, afClose)
            If lEndRec < lStartRec Or lPeriods < 1 Then Exit Function

            ' The swing values start at 0, and the start record keeps it because SwingIndex reads
            ' the record before.
            Dim afSwing(lEndRec) As Single
            For j As Integer = lStartRec + 1 To lEndRec
                ' SwingIndex returns 0 for every record when fLimitMove is 0, so the sum is then 0
                ' throughout.
                afSwing(j) = SwingIndex(afOpen, afHigh, afLow, afClose, fLimitMove, j)
            Next j
            ' For example, with lPeriods 3, swings 0, 10, -4, 6 sum to 0, 10, 6, 12.
            MovingSum(afSwing, lStartRec, lEndRec, lPeriods, afAccSwingIndex)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Aroon up and down (0 to 100) of one series: how recent its highest and its lowest value of
    ''' the last lPeriod + 1 records are (100 now, 0 lPeriod records back); the oscillator is up
    ''' less down.
    ''' </summary>
    Public Overrides Function indAroonOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriod As Integer, ByRef afAroonUp() As Single, ByRef afAroonDown() As Single, ByRef afAroonOsc() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afValues)
            If lEndRec < lStartRec Or lPeriod < 1 Then Exit Function

            Dim lHighRec As Integer
            Dim lLowRec As Integer

            ' All three outputs are fitted before the loop, which writes each of them on every
            ' record.
            FitOutput(afAroonUp, lEndRec)
            FitOutput(afAroonDown, lEndRec)
            FitOutput(afAroonOsc, lEndRec)
            For j As Integer = lStartRec To lEndRec
                ' Both searches start at the current record, so with no higher or lower value it
                ' counts as its own extreme, 0 records back.
                lHighRec = j
                lLowRec = j
                ' The scan goes back to at most lPeriod records before j, so lPeriod + 1 records
                ' in all. Since it runs from newer to older and needs a strictly greater value,
                ' equal extremes keep the most recent record.
                For k As Integer = j - 1 To Math.Max(lStartRec, j - lPeriod) Step -1
                    If afValues(k) > afValues(lHighRec) Then lHighRec = k
                    If afValues(k) < afValues(lLowRec) Then lLowRec = k
                Next k
                ' For example, with lPeriod 25 and the highest value 5 records back, the result is
                ' 100 * 20 / 25 = 80.
                afAroonUp(j) = CSng(100 * (lPeriod - (j - lHighRec)) / lPeriod)
                afAroonDown(j) = CSng(100 * (lPeriod - (j - lLowRec)) / lPeriod)
                afAroonOsc(j) = afAroonUp(j) - afAroonDown(j)
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The balance of power, (close - open) / (high - low), averaged (simple) over lPeriods
    ''' records.
    ''' </summary>
    Public Overrides Function indBalanceOfPower(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afBOP() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afOpen, afHigh, afLow, afClose)
            If lEndRec < lStartRec Or lPeriods < 1 Then Exit Function

            ' The per-record values start at 0, so a flat bar keeps 0.
            Dim afBar(lEndRec) As Single
            For j As Integer = lStartRec To lEndRec
                ' For example, open 10, close 11, high 12 and low 9 give 1 / 3 ≈ 0.333.
                If afHigh(j) > afLow(j) Then afBar(j) = (afClose(j) - afOpen(j)) / (afHigh(j) - afLow(j))
            Next j
            ' The simple average starts at lStartRec and goes straight into the caller's output.
            SMA(afBar, lStartRec, lEndRec, lPeriods, afBOP)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Chaikin's volatility: the change, in percent, of the exponential average of the high-low
    ''' range over lPeriod records against its value lPeriod records before.
    ''' </summary>
    Public Overrides Function indChaikinVolatility(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lPeriod As Integer, ByRef afChaikinVolatility() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow)
            If lEndRec < lStartRec Or lPeriod < 1 Then Exit Function

            ' The range lives in a local array, so the caller's highs and lows stay as they are.
            Dim afRange(lEndRec) As Single
            For j As Integer = lStartRec To lEndRec
                afRange(j) = afHigh(j) - afLow(j)
            Next j
            ' The source and destination are the same array, so the raw ranges are replaced by
            ' their exponential average.
            EMA(afRange, lStartRec, lEndRec, lPeriod, afRange)
            FitOutput(afChaikinVolatility, lEndRec)
            For j As Integer = lStartRec To lEndRec
                ' Setting 0 first covers early records and a zero base average.
                afChaikinVolatility(j) = 0
                If j - lPeriod >= lStartRec AndAlso afRange(j - lPeriod) <> 0 Then
                    ' For example, with lPeriod 10, an averaged range of 2.2 against 2.0 ten
                    ' records before gives 10.
                    afChaikinVolatility(j) = 100 * (afRange(j) - afRange(j - lPeriod)) / afRange(j - lPeriod)
                End If
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The detrended price oscillator: the close less the simple average of lPeriod records as it
    ''' stood lPeriod / 2 + 1 records before (so it reads no later record).
    ''' </summary>
    Public Overrides Function indDetrendedPriceOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afDPO() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afClose)
            If lEndRec < lStartRec Or lPeriod < 1 Then Exit Function

            Dim afSMA() As Single = Nothing
            ' For example, lPeriod 20 gives a shift of 11, and lPeriod 1 gives 1.
            Dim lShift As Integer = lPeriod \ 2 + 1

            ' The simple average goes into a local array, which is read lShift records back.
            SMA(afClose, lStartRec, lEndRec, lPeriod, afSMA)
            FitOutput(afDPO, lEndRec)
            For j As Integer = lStartRec To lEndRec
                ' For example, with a shift of 11, record j uses the average as it stood at j -
                ' 11. Records whose shifted index falls before lStartRec get 0.
                If j - lShift >= lStartRec Then afDPO(j) = afClose(j) - afSMA(j - lShift) Else afDPO(j) = 0
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Elder's force index: the volume times the close's change from the record before.
    ''' </summary>
    Public Overrides Function indForceIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afForceIndex() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afClose, afVolume)
            If lEndRec < lStartRec Then Exit Function

            FitOutput(afForceIndex, lEndRec)
            ' The start record has no close before it, so it holds 0.
            afForceIndex(lStartRec) = 0
            For j As Integer = lStartRec + 1 To lEndRec
                ' For example, a volume of 1000 with the close going from 50 to 50.5 gives 500.
                afForceIndex(j) = afVolume(j) * (afClose(j) - afClose(j - 1))
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Keltner's channel: the simple average of the typical price over lPeriods records, plus and
    ''' minus the simple average of the high-low range over the same records.
    ''' </summary>
    Public Overrides Function indKeltnerChannel(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afKeltnerChUp() As Single, ByRef afKeltnerChDown() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow, afClose)
            If lEndRec < lStartRec Or lPeriods < 1 Then Exit Function

            Dim afTypical() As Single = Nothing
            ' The range is a local array, so the bands never change the caller's inputs.
            Dim afRange(lEndRec) As Single

            TypicalPrices(afHigh, afLow, afClose, lStartRec, lEndRec, afTypical)
            For j As Integer = lStartRec To lEndRec
                afRange(j) = afHigh(j) - afLow(j)
            Next j
            ' The source and destination are the same array, so the typical prices are replaced by
            ' their simple average before the bands are built.
            SMA(afTypical, lStartRec, lEndRec, lPeriods, afTypical)
            ' The range is averaged the same way, over the same records, so the band width matches
            ' the centre line record for record.
            SMA(afRange, lStartRec, lEndRec, lPeriods, afRange)
            FitOutput(afKeltnerChUp, lEndRec)
            FitOutput(afKeltnerChDown, lEndRec)
            For j As Integer = lStartRec To lEndRec
                ' For example, an average typical price of 100 with an average range of 3 gives
                ' bands at 103 and 97.
                afKeltnerChUp(j) = afTypical(j) + afRange(j)
                afKeltnerChDown(j) = afTypical(j) - afRange(j)
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The MACD histogram: the MACD line (lPeriod1 less lPeriod2 exponential average) less its
    ''' signal line, the exponential average of the MACD over lPeriod3 records.
    ''' </summary>
    Public Overrides Function indMACDHistogram(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByVal lPeriod3 As Integer, ByRef afMACDValues() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afValues)
            ' All three periods must be at least 1, because each of them feeds an exponential
            ' average.
            If lEndRec < lStartRec Or lPeriod1 < 1 Or lPeriod2 < 1 Or lPeriod3 < 1 Then Exit Function

            Dim afMACD() As Single = Nothing
            Dim afSignal() As Single = Nothing

            ' The MACD line goes into a local array, because the caller's output receives only the
            ' histogram.
            AverageDifference(afValues, lStartRec, lEndRec, lPeriod1, lPeriod2, False, afMACD)
            ' The signal line averages the MACD from lStartRec, so its first value equals the
            ' first MACD value.
            EMA(afMACD, lStartRec, lEndRec, lPeriod3, afSignal)
            FitOutput(afMACDValues, lEndRec)
            For j As Integer = lStartRec To lEndRec
                ' For example, a MACD of 1.2 and a signal of 1.0 give 0.2.
                afMACDValues(j) = afMACD(j) - afSignal(j)
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The middle of the bar, (high + low) / 2.
    ''' </summary>
    Public Overrides Function indMedianPrice(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afMedianPrice() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow)
            If lEndRec < lStartRec Then Exit Function

            FitOutput(afMedianPrice, lEndRec)
            For j As Integer = lStartRec To lEndRec
                ' For example, a high of 11 and a low of 9 give 10.
                afMedianPrice(j) = (afHigh(j) + afLow(j)) / 2
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The percentage volume oscillator: the lPeriod1 less the lPeriod2 exponential average of
    ''' the volume, in percent of the lPeriod2 average.
    ''' </summary>
    Public Overrides Function indPercentageVolumeOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afVolume() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByRef afPercentageVolOsc() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afVolume)
            If lEndRec < lStartRec Or lPeriod1 < 1 Or lPeriod2 < 1 Then Exit Function

            ' True asks for the difference in percent of the second average, which is 0 where that
            ' average is 0.
            AverageDifference(afVolume, lStartRec, lEndRec, lPeriod1, lPeriod2, True, afPercentageVolOsc)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The percentage price oscillator: the lPeriodShort less the lPeriodLong exponential average
    ''' of the closes, in percent of the lPeriodLong average.
    ''' </summary>
    Public Overrides Function indPriceOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriodShort As Integer, ByVal lPeriodLong As Integer, ByRef afPriceOscillator() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afClose)
            If lEndRec < lStartRec Or lPeriodShort < 1 Or lPeriodLong < 1 Then Exit Function

            ' For example, a short average of 101 and a long average of 100 give 1 percent.
            AverageDifference(afClose, lStartRec, lEndRec, lPeriodShort, lPeriodLong, True, afPriceOscillator)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Dorsey's relative volatility index (0 to 100): an RSI whose gains and losses are the
    ''' standard deviation of the closes over lStdDevPeriods records, on the records that closed up
    ''' and down, Wilder-averaged over lPeriods records.
    ''' </summary>
    Public Overrides Function indRelativeVolatilityIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal lStdDevPeriods As Integer, ByRef afRVI() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afClose)
            ' Both periods are checked, because one sets the standard deviation window and the
            ' other sets the smoothing.
            If lEndRec < lStartRec Or lPeriods < 1 Or lStdDevPeriods < 1 Then Exit Function

            Dim afUp(lEndRec) As Single
            Dim afDown(lEndRec) As Single
            Dim fStdDev As Single

            FitOutput(afRVI, lEndRec)
            ' The start record has no change, so it holds 0 instead of the neutral 50.
            afRVI(lStartRec) = 0
            ' With one record no change exists, so the single 0 is the result.
            If lEndRec = lStartRec Then Return True
            For j As Integer = lStartRec + 1 To lEndRec
                ' The standard deviation window is clamped to lStartRec, so early records use the
                ' closes there are.
                fStdDev = StdDev(afClose, Math.Max(lStartRec, j - lStdDevPeriods + 1), j)
                ' An unchanged close sets neither array, so that record adds 0 to both sides.
                If afClose(j) > afClose(j - 1) Then afUp(j) = fStdDev
                If afClose(j) < afClose(j - 1) Then afDown(j) = fStdDev
            Next j
            ' The source and destination are the same array, so each raw value is replaced by its
            ' Wilder average, which starts at lStartRec + 1.
            WilderMA(afUp, lStartRec + 1, lEndRec, lPeriods, afUp)
            WilderMA(afDown, lStartRec + 1, lEndRec, lPeriods, afDown)
            For j As Integer = lStartRec + 1 To lEndRec
                ' For example, an averaged up value of 2 against a down value of 1 gives 66.67.
                ' Both at 0 give 50.
                afRVI(j) = CSng(Ratio(afUp(j), CDbl(afUp(j)) + afDown(j)))
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Wilder's swing index of each record against the one before, for a limit move of
    ''' fLimitMove (0 where there is none).
    ''' </summary>
    Public Overrides Function indSwingIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal fLimitMove As Single, ByRef afSwingIndex() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afOpen, afHigh, afLow, afClose)
            If lEndRec < lStartRec Then Exit Function

            FitOutput(afSwingIndex, lEndRec)
            ' The start record has no record before it to swing against, so it holds 0.
            afSwingIndex(lStartRec) = 0
            For j As Integer = lStartRec + 1 To lEndRec
                ' Each record is computed on its own against the record before, with no averaging.
                afSwingIndex(j) = SwingIndex(afOpen, afHigh, afLow, afClose, fLimitMove, j)
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The trading channel index: a channel index of the typical price against its exponential
    ''' average over lPeriod1 records (the distance over 0.015 times the exponential average of the
    ''' absolute distance), exponentially averaged over lPeriod2 records.
    ''' </summary>
    Public Overrides Function indTradingChannelIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByRef afTCI() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow, afClose)
            If lEndRec < lStartRec Or lPeriod1 < 1 Or lPeriod2 < 1 Then Exit Function

            Dim afTypical() As Single = Nothing
            Dim afAverage() As Single = Nothing
            ' The distances and the raw index are locals sized to lEndRec, so only the final
            ' average reaches the caller.
            Dim afDistance(lEndRec) As Single
            Dim afIndex(lEndRec) As Single

            TypicalPrices(afHigh, afLow, afClose, lStartRec, lEndRec, afTypical)
            ' The average uses lPeriod1, the same period as the distance average below.
            EMA(afTypical, lStartRec, lEndRec, lPeriod1, afAverage)
            For j As Integer = lStartRec To lEndRec
                afDistance(j) = Math.Abs(afTypical(j) - afAverage(j))
            Next j
            ' The source and destination are the same array, so the raw distances are replaced by
            ' their average.
            EMA(afDistance, lStartRec, lEndRec, lPeriod1, afDistance)
            For j As Integer = lStartRec To lEndRec
                ' For example, a typical price of 102 over an average of 100 with an average
                ' distance of 1 gives 2 / 0.015 ≈ 133.3. A zero distance leaves the index at 0.
                If afDistance(j) > 0 Then afIndex(j) = CSng((afTypical(j) - afAverage(j)) / (0.015 * afDistance(j)))
            Next j
            ' The second period, lPeriod2, only smooths the finished index.
            EMA(afIndex, lStartRec, lEndRec, lPeriod2, afTCI)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The trend intensity index (0 to 100): the share of the closes' deviations above their
    ''' simple average over lMajorPeriod records, in all their deviations over the last
    ''' lMinorPeriod records.
    ''' </summary>
    Public Overrides Function indTrendIntensityIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lMajorPeriod As Integer, ByVal lMinorPeriod As Integer, ByRef afTII() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afClose)
            If lEndRec < lStartRec Or lMajorPeriod < 1 Or lMinorPeriod < 1 Then Exit Function

            Dim afSMA() As Single = Nothing
            Dim dUp As Double
            Dim dDown As Double

            ' The simple average uses the major period and is read at every record of the minor
            ' window.
            SMA(afClose, lStartRec, lEndRec, lMajorPeriod, afSMA)
            FitOutput(afTII, lEndRec)
            For j As Integer = lStartRec To lEndRec
                dUp = 0
                dDown = 0
                ' The minor window is clamped to lStartRec, so early records sum fewer deviations.
                For k As Integer = Math.Max(lStartRec, j - lMinorPeriod + 1) To j
                    ' A close equal to its average adds 0 to the down side, so it changes neither
                    ' sum.
                    If afClose(k) > afSMA(k) Then dUp = dUp + (afClose(k) - afSMA(k)) Else dDown = dDown + (afSMA(k) - afClose(k))
                Next k
                ' For example, upward deviations of 6 and downward of 2 give 75. With no deviation
                ' at all, the result is 50.
                afTII(j) = CSng(Ratio(dUp, dUp + dDown))
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The triangular moving average: a simple average of a simple average, whose two periods
    ''' add up to lPeriod + 1.
    ''' </summary>
    Public Overrides Function indTriangularMovingAverage(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lPeriod As Integer, ByRef afTMA() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afPrice)
            If lEndRec < lStartRec Or lPeriod < 1 Then Exit Function

            Dim afFirst() As Single = Nothing
            ' For example, lPeriod 10 gives periods 5 and 6, and lPeriod 9 gives 5 and 5; each
            ' pair adds up to lPeriod + 1.
            SMA(afPrice, lStartRec, lEndRec, (lPeriod + 1) \ 2, afFirst)
            ' The second average reads the first, so the order of these two calls matters.
            SMA(afFirst, lStartRec, lEndRec, lPeriod \ 2 + 1, afTMA)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The typical price, (high + low + close) / 3.
    ''' </summary>
    Public Overrides Function indTypicalPrice(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afTypicalPrice() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow, afClose)
            If lEndRec < lStartRec Then Exit Function

            ' The typical prices go straight into the caller's output.
            TypicalPrices(afHigh, afLow, afClose, lStartRec, lEndRec, afTypicalPrice)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Williams' ultimate oscillator (0 to 100): the buying pressure (close less the lower of low
    ''' and the close before) over the true range, summed over each of the three periods, weighted
    ''' 4, 2 and 1.
    ''' </summary>
    Public Overrides Function indUltimateOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByVal lPeriod3 As Integer, ByRef afUltimateOsc() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow, afClose)
            If lEndRec < lStartRec Or lPeriod1 < 1 Or lPeriod2 < 1 Or lPeriod3 < 1 Then Exit Function

            Dim afPressure(lEndRec) As Single
            Dim afRange(lEndRec) As Single
            ' The periods and their weights are paired by index, so the first period gets weight
            ' 4.
            Dim anPeriod() As Integer = New Integer() {lPeriod1, lPeriod2, lPeriod3}
            Dim anWeight() As Integer = New Integer() {4, 2, 1}
            Dim dPressure As Double
            Dim dRange As Double
            Dim dSum As Double

            For j As Integer = lStartRec To lEndRec
                ' The start record has no close before it, so it uses its own low and its plain
                ' high-low range.
                If j > lStartRec Then
                    ' The true low is the lower of the low and the close before. For example,
                    ' close 11, low 10 and a close before of 9 give a pressure of 2.
                    afPressure(j) = afClose(j) - Math.Min(afLow(j), afClose(j - 1))
                    afRange(j) = TrueRange(afHigh, afLow, afClose, j)
                Else
                    afPressure(j) = afClose(j) - afLow(j)
                    afRange(j) = afHigh(j) - afLow(j)
                End If
            Next j
            FitOutput(afUltimateOsc, lEndRec)
            For j As Integer = lStartRec To lEndRec
                dSum = 0
                For n As Integer = 0 To 2
                    dPressure = 0
                    dRange = 0
                    ' Each of the three windows is clamped to lStartRec, so early records use the
                    ' records there are.
                    For k As Integer = Math.Max(lStartRec, j - anPeriod(n) + 1) To j
                        dPressure = dPressure + afPressure(k)
                        dRange = dRange + afRange(k)
                    Next k
                    ' A window with no range adds nothing, so its weight is lost and the result
                    ' leans toward 0.
                    If dRange > 0 Then dSum = dSum + anWeight(n) * dPressure / dRange
                Next n
                ' The weights sum to 7. For example, ratios of 0.6, 0.5 and 0.4 give 100 * 3.8 / 7
                ' ≈ 54.29.
                afUltimateOsc(j) = CSng(100 * dSum / 7)
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The vertical horizontal filter: the range of the closes over lPeriod records divided by
    ''' the sum of their absolute changes.
    ''' </summary>
    Public Overrides Function indVerticalHorizontalFilter(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afVHF() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afClose)
            If lEndRec < lStartRec Or lPeriod < 1 Then Exit Function

            Dim lFrom As Integer
            Dim dChanges As Double

            FitOutput(afVHF, lEndRec)
            For j As Integer = lStartRec To lEndRec
                lFrom = Math.Max(lStartRec, j - lPeriod + 1)
                dChanges = 0
                ' The changes start no earlier than lStartRec + 1, because each reads the record
                ' before. Past that point, the first change reaches back to lFrom - 1.
                For k As Integer = Math.Max(lStartRec + 1, lFrom) To j
                    ' For example, closes 10, 12, 11, 13 after a close of 9 give changes summing
                    ' to 6; with a range of 3, the result is 0.5.
                    dChanges = dChanges + Math.Abs(afClose(k) - afClose(k - 1))
                Next k
                ' With no change at all the ratio has no meaning, so the record gets 0.
                If dChanges > 0 Then afVHF(j) = CSng((Highest(afClose, lFrom, j) - Lowest(afClose, lFrom, j)) / dChanges) Else afVHF(j) = 0
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The volatility ratio: the record's true range divided by the simple average true range of
    ''' the lPeriod records before it.
    ''' </summary>
    Public Overrides Function indVolatilityRatio(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afVolatilityRatio() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow, afClose)
            If lEndRec < lStartRec Or lPeriod < 1 Then Exit Function

            ' The true ranges come back as a new array, which is read both as the numerator and
            ' through its average.
            Dim afTR() As Single = TrueRanges(afHigh, afLow, afClose, lStartRec, lEndRec)
            Dim afATR() As Single = Nothing

            ' The simple average goes into a local array that is read one record back.
            SMA(afTR, lStartRec, lEndRec, lPeriod, afATR)
            FitOutput(afVolatilityRatio, lEndRec)
            ' The start record has no earlier average, so it holds 0.
            afVolatilityRatio(lStartRec) = 0
            For j As Integer = lStartRec + 1 To lEndRec
                ' Using the average at j - 1 keeps the record's own range out of its divisor. For
                ' example, a true range of 3 over an earlier average of 2 gives 1.5.
                If afATR(j - 1) > 0 Then afVolatilityRatio(j) = afTR(j) / afATR(j - 1) Else afVolatilityRatio(j) = 0
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The Wilder average true range over lVolPeriods records, in percent of the simple average
    ''' close over lMAPeriods records.
    ''' </summary>
    Public Overrides Function indVolatilityPriceRatio(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lVolPeriods As Integer, ByVal lMAPeriods As Integer, ByRef afVolatilityPriceRatio() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow, afClose)
            ' Both periods are checked, because each of them sets an average.
            If lEndRec < lStartRec Or lVolPeriods < 1 Or lMAPeriods < 1 Then Exit Function

            ' The Wilder average true range comes back as a new array.
            Dim afATR() As Single = AverageTrueRange(afHigh, afLow, afClose, lStartRec, lEndRec, lVolPeriods)
            Dim afSMA() As Single = Nothing

            SMA(afClose, lStartRec, lEndRec, lMAPeriods, afSMA)
            FitOutput(afVolatilityPriceRatio, lEndRec)
            For j As Integer = lStartRec To lEndRec
                ' For example, an average true range of 2 against an average close of 50 gives 4
                ' percent. A zero average close gives 0.
                If afSMA(j) <> 0 Then afVolatilityPriceRatio(j) = 100 * afATR(j) / afSMA(j) Else afVolatilityPriceRatio(j) = 0
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Wilder's volatility, the average true range: the Wilder average of the true range over
    ''' lPeriod records.
    ''' </summary>
    Public Overrides Function indWildersVolatility(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afWVI() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afHigh, afLow, afClose)
            If lEndRec < lStartRec Or lPeriod < 1 Then Exit Function

            ' The true ranges are built from lStartRec and averaged straight into the caller's
            ' output.
            WilderMA(TrueRanges(afHigh, afLow, afClose, lStartRec, lEndRec), lStartRec, lEndRec, lPeriod, afWVI)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The zero-lag exponential average: the exponential average over lPeriod records of the
    ''' price plus its change over (lPeriod - 1) / 2 records.
    ''' </summary>
    Public Overrides Function indZeroLagExponentialMovingAverage(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lPeriod As Integer, ByRef afZEMA() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afPrice)
            If lEndRec < lStartRec Or lPeriod < 1 Then Exit Function

            ' The adjusted prices are a local array, so the caller's prices stay as they are.
            Dim afAdjusted(lEndRec) As Single
            ' For example, lPeriod 10 gives a lag of 4, and lPeriod 1 or 2 gives 0, so the price
            ' is then used as it is.
            Dim lLag As Integer = (lPeriod - 1) \ 2

            For j As Integer = lStartRec To lEndRec
                ' Twice the price less the lagged price is the price plus its change. For example,
                ' 52 with 50 four records back gives 54. The lagged index is clamped to lStartRec.
                afAdjusted(j) = 2 * afPrice(j) - afPrice(Math.Max(lStartRec, j - lLag))
            Next j
            ' The exponential average uses the full lPeriod on the adjusted series.
            EMA(afAdjusted, lStartRec, lEndRec, lPeriod, afZEMA)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The highest high of the last lPeriods records.
    ''' </summary>
    Public Overrides Function indHighestHigh(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByVal lPeriods As Integer, ByRef afHighestHigh() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afHigh)
            If lEndRec < lStartRec Or lPeriods < 1 Then Exit Function

            FitOutput(afHighestHigh, lEndRec)
            For j As Integer = lStartRec To lEndRec
                ' The window is clamped to lStartRec, so early records use the highs there are.
                afHighestHigh(j) = Highest(afHigh, Math.Max(lStartRec, j - lPeriods + 1), j)
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The number of gaps among the last lPeriods records: an open above the high before (counted
    ''' when bCountGapUp) or below the low before (when bCountGapDown) by at least fValue, read in
    ''' the unit nUnits gives: points, percent of the close before, or times the Wilder average
    ''' true range over lATRPeriods records as it stood the record before.
    ''' </summary>
    Public Overrides Function indGapCounter(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal fValue As Single, ByVal nUnits As enuPriceUnit, ByVal lATRPeriods As Integer, ByVal bCountGapUp As Boolean, ByVal bCountGapDown As Boolean, ByRef afCount() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afOpen, afHigh, afLow, afClose)
            ' The ATR period is checked only when the unit is the average true range, so other
            ' units accept any value there.
            If lEndRec < lStartRec Or lPeriods < 1 Or (nUnits = enuPriceUnit.enuPriceUnitATR And lATRPeriods < 1) Then Exit Function

            Dim afATR() As Single = Nothing
            Dim afGap(lEndRec) As Single
            Dim fMinimum As Single

            ' The average true range is built only for that unit; otherwise afATR stays Nothing
            ' and is never read.
            If nUnits = enuPriceUnit.enuPriceUnitATR Then afATR = AverageTrueRange(afHigh, afLow, afClose, lStartRec, lEndRec, lATRPeriods)
            ' Gaps start at lStartRec + 1, because each compares with the record before; the start
            ' record counts as no gap.
            For j As Integer = lStartRec + 1 To lEndRec
                Select Case nUnits
                    Case enuPriceUnit.enuPriceUnitATR
                        ' The average as of j - 1 keeps the gap bar itself out of its own
                        ' threshold.
                        fMinimum = fValue * afATR(j - 1)
                    Case enuPriceUnit.enuPriceUnitPercent
                        ' For example, a value of 2 percent with a close before of 50 gives a
                        ' minimum gap of 1.
                        fMinimum = fValue * afClose(j - 1) / 100
                    Case enuPriceUnit.enuPriceUnitPoints
                        fMinimum = fValue
                    Case Else
                        ' Any other unit sets a minimum of 0, so every gap counts.
                        fMinimum = 0
                End Select
                ' For example, a high before of 50, an open of 51 and a minimum of 0.5 mark a gap.
                If bCountGapUp AndAlso afOpen(j) > afHigh(j - 1) AndAlso afOpen(j) - afHigh(j - 1) >= fMinimum Then afGap(j) = 1
                ' An open cannot lie both above the high and below the low, so with both flags set
                ' the mark is still at most 1.
                If bCountGapDown AndAlso afOpen(j) < afLow(j - 1) AndAlso afLow(j - 1) - afOpen(j) >= fMinimum Then afGap(j) = 1
            Next j
            ' The moving sum turns the marks into a count over the last lPeriods records.
            MovingSum(afGap, lStartRec, lEndRec, lPeriods, afCount)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The lowest low of the last lPeriods records.
    ''' </summary>
    Public Overrides Function indLowestLow(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afLow() As Single, ByVal lPeriods As Integer, ByRef afLowestLow() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afLow)
            If lEndRec < lStartRec Or lPeriods < 1 Then Exit Function

            FitOutput(afLowestLow, lEndRec)
            For j As Integer = lStartRec To lEndRec
                ' The window is clamped to lStartRec, so early records use the lows there are.
                afLowestLow(j) = Lowest(afLow, Math.Max(lStartRec, j - lPeriods + 1), j)
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The beta of the target against the reference: the covariance of their one-record returns
    ''' over lPeriods records divided by the variance of the reference's returns.
    ''' </summary>
    Public Overrides Function indBeta(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afTargetClose() As Single, ByRef afReferenceClose() As Single, ByRef afBeta() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afTargetClose, afReferenceClose)
            If lEndRec < lStartRec Or lPeriods < 1 Then Exit Function

            ' Both return series come back as new arrays, 0 at lStartRec.
            Dim afTarget() As Single = Returns(afTargetClose, lStartRec, lEndRec)
            Dim afReference() As Single = Returns(afReferenceClose, lStartRec, lEndRec)
            Dim lFrom As Integer
            Dim dVariance As Double

            FitOutput(afBeta, lEndRec)
            ' The start record has no return, so it holds 0.
            afBeta(lStartRec) = 0
            For j As Integer = lStartRec + 1 To lEndRec
                ' The window starts no earlier than lStartRec + 1, so the placeholder return at
                ' lStartRec never enters the statistics.
                lFrom = Math.Max(lStartRec + 1, j - lPeriods + 1)
                ' The covariance of the reference with itself is its variance, the divisor.
                dVariance = Covariance(afReference, afReference, lFrom, j)
                ' For example, a covariance of 0.0002 and a variance of 0.0001 give 2. A
                ' one-record window has a variance of 0, so it gives 0.
                If dVariance > 0 Then afBeta(j) = CSng(Covariance(afTarget, afReference, lFrom, j) / dVariance) Else afBeta(j) = 0
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Pearson's correlation (-1 to 1) of the two series over lPeriods records.
    ''' </summary>
    Public Overrides Function indCorrelation(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByVal lPeriods As Integer, ByRef afCorrelation() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afData1, afData2)
            If lEndRec < lStartRec Or lPeriods < 1 Then Exit Function

            FitOutput(afCorrelation, lEndRec)
            For j As Integer = lStartRec To lEndRec
                ' The window is clamped to lStartRec. A single record has no variance, so
                ' Correlation gives 0 there.
                afCorrelation(j) = Correlation(afData1, afData2, Math.Max(lStartRec, j - lPeriods + 1), j)
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The correlation of the two series normalized to their one-record returns, so price levels
    ''' and trends drop out: Pearson's correlation of the returns over lPeriods records.
    ''' </summary>
    Public Overrides Function indCorrelationNormalized(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByVal lPeriods As Integer, ByRef afCorrelation() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afData1, afData2)
            If lEndRec < lStartRec Or lPeriods < 1 Then Exit Function

            ' Both return series start at lStartRec + 1, 0 before that.
            Dim afReturns1() As Single = Returns(afData1, lStartRec, lEndRec)
            Dim afReturns2() As Single = Returns(afData2, lStartRec, lEndRec)

            FitOutput(afCorrelation, lEndRec)
            ' The start record has no return, so it holds 0.
            afCorrelation(lStartRec) = 0
            For j As Integer = lStartRec + 1 To lEndRec
                ' The window is clamped to lStartRec + 1, so the placeholder returns are left out.
                afCorrelation(j) = Correlation(afReturns1, afReturns2, Math.Max(lStartRec + 1, j - lPeriods + 1), j)
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The (population) covariance of the two series over lPeriods records.
    ''' </summary>
    Public Overrides Function indCoVariance(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByVal lPeriods As Integer, ByRef afCoVariance() As Single) As Boolean
        ' This holder is filled only when the exception filter runs.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lEndRec As Integer = LastRec(lStartRec, lNumRec, afData1, afData2)
            If lEndRec < lStartRec Or lPeriods < 1 Then Exit Function

            FitOutput(afCoVariance, lEndRec)
            For j As Integer = lStartRec To lEndRec
                ' The window is clamped to lStartRec; the Double result is narrowed to Single on
                ' write.
                afCoVariance(j) = CSng(Covariance(afData1, afData2, Math.Max(lStartRec, j - lPeriods + 1), j))
            Next j
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' 100 times dPart / dWhole, or 50 when dWhole is 0.
    ''' </summary>
    Private Shared Function Ratio(ByVal dPart As Double, ByVal dWhole As Double) As Double
        ' Without this check, 0 / 0 in Double would give NaN rather than an error, so a flat case
        ' would silently pass NaN on.
        If dWhole = 0 Then Return 50
        ' For example, 3 out of 4 gives 75.
        Return 100 * dPart / dWhole
    End Function

    ''' <summary>
    ''' The line is written from lStartRec to lEndRec only, so the output's earlier records stay as
    ''' they were.
    ''' </summary>
    Private Shared Sub AccumDistLine(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afAccumDist() As Single)
        ' The running total starts at 0 for each call.
        Dim dAD As Double

        ' The output is fitted before the loop, which writes every record from lStartRec.
        FitOutput(afAccumDist, lEndRec)
        For j As Integer = lStartRec To lEndRec
            ' A flat bar adds nothing, but the total is still written, so the line carries on
            ' unchanged.
            If afHigh(j) > afLow(j) Then
                ' For example, high 10, low 8, close 9.5 and volume 100 give (1.5 - 0.5) / 2 * 100
                ' = 50.
                dAD = dAD + ((CDbl(afClose(j)) - afLow(j)) - (CDbl(afHigh(j)) - afClose(j))) / (CDbl(afHigh(j)) - afLow(j)) * afVolume(j)
            End If
            afAccumDist(j) = CSng(dAD)
        Next j
    End Sub

    ''' <summary>
    ''' Records before lStartRec in the output are left as they are.
    ''' </summary>
    Private Shared Sub TypicalPrices(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afTypical() As Single)
        ' The output is fitted before the loop writes up to lEndRec.
        FitOutput(afTypical, lEndRec)
        For j As Integer = lStartRec To lEndRec
            ' For example, 12, 9 and 10.5 give 10.5; the sum is formed in Double.
            afTypical(j) = CSng((CDbl(afHigh(j)) + afLow(j) + afClose(j)) / 3)
        Next j
    End Sub

    ''' <summary>
    ''' The ranges are computed from lStartRec, and the new array holds 0 before that.
    ''' </summary>
    Private Shared Function TrueRanges(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal lStartRec As Integer, ByVal lEndRec As Integer) As Single()
        ' The array is sized to lEndRec, so it can be indexed like the inputs.
        Dim afTR(lEndRec) As Single

        For j As Integer = lStartRec To lEndRec
            afTR(j) = TrueRange(afHigh, afLow, afClose, j)
        Next j
        Return afTR
    End Function

    ''' <summary>
    ''' The average true range is the Wilder average of the true ranges from lStartRec, returned as
    ''' a new array.
    ''' </summary>
    Private Shared Function AverageTrueRange(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer) As Single()
        ' WilderMA sizes and fills this array.
        Dim afATR() As Single = Nothing

        WilderMA(TrueRanges(afHigh, afLow, afClose, lStartRec, lEndRec), lStartRec, lEndRec, lPeriods, afATR)
        Return afATR
    End Function

    ''' <summary>
    ''' The lPeriod1 less the lPeriod2 exponential average, or (bPercent) that difference in
    ''' percent of the lPeriod2 average.
    ''' </summary>
    Private Shared Sub AverageDifference(ByVal afValues() As Single, ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByVal bPercent As Boolean, ByRef afResult() As Single)
        ' Both averages go into local arrays that EMA allocates.
        Dim afFirst() As Single = Nothing
        Dim afSecond() As Single = Nothing

        ' Both averages start at lStartRec, so they are aligned record for record.
        EMA(afValues, lStartRec, lEndRec, lPeriod1, afFirst)
        EMA(afValues, lStartRec, lEndRec, lPeriod2, afSecond)
        FitOutput(afResult, lEndRec)
        For j As Integer = lStartRec To lEndRec
            If Not bPercent Then
                ' For example, averages of 101 and 100 give 1.
                afResult(j) = afFirst(j) - afSecond(j)
            ElseIf afSecond(j) <> 0 Then
                ' For example, averages of 101 and 100 give 1 percent. A zero second average gives
                ' 0.
                afResult(j) = 100 * (afFirst(j) - afSecond(j)) / afSecond(j)
            Else
                afResult(j) = 0
            End If
        Next j
    End Sub

    ''' <summary>
    ''' The three passes all use the same lPeriods.
    ''' </summary>
    Private Shared Function TripleEMA(ByVal afValues() As Single, ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer) As Single()
        Dim afTriple() As Single = Nothing

        ' The first pass writes a new array; the next two read and overwrite that same array.
        EMA(afValues, lStartRec, lEndRec, lPeriods, afTriple)
        EMA(afTriple, lStartRec, lEndRec, lPeriods, afTriple)
        EMA(afTriple, lStartRec, lEndRec, lPeriods, afTriple)
        Return afTriple
    End Function

    ''' <summary>
    ''' The output is written from lStartRec to lEndRec only.
    ''' </summary>
    Private Shared Sub CommodityChannelIndex(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afCCI() As Single)
        Dim afTypical() As Single = Nothing
        Dim afAverage() As Single = Nothing
        Dim lFrom As Integer
        Dim dDeviation As Double

        ' Typical prices and their average are local, so only the index reaches afCCI.
        TypicalPrices(afHigh, afLow, afClose, lStartRec, lEndRec, afTypical)
        ' The simple average is read at j for every record of that record's window.
        SMA(afTypical, lStartRec, lEndRec, lPeriods, afAverage)
        FitOutput(afCCI, lEndRec)
        For j As Integer = lStartRec To lEndRec
            lFrom = Math.Max(lStartRec, j - lPeriods + 1)
            dDeviation = 0
            ' The mean deviation is taken against the current average afAverage(j), not each
            ' record's own average.
            For k As Integer = lFrom To j
                dDeviation = dDeviation + Math.Abs(afTypical(k) - afAverage(j))
            Next k
            ' The sum is divided by the actual window size, so early, shorter windows average
            ' correctly.
            dDeviation = dDeviation / (j - lFrom + 1)
            ' For example, a typical price of 103, an average of 100 and a mean deviation of 2
            ' give 3 / 0.03 = 100. A zero deviation gives 0.
            If dDeviation > 0 Then afCCI(j) = CSng((afTypical(j) - afAverage(j)) / (0.015 * dDeviation)) Else afCCI(j) = 0
        Next j
    End Sub

    ''' <summary>
    ''' The output is written from lStartRec only; earlier records stay as they were.
    ''' </summary>
    Private Shared Sub VolumeIndex(ByVal afClose() As Single, ByVal afVol() As Single, ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal bPositive As Boolean, ByRef afVI() As Single)
        ' The index starts at 1000 on every call.
        Dim dIndex As Double = 1000

        FitOutput(afVI, lEndRec)
        ' The start record holds the starting 1000.
        afVI(lStartRec) = CSng(dIndex)
        For j As Integer = lStartRec + 1 To lEndRec
            ' Comparing the volume test to bPositive picks rising or falling volume; the separate
            ' inequality test keeps equal volumes from counting as falling. A zero earlier close
            ' is skipped.
            If (afVol(j) > afVol(j - 1)) = bPositive AndAlso afVol(j) <> afVol(j - 1) AndAlso afClose(j - 1) <> 0 Then
                ' For example, 1000 with a close going from 50 to 51 becomes 1020.
                dIndex = dIndex * afClose(j) / afClose(j - 1)
            End If
            ' Records that do not qualify repeat the current index.
            afVI(j) = CSng(dIndex)
        Next j
    End Sub

    ''' <summary>
    ''' The sum is written from lStartRec; earlier records stay as they were.
    ''' </summary>
    Private Shared Sub MovingSum(ByVal afValues() As Single, ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afSum() As Single)
        ' The running sum starts at 0 and is kept in Double.
        Dim dSum As Double

        FitOutput(afSum, lEndRec)
        For j As Integer = lStartRec To lEndRec
            ' Each record is added once when it enters the window.
            dSum = dSum + afValues(j)
            ' It is subtracted once when it leaves. For example, with lPeriods 3, values 1, 2, 3,
            ' 4 give 1, 3, 6, 9.
            If j - lPeriods >= lStartRec Then dSum = dSum - afValues(j - lPeriods)
            afSum(j) = CSng(dSum)
        Next j
    End Sub

    ''' <summary>
    ''' Wilder's swing index of record j (j above 0) against the record before.
    ''' </summary>
    Private Shared Function SwingIndex(ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal fLimitMove As Single, ByVal j As Integer) As Single
        ' Every distance is formed in Double from the Single prices.
        Dim dHighClose As Double = Math.Abs(CDbl(afHigh(j)) - afClose(j - 1))
        Dim dLowClose As Double = Math.Abs(CDbl(afLow(j)) - afClose(j - 1))
        Dim dHighLow As Double = CDbl(afHigh(j)) - afLow(j)
        ' This distance uses the earlier record's close and open.
        Dim dCloseOpen As Double = Math.Abs(CDbl(afClose(j - 1)) - afOpen(j - 1))
        Dim dRange As Double

        ' A limit move of 0 would divide by zero below, so the index is 0.
        If fLimitMove = 0 Then Return 0
        ' The largest of the three distances picks the formula. For example, distances of 1, 0.2
        ' and 0.8 choose the first branch.
        If dHighClose >= dLowClose And dHighClose >= dHighLow Then
            ' With those distances and a close-open of 0.2, the range is 1 - 0.1 + 0.05 = 0.95.
            dRange = dHighClose - dLowClose / 2 + dCloseOpen / 4
        ElseIf dLowClose >= dHighClose And dLowClose >= dHighLow Then
            dRange = dLowClose - dHighClose / 2 + dCloseOpen / 4
        Else
            ' This branch is used when the high-low range is the largest of the three.
            dRange = dHighLow + dCloseOpen / 4
        End If
        ' A zero range would divide by zero, so the index is 0.
        If dRange = 0 Then Return 0
        ' Continuing the example: closes 10 then 10.8, opens 9.8 then 10.3, and a limit of 3 give
        ' 50 * 1.1 / 0.95 * 1 / 3 ≈ 19.3.
        Return CSng(50 * ((CDbl(afClose(j)) - afClose(j - 1)) + (CDbl(afClose(j)) - afOpen(j)) / 2 + (CDbl(afClose(j - 1)) - afOpen(j - 1)) / 4) / dRange * Math.Max(dHighClose, dLowClose) / fLimitMove)
    End Function

    ''' <summary>
    ''' The one-record returns (change over the close before) from lStartRec + 1; 0 at lStartRec
    ''' and after a zero value.
    ''' </summary>
    Private Shared Function Returns(ByVal afValues() As Single, ByVal lStartRec As Integer, ByVal lEndRec As Integer) As Single()
        ' The new array holds 0 at lStartRec and before it.
        Dim afReturns(lEndRec) As Single

        For j As Integer = lStartRec + 1 To lEndRec
            ' For example, 50 then 51 gives 0.02. A zero earlier value leaves 0.
            If afValues(j - 1) <> 0 Then afReturns(j) = (afValues(j) - afValues(j - 1)) / afValues(j - 1)
        Next j
        Return afReturns
    End Function

    ''' <summary>
    ''' This is the population covariance over lFrom to lTo, and callers always pass lFrom no
    ''' greater than lTo.
    ''' </summary>
    Private Shared Function Covariance(ByVal af1() As Single, ByVal af2() As Single, ByVal lFrom As Integer, ByVal lTo As Integer) As Double
        Dim dSum1 As Double
        Dim dSum2 As Double
        Dim dSumProduct As Double
        ' The count includes both ends.
        Dim nCount As Integer = lTo - lFrom + 1

        For k As Integer = lFrom To lTo
            dSum1 = dSum1 + af1(k)
            dSum2 = dSum2 + af2(k)
            ' The products are formed in Double.
            dSumProduct = dSumProduct + CDbl(af1(k)) * af2(k)
        Next k
        ' For example, a series {1, 2, 3} with itself gives (14 - 36 / 3) / 3 = 2 / 3.
        Return (dSumProduct - dSum1 * dSum2 / nCount) / nCount
    End Function

    Private Shared Function Correlation(ByVal af1() As Single, ByVal af2() As Single, ByVal lFrom As Integer, ByVal lTo As Integer) As Single
        ' The product of the two variances is taken under a single root.
        Dim dVariance As Double = Covariance(af1, af1, lFrom, lTo) * Covariance(af2, af2, lFrom, lTo)

        ' A flat series gives 0, and a negative product would have no square root, so 0 is
        ' returned.
        If dVariance <= 0 Then Return 0
        ' For example, a covariance of 1 with variances of 1 and 4 gives 1 / 2 = 0.5.
        Return CSng(Covariance(af1, af2, lFrom, lTo) / Math.Sqrt(dVariance))
    End Function

End Class
