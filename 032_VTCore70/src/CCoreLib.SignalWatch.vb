Option Strict Off
Option Explicit On

Imports VTBase70
Imports VTUtility70

''' <summary>
''' The core as the brokerage's signal watch (IOTSignalWatch): the symbols' data it hands to the
''' broker manager's data manager comes from the process library's data server; the members not
''' joined yet log that they are not joined.
''' </summary>
Partial Public Class CCoreLib
    Implements IOTSignalWatch

#Region " IOTSignalWatch, joined "

    ''' <summary>
    ''' Passes Nothing as the tick subscriber to GetDataReferenceEx, so the result and the daily-bar
    ''' load are the same as there, with only oNotify given to the data server. Other IOTSignalWatch
    ''' members (ResetOpenPositions, SubscribeAnalyzeNotification, UnSubscribeAnalyzeNotification,
    ''' PeriodicityCompression, EliteConnectionUpdate, CurrentOrderDetails, SwitchSessionsView) are
    ''' implemented in CCoreLib.Stops.vb, where IOTUtility methods list them in their Implements
    ''' clauses.
    ''' </summary>
    Private Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oNotify As IOTDataNotify) As IOTRTData Implements IOTSignalWatch.GetDataReference
        Return GetDataReferenceEx(sSymbol, sCountry, sExchange, nSymbolType, oNotify, Nothing)
    End Function

    ''' <summary>
    ''' A symbol's data, its daily bars loaded from the data store.
    ''' </summary>
    Private Function GetDataReferenceEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks) As IOTRTData Implements IOTSignalWatch.GetDataReferenceEx
        ' Gets the symbol's data object from the process library's data server and passes both
        ' notifiers with it. FreeDataReference and FreeDataReferenceEx later hand it back through
        ' that server's FreeReference, so each reference taken here should be released through one
        ' of them.
        Dim oRTData As VTProcess70.CRTData = VTProcess70.goDataServer.GetReferenceEx(sSymbol, sCountry, sExchange, nSymbolType, oNotify, oNotifyTicks)
        ' Only daily bars at compression 1 are checked. When InitialDataLoadedPC reports them
        ' loaded, the object is returned as it is and no load is started, so a second request for
        ' the same symbol does not queue the daily timeframe again.
        If Not oRTData.InitialDataLoadedPC(enuPeriodicity.enuPeriodDaily, 1) Then
            ' Queues the daily timeframe at compression 1 with AddPCToLoad, then starts LoadData
            ' with String.Empty and 0 as its arguments. The queueing comes first so that the daily
            ' timeframe is already queued when the load begins.
            oRTData.AddPCToLoad(enuPeriodicity.enuPeriodDaily, 1, 0)
            oRTData.LoadData(String.Empty, 0)
        End If
        ' Nothing after LoadData checks its outcome, so the object is returned the same way
        ' whether the load went well or not.
        Return oRTData
    End Function

    ''' <summary>
    ''' Releases, through the same data server, a reference that GetDataReference handed out. oData
    ''' and oNotify are passed on as given.
    ''' </summary>
    Private Sub FreeDataReference(ByVal oData As IOTRTData, ByVal oNotify As IOTDataNotify) Implements IOTSignalWatch.FreeDataReference
        VTProcess70.goDataServer.FreeReference(oData, oNotify)
    End Sub

    ''' <summary>
    ''' Uses the same server call as FreeDataReference and passes only oData and oNotify.
    ''' oNotifyTicks is accepted for the interface's signature but is not passed on.
    ''' </summary>
    Private Sub FreeDataReferenceEx(ByVal oData As IOTRTData, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks) Implements IOTSignalWatch.FreeDataReferenceEx
        VTProcess70.goDataServer.FreeReference(oData, oNotify)
    End Sub

    ''' <summary>
    ''' Builds a stock symbol from a ticker and a country, with the exchange taken from the
    ''' price-data store. Unlike IOTUtility_GetSymbolInfo, the store's country is not compared with
    ''' sCountry and goWorld is not asked for the symbol type, so every result here is made as
    ''' enuSymbolTypeStock with the caller's country.
    ''' </summary>
    Private Function GetSymbol(ByVal sSymbol As String, ByVal sCountry As String) As INSSymbol Implements IOTSignalWatch.GetSymbol
        Dim tInfo As TypeSymbolInfo = Nothing
        Dim sExchange As String = String.Empty
        ' AndAlso keeps GetSymbolInfo from being called when there is no load/save store. If the
        ' store is missing, or has no entry for the ticker, sExchange keeps the String.Empty it
        ' started with, and the symbol is made with that instead of a stored exchange.
        If Not goGlobals.goLoadSave Is Nothing AndAlso goGlobals.goLoadSave.GetSymbolInfo(String.Empty, sSymbol, tInfo) Then sExchange = tInfo.sExchange
        ' A new CSymbol is created only to call its GetSymbol, and whatever that call returns is
        ' handed back.
        Return New VTProcess70.CSymbol().GetSymbol(sSymbol, sCountry, sExchange, enuSymbolType.enuSymbolTypeStock)
    End Function

#End Region

#Region " IOTSignalWatch, not joined yet "

    ''' <summary>
    ''' Every member from here to the end of the region, except AddGraph and SelectGraph, calls
    ''' NotJoined with its interface name and then returns its type's default. In VB, Return Nothing
    ''' gives False for Boolean, 0 for numeric and enum types, Date.MinValue for Date, and Nothing
    ''' for strings, arrays and objects. For example, Periodicity reads as the enum's zero value,
    ''' which may not be any of its named members.
    ''' </summary>
    Private ReadOnly Property IOTSignalWatch_Periodicity() As enuPeriodicity Implements IOTSignalWatch.Periodicity
        Get
            NotJoined("IOTSignalWatch.Periodicity")
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Reads 0 as the compression on every call.
    ''' </summary>
    Private ReadOnly Property IOTSignalWatch_Compression() As Short Implements IOTSignalWatch.Compression
        Get
            NotJoined("IOTSignalWatch.Compression")
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The setter discards Value, so setting Mode and then reading it still gives the enum's zero
    ''' value. For the program's real mode, IOTUtility_Mode reads goGlobals.Mode.
    ''' </summary>
    Private Property IOTSignalWatch_Mode() As enuMode Implements IOTSignalWatch.Mode
        Get
            NotJoined("IOTSignalWatch.Mode")
            Return Nothing
        End Get
        Set(ByVal Value As enuMode)
            NotJoined("IOTSignalWatch.Mode")
        End Set
    End Property

    ''' <summary>
    ''' Returns False for every profile name, whatever bBypassQueue is, so a caller sees each open
    ''' attempt fail.
    ''' </summary>
    Private Function IOTSignalWatch_OpenProfile(ByVal sProfileName As String, ByVal bBypassQueue As Boolean) As Boolean Implements IOTSignalWatch.OpenProfile
        NotJoined("IOTSignalWatch.OpenProfile")
        Return Nothing
    End Function

    Private Sub IOTSignalWatch_CloseProfile() Implements IOTSignalWatch.CloseProfile
        NotJoined("IOTSignalWatch.CloseProfile")
    End Sub

    ''' <summary>
    ''' Returns False for every ticker, including ones the price-data store holds.
    ''' </summary>
    Private Function IOTSignalWatch_SymbolExists(ByVal sSymbol As String) As Boolean Implements IOTSignalWatch.SymbolExists
        NotJoined("IOTSignalWatch.SymbolExists")
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns False, and nothing is added anywhere.
    ''' </summary>
    Private Function IOTSignalWatch_AddSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IOTSignalWatch.AddSymbol
        NotJoined("IOTSignalWatch.AddSymbol")
        Return Nothing
    End Function

    ''' <summary>
    ''' The getter reads False and the setter discards Value, so a set value is not read back.
    ''' </summary>
    Private Property IOTSignalWatch_FLVisible() As Boolean Implements IOTSignalWatch.FLVisible
        Get
            NotJoined("IOTSignalWatch.FLVisible")
            Return Nothing
        End Get
        Set(ByVal Value As Boolean)
            NotJoined("IOTSignalWatch.FLVisible")
        End Set
    End Property

    ''' <summary>
    ''' The getter gives Date.MinValue (midnight, 1 January 0001), which comes before any real chart
    ''' date. The setter keeps nothing.
    ''' </summary>
    Private Property IOTSignalWatch_ChartDate() As Date Implements IOTSignalWatch.ChartDate
        Get
            NotJoined("IOTSignalWatch.ChartDate")
            Return Nothing
        End Get
        Set(ByVal Value As Date)
            NotJoined("IOTSignalWatch.ChartDate")
        End Set
    End Property

    ''' <summary>
    ''' The getter reads 0 bars and the setter discards Value.
    ''' </summary>
    Private Property IOTSignalWatch_ChartBars() As Short Implements IOTSignalWatch.ChartBars
        Get
            NotJoined("IOTSignalWatch.ChartBars")
            Return Nothing
        End Get
        Set(ByVal Value As Short)
            NotJoined("IOTSignalWatch.ChartBars")
        End Set
    End Property

    ''' <summary>
    ''' This and the two trade-date functions after it return Date.MinValue and not a value derived
    ''' from dDate. For example, NextTradeDate of any date gives Date.MinValue, so a loop that steps
    ''' forward through trade dates with them moves back to that date instead.
    ''' </summary>
    Private Function IOTSignalWatch_MakeTradeDate(ByVal dDate As Date) As Date Implements IOTSignalWatch.MakeTradeDate
        NotJoined("IOTSignalWatch.MakeTradeDate")
        Return Nothing
    End Function

    Private Function IOTSignalWatch_PrevTradeDate(ByVal dDate As Date) As Date Implements IOTSignalWatch.PrevTradeDate
        NotJoined("IOTSignalWatch.PrevTradeDate")
        Return Nothing
    End Function

    Private Function IOTSignalWatch_NextTradeDate(ByVal dDate As Date) As Date Implements IOTSignalWatch.NextTradeDate
        NotJoined("IOTSignalWatch.NextTradeDate")
        Return Nothing
    End Function

    ''' <summary>
    ''' Public Default makes this the class's default property: on a CCoreLib reference,
    ''' core(sSymbol, sField) reads it. It gives Nothing for every symbol and field.
    ''' </summary>
    Public Default ReadOnly Property IOTSignalWatch_GetField(ByVal sSymbol As String, ByVal sField As String) As Object Implements IOTSignalWatch.GetField
        Get
            NotJoined("IOTSignalWatch.GetField")
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing rather than a string, so a caller must test for Nothing before it calls
    ''' String methods on the result.
    ''' </summary>
    Private Function IOTSignalWatch_GetRTField(ByVal sSymbol As String, ByVal nFieldID As enuField) As String Implements IOTSignalWatch.GetRTField
        NotJoined("IOTSignalWatch.GetRTField")
        Return Nothing
    End Function

    ''' <summary>
    ''' This parameterised property gives Date.MinValue for every symbol, periodicity and
    ''' compression. For the open profile's name, IOTUtility_ProfileName reads OpenProfileName();
    ''' the three profile-name properties below give Nothing.
    ''' </summary>
    Private ReadOnly Property IOTSignalWatch_LastDPDate(ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date Implements IOTSignalWatch.LastDPDate
        Get
            NotJoined("IOTSignalWatch.LastDPDate")
            Return Nothing
        End Get
    End Property

    Private ReadOnly Property IOTSignalWatch_ProfileName() As String Implements IOTSignalWatch.ProfileName
        Get
            NotJoined("IOTSignalWatch.ProfileName")
            Return Nothing
        End Get
    End Property

    Private ReadOnly Property IOTSignalWatch_GameProfileName() As String Implements IOTSignalWatch.GameProfileName
        Get
            NotJoined("IOTSignalWatch.GameProfileName")
            Return Nothing
        End Get
    End Property

    Private ReadOnly Property IOTSignalWatch_NewLabProfileName() As String Implements IOTSignalWatch.NewLabProfileName
        Get
            NotJoined("IOTSignalWatch.NewLabProfileName")
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Date.MinValue, as with the other Date members here.
    ''' </summary>
    Private ReadOnly Property IOTSignalWatch_ProfileDate() As Date Implements IOTSignalWatch.ProfileDate
        Get
            NotJoined("IOTSignalWatch.ProfileDate")
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The getter gives Nothing for any file, section and item. The setter writes nothing, so a
    ''' value set through it cannot be read back.
    ''' </summary>
    Private Property IOTSignalWatch_IniFile(ByVal sFile As String, ByVal sSection As String, ByVal sItem As String) As String Implements IOTSignalWatch.IniFile
        Get
            NotJoined("IOTSignalWatch.IniFile")
            Return Nothing
        End Get
        Set(ByVal Value As String)
            NotJoined("IOTSignalWatch.IniFile")
        End Set
    End Property

    Private ReadOnly Property IOTSignalWatch_AppPath() As String Implements IOTSignalWatch.AppPath
        Get
            NotJoined("IOTSignalWatch.AppPath")
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Reads 0 as the version.
    ''' </summary>
    Private ReadOnly Property IOTSignalWatch_Version() As Short Implements IOTSignalWatch.Version
        Get
            NotJoined("IOTSignalWatch.Version")
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Reads False on every call, so a caller that waits for this to become True keeps waiting.
    ''' </summary>
    Private ReadOnly Property IOTSignalWatch_Initialized() As Boolean Implements IOTSignalWatch.Initialized
        Get
            NotJoined("IOTSignalWatch.Initialized")
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Reads 0 as the command count.
    ''' </summary>
    Private ReadOnly Property IOTSignalWatch_CommandCount() As Integer Implements IOTSignalWatch.CommandCount
        Get
            NotJoined("IOTSignalWatch.CommandCount")
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' None of the Subscribe* members in this region assigns the ByRef sHandle, so the caller's
    ''' variable keeps the value it had before the call. By contrast, analysis subscription goes to
    ''' IOTUtility_SubscribeAnalyzeNotification, which hands out a GUID handle.
    ''' </summary>
    Private Sub IOTSignalWatch_SubscribeOrderNotification(ByVal oNotifee As IOrderEventsNotify, ByRef sHandle As String) Implements IOTSignalWatch.SubscribeOrderNotification
        NotJoined("IOTSignalWatch.SubscribeOrderNotification")
    End Sub

    ''' <summary>
    ''' A handle passed here, or to the other UnSubscribe* members below, changes nothing beyond the
    ''' NotJoined call.
    ''' </summary>
    Private Sub IOTSignalWatch_UnSubscribeOrderNotification(ByVal sHandle As String) Implements IOTSignalWatch.UnSubscribeOrderNotification
        NotJoined("IOTSignalWatch.UnSubscribeOrderNotification")
    End Sub

    Private Sub IOTSignalWatch_SubscribeAlertNotification(ByVal oNotifee As IAlertNotify, ByRef sHandle As String) Implements IOTSignalWatch.SubscribeAlertNotification
        NotJoined("IOTSignalWatch.SubscribeAlertNotification")
    End Sub

    Private Sub IOTSignalWatch_UnSubscribeAlertNotification(ByVal sName As String) Implements IOTSignalWatch.UnSubscribeAlertNotification
        NotJoined("IOTSignalWatch.UnSubscribeAlertNotification")
    End Sub

    Private Sub IOTSignalWatch_SubscribeFulcrumNotification(ByVal oNotifee As IFulcrumNotify, ByRef sHandle As String) Implements IOTSignalWatch.SubscribeFulcrumNotification
        NotJoined("IOTSignalWatch.SubscribeFulcrumNotification")
    End Sub

    Private Sub IOTSignalWatch_UnSubscribeFulcrumNotification(ByVal sName As String) Implements IOTSignalWatch.UnSubscribeFulcrumNotification
        NotJoined("IOTSignalWatch.UnSubscribeFulcrumNotification")
    End Sub

    Private Sub IOTSignalWatch_SubscribePositionNotification(ByVal oNotifee As IPositionEventsNotify, ByRef sHandle As String) Implements IOTSignalWatch.SubscribePositionNotification
        NotJoined("IOTSignalWatch.SubscribePositionNotification")
    End Sub

    Private Sub IOTSignalWatch_UnSubscribePositionNotification(ByVal sHandle As String) Implements IOTSignalWatch.UnSubscribePositionNotification
        NotJoined("IOTSignalWatch.UnSubscribePositionNotification")
    End Sub

    Private Sub IOTSignalWatch_SubscribeBrokerNotification(ByVal oNotifee As IBrokerEventsNotify, ByRef sHandle As String) Implements IOTSignalWatch.SubscribeBrokerNotification
        NotJoined("IOTSignalWatch.SubscribeBrokerNotification")
    End Sub

    Private Sub IOTSignalWatch_UnSubscribeBrokerNotification(ByVal sHandle As String) Implements IOTSignalWatch.UnSubscribeBrokerNotification
        NotJoined("IOTSignalWatch.UnSubscribeBrokerNotification")
    End Sub

    ''' <summary>
    ''' Returns Nothing for every ProgID. Exit stops, by contrast, are created from their ProgID by
    ''' IOTUtility_CreateStop.
    ''' </summary>
    Private Function IOTSignalWatch_CreatePlottable(ByVal sProgID As String) As INSPlottable Implements IOTSignalWatch.CreatePlottable
        NotJoined("IOTSignalWatch.CreatePlottable")
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing, while IOTUtility_IndicatorLib returns a new VTIndi70.CIndicatorLib on each
    ''' call.
    ''' </summary>
    Private Function IOTSignalWatch_IndicatorLib() As INSIndicatorLib Implements IOTSignalWatch.IndicatorLib
        NotJoined("IOTSignalWatch.IndicatorLib")
        Return Nothing
    End Function

    ''' <summary>
    ''' The font, chart type, colour scheme and size passed in are not kept.
    ''' </summary>
    Private Sub IOTSignalWatch_SetupChart(ByVal sFont As String, ByVal fFontSize As Single, ByVal nChartType As enuChartType, ByVal nColorScheme As enuChartColorScheme, ByVal lWidth As Integer, ByVal lHeight As Integer) Implements IOTSignalWatch.SetupChart
        NotJoined("IOTSignalWatch.SetupChart")
    End Sub

    Private Sub IOTSignalWatch_AddSignalToChart(ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dSigDate As Date, ByVal nSignal As enuSignals) Implements IOTSignalWatch.AddSignalToChart
        NotJoined("IOTSignalWatch.AddSignalToChart")
    End Sub

    ''' <summary>
    ''' Returns False even while a chart of the symbol is open. AddGraph and SelectGraph below find
    ''' open charts through FindChart instead.
    ''' </summary>
    Private Function IOTSignalWatch_IsCharted(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean Implements IOTSignalWatch.IsCharted
        NotJoined("IOTSignalWatch.IsCharted")
        Return Nothing
    End Function

    ''' <summary>
    ''' IOTUtility_ReplaceChart calls a class member named ReplaceChart with (sSymbol, False,
    ''' False). That call does not reach this interface member, which is named
    ''' IOTSignalWatch_ReplaceChart.
    ''' </summary>
    Private Sub IOTSignalWatch_ReplaceChart(ByVal sSymbol As String, ByVal bRequireInProfile As Boolean, ByVal bAddIfNotInProfile As Boolean) Implements IOTSignalWatch.ReplaceChart
        NotJoined("IOTSignalWatch.ReplaceChart")
    End Sub

    Private Sub IOTSignalWatch_CloseCharts() Implements IOTSignalWatch.CloseCharts
        NotJoined("IOTSignalWatch.CloseCharts")
    End Sub

    ''' <summary>
    ''' Both the enable and disable filter members leave the ByRef asProfiles array as the caller
    ''' passed it.
    ''' </summary>
    Private Sub IOTSignalWatch_EnableFLFilter(ByVal nNumProfiles As Integer, ByRef asProfiles() As String) Implements IOTSignalWatch.EnableFLFilter
        NotJoined("IOTSignalWatch.EnableFLFilter")
    End Sub

    Private Sub IOTSignalWatch_DisableFLFilter(ByVal nNumProfiles As Integer, ByRef asProfiles() As String) Implements IOTSignalWatch.DisableFLFilter
        NotJoined("IOTSignalWatch.DisableFLFilter")
    End Sub

    ''' <summary>
    ''' The service ID, user name and password passed in are not stored or used.
    ''' </summary>
    Private Sub IOTSignalWatch_SetDataService(ByVal sServiceID As String, ByVal sUserName As String, ByVal sPassword As String, ByVal bEndOfDay As Boolean, ByVal bIntraday As Boolean, ByVal bRealtime As Boolean, ByVal nTab As Short) Implements IOTSignalWatch.SetDataService
        NotJoined("IOTSignalWatch.SetDataService")
    End Sub

    Private Sub IOTSignalWatch_SetDataSettings(ByVal nOnDemand As IOTSignalWatch.enuCheckState, ByVal nAllowIntraday As IOTSignalWatch.enuCheckState) Implements IOTSignalWatch.SetDataSettings
        NotJoined("IOTSignalWatch.SetDataSettings")
    End Sub

    ''' <summary>
    ''' No data collection, portfolio update or analysis is started, whatever check states are
    ''' passed.
    ''' </summary>
    Private Sub IOTSignalWatch_RunAutoMode(ByVal nNumProfiles As Integer, ByRef asProfiles() As String, ByVal nCollectData As IOTSignalWatch.enuCheckState, ByVal nUpdatePortfolio As IOTSignalWatch.enuCheckState, ByVal nAnalyze As IOTSignalWatch.enuCheckState, ByVal nOptionAsNeeded As IOTSignalWatch.enuCheckState) Implements IOTSignalWatch.RunAutoMode
        NotJoined("IOTSignalWatch.RunAutoMode")
    End Sub

    ''' <summary>
    ''' Leaves oWindow as the caller passed it, whereas IOTUtility_MainWindowDetails sets it to
    ''' goMainWindow.
    ''' </summary>
    Private Sub IOTSignalWatch_MainWindowDetails(ByRef oWindow As IWindowInfo) Implements IOTSignalWatch.MainWindowDetails
        NotJoined("IOTSignalWatch.MainWindowDetails")
    End Sub

    Private Sub IOTSignalWatch_MainChartDetails(ByRef oWindow As IWindowInfo) Implements IOTSignalWatch.MainChartDetails
        NotJoined("IOTSignalWatch.MainChartDetails")
    End Sub

    Private Sub IOTSignalWatch_CloseOT() Implements IOTSignalWatch.CloseOT
        NotJoined("IOTSignalWatch.CloseOT")
    End Sub

    ''' <summary>
    ''' Returns 0 and leaves both ByRef arrays unchanged. The stops' ProgIDs by name come instead
    ''' from IOTUtility_GetSDKCollection with enuStops, which returns gcolAllStops.
    ''' </summary>
    Private Function IOTSignalWatch_GetAllStops(ByRef SasNames() As String, ByRef asProgIDs() As String) As Integer Implements IOTSignalWatch.GetAllStops
        NotJoined("IOTSignalWatch.GetAllStops")
        Return Nothing
    End Function

    Private Sub IOTSignalWatch_CancelProcess() Implements IOTSignalWatch.CancelProcess
        NotJoined("IOTSignalWatch.CancelProcess")
    End Sub

    ''' <summary>
    ''' Reads False, so a caller sees no process as cancellable.
    ''' </summary>
    Private Function IOTSignalWatch_ProcessIsCancellable() As Boolean Implements IOTSignalWatch.ProcessIsCancellable
        NotJoined("IOTSignalWatch.ProcessIsCancellable")
        Return Nothing
    End Function

    ''' <summary>
    ''' Redraws nothing. IOTUtility_RefreshChart and IOTUtility_RefreshCharts redraw the open
    ''' frmChart forms.
    ''' </summary>
    Private Sub IOTSignalWatch_RefreshChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements IOTSignalWatch.RefreshChart
        NotJoined("IOTSignalWatch.RefreshChart")
    End Sub

    Private Sub IOTSignalWatch_RefreshCharts() Implements IOTSignalWatch.RefreshCharts
        NotJoined("IOTSignalWatch.RefreshCharts")
    End Sub

    ''' <summary>
    ''' Date.MinValue for any trade period.
    ''' </summary>
    Private Function IOTSignalWatch_GetMarketDate(ByVal oTP As INSTradePeriodPC) As Date Implements IOTSignalWatch.GetMarketDate
        NotJoined("IOTSignalWatch.GetMarketDate")
        Return Nothing
    End Function

    Private Sub IOTSignalWatch_EnableTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal lAlertID As Integer, ByVal bEnable As Boolean, ByVal nAlertLine As Short) Implements IOTSignalWatch.EnableTrendlineAlert
        NotJoined("IOTSignalWatch.EnableTrendlineAlert")
    End Sub

    Private Sub IOTSignalWatch_RemoveTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal lAlertID As Integer, ByVal bRemoveChart As Boolean) Implements IOTSignalWatch.RemoveTrendlineAlert
        NotJoined("IOTSignalWatch.RemoveTrendlineAlert")
    End Sub

    Private Sub IOTSignalWatch_RemoveFulcrum(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal lFulcrumID As Integer) Implements IOTSignalWatch.RemoveFulcrum
        NotJoined("IOTSignalWatch.RemoveFulcrum")
    End Sub

    ''' <summary>
    ''' Returns 0 as an Integer and leaves both ByRef arrays unchanged. The IOTUtility counterpart
    ''' is declared As Long.
    ''' </summary>
    Private Function IOTSignalWatch_LoadedPCs(ByRef anPeriodicities() As enuPeriodicity, ByRef anCompressions() As Short) As Integer Implements IOTSignalWatch.LoadedPCs
        NotJoined("IOTSignalWatch.LoadedPCs")
        Return Nothing
    End Function

    Private Sub IOTSignalWatch_SetBroker(ByVal sBroker As String) Implements IOTSignalWatch.SetBroker
        NotJoined("IOTSignalWatch.SetBroker")
    End Sub

    Private Sub IOTSignalWatch_RefreshRowFL(ByVal sSymbol As String) Implements IOTSignalWatch.RefreshRowFL
        NotJoined("IOTSignalWatch.RefreshRowFL")
    End Sub

    Private Sub IOTSignalWatch_NotificationsAlert(ByVal bEnable As Boolean) Implements IOTSignalWatch.NotificationsAlert
        NotJoined("IOTSignalWatch.NotificationsAlert")
    End Sub

    ''' <summary>
    ''' The Strategy, FLSort and FLList setters discard Value, and their getters give Nothing.
    ''' </summary>
    Private Property IOTSignalWatch_Strategy() As String Implements IOTSignalWatch.Strategy
        Get
            NotJoined("IOTSignalWatch.Strategy")
            Return Nothing
        End Get
        Set(ByVal Value As String)
            NotJoined("IOTSignalWatch.Strategy")
        End Set
    End Property

    Private Property IOTSignalWatch_FLSort() As String Implements IOTSignalWatch.FLSort
        Get
            NotJoined("IOTSignalWatch.FLSort")
            Return Nothing
        End Get
        Set(ByVal Value As String)
            NotJoined("IOTSignalWatch.FLSort")
        End Set
    End Property

    Private Property IOTSignalWatch_FLList() As String Implements IOTSignalWatch.FLList
        Get
            NotJoined("IOTSignalWatch.FLList")
            Return Nothing
        End Get
        Set(ByVal Value As String)
            NotJoined("IOTSignalWatch.FLList")
        End Set
    End Property

    ''' <summary>
    ''' Returns False for every list, whatever bEnabledOnly is.
    ''' </summary>
    Private Function IOTSignalWatch_FLListExists(ByVal sList As String, ByVal bEnabledOnly As Boolean) As Boolean Implements IOTSignalWatch.FLListExists
        NotJoined("IOTSignalWatch.FLListExists")
        Return Nothing
    End Function

    Private Function IOTSignalWatch_GetFLQuery(ByVal sList As String) As String Implements IOTSignalWatch.GetFLQuery
        NotJoined("IOTSignalWatch.GetFLQuery")
        Return Nothing
    End Function

    ''' <summary>
    ''' Leaves lNumLists and asLists as the caller passed them, so a caller that did not initialise
    ''' them reads its own values back.
    ''' </summary>
    Private Sub IOTSignalWatch_GetFLLists(ByVal bEnabledOnly As Boolean, ByRef lNumLists As Integer, ByRef asLists() As String) Implements IOTSignalWatch.GetFLLists
        NotJoined("IOTSignalWatch.GetFLLists")
    End Sub

    ''' <summary>
    ''' Leaves atSymbols and nNumSymbols as the caller passed them.
    ''' </summary>
    Private Sub IOTSignalWatch_GetListSymbols(ByVal sList As String, ByRef atSymbols() As tSymbol, ByRef nNumSymbols As Integer) Implements IOTSignalWatch.GetListSymbols
        NotJoined("IOTSignalWatch.GetListSymbols")
    End Sub

    ''' <summary>
    ''' Returns 0 timeframes and leaves all three ByRef arrays unchanged.
    ''' </summary>
    Private Function IOTSignalWatch_GetProfileTimeframes(ByVal sProfile As String, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Integer, ByRef abAnalysis() As Boolean) As Integer Implements IOTSignalWatch.GetProfileTimeframes
        NotJoined("IOTSignalWatch.GetProfileTimeframes")
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing, not an empty array, so a For Each over the result throws. This and
    ''' GetProfileLists must be tested for Nothing before use.
    ''' </summary>
    Private Function IOTSignalWatch_GetProfileEnabledStrategies(ByVal sProfile As String) As String() Implements IOTSignalWatch.GetProfileEnabledStrategies
        NotJoined("IOTSignalWatch.GetProfileEnabledStrategies")
        Return Nothing
    End Function

    Private Function IOTSignalWatch_GetProfileLists(ByVal sProfile As String) As String() Implements IOTSignalWatch.GetProfileLists
        NotJoined("IOTSignalWatch.GetProfileLists")
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns False for every list and symbol.
    ''' </summary>
    Private Function IOTSignalWatch_InList(ByVal sListName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IOTSignalWatch.InList
        NotJoined("IOTSignalWatch.InList")
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns False and leaves tSymbolInfo as passed. The lookup that answers from the price-data
    ''' store is IOTUtility_GetSymbolInfo, whose signature differs.
    ''' </summary>
    Private Function IOTSignalWatch_GetSymbolInfo(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tSymbolInfo As TypeSymbolInfo) As Boolean Implements IOTSignalWatch.GetSymbolInfo
        NotJoined("IOTSignalWatch.GetSymbolInfo")
        Return Nothing
    End Function

    ''' <summary>
    ''' Passes straight to IOTUtility_AddGraph. That method uses FindChart on symbol, country, type
    ''' and timeframe to find the open chart, adds oGraph to its price plot and redraws it, and
    ''' returns False when no such chart is open. sExchange is passed along but FindChart does not
    ''' receive it.
    ''' </summary>
    Private Function IOTSignalWatch_AddGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean Implements IOTSignalWatch.AddGraph
        Return IOTUtility_AddGraph(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, oGraph)
    End Function

    ''' <summary>
    ''' Returns False and leaves the chart as it is.
    ''' </summary>
    Private Function IOTSignalWatch_ChangeGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean Implements IOTSignalWatch.ChangeGraph
        NotJoined("IOTSignalWatch.ChangeGraph")
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns False here, even though IOTUtility_DeleteGraph deletes the graph from a matching
    ''' open chart. This interface entry does not route to it.
    ''' </summary>
    Private Function IOTSignalWatch_DeleteGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean Implements IOTSignalWatch.DeleteGraph
        NotJoined("IOTSignalWatch.DeleteGraph")
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing for every graph type and tag.
    ''' </summary>
    Private Function IOTSignalWatch_GetGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nGraphType As enuGraphType, ByVal nTag As Integer) As IOTGraph Implements IOTSignalWatch.GetGraph
        NotJoined("IOTSignalWatch.GetGraph")
        Return Nothing
    End Function

    ''' <summary>
    ''' Passes straight to IOTUtility_SelectGraph. That returns False when no matching chart is
    ''' open, or when oGraph.PictureObject is not that chart's Chart (the graph belongs to another
    ''' picture). Otherwise it makes the graph the chart's selection and redraws.
    ''' </summary>
    Private Function IOTSignalWatch_SelectGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean Implements IOTSignalWatch.SelectGraph
        Return IOTUtility_SelectGraph(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, oGraph)
    End Function

    Private Sub IOTSignalWatch_RemoveAllSymbols() Implements IOTSignalWatch.RemoveAllSymbols
        NotJoined("IOTSignalWatch.RemoveAllSymbols")
    End Sub

    ''' <summary>
    ''' This and ImportList return False, so every import is reported as failed.
    ''' </summary>
    Private Function IOTSignalWatch_ImportMySymbols(ByVal sProfile As String) As Boolean Implements IOTSignalWatch.ImportMySymbols
        NotJoined("IOTSignalWatch.ImportMySymbols")
        Return Nothing
    End Function

    Private Function IOTSignalWatch_ImportList(ByVal sProfile As String, ByVal sListName As String) As Boolean Implements IOTSignalWatch.ImportList
        NotJoined("IOTSignalWatch.ImportList")
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns False and sends nothing, whatever addresses are given.
    ''' </summary>
    Private Function IOTSignalWatch_SendEmail(ByVal nCustNum As Integer, ByVal sFrom As String, ByVal sFromName As String, ByVal sTo As String, ByVal sToName As String, ByVal sSubject As String, ByVal sBody As String, ByVal bHighPriority As Boolean) As Boolean Implements IOTSignalWatch.SendEmail
        NotJoined("IOTSignalWatch.SendEmail")
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing. SetParameters below discards the CSFData it is given.
    ''' </summary>
    Private Function IOTSignalWatch_GetParameterList() As CSFData Implements IOTSignalWatch.GetParameterList
        NotJoined("IOTSignalWatch.GetParameterList")
        Return Nothing
    End Function

    Private Sub IOTSignalWatch_SetParameters(ByVal oData As CSFData) Implements IOTSignalWatch.SetParameters
        NotJoined("IOTSignalWatch.SetParameters")
    End Sub

    Private Sub IOTSignalWatch_SaveStrategy(ByVal sStrategy As String) Implements IOTSignalWatch.SaveStrategy
        NotJoined("IOTSignalWatch.SaveStrategy")
    End Sub

    ''' <summary>
    ''' Returns Nothing rather than a report, for every strategy name.
    ''' </summary>
    Private Function IOTSignalWatch_GetPerformanceDetailReport(ByVal sStrategy As String) As CSFData Implements IOTSignalWatch.GetPerformanceDetailReport
        NotJoined("IOTSignalWatch.GetPerformanceDetailReport")
        Return Nothing
    End Function

    Private Sub IOTSignalWatch_PerformDalrizaSubCheck() Implements IOTSignalWatch.PerformDalrizaSubCheck
        NotJoined("IOTSignalWatch.PerformDalrizaSubCheck")
    End Sub

    Private Sub IOTSignalWatch_RefreshBrokerList() Implements IOTSignalWatch.RefreshBrokerList
        NotJoined("IOTSignalWatch.RefreshBrokerList")
    End Sub

    ''' <summary>
    ''' No table is created, so DeleteListSymbolsTable has nothing of this kind to remove.
    ''' </summary>
    Private Sub IOTSignalWatch_CreateListSymbolsTable(ByVal sTableName As String, ByVal sListName As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IOTSignalWatch.CreateListSymbolsTable
        NotJoined("IOTSignalWatch.CreateListSymbolsTable")
    End Sub

    ''' <summary>
    ''' CreatePage and AddChart return False, and SaveChart below writes no file to sPath.
    ''' </summary>
    Private Function IOTSignalWatch_CreatePage(ByVal sPageName As String) As Boolean Implements IOTSignalWatch.CreatePage
        NotJoined("IOTSignalWatch.CreatePage")
        Return Nothing
    End Function

    Private Sub IOTSignalWatch_DeletePage(ByVal sPageName As String) Implements IOTSignalWatch.DeletePage
        NotJoined("IOTSignalWatch.DeletePage")
    End Sub

    Private Function IOTSignalWatch_AddChart(ByVal sPageName As String, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nChartWidth As Short, ByVal nChartHeight As Short, ByVal nNumBars As Integer) As Boolean Implements IOTSignalWatch.AddChart
        NotJoined("IOTSignalWatch.AddChart")
        Return Nothing
    End Function

    Private Sub IOTSignalWatch_SaveChart(ByVal sPageName As String, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sPath As String) Implements IOTSignalWatch.SaveChart
        NotJoined("IOTSignalWatch.SaveChart")
    End Sub

    ''' <summary>
    ''' Returns 0, while IOTUtility_ActiveChartHandle gives the active chart's window handle when
    ''' there is one.
    ''' </summary>
    Private Function IOTSignalWatch_MainHandle() As Integer Implements IOTSignalWatch.MainHandle
        NotJoined("IOTSignalWatch.MainHandle")
        Return Nothing
    End Function

    Private Sub IOTSignalWatch_DeleteListSymbolsTable(ByVal sTableName As String) Implements IOTSignalWatch.DeleteListSymbolsTable
        NotJoined("IOTSignalWatch.DeleteListSymbolsTable")
    End Sub

    ''' <summary>
    ''' Returns 0 orders and leaves aoOrders as passed.
    ''' </summary>
    Private Function IOTSignalWatch_GetSimulationOrdersFromPortfolio(ByVal sAccountName As String, ByRef aoOrders() As CEquityOrder) As Integer Implements IOTSignalWatch.GetSimulationOrdersFromPortfolio
        NotJoined("IOTSignalWatch.GetSimulationOrdersFromPortfolio")
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns False and leaves tSettings as passed.
    ''' </summary>
    Private Function IOTSignalWatch_GetAnalyzeSettings(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings) As Boolean Implements IOTSignalWatch.GetAnalyzeSettings
        NotJoined("IOTSignalWatch.GetAnalyzeSettings")
        Return Nothing
    End Function

    Private Function IOTSignalWatch_RefreshList(ByVal sListID As String) As Boolean Implements IOTSignalWatch.RefreshList
        NotJoined("IOTSignalWatch.RefreshList")
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns False, and nValue is not stored.
    ''' </summary>
    Private Function IOTSignalWatch_SetFieldLong(ByVal sSymbol As String, ByVal sCountry As String, ByVal sField As String, ByVal nValue As Integer) As Boolean Implements IOTSignalWatch.SetFieldLong
        NotJoined("IOTSignalWatch.SetFieldLong")
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing, so a caller must test for Nothing before it uses the time-zone manager.
    ''' </summary>
    Private Function IOTSignalWatch_TimeZoneMgr() As INSTimeZoneMgr Implements IOTSignalWatch.TimeZoneMgr
        NotJoined("IOTSignalWatch.TimeZoneMgr")
        Return Nothing
    End Function

    ''' <summary>
    ''' Broker disconnects and reconnects reported here change no state. Elite connection changes
    ''' are logged by IOTUtility_RelayEliteConnection instead.
    ''' </summary>
    Private Sub IOTSignalWatch_BrokerDisconnected() Implements IOTSignalWatch.BrokerDisconnected
        NotJoined("IOTSignalWatch.BrokerDisconnected")
    End Sub

    Private Sub IOTSignalWatch_BrokerReconnected() Implements IOTSignalWatch.BrokerReconnected
        NotJoined("IOTSignalWatch.BrokerReconnected")
    End Sub

    Private Function IOTSignalWatch_DoBrokerageAgreementCheck() As Boolean Implements IOTSignalWatch.DoBrokerageAgreementCheck
        NotJoined("IOTSignalWatch.DoBrokerageAgreementCheck")
        Return Nothing
    End Function

    ''' <summary>
    ''' Neither the fixed-date mode nor the date passed to SetMarketDate is kept, so GetMarketDate
    ''' still gives Date.MinValue afterwards.
    ''' </summary>
    Private Sub IOTSignalWatch_SetMarketDateMode(ByVal bFixed As Boolean) Implements IOTSignalWatch.SetMarketDateMode
        NotJoined("IOTSignalWatch.SetMarketDateMode")
    End Sub

    Private Sub IOTSignalWatch_SetMarketDate(ByVal dMarketDate As Date) Implements IOTSignalWatch.SetMarketDate
        NotJoined("IOTSignalWatch.SetMarketDate")
    End Sub

#End Region

End Class
