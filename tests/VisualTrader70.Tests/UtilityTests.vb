Imports VTBase70
Imports VTUtility70
Imports Xunit

Public Class UtilityTests

    <Fact>
    Public Sub PeriodSelfCheckRunsWithoutFailures()
        Dim nNumTests, nNumFailed As Integer

        Call New CPeriod().Test(nNumTests, nNumFailed)

        Assert.True(nNumTests > 0)
        Assert.Equal(0, nNumFailed)
    End Sub

    <Fact>
    Public Sub FifteenMinuteBarsAreDescribedAndParsedBack()
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short
        Dim sDescription As String = CPeriod.GetDescription(enuPeriodicity.enuPeriodMinutes, 15, CPeriod.enuCPeriodDescription.enuRegular)

        Assert.Equal("15 MINUTES", sDescription)
        CPeriod.GetTimeframe(sDescription, CPeriod.enuCPeriodDescription.enuRegular, nPeriodicity, nCompression)
        Assert.Equal(enuPeriodicity.enuPeriodMinutes, nPeriodicity)
        Assert.Equal(15S, nCompression)

        Dim oPeriod As New CPeriod
        oPeriod.SetPCFromFuzzyDescription("15m")
        Assert.Equal(enuPeriodicity.enuPeriodMinutes, oPeriod.Periodicity)
        Assert.Equal(15S, oPeriod.Compression)
    End Sub

    Private Shared Function Position(ByVal sSymbol As String, ByVal nType As enuSymbolType, ByVal fQuantity As Single, ByVal fEntryPrice As Single, ByVal fStockPrice As Single) As CPositionInfo
        Dim oPosition As New CPositionInfo(Nothing, True)
        Dim oContract As New COption
        Dim bCall As Boolean, sUnderlyer As String = Nothing, dExpiration As Date, fStrike As Single

        oPosition.Symbol = sSymbol
        oPosition.SymbolType = nType
        oPosition.Quantity = fQuantity
        oPosition.EntryPrice = fEntryPrice
        oPosition.StockPriceAtEntry = fStockPrice
        If nType = enuSymbolType.enuSymbolTypeOption Then
            Assert.True(ParseOptionSymbol(sSymbol, bCall, sUnderlyer, dExpiration, fStrike))
            oContract.Call = bCall
            oContract.UnderlyingSymbol = sUnderlyer
            oContract.ExpirationDate = dExpiration
            oContract.StrikePrice = fStrike
            oPosition.Contract = oContract
        End If
        Return oPosition
    End Function

    <Fact>
    Public Sub MarginOfStocksAndShortCallFollowsTheRules()
        ' A stock at 50 with leverage 2 is charged 25 a share: 100 shares, 2500.
        Assert.Equal(2500.0#, CTradeStats.Margin({Position("IBM", enuSymbolType.enuSymbolTypeStock, 100, 50, 50)}, 2))

        ' A short call at strike 55, stock at 50, premium 1: 1 + max(0.2*50-5, 0.1*50, 2.5) = 6
        ' a share, 600 for -100.
        Assert.Equal(600.0#, CTradeStats.Margin({Position("IBM   250117C00055000", enuSymbolType.enuSymbolTypeOption, -100, 1, 50)}, 2), 3)
    End Sub

End Class
