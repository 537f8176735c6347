Imports VTBase70
Imports VTReportingEngine70
Imports Xunit

Public Class ReportingTests

    Private Shared Function Order(ByVal dDate As Date, ByVal fQuantity As Single, ByVal fPrice As Single) As CEquityOrder
        Dim oOrder As New CEquityOrder
        oOrder.sSymbol = "IBM"
        oOrder.sExchange = "NYSE"
        oOrder.dDate = dDate
        oOrder.fQuantity = fQuantity
        oOrder.fCurrentPrice = fPrice
        oOrder.dPriceFactor = 1
        Return oOrder
    End Function

    ''' <summary>
    ''' 10,000 buys 100 at 50 (equity 10,000), 100 more at 45 (the 200 held are worth 9,000 on
    ''' 500 cash: 9,500), then sells 200 at 60 (12,500). The orders come out of date order.
    ''' </summary>
    <Fact>
    Public Sub EquityOfThreeOrdersEndsAtTheirProfitWithTheDipAsDrawdown()
        Dim oEquity As New CEquity
        Dim tParams As New CEquityParameters
        tParams.dblStartingBalance = 10000
        Dim aoOrders() As CEquityOrder = {Order(#3/6/2024#, -200, 60), Order(#3/4/2024#, 100, 50), Order(#3/5/2024#, 100, 45)}

        Dim tResult As CEquityRunDetails = oEquity.RunEquity(tParams, aoOrders)

        Assert.Equal(12500.0#, tResult.dCurrentEquity, 6)
        Assert.Equal(500.0#, tResult.dMaxDrawdown, 6)
    End Sub

    ''' <summary>
    ''' Closes 10 to 16: long at 10, reversed short at 12 (+2), exited at 14 (-2), long at 15 and
    ''' closed at the last close 16 (+1).
    ''' </summary>
    <Fact>
    Public Sub SummaryCountsWinnersNetProfitAndDrawdownOfTheSignalsTrades()
        Dim oDP As CNSDPBase = DataPackageTests.DailyDP()
        Dim anSignals() As enuSignals = {enuSignals.enuSignalsLong, enuSignals.enuSignalsNone, enuSignals.enuSignalsShort, _
            enuSignals.enuSignalsNone, enuSignals.enuSignalsExit, enuSignals.enuSignalsLong, enuSignals.enuSignalsNone}
        Dim oSummary As New CPerformanceSummary

        oSummary.AddSymbol(oDP, anSignals)
        Dim oRow As DataRow = oSummary.GetSymbolReport("ibm").Rows(0)

        Assert.Equal(3, CInt(oRow("Trades")))
        Assert.Equal(2, CInt(oRow("Winners")))
        Assert.Equal(1.0#, CDbl(oRow("NetProfit")), 6)
        Assert.Equal(2.0#, CDbl(oRow("MaxDrawdown")), 6)
    End Sub

End Class
