Imports VTIndi70
Imports Xunit

Public Class IndicatorLib2Tests

    <Fact>
    Public Sub BollingerBandsLieTheDeviationsAroundTheAverage()
        Dim oLib As New CIndicatorLib
        Dim afClose() As Single = {10, 11, 12, 11}
        Dim afUpper() As Single = Nothing
        Dim afPercentB() As Single = Nothing
        Dim afMiddle() As Single = Nothing
        Dim afLower() As Single = Nothing

        Assert.True(oLib.indBollingerBands(0, afClose.Length, afClose, 3, 2, afUpper, afPercentB, afMiddle, afLower))

        ' Record 2: 10 11 12 average 11, standard deviation Sqr(2 / 3); record 3: 11 12 11 average
        ' 34 / 3, standard deviation Sqr(2 / 9). The first record has only itself.
        Assert.Equal(4, afLower.Length)
        Assert.Equal(10.0F, afUpper(0), 4)
        Assert.Equal(11 + 2 * Math.Sqrt(2 / 3), afUpper(2), 4)
        Assert.Equal(11 - 2 * Math.Sqrt(2 / 3), afLower(2), 4)
        Assert.Equal(34 / 3, afMiddle(3), 4)
        Assert.Equal(34 / 3 - 2 * Math.Sqrt(2 / 9), afLower(3), 4)
    End Sub

    <Fact>
    Public Sub DonchianChannelsOfASliceAreMovedByTheOffset()
        Dim oLib As New CIndicatorLib
        Dim afHigh() As Single = {20, 11, 13, 12, 15, 14, 16}
        Dim afLow() As Single = {1, 9, 10, 8, 11, 12, 13}
        Dim afUpper() As Single = Nothing
        Dim afLower() As Single = Nothing

        ' Records 1 to 5 (a start and a count, as the channel system calls it), 3 records moved
        ' one on: record 5 holds the channel of records 2 to 4. Record 1 has no channel before it,
        ' record 0 and record 6 lie outside the slice.
        Assert.True(oLib.indDonchianChannels(1, 5, afHigh, afLow, 3, 1, afUpper, afLower))

        Assert.Equal(6, afUpper.Length)
        Assert.Equal(New Single() {0, 0, 11, 13, 13, 15}, afUpper)
        Assert.Equal(New Single() {0, 0, 9, 9, 8, 8}, afLower)
    End Sub

End Class
