Imports VTBase70
Imports VTCore70
Imports VTVotingEngine70
Imports Xunit

Public Class TestItemsTests

    <Fact>
    Public Sub TestLinksTheLinkedChartFollowsAndTheSymbolLockedOneKeepsItsSymbol()
        Dim sLog As String = CoreTests.RunThroughCore(Sub(oCore) oCore.mnuTestLinksClick())

        Assert.Contains("Links: TESTDATA to TESTLINK: the linked chart followed", sLog)
        Assert.Contains("TESTLINK back to TESTDATA: the chart changed fully", sLog)
        Assert.Contains("The symbol-locked chart kept TESTLINK", sLog)
    End Sub

    ''' <summary>
    ''' Page Up shows the screen of bars before the first shown, the price scale on their range;
    ''' paged back past the first bar the chart holds at the first screen, and Page Down brings it
    ''' to the last bar again.
    ''' </summary>
    <Fact>
    Public Sub PageUpAndDownPageTheBarsShownWithinTheFirstAndTheLastBar()
        Dim oChart As New CChart
        Dim oDP As New CDP

        ' Daily bars from 2024-01-01 with TBO 0, 1, ..., closing at 10, 11, ... with a range of 2.
        oDP.Initialize("TEST", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, 0.01, enuPeriodicity.enuPeriodDaily, 1, Nothing, Nothing, Nothing, Nothing)
        For j As Integer = 0 To 199
            oDP.AddBar(#1/1/2024#.AddDays(j), j, 10 + j, 11 + j, 9 + j, 10 + j, 1000, 0, False)
        Next j
        oChart.SetData(oDP)
        oChart.Resize(600, 400)
        Dim nShown As Integer = CType(oChart, INSChart).NumRec

        Assert.True(oChart.KeyDown(Windows.Forms.Keys.PageUp, 0))
        Assert.Equal(oDP.Date(199 - nShown), CType(oChart, INSChart).RightDate)
        ' The lows and highs of the bars shown, 9 + first to 11 + last, and 5% more each side.
        Dim tScale As tScale = CType(oChart, IOTPicture).UserScales(CType(oChart, IOTPicture).GetScale(enuPCDChartZone.enuChartZonePricePlot)).tUserScale
        Dim fRange As Single = 2 + nShown - 1
        Assert.Equal(9 + 200 - 2 * nShown - fRange * 0.05, tScale.fOriginY, 3)
        Assert.Equal(fRange * 1.1, tScale.fHeight, 3)

        For j As Integer = 1 To 200 \ nShown + 1
            oChart.KeyDown(Windows.Forms.Keys.PageUp, 0)
        Next j
        Assert.Equal(oDP.Date(nShown - 1), CType(oChart, INSChart).RightDate)
        Assert.Equal(nShown, CType(oChart, INSChart).NumRec)
        For j As Integer = 1 To 200 \ nShown + 1
            oChart.KeyDown(Windows.Forms.Keys.PageDown, 0)
        Next j
        Assert.Equal(oDP.Date(199), CType(oChart, INSChart).RightDate)
    End Sub

End Class
