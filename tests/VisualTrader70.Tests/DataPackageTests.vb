Imports VTBase70
Imports VTVotingEngine70
Imports Xunit

''' <summary>
''' Tests of CDP's bar storage, lookup by date, merging of daily bars into weekly ones, and
''' reduction.
''' </summary>
Public Class DataPackageTests

    ''' <summary>
    ''' Daily bars of Monday 2024-03-04 to Tuesday 2024-03-12, skipping the weekend: closes 10 to 16.
    ''' </summary>
    Friend Shared Function DailyDP() As CDP
        Dim oDP As New CDP
        Dim afClose() As Single = {10, 11, 12, 13, 14, 15, 16}
        Dim adDate() As Date = {#3/4/2024#, #3/5/2024#, #3/6/2024#, #3/7/2024#, #3/8/2024#, #3/11/2024#, #3/12/2024#}

        oDP.Initialize("IBM", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, 0.01, enuPeriodicity.enuPeriodDaily, 1, Nothing, Nothing, Nothing, Nothing)
        For j As Integer = 0 To afClose.Length - 1
            ' Each bar opens at close - 0.5 with high close + 1 and low close - 1; for example,
            ' bar 2 closes at 12 and has a high of 13.
            oDP.AddBar(adDate(j), j, afClose(j) - 0.5F, afClose(j) + 1, afClose(j) - 1, afClose(j), 1000, 0, False)
        Next j
        Return oDP
    End Function

    <Fact>
    Public Sub BarsAddedAreReadBackByRecordAndDate()
        Dim oDP As CDP = DailyDP()

        Assert.Equal(7, oDP.NumRec)
        Assert.Equal(13.0F, oDP.High(2))
        Assert.Equal(12.0F, oDP.Low(3))
        Assert.Equal(16.0F, oDP.Close(6))
        ' 3/11 is the sixth date, so it is record 5.
        Assert.Equal(5, oDP.FindRecordByDate(#3/11/2024#))
        ' A weekend date finds Friday's bar; a date before the first bar finds none.
        Assert.Equal(4, oDP.FindRecordByDate(#3/9/2024#))
        Assert.Equal(-1, oDP.FindRecordByDate(#3/1/2024#))
    End Sub

    <Fact>
    Public Sub DailyBarsMergeIntoWeeklyBars()
        Dim oDaily As CDP = DailyDP()
        Dim oWeekly As New CDP

        oWeekly.Initialize("IBM", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, 0.01, enuPeriodicity.enuPeriodWeekly, 1, Nothing, Nothing, Nothing, Nothing)
        ' AddBarsToDP takes the daily arrays and merges them into the weekly CDP's periodicity.
        oWeekly.AddBarsToDP(oDaily.NumRec, oDaily.ArrOpen, oDaily.ArrHigh, oDaily.ArrLow, oDaily.ArrClose, oDaily.ArrVolume, oDaily.ArrDate, oDaily.ArrOpenInt)

        ' Two weeks: 3/4 to 3/8 and 3/11 to 3/12.
        Assert.Equal(2, oWeekly.NumRec)
        ' Week one opens at the first day's open (10 - 0.5), reaches the highest high (14 + 1) and
        ' the lowest low (10 - 1), closes at Friday's 14, and sums 5 * 1000 in volume.
        Assert.Equal(9.5F, oWeekly.Open(0))
        Assert.Equal(15.0F, oWeekly.High(0))
        Assert.Equal(9.0F, oWeekly.Low(0))
        Assert.Equal(14.0F, oWeekly.Close(0))
        Assert.Equal(5000.0F, oWeekly.Volume(0))
        Assert.Equal(#3/8/2024#, oWeekly.Date(0))
    End Sub

    <Fact>
    Public Sub ReducingKeepsTheNewestBars()
        Dim oDP As CDP = DailyDP()

        ' Asking to keep 10 of 7 bars returns False, since there is nothing to cut.
        Assert.False(oDP.ReduceData(10))
        Assert.True(oDP.ReduceData(3))
        Assert.Equal(3, oDP.NumRec)
        ' The three bars kept are the newest, closing at 14, 15 and 16.
        Assert.Equal(14.0F, oDP.Close(0))
        ' Of the three bars left (3/8, 3/11 and 3/12), two remain after cutting at 3/11.
        Assert.True(oDP.ReduceDataByEndDate(#3/11/2024#))
        Assert.Equal(2, oDP.NumRec)
    End Sub

End Class
