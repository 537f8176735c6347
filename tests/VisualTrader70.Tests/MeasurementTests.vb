Imports VTBase70
Imports VTVotingEngine70
Imports Xunit

Public Class MeasurementTests

    ''' <summary>
    ''' 20 daily bars closing at 10 to 29, each opening 0.5 below its close and spanning 2 (high
    ''' close + 1, low close - 1).
    ''' </summary>
    Private Shared Function RisingDP() As CDP
        Dim oDP As New CDP

        oDP.Initialize("IBM", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, 0.01, enuPeriodicity.enuPeriodDaily, 1, Nothing, Nothing, Nothing, Nothing)
        For j As Integer = 0 To 19
            oDP.AddBar(#1/1/2024#.AddDays(j), j, 9.5F + j, 11 + j, 9 + j, 10 + j, 1000, 0, False)
        Next j
        Return oDP
    End Function

    <Fact>
    Public Sub VolatilityBreakScoresTheCloseAgainstTheMedianOpenAndSpan()
        Dim oDP As CDP = RisingDP()
        Dim oMeasure As New VallaZa.CMeasureVolatilityBreak
        Dim afValues() As Single = Nothing
        Dim fValue, fGhostValue As Single

        ' Median open of 5 bars is the close less 2.5, median span 2: the close is 0.5 past the
        ' band, so (0.2 * 2.5 / 2 + 0.8 * 0.5 / 2) / 10 (daily full scale).
        Assert.True(oMeasure.Transform(oDP, New VTIndi70.CIndicatorLib, 18, True, #1/1/2000#, fValue, fGhostValue))
        Assert.Equal(0.045F, fValue, 5)
        Assert.Equal(0.045F, fGhostValue, 5)
        ' Bars before a full span window of 15 get no score.
        Assert.False(oMeasure.Transform(oDP, New VTIndi70.CIndicatorLib, 14, False, #1/1/2000#, fValue, fGhostValue))

        Assert.True(oMeasure.TransformAll(oDP, New VTIndi70.CIndicatorLib, afValues))
        Assert.Equal(20, afValues.Length)
        Assert.Equal(0.045F, afValues(19), 5)
    End Sub

    <Fact>
    Public Sub OneMeasurementRunsFromItsTestMenuItemThroughTheCore()
        Dim sLog As String = CoreTests.RunThroughCore(Sub(oCore) oCore.mnuTestMeasurementSpecificClick("VallaZa.CMeasureTrendLT"))

        Assert.Contains("Measurement VallaZa.CMeasureTrendLT (short run): 1 measurements over 150 bars, 0 failed or gave no data", sLog)
        Assert.Contains("Measurement VallaZa.CMeasureTrendLT (full run): 1 measurements over 300 bars, 0 failed or gave no data", sLog)
    End Sub

End Class
