Imports VTBase70
Imports VTReportingEngine70
Imports Xunit

Public Class TradePlanPlotTests

    ''' <summary>
    ''' The percent-of-equity way of sizing a trade (the one a trade plan's quantity takes by
    ''' default): 10% of an equity of 20,000 at a margin of 0.5 (a leverage of 2) is 4,000, which
    ''' ties up 2,000 of the account.
    ''' </summary>
    Private Shared Function PercentOfEquityAmount(ByVal dInvested As Double, ByRef bConstraintsMet As Boolean) As Double
        Dim oEquity As New CEquity
        Dim oMethod As CSimulationMethodBase = oEquity.SimulationMethods.Single(Function(o) o.Name = "PercentOfEquity")
        Dim tRun As New CEquityRunDetails
        Dim oOrder As New CEquityOrder With {.sSymbol = "IBM", .sExchange = "NYSE", .nSymbolType = enuSymbolType.enuSymbolTypeStock, .fCurrentPrice = 50, .fQuantity = 1}

        oMethod.ParameterValue(0) = 10
        tRun.dCurrentEquity = 20000
        tRun.dMargin = 0.5
        tRun.dABSInvested = dInvested
        Dim dAmount As Double = oEquity.PerformInvestmentMethod(oMethod, Nothing, New CEquityParameters, tRun, oOrder, Nothing, Nothing)
        bConstraintsMet = tRun.bConstraintsMet
        Return dAmount
    End Function

    <Fact>
    Public Sub PercentOfEquityIsThePercentOfTheLeveragedEquity()
        Dim bMet As Boolean

        Assert.Equal(4000.0#, PercentOfEquityAmount(0, bMet), 6)
        Assert.True(bMet)
    End Sub

    ''' <summary>
    ''' With 19,000 already invested the 2,000 the trade ties up are more than the account has left.
    ''' </summary>
    <Fact>
    Public Sub PercentOfEquityFailsTheConstraintsBeyondTheEquityLeft()
        Dim bMet As Boolean = True

        PercentOfEquityAmount(19000, bMet)
        Assert.False(bMet)
    End Sub

End Class
