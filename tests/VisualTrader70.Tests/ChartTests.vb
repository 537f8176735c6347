Imports System.IO
Imports VTBase70
Imports VTCore70
Imports VTUtility70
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

    ''' <summary>
    ''' Playback starts at the first bar and steps on by the timer; Stop shows the bars up to the last.
    ''' </summary>
    <Fact>
    Public Sub PlaybackStepsTheShownBarsForwardAndStopShowsAll()
        Dim dStart, dPlayed, dStopped, dLast As Date

        CoreTests.RunThroughCore(
            Sub(oCore)
                oCore.mnuTestChartingClick()
                Dim oChart As INSChart = Application.OpenForms.OfType(Of frmChart).Last.Chart
                dLast = oChart.DP.Date(oChart.DP.NumRec - 1)
                oCore.mnuViewPlaybackFeatureClick()
                dStart = oChart.RightDate
                Dim oWatch As Stopwatch = Stopwatch.StartNew
                Do While oChart.RightDate <= oChart.DP.Date(1) AndAlso oWatch.ElapsedMilliseconds < 5000
                    Application.DoEvents()
                Loop
                oCore.mnuPopupPlaybackPauseClick()
                dPlayed = oChart.RightDate
                oCore.mnuPopupPlaybackStopClick()
                dStopped = oChart.RightDate
                oCore.mnuViewPlaybackFeatureClick()
            End Sub)

        Assert.True(dStart < dPlayed AndAlso dPlayed < dLast, dPlayed.ToString)
        Assert.Equal(dLast, dStopped)
    End Sub

    ''' <summary>
    ''' With a system that holds its position from before the last bar, the focus-list signal
    ''' alone (the last bar's signals) loses it; the chart speed is the faster of the two modes
    ''' that keep it.
    ''' </summary>
    <Fact>
    Public Sub CheckSpeedSetsTheFastestModeKeepingTheEntireChartsSignal()
        Dim sLog As String = CoreTests.RunThroughCore(
            Sub(oCore)
                oCore.mnuTestChartingClick()
                ' Double bottoms and tops at pivot sense 1.5, as SystemTests sets them.
                Dim oSystem As New VTPatternSystemsTwo70.CSystemPATDM
                Dim afParameters() As Single = {1, 66, 100, 0, 0, 3, 0}
                oSystem.NumParameters = afParameters.Length
                For j As Integer = 0 To afParameters.Length - 1
                    oSystem.ParameterValue(j) = afParameters(j)
                Next j
                Application.OpenForms.OfType(Of frmChart).Last.Chart.AddSystem(oSystem, "VTPatternSystemsTwo70.CSystemPATDM")
                oCore.mnuViewCheckSpeedClick()
            End Sub)
        Dim oReport As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(sLog, "Entire chart: 1\.00, signal long\r?\nVote line only: [\d.]+, signal long\r?\nCache signals: [\d.]+, signal long\r?\nFocus-list signal only: [\d.]+, signal flat\r?\nChart speed: (Vote line only|Cache signals)")

        Assert.True(oReport.Success, sLog)
        Assert.Equal(If(oReport.Groups(1).Value = "Cache signals", enuChartSpeed.enuCacheSignals, enuChartSpeed.enuVoteLineOnly), goGlobals.ChartSpeed)
    End Sub

End Class
