Imports System.Reflection
Imports FenreTec
Imports VTBase70
Imports VTUtility70
Imports Xunit

Public Class OptionsTests

    Private Const SYMBOL As String = "OPTX"
    Private Const BARS As Integer = 30

    ''' <summary>
    ''' The chain the core's download replacement builds from the store's bars goes into an
    ''' optionable as UpdateOptionable puts it there; saved to the symbol's chain file with a contract
    ''' that has expired, it loads back with the valid contracts only, their quotes unchanged.
    ''' </summary>
    <Fact>
    Public Sub ChainFileLoadsBackTheValidContractsOfTheReplacementsChain()
        Dim oChain As IList(Of IOptionContract) = Nothing
        Dim oLoaded As New COptionable(String.Empty)
        Dim oContract As IOptionContract = Nothing

        Dim sLog As String = CoreTests.RunThroughCore(
            Sub(oCore)
                Dim oSaved As New COptionable(SYMBOL)
                Dim oExpired As IOptionContract = New COptionContract()
                Dim dMarketDate As Date = Today, dUpdated As Date
                Dim sFile As String = modNSDataMain.goDBUpdates.GetInfoFileName(New TypeSymbol(SYMBOL, "US", "NYSE", enuSymbolType.enuSymbolTypeOptionableEquity))

                SaveBars()
                oChain = goGlobals.goOmniDataDownload.DownloadOptionChain(SYMBOL, "US", "NYSE", enuSymbolType.enuSymbolTypeOptionableEquity, dMarketDate, dUpdated)
                oSaved.ClearChain()
                For Each oOption As IOptionContract In oChain
                    If oSaved.IsValidOption(oOption.Contract) Then oSaved.AddContract(oOption)
                Next
                modOptionsUtils.BuildHistoricalContract(False, True, 0, 0, 0, 100, Today.AddMonths(-2), SYMBOL, oExpired)
                oSaved.AddContract(oExpired)
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(sFile))
                oSaved.Save(sFile)
                oLoaded.Load(sFile)
            End Sub)

        ' Three expirations of 11 strikes around the last close.
        Assert.Equal(66, oChain.Count)
        Assert.Equal(SYMBOL, oLoaded.Symbol)
        Assert.Equal(33, oLoaded.Chain(True).Count)
        Assert.Equal(33, oLoaded.Chain(False).Count)
        Assert.True(oLoaded.TryGetContract(oChain(0).Contract.Symbol, oContract))
        ' The file keeps a Single's seven digits.
        Assert.Equal(oChain(0).Last, oContract.Last, 4)
        Assert.Equal(oChain(0).Bid, oContract.Bid, 4)
        Assert.Equal(oChain(0).Delta, oContract.Delta, 4)
        Assert.True(oContract.Bid <= oContract.Last AndAlso oContract.Last <= oContract.Ask AndAlso oContract.IV > 0)
        Assert.DoesNotContain("Error", sLog)

        ' Every expiration lies within ten years of today, so none is far enough out.
        Assert.Null(CType(oLoaded, IOptionable).GetContractsByInTheMoney(0, True, IOptionable.enuMoneyOffset.enuStrike, 3650, 0, True, 100, Today, SYMBOL))

        ' A caller's order (strikes high to low) holds, also once the chain has grown since the
        ' last sort with it.
        Dim oByStrike As Collections.IComparer = Comparer(Of IOptionContract).Create(Function(a, b) b.Contract.StrikePrice.CompareTo(a.Contract.StrikePrice))
        oLoaded.ClearChain()
        For i As Integer = 0 To oChain.Count - 1
            oLoaded.AddContract(oChain(i))
            If i = 9 OrElse i = oChain.Count - 1 Then oLoaded.Sort(0, oByStrike, False)
        Next
        Dim afStrikes() As Single = oLoaded.Chain(True).Select(Function(o) o.Contract.StrikePrice).ToArray
        Assert.Equal(afStrikes.OrderByDescending(Function(f) f), afStrikes)
    End Sub

    ''' <summary>
    ''' The options manager refuses the optionable without the options module's licence; its
    ''' download path, which the licence does not gate, stores the replacement's IV history of the
    ''' store's bars and loads it into an optionable, whose IV on a day is the volatility of the 20
    ''' daily returns up to it (the closes alternate between 100 and 101), and 0 before its history.
    ''' </summary>
    <Fact>
    Public Sub ManagerStoresTheReplacementsHistoryAndTheOptionableLooksUpTheIV()
        Dim tSymbol As New TypeSymbol(SYMBOL, "US", "NYSE", enuSymbolType.enuSymbolTypeOptionableEquity)
        Dim oOptionable As New COptionable(SYMBOL)
        Dim oLicensed As IOptionable = New COptionable(SYMBOL)
        Dim bDone As Boolean
        Dim dLast As Date = Today.AddDays(-1)
        Dim fVolatility As Double = Math.Log(1.01) * Math.Sqrt(20 / 19 * 252)

        Dim sLog As String = CoreTests.RunThroughCore(
            Sub(oCore)
                Dim oManager As Object = goGlobals.goOptionsDataManager
                Dim oType As Type = oManager.GetType()

                SaveBars()
                oLicensed = goGlobals.goOptionsDataManager.LoadOptionable(SYMBOL, "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
                bDone = CBool(oType.GetMethod("DownloadOptionableHistory", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oManager, New Object() {tSymbol})) AndAlso _
                        CBool(oType.GetMethod("LoadOptionableHistory", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oManager, New Object() {tSymbol, oOptionable}))
            End Sub)

        Assert.Null(oLicensed)
        Assert.True(bDone, sLog)
        Assert.Equal(Today.AddDays(2 - BARS), oOptionable.HistoryStartDate)
        Assert.Equal(fVolatility, oOptionable.ImpliedVolatility(dLast, True, 100, dLast.AddDays(30), 100), 4)
        Assert.Equal(0!, oOptionable.ImpliedVolatility(Today.AddDays(1 - BARS), False, 100, dLast.AddDays(30), 100))
        Assert.DoesNotContain("Error", sLog)
    End Sub

    ''' <summary>
    ''' Saves BARS daily bars of SYMBOL to the core's store, up to yesterday, closing by turns at 100
    ''' and 101.
    ''' </summary>
    Private Shared Sub SaveBars()
        Dim adDate(BARS - 1) As Date, afPrice(BARS - 1) As Single, afVolume(BARS - 1) As Single, afOpenInt(BARS - 1) As Single

        For i As Integer = 0 To BARS - 1
            adDate(i) = Today.AddDays(i - BARS)
            afPrice(i) = If(i Mod 2 = 0, 100, 101)
            afVolume(i) = 1000
        Next i
        goGlobals.goLoadSave.SaveData(SYMBOL, "US", "NYSE", enuSymbolType.enuSymbolTypeStock, SYMBOL, String.Empty, enuProfileMode.enuRT, enuPeriodicity.enuPeriodDaily, 1, _
                                      False, BARS, adDate, afPrice, afPrice, afPrice, afPrice, afVolume, afOpenInt, 0)
    End Sub

End Class
