Imports System.Runtime.InteropServices

<Guid("991E8577-3074-464B-8EE4-F947738B7BD7")> _
Public Interface IBrokerClient
    Inherits IDisposable


    ReadOnly Property Name() As String
    ReadOnly Property Broker() As String
    ReadOnly Property PaperBased() As Boolean
    ReadOnly Property Connected() As Boolean
    ReadOnly Property DefaultAccount() As IAccount
    ReadOnly Property DefaultRoute() As IRoute

    ReadOnly Property AccountCollection() As IAccountCollection

    ReadOnly Property OpenConfirmationCollection() As IOrderCollection
    ReadOnly Property OpenOrderCollection() As IOrderCollection
    ReadOnly Property HistConfirmationCollection() As IOrderCollection
    ReadOnly Property HistOrderCollection() As IOrderCollection
    ReadOnly Property OpenPositionCollection() As IPositionCollection
    ReadOnly Property HistPositionCollection() As IPositionHistCollection
    ReadOnly Property RouteCollection() As IRouteCollection

    ReadOnly Property TradePlanManager() As ITradePlanManager

    ReadOnly Property Country() As String
    ReadOnly Property UserID() As String
    ReadOnly Property Password() As String
    ReadOnly Property Timeout() As Integer
    ReadOnly Property Host() As String
    ReadOnly Property Port() As Integer
    ReadOnly Property ClientID() As Integer

    ReadOnly Property UsesSeperateHost() As Boolean
    ReadOnly Property UsesForexTranslation() As Boolean
    ReadOnly Property MaxLeverage() As Single


    ReadOnly Property ForexSpotCode() As String
    ReadOnly Property ForexContributor() As String

    Function Connect(ByVal sUserID As String, ByVal sPassword As String,
                        ByVal sBrokerName As String, ByVal sHost As String,
                        ByVal nPort As Integer, ByVal nClientID As Integer,
                        ByVal nTimeout As Integer, ByVal fMaxLeverage As Single,
                        ByVal sForexSpotCode As String,
                        ByVal sForexContributor As String,
                        ByRef sError As String) As Boolean
    Function Disconnect() As Boolean
    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Function EditSettings() As Boolean

    Function OrderSupport() As IOrderSupport

    Function PlaceOrder(ByVal tOrderDetails As TypePlaceOrderDetails, ByRef sOrderToken As String) As Boolean
    Function ReplaceOrder(ByVal sOrderNumber As String, ByVal tOrderDetails As TypePlaceOrderDetails, ByRef sError As String) As Boolean
    Function CancelOrder(ByVal sOrderNumber As String, ByRef sError As String) As Boolean
    Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByRef sError As String) As Boolean
    Function CancelOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    Function CancelAllOrdersInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function ClosePosition(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bConfirmValues As Boolean, ByRef sError As String) As Boolean
    Function CloseAllPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function CloseLongPositions(ByRef sError As String) As Boolean
    Function CloseShortPositions(ByRef sError As String) As Boolean
    Function CloseAllPositions(ByRef sError As String) As Boolean
    Function AddAccount(ByVal sAccountName As String, ByVal sAccountNumber As String, ByVal dCash As Double, ByRef oCommissions As ICommissions, ByVal dMargin As Double, ByVal bDefaultAccount As Boolean, ByRef sError As String) As Boolean
    Function ResetAccount(sAccountName As String, ByRef sError As String) As Boolean
    Function SetDefaultAccount(ByVal sAccountName As String) As Boolean
    Function DeleteAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function DeleteAllAccounts(ByRef sError As String) As Boolean

    <Guid("2C24C23E-640D-4771-AA34-49A9083A2F2C")> _
    Structure TypePlaceOrderDetails
        Dim sSymbol As String
        Dim nSymbolType As enuSymbolType
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short
        Dim OptionContract As IOption
        Dim nOrderAction As VTBase70.IOrder.enuOrderAction
        Dim nOrderType As VTBase70.IOrder.enuOrderType
        Dim nOrderTIF As VTBase70.IOrder.enuTimeInForce
        Dim sOrderRoute As String
        Dim fQuantity As Single
        Dim dStopPrice As Double
        Dim dLimitPrice As Double
        Dim dTrailOffset As Double
        Dim dLastPrice As Double
        Dim bTimeTrigger As Boolean
        Dim dTriggerTime As Date
        Dim sAccountName As String
        Dim bAllOrNone As Boolean
        Dim bStopLoss As Boolean
        Dim bPctChange As Boolean
    End Structure

    Sub CloseManagers()

    Sub AdviseBrokerEvents(ByVal oNotify As IBrokerEventsNotify, ByRef sHandle As String)
    Sub UnadviseBrokerEvents(ByVal sHandle As String)

    Sub AdviseAccountEvents(ByVal oNotify As IAccountEventsNotify, ByRef sHandle As String)
    Sub UnadviseAccountEvents(ByVal sHandle As String)

    Sub AdviseOrderEvents(ByVal oNotify As IOrderEventsNotify, ByRef sHandle As String)
    Sub UnadviseOrderEvents(ByVal sHandle As String)

    Sub AdviseOrderNotificationEvents(ByVal oNotify As IOrderNotificationEventsNotify, ByRef sHandle As String)
    Sub UnadviseOrderNotificationEvents(ByVal sHandle As String)

    Sub AdvisePositionEvents(ByVal oNotify As IPositionEventsNotify, ByRef sHandle As String)
    Sub UnadvisePositionEvents(ByVal sHandle As String)

    Sub ImportPortfolio(ByVal sDBPath As String)
    Sub ShowNotifications()

    Function SupportedMode(ByVal nMode As enuMode) As Boolean

    Sub AddOpenNotification(ByVal oNotification As IOrderNotification)
    Sub ClearOpenNotifications(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                                    ByVal nSymbolType As enuSymbolType)

    Function ValidateTradePlan(ByVal oTradePlan As ITradePlan, ByRef sError As String) As Boolean

    Sub ProcessSymbolPortfolio(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                                    ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub ProcessEntirePortfolio(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Function SafeToClosePosition(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                                    ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef sError As String) As Boolean

    Function GetBrokerSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String

End Interface

<Guid("A66FF0FF-91D8-4E31-87F7-0175695DC51F")> _
Public Interface IBrokerClientCollection

    Sub ClearClients()
    Sub RemoveClient(ByVal sBrokerName As String)
    Function ContainsClient(ByVal sBrokerName As String) As Boolean
    Sub AddClient(ByVal sBrokerName As String, ByVal oBrokerClient As IBrokerClient)

    Default Property Client(ByVal sBrokerName As String) As IBrokerClient
    ReadOnly Property Clients() As IBrokerClient()
    ReadOnly Property NumClients() As Integer

End Interface


<Guid("D0F49B07-93B5-4805-8D20-12BD14F0C486")> _
Public Interface IBrokerManager
    Inherits IDisposable

    Sub Initialize(ByVal oSignalWatch As IOTSignalWatch, ByVal oDPManager As IOTDPMgr, _
                    ByVal oOTAlertNotify As IAlertNotify, _
                    ByVal oOTFulcrumNotify As IFulcrumNotify, ByVal oOTOrderNotify As IOrderEventsNotify, _
                    ByVal oOTPositionNotify As IPositionEventsNotify, ByVal oOTOrderNotificationNotify As IOrderNotificationEventsNotify, _
                    ByVal oOTBrokerNotify As IBrokerEventsNotify, ByVal nCustNum As Integer)
    Function BrokerList(ByRef asBrokers() As String) As Integer
    Function GenerateReport(ByVal oDPMgr As IOTDPMgr, ByVal nReportType As enuReportTypes, _
                                ByVal sAccountName As String, ByVal dBeginDate As Date, ByVal dEndDate As Date, _
                                ByVal bShortTerm As Boolean, ByVal bPrint As Boolean) As Boolean

    Function EditSettings() As Boolean
    Sub EditEliteTraderSettings()

    Function SetDefaultBroker(ByVal sBroker As String, ByRef sError As String) As Boolean

    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Sub SynchOpenPositions()

    Sub Shutdown()
    Sub ReInitSecurity()
    Sub ImportPortfolio(ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String)
    Sub UpdatePortfolio()
    Sub ShowNotifications()

    Function GetSimulationAccounts(ByRef asAccountNames() As String) As Integer
    Function GetSimulationOrdersFromPortfolio(ByVal sAccountName As String, ByRef aoOrders() As CEquityOrder) As Integer

    Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String)
    Sub DrawBuffers(ByVal sChartID As String)
    Sub DestroyPlot(ByVal sChartID As String)

    Function MouseMove(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean
    Function MouseDown(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean
    Function MouseUp(ByVal Button As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean

    Function ChevronAreaWidth(ByVal sChartID As String, ByVal oPicture As IOTPicture, ByVal oDP As CNSDPBase) As Integer


    Function ConnectToElite() As Boolean
    ReadOnly Property EliteConnected() As Boolean
    ReadOnly Property BrokerClients() As IBrokerClientCollection
    ReadOnly Property DefaultBroker() As IBrokerClient
    ReadOnly Property GlobalTradePlanManager() As ITradePlanManager
    ReadOnly Property GlobalFulcrumManager() As IFulcrumManager
    ReadOnly Property TradePlanManager() As ITradePlanManager
    ReadOnly Property AlertManager() As IAlertManager
    ReadOnly Property AnalyzeManager() As IAnalyzeManager
    ReadOnly Property DataManager() As IDataManager
    ReadOnly Property GameControl() As IGameControl
    ReadOnly Property LabControl() As ILabControl
    ReadOnly Property OTUtility() As IOTUtility

    ReadOnly Property BrokerageDB() As Object

    ReadOnly Property PortfolioDateUpdated() As Date

End Interface
