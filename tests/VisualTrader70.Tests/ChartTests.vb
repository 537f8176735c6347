Imports System.IO
Imports VTBase70
Imports VTCore70
Imports VTVotingEngine70
Imports Xunit

Public Class ChartTests

    ''' <summary>
    ''' Daily bars from 2024-01-01 with TBO 0, 1, ..., closing at 10, 11, ... with a range of 2.
    ''' </summary>
    Private Shared Function KnownDP(ByVal nNumRec As Integer) As CDP
        Dim oDP As New CDP

        oDP.Initialize("TEST", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, 0.01, enuPeriodicity.enuPeriodDaily, 1, Nothing, Nothing, Nothing, Nothing)
        For j As Integer = 0 To nNumRec - 1
            oDP.AddBar(#1/1/2024#.AddDays(j), j, 10 + j, 11 + j, 9 + j, 10 + j, 1000, 0, False)
        Next j
        Return oDP
    End Function

    <Fact>
    Public Sub ChartScalesTheBarsShownIntoThePriceAreaAndBack()
        Dim oChart As New CChart
        Dim oPicture As IOTPicture = oChart
        Dim nPrice As Integer = oPicture.GetScale(enuPCDChartZone.enuChartZonePricePlot)
        Dim fX, fYHigh, fYLow, fY, fTBO, fPrice As Single

        oChart.SetData(KnownDP(10))
        oChart.Resize(600, 400)
        Dim tArea As tScale = oPicture.UserScales(nPrice).tDevScale

        ' The highest high (20) and the lowest low (9) lie 5% of the range inside the area's top and
        ' bottom: 1/22 of its height.
        oPicture.PointUserToDev(9, 20, fX, fYHigh, False, nPrice)
        oPicture.PointUserToDev(0, 9, fX, fYLow, False, nPrice)
        Assert.Equal(tArea.fOriginY + tArea.fHeight * 21 / 22, fYHigh, 3)
        Assert.Equal(tArea.fOriginY + tArea.fHeight / 22, fYLow, 3)

        oPicture.PointUserToDev(5, 15.5, fX, fY, False, nPrice)
        oPicture.PointDevToUser(fX, fY, fTBO, fPrice, False, nPrice)
        Assert.Equal(5, fTBO, 3)
        Assert.Equal(15.5, fPrice, 3)
        Assert.True(oPicture.WithinArea(nPrice, fX, fY, True))
        Assert.False(oPicture.WithinArea(oPicture.GetScale(enuPCDChartZone.enuChartZoneVolumePlot), fX, fY, True))
    End Sub

    <Fact>
    Public Sub TemplateSavedFromAChartPlotsItsIndicatorOnAnotherChart()
        Dim oIndicator As New VTIndi70.CWILLR
        Dim oChart As New CChart
        Dim oOther As New CChart
        Dim oPlots As New CPlotTemplateCollectionCore

        VTCore70.modMain.goChartTemplateMgr = New CChartTemplateMgr(Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".otd"))
        oIndicator.NumParameters = 1
        oIndicator.ParameterValue(0) = 5
        oChart.SetData(KnownDP(30))
        oChart.AddIndicator(oIndicator, "VTIndi70.CWILLR", CType(oChart, IOTPicture).GetPlotArea("WILLR", enuPlotType.enuPlotTypeIndicator))
        oChart.Template.Name = "Oscillator"
        VTCore70.modMain.goChartTemplateMgr.SaveTemplate(oChart.Template)
        VTCore70.modMain.goChartTemplateMgr.SaveTemplate(oChart.Template)

        oOther.SetData(KnownDP(30))
        oOther.Resize(600, 400)
        oOther.ApplyTemplate("Oscillator")

        oOther.Template.GetPlots(oPlots)
        Assert.Equal("VTIndi70.CWILLR", Assert.Single(Enumerable.Range(0, oPlots.Count).Select(Function(j) oPlots(j).ProgID)))
        Assert.Equal({5.0F}, oPlots(0).Parameters)
        ' %R of the bars shown runs from -50 (the first bar, closing mid-range) to -16.7 (from the
        ' fifth on: the close 1 under the 5-bar high, a range of 6); the plot's scale is that and 5%.
        Dim tScale As tScale = CType(oOther, IOTPicture).UserScales(enuPCDChartZone.enuChartZonePlot1).tUserScale
        Assert.Equal(-50 - 5 / 3, tScale.fOriginY, 3)
        Assert.Equal(100 / 3 * 1.1, tScale.fHeight, 3)
    End Sub

    <Fact>
    Public Sub TestChartingPlotsAnIndicatorAndASystemOnTheTestDataSet()
        Dim sLog As String = CoreTests.RunThroughCore(Sub(oCore) oCore.mnuTestChartingClick())

        Assert.Contains("Charting: Chart of TESTDATA: 200 bars", sLog)
        Assert.Contains("Indicator VTIndi70.CWILLR: plotted", sLog)
        Assert.Contains("System VTDChannelSystem70.CSystemDCC: plotted", sLog)
        Assert.DoesNotContain("Error", sLog)
    End Sub

End Class
