Imports FenreTec
Imports VTBase70
Imports VTUtility70
Imports Xunit

Public Class OptionFinderTests

    ''' <summary>
    ''' A contract built from generic plan settings (a call two strikes out of the money, one month
    ''' after the first expiration) gives those settings back, as the finder's GetPlan and the order
    ''' editor read them off the chosen contract.
    ''' </summary>
    <Fact>
    Public Sub GenericPlanSettingsNameTheContractBuiltFromThem()
        Dim oDP As CNSDPBase = DataPackageTests.DailyDP()
        Dim oContract As IOptionContract = New COptionContract()
        Dim bITM As Boolean = True
        Dim nExpiration As Integer
        Dim nOffset As Integer

        ' Close 16 on 3/12/2024: strikes 2.5 apart, the first expiration is 3/16.
        Assert.True(modOptionsUtils.BuildHistoricalContract(True, False, 0, -2, 1, oDP.Close(6), oDP.Date(6), "IBM", oContract))
        Assert.Equal(22.5F, oContract.Contract.StrikePrice)

        Assert.True(modOptionsUtils.GetGenericTradePlanSettings(oContract.Contract, oDP, 6, bITM, nExpiration, nOffset))
        Assert.False(bITM)
        Assert.Equal(2, nOffset)
        Assert.Equal(1, nExpiration)
    End Sub

    ''' <summary>
    ''' The finder's vega of a model-priced leg: a year to expiry at the money, 20% volatility and
    ''' 5% interest gives the Black-Scholes vega S * N'(d1) * sqrt(T) = 37.52 per unit of volatility,
    ''' 0.375 per point; a call and a put have the same.
    ''' </summary>
    <Fact>
    Public Sub VegaIsTheValueChangeForOnePointOfVolatility()
        Dim fCallVega As Single
        Dim fPutVega As Single

        VTTradePlanEngine70.frmOptionFinder.OptionCalculateVega(True, 100, 100, 0.05F, 0.2F, #3/12/2025#, #3/12/2024#, fCallVega)
        VTTradePlanEngine70.frmOptionFinder.OptionCalculateVega(False, 100, 100, 0.05F, 0.2F, #3/12/2025#, #3/12/2024#, fPutVega)

        Assert.InRange(fCallVega, 0.37F, 0.38F)
        Assert.Equal(fCallVega, fPutVega, 3)
    End Sub

End Class
