''' <summary>
''' Declares the host-side callbacks that components call back into, covering timer events, symbol
''' resolution and data loading. It also covers queuing of asynchronous command and analysis
''' requests, focus-list and chart window actions, and profile, session and login operations.
''' Several members hand results back through ByRef parameters, such as resolved symbols, login
''' details, group statistics and LoadOTDataNET's record-count flag and start date. Data loading
''' comes in two forms: one returns an Integer and one returns an IOTDP. Unlike every other
''' interface in these files, it carries no Guid attribute, so no fixed COM interface identity is
''' declared for it.
''' </summary>
Public Interface IOTProcessCallback
    ' ToolBar Items.
    Sub AutoModeTimerFormClosed()
    Sub AutoModeTimerTick()

    Property mdiWindowState() As Short
    Sub CalculateGroupStatisticsPC(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nSymbolClass As enuSymbolClass, ByVal sCorrSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sStrategy As String, ByVal bUpdateFL As Boolean, ByRef tSettings As TypeGroupTraderSettings, ByRef stats As TSTATS)

    Function IsGroupSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef nSymbolClass As enuSymbolClass, ByRef sCorrSymbol As String) As Boolean
    Function ResolveSymbolEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByRef tSymbol As tSymbol) As Boolean

    Sub ProcessCommands(ByVal bProcessCommands As Boolean, ByVal bProcessSymbols As Boolean)
    Sub QueueAnalysis(ByVal oAnalyze As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    ' Async Exec. commands.
    Sub CmdRequest(ByVal nCmd As enuCommandId, ByVal vtData As Object, ByVal nRequire As enuProcessRequire)
    Sub CmdRequestAddSymbolToAnalyze(ByVal sList As String, ByVal sGroup As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nCommand As enuSymbolCommand, ByVal nPriority As enuSymbolTestPriority, ByVal nRequires As enuProcessRequire, ByVal nTrainingPass As enuNeuralNetworkPass)
    Sub CmdRequestAddSymbolToAnalyzeEx(ByVal sList As String, ByVal sGroup As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nCommand As enuSymbolCommand, ByVal nPriority As enuSymbolTestPriority, ByVal nRequires As enuProcessRequire, ByVal nTrainingPass As enuNeuralNetworkPass)
    Sub CmdRequestAddDataItem(ByVal nCommand As enuCommandId, ByVal oRTData As IOTRTData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal nNumRecs As Integer, ByVal nPriority As enuSymbolTestPriority, ByVal nRequires As enuProcessRequire, ByVal bDeleteData As Boolean, ByVal bDownloadData As Boolean)

    ' Load approiate TPPC or PC from Profile DB in the most effective way.
    Function NeedToRunSignalOnSymbol(ByVal oSymbol As INSSymbol, ByVal nSubSet As enumRunType, ByVal dtSettings As Date) As Boolean
    Function LoadOTData(ByVal oSymbol As INSSymbol, ByVal dMarketDate As Date, ByVal nDataType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function LoadOTDataNET(ByVal oSymbol As INSSymbol, ByVal dMarketDate As Date, ByVal nDataType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef bAdjustNumRec As Boolean, ByRef dStartDate As Date) As IOTDP

    Sub frmFocusListDateOfSignals(ByVal dDate As Date)
    Sub frmFocusListFreeObjectReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchangeName As String, ByVal nSymbolType As enuSymbolType)
    Sub frmFocusListRefreshRow(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType)
    Sub frmFocusListApplyChartOptions()
    Sub frmFocusListDataChanged()
    Function frmFocusListSymbolExists(ByVal sSymbol As String, ByVal bAdd As Boolean, ByVal sListID As String) As Boolean
    Sub frmFocusListUpdateSymbolFilter(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType)
    Sub frmFocusListCheckKeyDown(ByVal nKeyCode As Integer, ByVal nShift As Integer)

    ' Session
    Sub StartupRealtime(ByVal nStartupType As enuRTStartup)
    Sub ManageTemplates()
    Sub ViewDataPeriod()
    Sub EditTradeplans()
    Sub ImportPriorSettings(ByVal bOnStartup As Boolean)
    Sub ShowRepairForm()
    Sub CloseAllCharts()
    Sub ShowRegistration()
    Function Edition(ByVal bMainProductOnly As Boolean) As String

    ' Toolbar
    Sub SetupChartControls()
    Sub UpdateChartDate()
    Property ChartDays() As Integer
    Property ChartDate() As Date

    ' Help
    Function FormatSubscriptionsInfo() As String
    Sub SubmitLogs()
    Sub ShowDeleteProfile()

    ' Focus List
    Property FLVisible() As Boolean
    Sub FLRefresh()
    Sub FLSetFocus()

    ' Profile
    Function ValidProfileToImport(ByVal sPath As String, ByVal bAlertUI As Boolean) As Boolean
    Function ImportSymbols(ByVal sPath As String, ByVal nImportList As enuScanList, ByVal sListID As String) As Boolean
    Sub ChartBookReload(ByVal bAllCharts As Boolean, ByVal sSpecificSymbol As String)
    Function AddNewSymbol(ByVal nSymbolType As enuSymbolType, ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String) As Boolean
    Sub EditPatterns()
    Sub EditPrintSetup()

    Function ProcessSymbolCmdCount() As Integer
    Function DetermineAnalysisPriority(ByVal oAnalyze As VTBase70.IAnalyze) As enuSymbolTestPriority

    ' Batch Delete.
    Sub DoBatchDelete(ByVal nCurrentGrid As enuFLGrid, ByVal nOptionDeleteData As enuDeleteData, ByVal nNumBars As Integer, ByVal dDate As Date)

    ' Batch Analyze and Signals.
    Sub RunTestsAndSignals(ByVal bDoTests As Boolean, ByVal bDoSignals As Boolean, ByVal dDateMarket As Date, ByVal dDateSignals As Date, ByVal nSubSet As Short, ByVal bLabMode As Boolean, ByVal nTrainingPass As enuNeuralNetworkPass, ByVal bGroupComponents As Boolean, ByVal bRunPortfolioSimulation As Boolean, ByVal bCacheData As Boolean)

    Sub UpdateAllStrategyTables()

    Sub PreventShadows(ByVal bReRender As Boolean)

    ' Acess from OTRT.
    Function GetLoadSave(ByVal sDataSource As String, ByVal sDataPath As String) As INSLoadSave
    Sub GetLoginInfo(ByRef sService As String, ByRef sUserName As String, ByRef sPassword As String, ByRef sLibrary As String, ByRef sProgID As String, ByRef sDatafeedName As String, ByRef sHostName As String, ByRef nTimeout As Short)

    Sub ClearDataQueue()
    Sub UpdateProfile(ByVal sProfilePath As String)
    Function GetLoadSaveDataSources() As String()


    Sub SetActiveChart(ByVal oChart As INSChart)
    Sub ChangeSymbolPriority(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nTestPriority As enuSymbolTestPriority)

    ' Digifax helper actions.
    Sub ChartControlMaximize(ByVal oChartMaximized As INSChart)
    Sub ChartControlRestore(ByVal oChart As INSChart)
    Sub ChartControlMinimize(ByVal oChart As INSChart)
    Sub ChartControlClose(ByVal oChart As INSChart)
    Sub ToggleGroup(ByVal oChart As INSChart)

    ' Recusivety call other installed product.
    Function GetProductInstallPath(ByVal sProduct As String) As String

    ' Web Config file.
    Sub DownloadWEBIniFile(ByVal bRetry As Boolean)

    ' Show Splash screen.
    Sub ShowSplash(ByVal bShow As Boolean)

    Sub frmFocusListRefreshData()
    Sub frmFocusListSetFontSize(ByVal fFontSize As Single)

    Sub SetChartForDragDropStart(ByVal oChart As INSChart)

    Function IsIntraDayData() As Boolean
    Sub UpdateBarsLoaded(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)


    Sub InitializeServerScans()

End Interface
