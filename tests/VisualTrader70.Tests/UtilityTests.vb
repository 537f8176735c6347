Imports VTBase70
Imports VTUtility70
Imports Xunit

Public Class UtilityTests

    <Fact>
    Public Sub PeriodSelfCheckRunsWithoutFailures()
        Dim nNumTests, nNumFailed As Integer

        ' Call is needed because a Visual Basic statement cannot begin with New. Test fills both
        ' counters through ByRef.
        Call New CPeriod().Test(nNumTests, nNumFailed)

        ' Requiring at least one test keeps an empty run from passing with zero failures.
        Assert.True(nNumTests > 0)
        Assert.Equal(0, nNumFailed)
    End Sub

    <Fact>
    Public Sub FifteenMinuteBarsAreDescribedAndParsedBack()
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short
        Dim sDescription As String = CPeriod.GetDescription(enuPeriodicity.enuPeriodMinutes, 15, CPeriod.enuCPeriodDescription.enuRegular)

        Assert.Equal("15 MINUTES", sDescription)
        ' Parsing the text produced above must give back the same periodicity and compression.
        CPeriod.GetTimeframe(sDescription, CPeriod.enuCPeriodDescription.enuRegular, nPeriodicity, nCompression)
        Assert.Equal(enuPeriodicity.enuPeriodMinutes, nPeriodicity)
        Assert.Equal(15S, nCompression)

        Dim oPeriod As New CPeriod
        ' "15m" is the short fuzzy form of the same 15-minute period.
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
        ' Only options get a contract, and it is parsed from the symbol. If ParseOptionSymbol
        ' fails, the test fails here.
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

        ' Another type, here an optionable equity, is charged its full price: 100 at 50, 5000.
        Assert.Equal(5000.0#, CTradeStats.Margin({Position("IBM", enuSymbolType.enuSymbolTypeOptionableEquity, 100, 50, 50)}, 2))

        ' A short call at strike 55, stock at 50, premium 1: 1 + max(0.2*50-5, 0.1*50, 2.5) = 6
        ' a share, 600 for -100.
        Assert.Equal(600.0#, CTradeStats.Margin({Position("IBM   250117C00055000", enuSymbolType.enuSymbolTypeOption, -100, 1, 50)}, 2), 3)
    End Sub

    <Fact>
    Public Sub CurvePlotTakesTheLabelsPlaceAndSpansItsPlotWithTheCurve()
        Dim oForm As New Form
        Dim fraResults As New GroupBox
        Dim lblPlot As New Label
        Dim oPlot As New ctlCurvePlot
        Dim oBitmap As Bitmap
        Dim x, y As Integer
        Dim nLeft As Integer = Integer.MaxValue, nRight As Integer = -1, nTop As Integer = Integer.MaxValue, nBottom As Integer = -1
        Dim nYAtLeft As Integer = -1, nYAtRight As Integer = -1

        fraResults.Size = New Size(460, 240)
        lblPlot.Location = New Point(7, 16)
        lblPlot.Size = New Size(436, 212)
        lblPlot.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        lblPlot.Visible = False
        fraResults.Controls.Add(lblPlot)
        oForm.Controls.Add(fraResults)

        ' SetControlSize puts the plot in the hidden label's parent, with the label's bounds and
        ' anchor, as the three asserts check.
        oPlot.SetControlSize(lblPlot)
        Assert.Same(fraResults, oPlot.Parent)
        Assert.Equal(lblPlot.Bounds, oPlot.Bounds)
        Assert.Equal(lblPlot.Anchor, oPlot.Anchor)

        ' Long fitness 0 to 4 over iterations 0 to 4, nothing else.
        oPlot.Initialize("APR", "Rules Found", "Iterations", 0, False, 4, Nothing, Nothing, New Single() {0, 1, 2, 3, 4}, 0, Nothing, Nothing, False)
        ' DrawToBitmap renders the control at its own size without the form being shown.
        oBitmap = New Bitmap(oPlot.Width, oPlot.Height)
        oPlot.DrawToBitmap(oBitmap, New Rectangle(0, 0, oPlot.Width, oPlot.Height))

        ' The plot's frame is the only gray; the curve is the only blue inside it.
        For x = 0 To oBitmap.Width - 1
            For y = 0 To oBitmap.Height - 1
                ' Records the bounding box of all gray pixels: the smallest and largest x and y.
                If oBitmap.GetPixel(x, y).ToArgb = Color.Gray.ToArgb Then
                    nLeft = Math.Min(nLeft, x) : nRight = Math.Max(nRight, x)
                    nTop = Math.Min(nTop, y) : nBottom = Math.Max(nBottom, y)
                End If
            Next y
        Next x
        For y = nTop To nBottom
            ' y grows downward. nYAtLeft keeps the last, lowest blue pixel on the left edge;
            ' nYAtRight keeps the first, highest one on the right edge.
            If oBitmap.GetPixel(nLeft, y).ToArgb = Color.Blue.ToArgb Then nYAtLeft = y
            If oBitmap.GetPixel(nRight, y).ToArgb = Color.Blue.ToArgb AndAlso nYAtRight < 0 Then nYAtRight = y
        Next y
        ' Iteration 0 (fitness 0) at the bottom left corner, iteration 4 (fitness 4) at the top right.
        Assert.InRange(nYAtLeft, nBottom - 1, nBottom)
        Assert.InRange(nYAtRight, nTop, nTop + 1)
        oForm.Dispose()
    End Sub

End Class
