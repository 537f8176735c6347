Imports VTIndi70
Imports Xunit

Public Class IndicatorLibTests

    <Fact>
    Public Sub SimpleMovingAverageOfASliceAveragesWhatThereIsBeforeAFullPeriod()
        Dim oLib As New CIndicatorLib
        Dim afValues() As Single = {100, 1, 2, 3, 4, 5}
        Dim afAverage() As Single = Nothing

        ' Records 1 to 4 over 3 records: 1, (1 + 2) / 2, (1 + 2 + 3) / 3, (2 + 3 + 4) / 3. Record 0
        ' lies before the slice and record 5 after it.
        Assert.True(oLib.indSimpleMovAvg(1, 4, afValues, 3, afAverage))

        Assert.Equal(New Single() {0, 1, 1.5, 2, 3}, afAverage)
    End Sub

    <Fact>
    Public Sub RelativeStrengthIndexSmoothsGainsAndLossesTheWilderWay()
        Dim oLib As New CIndicatorLib
        Dim afClose() As Single = {10, 11, 10, 12, 13}
        Dim afRSI() As Single = Nothing

        ' Gains 1 0 2 1, losses 0 1 0 0 over 2 records: averages 1/0, 0.5/0.5, then
        ' 0.5 + (2 - 0.5) / 2 = 1.25 against 0.25, and 1.125 against 0.125.
        Assert.True(oLib.indRelStrengthIndex(0, afClose.Length, afClose, 2, afRSI))

        Assert.Equal(0.0F, afRSI(0))
        Assert.Equal(100.0, afRSI(1), 4)
        Assert.Equal(50.0, afRSI(2), 4)
        Assert.Equal(100 * 1.25 / 1.5, afRSI(3), 4)
        Assert.Equal(90.0, afRSI(4), 4)
    End Sub

    <Fact>
    Public Sub AverageTrueRangeReachesBackToTheCloseBefore()
        Dim oLib As New CIndicatorLib
        Dim afHigh() As Single = {10, 12, 11, 12}
        Dim afLow() As Single = {8, 11, 10, 9}
        Dim afClose() As Single = {9, 11.5, 10.5, 10}
        Dim afATR() As Single = Nothing

        ' True ranges 2, 3 (the gap up from 9), 1.5 (down to 10 from 11.5) and 3; over 2 records:
        ' 2, 2.5, then 2.5 + (1.5 - 2.5) / 2 = 2 and 2 + (3 - 2) / 2 = 2.5.
        Assert.True(oLib.indWildersVolatility(0, afHigh.Length, afHigh, afLow, afClose, 2, afATR))

        Assert.Equal(New Single() {2, 2.5, 2, 2.5}, afATR)
    End Sub

End Class
