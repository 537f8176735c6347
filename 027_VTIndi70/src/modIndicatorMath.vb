Option Strict Off
Option Explicit On

''' <summary>
''' The arithmetic the routines of CIndicatorLib share: moving averages over a range of records,
''' the true range of a record, the highest, lowest and standard deviation of a window. The
''' averages write afOut(lStart) to afOut(lEnd), ReDim afOut (keeping its values) when it is too
''' short, and before a full period (the first nPeriod - 1 records from lStart) hold the mean of
''' the values there are from lStart, so the output has no warm-up gap. afOut may be afIn.
''' </summary>
Friend Module modIndicatorMath

    ''' <summary>
    ''' The simple moving average of afIn over nPeriod records, for lStart to lEnd.
    ''' </summary>
    Friend Sub SMA(ByVal afIn() As Single, ByVal lStart As Integer, ByVal lEnd As Integer, ByVal nPeriod As Integer, ByRef afOut() As Single)
        Dim dSum As Double
        Dim lFirst As Integer

        If nPeriod < 1 Then nPeriod = 1
        If lStart < 0 Then lStart = 0
        If afIn Is afOut Then afIn = CType(afIn.Clone(), Single())
        FitOutput(afOut, lEnd)
        For j As Integer = lStart To lEnd
            dSum = dSum + afIn(j)
            lFirst = j - nPeriod + 1
            If lFirst > lStart Then
                dSum = dSum - afIn(lFirst - 1)
            Else
                lFirst = lStart
            End If
            afOut(j) = CSng(dSum / (j - lFirst + 1))
        Next j
    End Sub

    ''' <summary>
    ''' The exponential moving average of afIn, smoothing 2 / (nPeriod + 1), for lStart to lEnd;
    ''' it starts from the simple average of the first nPeriod records.
    ''' </summary>
    Friend Sub EMA(ByVal afIn() As Single, ByVal lStart As Integer, ByVal lEnd As Integer, ByVal nPeriod As Integer, ByRef afOut() As Single)
        If nPeriod < 1 Then nPeriod = 1
        SmoothedMA(afIn, lStart, lEnd, nPeriod, 2.0# / (nPeriod + 1), afOut)
    End Sub

    ''' <summary>
    ''' Wilder's moving average of afIn, smoothing 1 / nPeriod, for lStart to lEnd; it starts from
    ''' the simple average of the first nPeriod records.
    ''' </summary>
    Friend Sub WilderMA(ByVal afIn() As Single, ByVal lStart As Integer, ByVal lEnd As Integer, ByVal nPeriod As Integer, ByRef afOut() As Single)
        If nPeriod < 1 Then nPeriod = 1
        SmoothedMA(afIn, lStart, lEnd, nPeriod, 1.0# / nPeriod, afOut)
    End Sub

    ''' <summary>
    ''' The weighted moving average of afIn over nPeriod records (weights 1 for the oldest to
    ''' nPeriod for the latest), for lStart to lEnd.
    ''' </summary>
    Friend Sub WMA(ByVal afIn() As Single, ByVal lStart As Integer, ByVal lEnd As Integer, ByVal nPeriod As Integer, ByRef afOut() As Single)
        Dim dSum As Double
        Dim dWeights As Double
        Dim lFirst As Integer

        If nPeriod < 1 Then nPeriod = 1
        If lStart < 0 Then lStart = 0
        If afIn Is afOut Then afIn = CType(afIn.Clone(), Single())
        FitOutput(afOut, lEnd)
        For j As Integer = lStart To lEnd
            lFirst = Math.Max(lStart, j - nPeriod + 1)
            dSum = 0
            dWeights = 0
            For k As Integer = lFirst To j
                dSum = dSum + afIn(k) * (k - lFirst + 1)
                dWeights = dWeights + (k - lFirst + 1)
            Next k
            afOut(j) = CSng(dSum / dWeights)
        Next j
    End Sub

    ''' <summary>
    ''' The true range of record j: the greatest of the high less the low and the distances of
    ''' the high and the low from the close before; the first record has only its high less low.
    ''' </summary>
    Friend Function TrueRange(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal j As Integer) As Single
        Dim fRange As Single = afHigh(j) - afLow(j)

        If j > 0 Then
            fRange = Math.Max(fRange, Math.Abs(afHigh(j) - afClose(j - 1)))
            fRange = Math.Max(fRange, Math.Abs(afLow(j) - afClose(j - 1)))
        End If
        Return fRange
    End Function

    ''' <summary>
    ''' The highest value of af from lFrom to lTo (lFrom below 0 counts from 0).
    ''' </summary>
    Friend Function Highest(ByVal af() As Single, ByVal lFrom As Integer, ByVal lTo As Integer) As Single
        If lFrom < 0 Then lFrom = 0
        Dim fHighest As Single = af(lFrom)
        For j As Integer = lFrom + 1 To lTo
            If af(j) > fHighest Then fHighest = af(j)
        Next j
        Return fHighest
    End Function

    ''' <summary>
    ''' The lowest value of af from lFrom to lTo (lFrom below 0 counts from 0).
    ''' </summary>
    Friend Function Lowest(ByVal af() As Single, ByVal lFrom As Integer, ByVal lTo As Integer) As Single
        If lFrom < 0 Then lFrom = 0
        Dim fLowest As Single = af(lFrom)
        For j As Integer = lFrom + 1 To lTo
            If af(j) < fLowest Then fLowest = af(j)
        Next j
        Return fLowest
    End Function

    ''' <summary>
    ''' The (population) standard deviation of af from lFrom to lTo (lFrom below 0 counts from 0).
    ''' </summary>
    Friend Function StdDev(ByVal af() As Single, ByVal lFrom As Integer, ByVal lTo As Integer) As Single
        Dim dSum As Double
        Dim dSumSq As Double
        Dim dVariance As Double

        If lFrom < 0 Then lFrom = 0
        If lTo < lFrom Then Return 0
        For j As Integer = lFrom To lTo
            dSum = dSum + af(j)
            dSumSq = dSumSq + CDbl(af(j)) * af(j)
        Next j
        dVariance = (dSumSq - dSum * dSum / (lTo - lFrom + 1)) / (lTo - lFrom + 1)
        If dVariance <= 0 Then Return 0
        Return CSng(Math.Sqrt(dVariance))
    End Function

    ''' <summary>
    ''' The last record a routine computes: lStartRec + lNumRec - 1, held within every array given.
    ''' A result below lStartRec (also for a missing array or lStartRec below 0) leaves nothing to
    ''' compute.
    ''' </summary>
    Friend Function LastRec(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal ParamArray aafIn As Single()()) As Integer
        Dim lLast As Integer = lStartRec + lNumRec - 1

        If lStartRec < 0 Then Return lStartRec - 1
        For Each afIn As Single() In aafIn
            If afIn Is Nothing Then Return lStartRec - 1
            If UBound(afIn) < lLast Then lLast = UBound(afIn)
        Next afIn
        Return lLast
    End Function

    ''' <summary>
    ''' The least-squares line through afY from lFrom to lTo, against anX, or against the record
    ''' count from lFrom (0 at lFrom) when anX is Nothing.
    ''' </summary>
    Friend Sub LinearFit(ByVal afY() As Single, ByVal anX() As Integer, ByVal lFrom As Integer, ByVal lTo As Integer, ByRef dSlope As Double, ByRef dIntercept As Double)
        Dim dX As Double
        Dim dSumX As Double
        Dim dSumY As Double
        Dim dSumXY As Double
        Dim dSumXX As Double
        Dim dDenominator As Double
        Dim nCount As Integer = lTo - lFrom + 1

        For k As Integer = lFrom To lTo
            If anX Is Nothing Then dX = k - lFrom Else dX = anX(k)
            dSumX = dSumX + dX
            dSumY = dSumY + afY(k)
            dSumXY = dSumXY + dX * afY(k)
            dSumXX = dSumXX + dX * dX
        Next k
        dDenominator = nCount * dSumXX - dSumX * dSumX
        If dDenominator = 0 Then dSlope = 0 Else dSlope = (nCount * dSumXY - dSumX * dSumY) / dDenominator
        dIntercept = (dSumY - dSlope * dSumX) / nCount
    End Sub

    ''' <summary>
    ''' ReDims afOut, keeping its values, when it has no index lEnd.
    ''' </summary>
    Friend Sub FitOutput(ByRef afOut() As Single, ByVal lEnd As Integer)
        If afOut Is Nothing Then
            ReDim afOut(lEnd)
        ElseIf UBound(afOut) < lEnd Then
            ReDim Preserve afOut(lEnd)
        End If
    End Sub

    Private Sub SmoothedMA(ByVal afIn() As Single, ByVal lStart As Integer, ByVal lEnd As Integer, ByVal nPeriod As Integer, ByVal dAlpha As Double, ByRef afOut() As Single)
        Dim dSum As Double
        Dim dValue As Double

        If lStart < 0 Then lStart = 0
        FitOutput(afOut, lEnd)
        For j As Integer = lStart To lEnd
            If j - lStart < nPeriod Then
                dSum = dSum + afIn(j)
                dValue = dSum / (j - lStart + 1)
            Else
                dValue = dValue + dAlpha * (afIn(j) - dValue)
            End If
            afOut(j) = CSng(dValue)
        Next j
    End Sub

End Module
