Imports System.IO
Imports VTBase70
Imports VTBrokerageUtility70
Imports Xunit

''' <summary>
''' Tests of COrder's binary record, its copying and ordering, and modCalculations' margin and
''' profit formulas.
''' </summary>
Public Class BrokerageUtilityTests

    <Fact>
    Public Sub OrderRoundTripsThroughItsBinaryRecord()
        Dim oOrder As IOrder = New COrder
        Dim oCopy As IOrder = New COrder

        oOrder.AccountName = "Paper"
        oOrder.Symbol = "IBM"
        oOrder.Country = "US"
        oOrder.Exchange = "NYSE"
        oOrder.SymbolType = enuSymbolType.enuSymbolTypeStock
        oOrder.UnderlyerSymbol = "IBM"
        oOrder.UnderlyerCountry = "US"
        oOrder.UnderlyerExchange = "NYSE"
        oOrder.OrderNumber = "1001"
        oOrder.Token = "T1"
        oOrder.Message = ""
        oOrder.Route = COrderUtils.DefaultRoute
        oOrder.OrderAction = IOrder.enuOrderAction.enuSellShort
        oOrder.OrderType = IOrder.enuOrderType.enuStopLimit
        oOrder.TimeInForce = IOrder.enuTimeInForce.enuGTC
        ' Every date is set: an unset one (Date.MinValue) is outside the OLE dates of the record
        ' and reads back as the OLE base date, 12/30/1899.
        oOrder.OrderDate = #3/14/2024 10:30:15 AM#
        oOrder.OrderAtTime = #3/14/2024 10:30:00 AM#
        oOrder.BarSubmittedDate = #3/14/2024#
        oOrder.BarExecutedDate = #3/15/2024#
        oOrder.ExecutionDate = #3/15/2024 9:31:02 AM#
        oOrder.LimitPrice = 101.25
        oOrder.StopPrice = 101.5
        oOrder.Quantity = 300
        oOrder.Commission = 4.95

        ' The stream is rewound to 0 after writing; otherwise the reader would start at the end
        ' with nothing to read.
        Using oStream As New MemoryStream
            oOrder.ToBinary(New BinaryWriter(oStream))
            oStream.Position = 0
            oCopy.FromBinary(New BinaryReader(oStream))
        End Using

        ' CompareTo returns 0 when the copy matches the original on the fields it compares.
        Assert.Equal(0, oOrder.CompareTo(oCopy))
        Assert.Equal(#3/14/2024 10:30:15 AM#, oCopy.OrderDate)
        Assert.Equal(IOrder.enuOrderType.enuStopLimit, oCopy.OrderType)
        ' The quantity reads back as the Single 300.
        Assert.Equal(300.0F, oCopy.Quantity)
    End Sub

    <Fact>
    Public Sub CopiedOrderKeepsItsOwnContractAndOrdersSortBothWays()
        Dim oSource As IOrder = New COrder
        Dim oCopy As IOrder = New COrder
        Dim oOwnContract As IOption = New COption

        oSource.SymbolType = enuSymbolType.enuSymbolTypeOption
        oSource.Commission = 4.95
        oSource.StopLossType = True
        ' The source has its own contract with strike 50, while the copy already holds
        ' oOwnContract.
        oSource.OptionContract = New COption
        oSource.OptionContract.StrikePrice = 50
        oCopy.OptionContract = oOwnContract
        ' CopyProperties copies the values; the asserts show the copy keeps its own contract
        ' object and gets the strike copied into it.
        oCopy.CopyProperties(oSource)

        Assert.Equal(4.95, oCopy.Commission)
        Assert.True(oCopy.StopLossType)
        Assert.True(oSource.Clone().StopLossType)
        Assert.Same(oOwnContract, oCopy.OptionContract)
        Assert.Equal(50.0F, oCopy.OptionContract.StrikePrice)

        ' Orders whose strings were never set, one of them with a contract.
        Dim oPlain As IOrder = New COrder
        Dim oWithContract As IOrder = New COrder
        oWithContract.OptionContract = New COption
        ' Orders that differ only by one having a contract compare unequal, and swapping them
        ' negates the result.
        Assert.NotEqual(0, oPlain.CompareTo(oWithContract))
        Assert.Equal(-oPlain.CompareTo(oWithContract), oWithContract.CompareTo(oPlain))
    End Sub

    <Fact>
    Public Sub MarginAndOpenProfitOnKnownPrices()
        ' Two futures contracts with 5000 margin each, bought at 1200.25 with 50 a point, at 1210.5:
        ' 10.25 points * 50 * 2 = 1025 gained, plus the 10000 margin put up.
        Assert.Equal(10000.0#, modCalculations.CalcMarginBasedInvestment(2, 5000))
        Assert.Equal(11025.0#, modCalculations.CalcMarginBasedOpenPL(1200.25, 5000, 50, 1210.5, 2))
        ' 300 shares short at 20.123 are worth -6036.9.
        Assert.Equal(-6036.9, modCalculations.CalcStocksOpenPL(-300, 20.123), 6)
    End Sub

End Class
