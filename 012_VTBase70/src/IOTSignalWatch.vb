Imports System.Runtime.InteropServices

''' <summary>
''' The Guid fixes this interface's COM identity. Keep its member order for the same reason as the
''' other interfaces here.
''' </summary>
<Guid("582C5E64-FE3F-4482-9C8F-9D52D1FD7B4D")> Public Interface IOTSignalWatch

    ''' <summary>
    ''' A third state, enuGreyed, sits beside checked and unchecked. SetDataSettings and RunAutoMode
    ''' take these values.
    ''' </summary>
    <Guid("E88BCFB9-FDAE-4F7A-9B3D-4217A30B4DA2")> Enum enuCheckState
        ''' <summary>
        ''' The members carry explicit values so that the integers crossing the COM boundary stay
        ''' fixed. Renumbering them would change the meaning of values that existing clients already
        ''' send.
        ''' </summary>
        enuUnchecked = 0
        enuChecked = 1
        enuGreyed = 2
    End Enum

    ' Set a Global data timeframe (if supported).
    Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    ''' <summary>
    ''' Periodicity and Compression are read-only, so the only member here that changes them is
    ''' PeriodicityCompression, which sets both in one call.
    ''' </summary>
    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Short

    ''' <summary>
    ''' Unlike the timeframe pair above, Mode can be both read and written.
    ''' </summary>
    Property Mode() As enuMode

    ' Open/Close a profile.
    Function OpenProfile(ByVal sProfileName As String, ByVal bBypassQueue As Boolean) As Boolean
    ''' <summary>
    ''' CloseProfile takes no name, while OpenProfile takes one and reports the outcome as a
    ''' Boolean.
    ''' </summary>
    Sub CloseProfile()

    ''' <summary>
    ''' SymbolExists takes only the symbol string. AddSymbol also needs the country, exchange and
    ''' symbol type.
    ''' </summary>
    Function SymbolExists(ByVal sSymbol As String) As Boolean
    Function AddSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Property FLVisible() As Boolean
    Property ChartDate() As Date
    ''' <summary>
    ''' ChartBars is a Short, so it cannot hold a count above 32767. AddChart takes its bar count as
    ''' an Integer instead.
    ''' </summary>
    Property ChartBars() As Short
    ''' <summary>
    ''' MakeTradeDate, PrevTradeDate and NextTradeDate each take one Date and return one Date, so
    ''' they can be chained, for example NextTradeDate(PrevTradeDate(d)).
    ''' </summary>
    Function MakeTradeDate(ByVal dDate As Date) As Date
    Function PrevTradeDate(ByVal dDate As Date) As Date
    Function NextTradeDate(ByVal dDate As Date) As Date
    ''' <summary>
    ''' As the default property, oWatch(sSymbol, sField) returns the field as Object, and the caller
    ''' must convert it.
    ''' </summary>
    Default ReadOnly Property GetField(ByVal sSymbol As String, ByVal sField As String) As Object

    ' Realtime.
    Function GetRTField(ByVal sSymbol As String, ByVal nFieldID As enuField) As String
    ''' <summary>
    ''' The date is looked up per symbol and per timeframe, using the same periodicity and Short
    ''' compression pair that PeriodicityCompression takes.
    ''' </summary>
    ReadOnly Property LastDPDate(ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date
    ReadOnly Property ProfileName() As String
    ReadOnly Property GameProfileName() As String
    ReadOnly Property NewLabProfileName() As String
    ReadOnly Property ProfileDate() As Date

    ''' <summary>
    ''' This read/write property takes three arguments: file, section and item.
    ''' </summary>
    Property IniFile(ByVal sFile As String, ByVal sSection As String, ByVal sItem As String) As String
    ReadOnly Property AppPath() As String
    ReadOnly Property Version() As Short
    ReadOnly Property Initialized() As Boolean
    ''' <summary>
    ''' Version is a Short, while CommandCount is a full Integer.
    ''' </summary>
    ReadOnly Property CommandCount() As Integer

    ' Notification.
    Sub SubscribeAnalyzeNotification(ByVal oNotifee As INSAnalyzeNotify, ByRef sHandle As String)
    ''' <summary>
    ''' Each Subscribe member takes its notifee ByVal and passes the handle back through the ByRef
    ''' string. The matching UnSubscribe member takes a single string, so the caller must keep the
    ''' string it received.
    ''' </summary>
    Sub UnSubscribeAnalyzeNotification(ByVal sHandle As String)
    Sub SubscribeOrderNotification(ByVal oNotifee As IOrderEventsNotify, ByRef sHandle As String)
    Sub UnSubscribeOrderNotification(ByVal sHandle As String)
    Sub SubscribeAlertNotification(ByVal oNotifee As IAlertNotify, ByRef sHandle As String)
    ''' <summary>
    ''' The alert and fulcrum unsubscribe members also take one string. Their parameter is named
    ''' sName rather than sHandle.
    ''' </summary>
    Sub UnSubscribeAlertNotification(ByVal sName As String)
    Sub SubscribeFulcrumNotification(ByVal oNotifee As IFulcrumNotify, ByRef sHandle As String)
    Sub UnSubscribeFulcrumNotification(ByVal sName As String)
    Sub SubscribePositionNotification(ByVal oNotifee As IPositionEventsNotify, ByRef sHandle As String)
    Sub UnSubscribePositionNotification(ByVal sHandle As String)
    Sub SubscribeBrokerNotification(ByVal oNotifee As IBrokerEventsNotify, ByRef sHandle As String)
    ''' <summary>
    ''' Broker subscriptions follow the same pattern: the handle comes back through the ByRef
    ''' sHandle and is passed to UnSubscribeBrokerNotification.
    ''' </summary>
    Sub UnSubscribeBrokerNotification(ByVal sHandle As String)

    ' Get OT Data.
    Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oNotify As IOTDataNotify) As IOTRTData
    ''' <summary>
    ''' The Ex form adds a tick notifier to the plain form's data notifier. Both forms return an
    ''' IOTRTData.
    ''' </summary>
    Function GetDataReferenceEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks) As IOTRTData
    Sub FreeDataReference(ByVal oData As IOTRTData, ByVal oNotify As IOTDataNotify)
    ''' <summary>
    ''' FreeDataReferenceEx takes the same three objects used with GetDataReferenceEx.
    ''' FreeDataReference takes the plain form's pair.
    ''' </summary>
    Sub FreeDataReferenceEx(ByVal oData As IOTRTData, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks)

    ' Create Plottable.
    Function CreatePlottable(ByVal sProgID As String) As INSPlottable

    ' Manages the Indicator lib.
    Function IndicatorLib() As INSIndicatorLib
    ''' <summary>
    ''' Chart size here is given as Integer width and height, while AddChart takes Short width and
    ''' height.
    ''' </summary>
    Sub SetupChart(ByVal sFont As String, ByVal fFontSize As Single, ByVal nChartType As enuChartType, ByVal nColorScheme As enuChartColorScheme, ByVal lWidth As Integer, ByVal lHeight As Integer)
    Sub AddSignalToChart(ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dSigDate As Date, ByVal nSignal As enuSignals)
    ''' <summary>
    ''' A chart is identified by the full key: symbol, country, exchange, symbol type, periodicity
    ''' and compression.
    ''' </summary>
    Function IsCharted(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
    Sub ReplaceChart(ByVal sSymbol As String, ByVal bRequireInProfile As Boolean, ByVal bAddIfNotInProfile As Boolean)
    ''' <summary>
    ''' The Boolean result comes with five ByRef outputs (signal date, entry date, advisor, closest
    ''' stop name and its Single level), which the implementation writes into the caller's
    ''' variables.
    ''' </summary>
    Function CurrentOrderDetails(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single) As Boolean
    Sub CloseCharts()
    ''' <summary>
    ''' The count travels beside the ByRef array, so it must not exceed the array's length.
    ''' </summary>
    Sub EnableFLFilter(ByVal nNumProfiles As Integer, ByRef asProfiles() As String)
    ''' <summary>
    ''' DisableFLFilter has the same shape as EnableFLFilter, with the count passed beside the ByRef
    ''' profile array.
    ''' </summary>
    Sub DisableFLFilter(ByVal nNumProfiles As Integer, ByRef asProfiles() As String)
    ''' <summary>
    ''' The service ID and credentials are passed as plain strings, together with three Boolean
    ''' flags and a Short tab index.
    ''' </summary>
    Sub SetDataService(ByVal sServiceID As String, ByVal sUserName As String, ByVal sPassword As String, ByVal bEndOfDay As Boolean, ByVal bIntraday As Boolean, ByVal bRealtime As Boolean, ByVal nTab As Short)
    Sub SetDataSettings(ByVal nOnDemand As enuCheckState, ByVal nAllowIntraday As enuCheckState)
    ''' <summary>
    ''' The profile count and array follow the same pairing as EnableFLFilter. The four
    ''' enuCheckState arguments allow a greyed state as well as checked and unchecked.
    ''' </summary>
    Sub RunAutoMode(ByVal nNumProfiles As Integer, ByRef asProfiles() As String, ByVal nCollectData As enuCheckState, ByVal nUpdatePortfolio As enuCheckState, ByVal nAnalyze As enuCheckState, ByVal nOptionAsNeeded As enuCheckState)
    ''' <summary>
    ''' Because oWindow is ByRef, the implementation may replace the caller's IWindowInfo reference
    ''' rather than only fill in the object it received.
    ''' </summary>
    Sub MainWindowDetails(ByRef oWindow As IWindowInfo)
    Sub MainChartDetails(ByRef oWindow As IWindowInfo)
    Sub CloseOT()

    ' All Stops Information.
    Function GetAllStops(ByRef SasNames() As String, ByRef asProgIDs() As String) As Integer

    ' Enable/Progress Bar.
    Sub CancelProcess()
    ''' <summary>
    ''' ProcessIsCancellable returns a Boolean, so a caller can check it before calling
    ''' CancelProcess.
    ''' </summary>
    Function ProcessIsCancellable() As Boolean

    ' Refresh cart(s).
    Sub RefreshChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    ''' <summary>
    ''' RefreshCharts takes no arguments, while RefreshChart targets one instrument by symbol,
    ''' country, exchange and type.
    ''' </summary>
    Sub RefreshCharts()

    Function GetSymbol(ByVal sSymbol As String, ByVal sCountry As String) As INSSymbol
    ''' <summary>
    ''' The trade period object is passed ByVal as an INSTradePeriodPC, and a single Date comes
    ''' back.
    ''' </summary>
    Function GetMarketDate(ByVal oTP As INSTradePeriodPC) As Date

    ''' <summary>
    ''' The trendline alert is identified by the instrument key plus an Integer alert ID, and
    ''' nAlertLine is a Short.
    ''' </summary>
    Sub EnableTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal lAlertID As Integer, ByVal bEnable As Boolean, ByVal nAlertLine As Short)
    Sub RemoveTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal lAlertID As Integer, ByVal bRemoveChart As Boolean)
    ''' <summary>
    ''' A fulcrum is removed by the instrument key plus its Integer ID. No timeframe is given.
    ''' </summary>
    Sub RemoveFulcrum(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal lFulcrumID As Integer)
    ''' <summary>
    ''' The Integer result comes back together with two parallel ByRef arrays of periodicities and
    ''' compressions.
    ''' </summary>
    Function LoadedPCs(ByRef anPeriodicities() As enuPeriodicity, ByRef anCompressions() As Short) As Integer

    Sub SetBroker(ByVal sBroker As String)

    Sub RefreshRowFL(ByVal sSymbol As String)

    Sub NotificationsAlert(ByVal bEnable As Boolean)

    Property Strategy() As String
    Property FLSort() As String
    Property FLList() As String
    ''' <summary>
    ''' The bEnabledOnly flag also appears in GetFLLists, so both can be asked about the same subset
    ''' of lists.
    ''' </summary>
    Function FLListExists(ByVal sList As String, ByVal bEnabledOnly As Boolean) As Boolean
    Function GetFLQuery(ByVal sList As String) As String
    ''' <summary>
    ''' The list count comes back through lNumLists, not as a return value.
    ''' </summary>
    Sub GetFLLists(ByVal bEnabledOnly As Boolean, ByRef lNumLists As Integer, ByRef asLists() As String)
    ''' <summary>
    ''' The symbol count comes back through nNumSymbols, not as a return value.
    ''' </summary>
    Sub GetListSymbols(ByVal sList As String, ByRef atSymbols() As tSymbol, ByRef nNumSymbols As Integer)

    ''' <summary>
    ''' Compressions here are Integer, while the rest of these members take Short, so a value must
    ''' fit in a Short, for example 300, before it is passed on.
    ''' </summary>
    Function GetProfileTimeframes(ByVal sProfile As String, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Integer, ByRef abAnalysis() As Boolean) As Integer
    ''' <summary>
    ''' These members return String arrays directly, unlike GetFLLists and GetListSymbols, which
    ''' return their results through ByRef arrays and counts.
    ''' </summary>
    Function GetProfileEnabledStrategies(ByVal sProfile As String) As String()
    Function GetProfileLists(ByVal sProfile As String) As String()
    ''' <summary>
    ''' The membership test needs the full instrument key together with the list name.
    ''' </summary>
    Function InList(ByVal sListName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

    ''' <summary>
    ''' The Boolean result comes with a TypeSymbolInfo structure that is filled in through the ByRef
    ''' argument.
    ''' </summary>
    Function GetSymbolInfo(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tSymbolInfo As TypeSymbolInfo) As Boolean

    ''' <summary>
    ''' AddGraph, ChangeGraph, DeleteGraph and SelectGraph each take the same six-part chart key
    ''' plus an IOTGraph, and each returns a Boolean.
    ''' </summary>
    Function AddGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean
    Function ChangeGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean
    Function DeleteGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean
    ''' <summary>
    ''' GetGraph locates a graph by graph type and an Integer tag, not by object, and returns the
    ''' IOTGraph it finds.
    ''' </summary>
    Function GetGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nGraphType As enuGraphType, ByVal nTag As Integer) As IOTGraph
    Function SelectGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean

    Sub RemoveAllSymbols()
    Function ImportMySymbols(ByVal sProfile As String) As Boolean
    ''' <summary>
    ''' ImportList needs a list name in addition to the profile. ImportMySymbols takes only the
    ''' profile.
    ''' </summary>
    Function ImportList(ByVal sProfile As String, ByVal sListName As String) As Boolean

    ''' <summary>
    ''' The sender and recipient are each given as an address string plus a display name, and
    ''' delivery success comes back as a Boolean.
    ''' </summary>
    Function SendEmail(ByVal nCustNum As Integer, ByVal sFrom As String, ByVal sFromName As String, ByVal sTo As String, ByVal sToName As String, ByVal sSubject As String, ByVal sBody As String, ByVal bHighPriority As Boolean) As Boolean

    Function GetParameterList() As CSFData
    ''' <summary>
    ''' SetParameters accepts a CSFData, the same type that GetParameterList returns, so the two can
    ''' be used as a read-modify-write pair.
    ''' </summary>
    Sub SetParameters(ByVal oData As CSFData)
    Sub SaveStrategy(ByVal sStrategy As String)
    Function GetPerformanceDetailReport(ByVal sStrategy As String) As CSFData
    Sub PerformDalrizaSubCheck()

    Sub RefreshBrokerList()

    ''' <summary>
    ''' The table is named by the caller, and the same name is passed later to
    ''' DeleteListSymbolsTable.
    ''' </summary>
    Sub CreateListSymbolsTable(ByVal sTableName As String, ByVal sListName As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    Function CreatePage(ByVal sPageName As String) As Boolean
    Sub DeletePage(ByVal sPageName As String)
    ''' <summary>
    ''' AddChart refers to a page by name, so CreatePage is expected to have been called with that
    ''' name first. SaveChart then uses the same page, symbol and timeframe, together with a path.
    ''' </summary>
    Function AddChart(ByVal sPageName As String, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nChartWidth As Short, ByVal nChartHeight As Short, ByVal nNumBars As Integer) As Boolean
    Sub SaveChart(ByVal sPageName As String, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sPath As String)
    ''' <summary>
    ''' The handle is returned as an Integer.
    ''' </summary>
    Function MainHandle() As Integer

    Sub DeleteListSymbolsTable(ByVal sTableName As String)

    ''' <summary>
    ''' The Integer result is returned together with a ByRef array of CEquityOrder for the named
    ''' account.
    ''' </summary>
    Function GetSimulationOrdersFromPortfolio(ByVal sAccountName As String, ByRef aoOrders() As CEquityOrder) As Integer

    ''' <summary>
    ''' The settings for one timeframe are written into the ByRef TypeAnalyzeSettings, and the
    ''' Boolean reports the outcome.
    ''' </summary>
    Function GetAnalyzeSettings(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings) As Boolean

    Function ResetOpenPositions() As Boolean
    Function RefreshList(ByVal sListID As String) As Boolean

    ''' <summary>
    ''' In VB.NET an Integer is 32 bits wide. The field is keyed by symbol and country only, with no
    ''' exchange or symbol type.
    ''' </summary>
    Function SetFieldLong(ByVal sSymbol As String, ByVal sCountry As String, ByVal sField As String, ByVal nValue As Integer) As Boolean


    Function TimeZoneMgr() As INSTimeZoneMgr

    ''' <summary>
    ''' BrokerDisconnected and BrokerReconnected take no arguments. They form a pair of state
    ''' signals.
    ''' </summary>
    Sub BrokerDisconnected()
    Sub BrokerReconnected()

    ' Test for Elite connection and store connection status.
    Sub EliteConnectionUpdate(ByVal bConnected As Boolean)

    ' Check if the Brokerage Agreement has been accepted 
    ' and show the agreement if not.
    ' Returns True if selected product is Investor (select broker)
    Function DoBrokerageAgreementCheck() As Boolean

    ''' <summary>
    ''' SetMarketDateMode takes a Boolean, bFixed, and SetMarketDate supplies the Date to use.
    ''' </summary>
    Sub SetMarketDateMode(ByVal bFixed As Boolean)
    Sub SetMarketDate(ByVal dMarketDate As Date)

    ''' <summary>
    ''' The instrument is identified by the same four-part key used by RefreshChart.
    ''' </summary>
    Sub SwitchSessionsView(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

End Interface
