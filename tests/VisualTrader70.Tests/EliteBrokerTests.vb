Imports VTBase70
Imports VTBrokerageUI70
Imports VTCore70
Imports VTUtility70
Imports Xunit

Public Class EliteBrokerTests

    Private Const SYMBOL As String = "ELTX"
    Private Const BARS As Integer = 30

    ''' <summary>
    ''' The broker window (the broker manager's ShowAccountInfo, as View > Brokerage calls it)
    ''' connects the Elite Broker client to the in-process server at the address of the settings.
    ''' Through the client an account is added, a market order fills at the store's last close and a
    ''' limit order below the market works: the window lists the account, the working order and the
    ''' position, which holds the fill. Sold again, the position is the one row of the report of the
    ''' account's positions closed this year that File > Print Reports opens after the accounts'.
    ''' Bought again and connected anew, the sold position is history and the open one is new.
    ''' </summary>
    <Fact>
    Public Sub OrdersThroughTheEliteClientReachTheBrokerWindowsLists()
        Dim sLog As String = CoreTests.RunThroughCore(
            Sub(oCore)
                Dim sError As String = String.Empty

                SaveBars()
                Dim oClient As IBrokerClient = ConnectWithAccount()
                Assert.True(oClient.PlaceOrder(Order(IOrder.enuOrderType.enuMarket, 0), sError), sError)
                Assert.True(oClient.PlaceOrder(Order(IOrder.enuOrderType.enuLimit, 50), sError), sError)
                Settle()

                Dim frmWindow As frmBrokerManager = Application.OpenForms.OfType(Of frmBrokerManager).Single
                Dim oPosition As IPosition = oClient.OpenPositionCollection.SubPositions.Single
                Assert.Equal({"Trading"}, frmWindow.cboAccounts.Items.Cast(Of String).ToArray)
                Assert.Equal(1, CType(frmWindow.ctlOrders.tdbOpenOrders.DataSource, DataView).Count)
                Assert.Equal(1, CType(frmWindow.ctlPositions.tdbOpenPositions.DataSource, DataView).Count)
                Assert.Equal(100.0F, oPosition.CloseableQuantity)
                Assert.Equal(90.0 + BARS - 1, oPosition.EntryPrice)
                Assert.Equal(100000 - 100 * (90.0 + BARS - 1), oClient.DefaultAccount.CurrentCash)

                SellAtMarket(oClient)
                oCore.mnuPrintReportsClick()
                Dim oReport As CrystalDecisions.CrystalReports.Engine.ReportDocument = CType(Application.OpenForms.OfType(Of VTReportingEngine70.frmReport).Last.crvReport.ReportSource, CrystalDecisions.CrystalReports.Engine.ReportDocument)
                Assert.Equal(SYMBOL, CStr(oReport.Rows(0)("Symbol")))
                Assert.Equal(1, oReport.Rows.Count)

                ' Bought again and connected anew, as at the next start: the sold position is
                ' history and the open one holds only the new fill.
                Assert.True(oClient.PlaceOrder(Order(IOrder.enuOrderType.enuMarket, 0), sError), sError)
                Settle()
                Assert.True(oClient.Connect(String.Empty, String.Empty, "Trading", String.Empty, 0, 0, 0, 2, String.Empty, String.Empty, sError), sError)
                Settle()
                Assert.Equal(100.0F, oClient.OpenPositionCollection.SubPositions.Single.CloseableQuantity)
                Assert.Single(oClient.HistPositionCollection.PositionsByAccount("Trading"))
                modUtilityMain.goBrokerManager.Shutdown()
            End Sub)

        Assert.DoesNotContain("Error", sLog)
    End Sub

    ''' <summary>
    ''' A trade plan started through the connected Elite client on a symbol of the profile open
    ''' fills its entry: the focus list shows the position. The next analysis of the symbol votes,
    ''' and the vote reaches the plan manager through the core's analysis subscription, which
    ''' advances the plan on the last bar. Sold, the position leaves the focus list.
    ''' </summary>
    <Fact>
    Public Sub APlansPositionShowsInTheFocusListAndTheAnalysisVotesReachThePlan()
        Dim aoOpen(), aoClosed() As Object
        Dim dProcessed As Date

        Dim sLog As String = CoreTests.RunThroughCore(
            Sub(oCore)
                Dim sError As String = String.Empty

                SaveBars()
                oCore.mnuFileNewClick("Plans")
                Dim oClient As IBrokerClient = ConnectWithAccount()
                Assert.True(oClient.TradePlanManager.CreateTradePlanAutoEx("Plans", "Standard", SYMBOL, "US", "Trading", IOrder.enuOrderAction.enuBuy, 100, sError), sError)
                Settle()
                aoOpen = FocusListRow()

                Dim oPlan As ITradePlan = oClient.TradePlanManager.ActiveTradePlan("Trading", SYMBOL, "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
                oPlan.ProcessedDate = Nothing
                Dim oAnalyze As VTProcess70.CAnalyze = CType(modUtilityMain.goWorld, CWorld).SymbolAnalysis(0)
                oAnalyze.Revote()
                CType(oCore, IOTProcessCallback).QueueAnalysis(oAnalyze, enuPeriodicity.enuPeriodDaily, 1)
                dProcessed = oPlan.ProcessedDate

                SellAtMarket(oClient)
                aoClosed = FocusListRow()
                modUtilityMain.goBrokerManager.Shutdown()
            End Sub)

        Assert.DoesNotContain("Error", sLog)
        Assert.DoesNotContain("not joined yet", sLog)
        Assert.Equal(Today.AddDays(-1), dProcessed)
        Assert.Equal({"100", CStr(90.0 + BARS - 1)}, {CStr(aoOpen(0)), CStr(aoOpen(1))})
        Assert.Equal(Today, CDate(aoOpen(2)).Date)
        Assert.All(aoClosed, Sub(oValue) Assert.True(IsDBNull(oValue)))
    End Sub

    ''' <summary>
    ''' The position columns of the focus list's one row (View > List).
    ''' </summary>
    Private Shared Function FocusListRow() As Object()
        Using oList As New frmFocusList("FocusList", String.Empty)
            Dim oRow As DataRow = CType(CType(oList.Controls(0), DataGridView).DataSource, DataTable).Rows.Cast(Of DataRow).Single
            Return oRow.ItemArray.Skip(oRow.ItemArray.Length - 3).ToArray
        End Using
    End Function

    ''' <summary>
    ''' The Elite client connected as View > Brokerage connects it (the server address and the login
    ''' in the settings), with the account "Trading" of 100,000 added.
    ''' </summary>
    Private Shared Function ConnectWithAccount() As IBrokerClient
        Dim sError As String = String.Empty

        Using oIni As New CIni(VTBrokerageUtility70.CDBUtils.OTDBPath, VTBrokerageUtility70.CDBUtils.INITableName)
            oIni.SaveData("EliteBrokerServer", "Debug", "elite.test")
            oIni.SaveData("Registration", "UserID", "trader")
            oIni.SaveData("Registration", "Password", "s3cret")
        End Using
        modUtilityMain.goMainWindow = New VisualTrader70.mdiMain
        modUtilityMain.goBrokerManager.ShowAccountInfo()
        Dim oClient As IBrokerClient = modUtilityMain.goBrokerManager.BrokerClients("Elite Broker")
        Assert.True(oClient.Connected)
        Assert.True(oClient.AddAccount("Trading", String.Empty, 100000, Nothing, 0.5, True, sError), sError)
        Return oClient
    End Function

    ''' <summary>
    ''' Sells the position at market and lets the fill's callbacks arrive.
    ''' </summary>
    Private Shared Sub SellAtMarket(ByVal oClient As IBrokerClient)
        Dim sError As String = String.Empty
        Dim tSell As IBrokerClient.TypePlaceOrderDetails = Order(IOrder.enuOrderType.enuMarket, 0)

        tSell.nOrderAction = IOrder.enuOrderAction.enuSell
        Assert.True(oClient.PlaceOrder(tSell, sError), sError)
        Settle()
    End Sub

    ''' <summary>
    ''' Lets the server's callbacks, queued on the window thread, arrive.
    ''' </summary>
    Private Shared Sub Settle()
        For n As Integer = 1 To 20
            Application.DoEvents()
        Next n
    End Sub

    Private Shared Function Order(ByVal nOrderType As IOrder.enuOrderType, ByVal dLimitPrice As Double) As IBrokerClient.TypePlaceOrderDetails
        Dim tOrder As IBrokerClient.TypePlaceOrderDetails
        tOrder.sAccountName = "Trading"
        tOrder.sSymbol = SYMBOL
        tOrder.nOrderAction = IOrder.enuOrderAction.enuBuy
        tOrder.nOrderType = nOrderType
        tOrder.nOrderTIF = IOrder.enuTimeInForce.enuDay
        tOrder.fQuantity = 100
        tOrder.dLimitPrice = dLimitPrice
        Return tOrder
    End Function

    ''' <summary>
    ''' Saves BARS daily bars of SYMBOL to the core's store, up to yesterday, closing at 90, 91, ...
    ''' </summary>
    Private Shared Sub SaveBars()
        Dim adDate(BARS - 1) As Date, afPrice(BARS - 1) As Single, afVolume(BARS - 1) As Single, afOpenInt(BARS - 1) As Single

        For i As Integer = 0 To BARS - 1
            adDate(i) = Today.AddDays(i - BARS)
            afPrice(i) = 90 + i
            afVolume(i) = 1000
        Next i
        goGlobals.goLoadSave.SaveData(SYMBOL, "US", "NYSE", enuSymbolType.enuSymbolTypeStock, SYMBOL, String.Empty, enuProfileMode.enuRT, enuPeriodicity.enuPeriodDaily, 1,
                                      False, BARS, adDate, afPrice, afPrice, afPrice, afPrice, afVolume, afOpenInt, 0)
    End Sub

End Class
