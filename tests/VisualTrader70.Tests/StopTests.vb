Imports System.IO
Imports VTBase70
Imports VTUtility70
Imports VTVotingEngine70
Imports Xunit

Public Class StopTests

    ''' <summary>
    ''' 10 daily NYSE bars (Monday 2024-03-04 to Friday 2024-03-15) closing at 50, low 49.5 and
    ''' high 50.5, but for a low of 47.5 on bar 5 and a high of 52.5 on bar 7.
    ''' </summary>
    Private Shared Function FlatDP() As CDP
        Dim oDP As New CDP
        Dim oTP As INSTradePeriodPC = CType(modUtilityMain.goTradePeriodMgr, VTExchangeMgr70.CTradePeriodMgr).GetReference("IBM", "US", "NYSE", enuPeriodicity.enuPeriodDaily, 1, enuNSTimeZone.enuTZEastern, Nothing)

        oDP.Initialize("IBM", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, 0.01, enuPeriodicity.enuPeriodDaily, 1, oTP, Nothing, Nothing, Nothing)
        For j As Integer = 0 To 9
            oDP.AddBar(#3/4/2024#.AddDays(j + 2 * (j \ 5)), j, 50, If(j = 7, 52.5F, 50.5F), If(j = 5, 47.5F, 49.5F), 50, 1000, 0, False)
        Next j
        Return oDP
    End Function

    ''' <summary>
    ''' Makes the fixed-loss stop through a started core, with a loss of 200 (points of position
    ''' value), and runs it on a position of nQuantity shares entered at 50 on bar 2, testing up to
    ''' bar 9.
    ''' </summary>
    Private Shared Function RunFixedLoss(ByVal nQuantity As Integer) As INSStops.TypeExitInfo
        Dim sAppPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Dim oCore As New VTCore70.CCoreLib
        Dim tExitInfo As INSStops.TypeExitInfo

        Directory.CreateDirectory(sAppPath)
        oCore.PreInit(sAppPath, String.Empty)
        modUtilityMain.gbAutoTesting = True

        Dim oDP As CDP = FlatDP()
        Dim oStop As CStopBase = CType(oCore, IOTUtility).CreateStop("VTOptionSupport70.CStops_PositionFixedLoss")
        Dim oPosition As New CPositionInfo(oDP, False)

        oStop.NumParameters = 3
        oStop.ParameterValue(0) = 200
        oStop.ParameterValue(1) = 14
        oStop.Unit = enuPriceUnit.enuPriceUnitPoints
        oPosition.SymbolType = enuSymbolType.enuSymbolTypeStock
        oPosition.Quantity = nQuantity
        oPosition.EntryPrice = 50
        tExitInfo.nExitBar = 9
        oStop.CalculateExit(nQuantity > 0, oDP, New VTIndi70.CIndicatorLib, 2, 5000, False, Nothing, Nothing, New CPositionInfo() {oPosition}, tExitInfo)

        ' The stops log what goes wrong and carry on; no error log shows the rule ran through.
        Assert.False(File.Exists(Path.Combine(sAppPath, "VisualTrader.log")))
        Return tExitInfo
    End Function

    <Fact>
    Public Sub FixedLossStopExitsALongPositionWhereTheLowReachesTheLossLevel()
        Dim tExitInfo As INSStops.TypeExitInfo = RunFixedLoss(100)

        ' 100 shares worth 5000 lose 200 at a price of 48.
        Assert.True(tExitInfo.bActive)
        Assert.Equal(48.0F, tExitInfo.fCurrentLossLevel)
        Assert.Equal(5, tExitInfo.nExitBar)
        Assert.True(tExitInfo.bDirection)
        Assert.Equal(enuStops.enuStopPositionFixedLoss, tExitInfo.nSigExit)
    End Sub

    <Fact>
    Public Sub FixedLossStopExitsAShortPositionWhereTheHighReachesTheLossLevel()
        Dim tExitInfo As INSStops.TypeExitInfo = RunFixedLoss(-100)

        ' A short position loses as the price rises: the low of bar 5 leaves it, the high of bar 7
        ' reaches 52.
        Assert.Equal(52.0F, tExitInfo.fCurrentLossLevel)
        Assert.Equal(7, tExitInfo.nExitBar)
        Assert.False(tExitInfo.bDirection)
    End Sub

End Class
