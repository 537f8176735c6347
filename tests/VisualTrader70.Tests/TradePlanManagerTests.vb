Imports System.Reflection
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports VTBase70
Imports VTTradePlanEngine70
Imports Xunit

Public Class TradePlanManagerTests

    ''' <summary>
    ''' The program's services around the trade plan manager (broker client, data and analysis
    ''' managers, utility, orders): an object of interface T that keeps every call it gets,
    ''' answers the members named here through their function of the call's arguments (which may
    ''' set ByRef arguments) and any other member with its type's empty value.
    ''' </summary>
    Private Class CService
        Inherits RealProxy

        ''' <summary>
        ''' Answers are keyed by member name with "get_" removed, so a property answers through its
        ''' plain name. If a name appears twice in the pairs, the later value replaces the earlier
        ''' one.
        ''' </summary>
        Private ReadOnly mcolAnswers As New Dictionary(Of String, Func(Of Object(), Object))
        ''' <summary>
        ''' Every call is recorded in the order it arrives. Each entry keeps the argument array
        ''' itself, so ByRef values an answer writes are visible here afterwards.
        ''' </summary>
        Friend ReadOnly Calls As New List(Of Tuple(Of String, Object()))

        Private Sub New(ByVal oType As Type, ByVal aoAnswers() As Object)
            MyBase.New(oType)
            ' aoAnswers is read as name/value pairs. An odd count makes aoAnswers(n + 1) throw
            ' IndexOutOfRangeException at the last name.
            For n As Integer = 0 To aoAnswers.Length - 1 Step 2
                Dim oAnswer As Object = aoAnswers(n + 1)
                ' A value that is already a Func(Of Object(), Object) becomes the answer itself.
                ' Any other value is wrapped in a function that returns it on every call; for
                ' example, "Connected", True always answers True.
                mcolAnswers(CStr(aoAnswers(n))) = If(TypeOf oAnswer Is Func(Of Object(), Object), CType(oAnswer, Func(Of Object(), Object)), Function(a As Object()) oAnswer)
            Next
        End Sub

        ''' <summary>
        ''' Hands out the proxy typed as T and, through oService, the CService behind it. Tests use
        ''' that to read Calls afterwards; Make discards it when the log is not needed.
        ''' </summary>
        Public Shared Function Track(Of T)(ByRef oService As CService, ByVal ParamArray aoAnswers() As Object) As T
            oService = New CService(GetType(T), aoAnswers)
            ' The transparent proxy implements T and routes every member call to Invoke.
            Return CType(oService.GetTransparentProxy(), T)
        End Function

        Public Shared Function Make(Of T)(ByVal ParamArray aoAnswers() As Object) As T
            Dim oService As CService = Nothing
            Return Track(Of T)(oService, aoAnswers)
        End Function

        Public Overrides Function Invoke(ByVal oMessage As IMessage) As IMessage
            Dim oCall As IMethodCallMessage = CType(oMessage, IMethodCallMessage)
            ' Interface members are methods, so the cast to MethodInfo gives the return type that
            ' chooses the default answer.
            Dim oReturnType As Type = CType(oCall.MethodBase, MethodInfo).ReturnType
            Dim aoArgs() As Object = oCall.Args
            ' Getters arrive as get_X and become X. Replace removes "get_" anywhere in the name,
            ' while setters keep their "set_" prefix.
            Dim sName As String = oCall.MethodName.Replace("get_", "")
            Dim oAnswer As Func(Of Object(), Object) = Nothing
            Dim oValue As Object = Nothing

            Calls.Add(Tuple.Create(sName, aoArgs))
            ' A named answer wins. Otherwise a value-type result gets its default (0, False, a
            ' zeroed structure), and reference types and Subs get Nothing.
            If mcolAnswers.TryGetValue(sName, oAnswer) Then
                oValue = oAnswer(aoArgs)
            ElseIf oReturnType.IsValueType AndAlso oReturnType IsNot GetType(Void) Then
                oValue = Activator.CreateInstance(oReturnType)
            End If
            ' The argument array is passed back as the out arguments. ByRef values set by an
            ' answer, such as GetLastBarInfo's a(1) to a(3) or PlaceOrder's token, therefore reach
            ' the caller.
            Return New ReturnMessage(oValue, aoArgs, aoArgs.Length, oCall.LogicalCallContext, oCall)
        End Function

    End Class

    ''' <summary>
    ''' Kept so tests can search the utility's call log, for example for RefreshChart.
    ''' </summary>
    Private moUtility As CService
    ''' <summary>
    ''' The daily IBM data package is both the data the data manager returns and the source of the
    ''' plan's symbol fields.
    ''' </summary>
    Private moDP As CNSDPBase
    ''' <summary>
    ''' PlaceOrder appends to both lists together, so index i in each refers to the same order.
    ''' xUnit creates a new class instance per test, so both lists start empty.
    ''' </summary>
    Private mcolPlacedOrders As New List(Of IBrokerClient.TypePlaceOrderDetails)
    Private mcolTokens As New List(Of String)

    ''' <summary>
    ''' A paper broker client of one account, "Test", that takes every order (keeping its token,
    ''' or giving it T1, T2 ... when it has none),
    ''' and the daily IBM bars of DataPackageTests (closes 10 to 16) as the data of every symbol;
    ''' the utility runs in simulation, so a step starts at the last bar.
    ''' </summary>
    Private Function NewManager() As CTradePlanManager
        ' The account answers only AccountName, and "Test" matches the AccountName that IBMPlan
        ' sets.
        Dim oAccount As IAccount = CService.Make(Of IAccount)("AccountName", "Test")
        ' ContainsOrder is True for any order and Orders is an empty list. The same collection
        ' serves as both the open-order and the confirmation collection.
        Dim oOrders As IOrderCollection = CService.Make(Of IOrderCollection)("ContainsOrder", True, "Orders", New List(Of IOrder))
        Dim oPositions As IPositionCollection = CService.Make(Of IPositionCollection)("Positions", New List(Of IPositionManager))
        Dim oClient As IBrokerClient
        Dim oDataManager As IDataManager
        Dim oUtility As IOTUtility
        Dim oThreadSynch As New VTUtility70.frmThreadSynch

        ' Both globals are set before the manager is built. goProcess becomes a proxy whose
        ' members all return defaults.
        VTUtility70.modUtilityMain.gbAutoTesting = True
        VTProcess70.goProcess = CService.Make(Of IOTProcessStatus)()
        moDP = DataPackageTests.DailyDP()
        oClient = CService.Make(Of IBrokerClient)("Name", "Paper", "Broker", "Paper", "PaperBased", True, "Connected", True,
                                                  "DefaultAccount", oAccount, "OpenOrderCollection", oOrders, "OpenPositionCollection", oPositions,
                                                  "OpenConfirmationCollection", oOrders, "AccountCollection", CService.Make(Of IAccountCollection)(),
                                                  "OrderSupport", VTBrokerageUtility70.COrderUtils.GetBaseOrderSupport(), "ValidateTradePlan", True,
                                                  "CancelOrders", True, "CancelOrdersByUnderlyer", True, "CancelOrder", True,
                                                  "PlaceOrder", New Func(Of Object(), Object)(Function(a As Object())
                                                                    ' The first argument carries the order details; the
                                                                    ' second is the ByRef token.
                                                                    mcolPlacedOrders.Add(CType(a(0), IBrokerClient.TypePlaceOrderDetails))
                                                                    ' An empty token is numbered after the add, so the
                                                                    ' first order gets T1 and the second T2. A token
                                                                    ' that is already present is kept.
                                                                    If String.IsNullOrEmpty(CStr(a(1))) Then a(1) = "T" & mcolPlacedOrders.Count
                                                                    mcolTokens.Add(CStr(a(1)))
                                                                    ' Returning True reports the order as accepted.
                                                                    Return True
                                                                End Function))
        oDataManager = CService.Make(Of IDataManager)("GetDP", moDP,
                                                      "GetLastBarInfo", New Func(Of Object(), Object)(Function(a As Object())
                                                                            Dim oDP As CNSDPBase = CType(a(0), CNSDPBase)
                                                                            ' The ByRef outputs are the index of the last bar,
                                                                            ' its date and its close as a Double.
                                                                            a(1) = oDP.NumRec - 1
                                                                            a(2) = oDP.Date(oDP.NumRec - 1)
                                                                            a(3) = CDbl(oDP.Close(oDP.NumRec - 1))
                                                                            Return Nothing
                                                                        End Function))
        ' Track keeps the proxy's CService in moUtility. SimMode answers True.
        oUtility = CService.Track(Of IOTUtility)(moUtility, "SimMode", True, "GetSDKCollection", New SortedList, "ProfileName", "Standard")
        ' Reading Handle creates the form's window handle on the test thread before the manager
        ' receives the form.
        Dim sHandle As IntPtr = oThreadSynch.Handle

        Dim oEngine As New dao.DBEngine
        Dim sBrokerageDB As String = VTBrokerageUtility70.CDBUtils.BrokerageDBPath
        ' The existence check uses the path with backslashes turned into the platform separator,
        ' while the DAO calls get the path unchanged.
        Dim oBrokerageDB As dao.Database = If(IO.File.Exists(sBrokerageDB.Replace("\"c, IO.Path.DirectorySeparatorChar)),
                                              oEngine.OpenDatabase(sBrokerageDB), oEngine.CreateDatabase(sBrokerageDB, ""))

        ' The analysis manager is a proxy whose members all return defaults.
        Return New CTradePlanManager(oClient, oDataManager, CService.Make(Of IAnalyzeManager)(), oUtility, Nothing, oThreadSynch, oBrokerageDB)
    End Function

    ''' <summary>
    ''' A one-order condition of kind enuOrder that leads to nNextStep: nAction at a stop-market
    ''' price of dStopPrice for the whole plan quantity.
    ''' </summary>
    Private Shared Function OrderStep(ByVal nAction As IOrder.enuOrderAction, ByVal dStopPrice As Double, ByVal nNextStep As Integer) As ITradeStep
        Dim oStep As ITradeStep = New CTradeStep
        Dim oCondition As ITradeCondition = New CTradeCondition
        Dim oOrder As ITradePlanOrder = New CTradePlanOrder

        oOrder.OrderAction = nAction
        oOrder.OrderType = IOrder.enuOrderType.enuStopMarket
        oOrder.OrderTIF = IOrder.enuTimeInForce.enuDay
        oOrder.OrderRoute = VTBrokerageUtility70.COrderUtils.DefaultRoute
        oOrder.OrderClass = IOrder.enuOrderClass.enuStockFuture
        ' With no offset unit, StopOffset carries the stop price itself. The test accordingly
        ' expects 16.5 and 14 as dStopPrice on the placed orders.
        oOrder.StopOffsetUnit = IOrder.enuOffsetUnit.enuOffsetUnitNone
        oOrder.StopOffset = dStopPrice
        ' 100 percent of the plan's InitialQuantity; in IBMPlan that is the 100 shares asserted on
        ' the placed stop.
        oOrder.QuantityPercent = 100
        oCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder
        oCondition.NextStep = nNextStep
        oCondition.Orders.Add(oOrder)
        oStep.AddCondition(oCondition)
        Return oStep
    End Function

    Private Function IBMPlan() As ITradePlan
        Dim oPlan As ITradePlan = New CTradePlan

        oPlan.AccountName = "Test"
        ' The symbol fields are copied from moDP, so the plan matches the data package and the
        ' IBM/US/NYSE fields of the fill built in the first test.
        oPlan.Symbol = moDP.Symbol
        oPlan.Country = moDP.Country
        oPlan.Exchange = moDP.Exchange
        oPlan.TPExchange = moDP.Exchange
        oPlan.SymbolType = moDP.SymbolType
        oPlan.Periodicity = moDP.Periodicity
        oPlan.Compression = moDP.Compression
        oPlan.TradePlanBase = "Breakout"
        oPlan.LongSide = True
        oPlan.InitialQuantity = 100
        ' Step 0 is the buy stop at 16.5 and leads to step 1, the sell stop at 14, which leads to
        ' 2.
        oPlan.AddTradeStep(OrderStep(IOrder.enuOrderAction.enuBuy, 16.5, 1))
        oPlan.AddTradeStep(OrderStep(IOrder.enuOrderAction.enuSell, 14, 2))
        Return oPlan
    End Function

    Private Shared Sub SetWindow(ByVal oManager As CTradePlanManager, ByVal sField As String, ByVal oWindow As Object)
        ' Despite the parameter name, this looks up a non-public instance property. A wrong name
        ' makes GetProperty return Nothing and the call throw.
        GetType(CTradePlanManager).GetProperty(sField, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(oManager, oWindow)
    End Sub

    Private Shared Function Window(ByVal oManager As CTradePlanManager, ByVal sField As String) As Object
        Return GetType(CTradePlanManager).GetProperty(sField, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oManager)
    End Function

    ''' <summary>
    ''' Raises the window's event as the window itself does.
    ''' </summary>
    Private Shared Sub Raise(ByVal oWindow As Object, ByVal sEvent As String, ByVal ParamArray aoArgs() As Object)
        ' A Visual Basic event E keeps its handlers in a private field named EEvent. Invoking that
        ' delegate calls every attached handler with aoArgs; with no handler attached the field is
        ' Nothing and this throws.
        CType(oWindow.GetType().GetField(sEvent & "Event", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oWindow), [Delegate]).DynamicInvoke(aoArgs)
    End Sub

    ''' <summary>
    ''' A started plan places its entry (a buy stop at 16.50) through the broker client; when the
    ''' client reports the entry filled, the plan moves to its next step and places that step's
    ''' protective sell stop at 14 for the plan's 100 shares.
    ''' </summary>
    <Fact>
    Public Sub EntryFilledOnItsPricePlacesTheStopOrder()
        Dim oManager As CTradePlanManager = NewManager()
        Try
            Dim oPlan As ITradePlan = IBMPlan()
            ' StartTradePlan is non-public, so it is invoked by reflection with the plan and
            ' False. Its exceptions arrive wrapped in TargetInvocationException.
            GetType(CTradePlanManager).GetMethod("StartTradePlan", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oManager, New Object() {oPlan, False})

            ' Starting the plan places only step 0's order.
            Assert.Equal(1, mcolPlacedOrders.Count)
            Assert.Equal(IOrder.enuOrderAction.enuBuy, mcolPlacedOrders(0).nOrderAction)
            Assert.Equal(16.5, mcolPlacedOrders(0).dStopPrice, 6)

            ' The fill matches the first placed order: the same account and token, the IBM/US/NYSE
            ' fields, 100 shares at 16.5.
            Dim oFill As IOrder = CService.Make(Of IOrder)("AccountName", "Test", "Token", mcolTokens(0), "OrderNumber", "1",
                                                           "OrderEvent", IOrder.enuOrderEvent.enuOrderExecuted, "ExecutionPrice", 16.5,
                                                           "BarExecutedDate", #3/12/2024#, "Symbol", "IBM", "Country", "US", "Exchange", "NYSE",
                                                           "UnderlyerSymbol", "IBM", "UnderlyerCountry", "US", "UnderlyerExchange", "NYSE",
                                                           "UnderlyerSymbolType", enuSymbolType.enuSymbolTypeStock, "Quantity", 100.0F)
            ' Delivered through IOrderEventsNotify, the way a broker client reports an execution.
            CType(oManager, IOrderEventsNotify).OrderExecuted(oFill)

            Assert.Equal(2, mcolPlacedOrders.Count)
            Assert.Equal(IOrder.enuOrderAction.enuSell, mcolPlacedOrders(1).nOrderAction)
            Assert.Equal(IOrder.enuOrderType.enuStopMarket, mcolPlacedOrders(1).nOrderType)
            Assert.Equal(14.0, mcolPlacedOrders(1).dStopPrice, 6)
            Assert.Equal(100.0F, mcolPlacedOrders(1).fQuantity)
            ' Steps are counted from 0: the entry step 0 is completed and step 1, the stop, is now
            ' current.
            Assert.Equal(1, oPlan.CurrentStep)
            Assert.True(oPlan.Steps(0).Completed)
        Finally
            ' Disposing in Finally releases the manager even when an assert fails.
            CType(oManager, IDisposable).Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' A finder the user closes lets go of the manager, which refreshes the finder's chart so its
    ''' plan leaves it.
    ''' </summary>
    <Fact>
    Public Sub ClosedOptionFinderIsReleased()
        Dim oManager As CTradePlanManager = NewManager()
        Try
            ' The finder type is reached by name, and True lets Activator use a non-public
            ' parameterless constructor.
            Dim oFinder As Object = Activator.CreateInstance(GetType(CTradePlanManager).Assembly.GetType("VTTradePlanEngine70.frmOptionFinder"), True)
            ' The finder's data is the IBM package, whose symbol the RefreshChart call is expected
            ' to carry.
            oFinder.GetType().GetField("moDP", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(oFinder, moDP)
            SetWindow(oManager, "moOptionFinder", oFinder)

            ' OnSessionClosed takes no arguments.
            Raise(oFinder, "OnSessionClosed")

            Assert.Null(Window(oManager, "moOptionFinder"))
            ' The first argument of RefreshChart is the symbol of the chart being refreshed.
            Assert.Contains(moUtility.Calls, Function(c) c.Item1 = "RefreshChart" AndAlso CStr(c.Item2(0)) = "IBM")
        Finally
            CType(oManager, IDisposable).Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Trade in a finder opened from the setup window puts the chosen plan into that window, and
    ''' the chart's state for the symbol carries the finder's profit and loss levels.
    ''' </summary>
    <Fact>
    Public Sub OptionFinderTradeLoadsThePlanIntoTheSetupWindow()
        Dim oManager As CTradePlanManager = NewManager()
        Try
            Dim oSetup As New frmTradePlanSetup
            Dim oEditor As New frmTradePlanEditor
            Dim oFinder As Object = Activator.CreateInstance(GetType(CTradePlanManager).Assembly.GetType("VTTradePlanEngine70.frmOptionFinder"), True)
            Dim oPlan As ITradePlan = IBMPlan()

            oPlan.TradePlanBase = "Finder plan"
            ' The editor and the setup window share the utility proxy, so their calls land in the
            ' same log. The setup window starts with its own separate IBMPlan.
            oEditor.Initialize(VTBrokerageUtility70.COrderUtils.GetBaseOrderSupport(), CType(moUtility.GetTransparentProxy(), IOTUtility), New SortedList, 16, False, 0)
            oSetup.Initialize(New List(Of String), VTBrokerageUtility70.COrderUtils.GetBaseOrderSupport(), CType(moUtility.GetTransparentProxy(), IOTUtility), "Paper",
                              oEditor, IBMPlan(), Nothing, Nothing, moDP, 100, 0, True, False, "")
            SetWindow(oManager, "moTradePlanSetup", oSetup)
            SetWindow(oManager, "moOptionFinder", oFinder)

            ' The plan, the data, True, 18 and 13.5 reappear below as the loaded plan, bLossCurve,
            ' fProfitCurve and fLossCurve.
            Raise(oFinder, "OnTrade", oPlan, moDP, True, 18.0F, 13.5F)

            ' The finder closes after Trade.
            SetWindow(oManager, "moOptionFinder", Nothing)
            Dim oManagerIfc As ITradePlanManager = oManager
            ' The plan is found by symbol and recognised by its "Finder plan" base, not by the
            ' setup window's original plan.
            Assert.Equal("Finder plan", oManagerIfc.TradePlan("IBM", "US", "NYSE", enuSymbolType.enuSymbolTypeStock).TradePlanBase)
            Dim tState As ITradePlan.TypeTradePlanState = oManagerIfc.TradePlanState(moDP, 0)
            Assert.True(tState.bLossCurve)
            Assert.Equal(18.0F, tState.fProfitCurve)
            Assert.Equal(13.5F, tState.fLossCurve)
        Finally
            CType(oManager, IDisposable).Dispose()
        End Try
    End Sub

End Class
