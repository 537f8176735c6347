' Loads, holds and tears down the trade plans that belong to one broker client. The constructor
' keeps the trade server and thread-synch window, then calls Initialize. Initialize reads INI and
' option-finder settings, creates the fulcrum manager, fills the global template cache, and, when
' a client is present, creates the plan table if needed and subscribes to order and position
' events. It then has InitTradePlans rebuild every active plan from the brokerage database into
' the active cache, with one shared stop list. Dispose undoes this in order: it halts the timer,
' flushes plans while the database is still referenced, and closes plots, forms and subscriptions
' before clearing references.
Imports VTIndicators70
Imports VTBase70
Imports VTBrokerageUtility70
Imports dao
Imports VTUtility70
Imports System.Threading
Imports System.Runtime.InteropServices.Marshal
Imports System.IO

Partial Public Class CTradePlanManager
    Implements ITradePlanManager
    Implements IDisposable
    Implements IOrderEventsNotify
    Implements IPositionEventsNotify
    Implements INSAnalyzeNotify
    Implements IOTDataNotifyTicks

    Private Const UPDATE_DB_INTERVAL As Integer = 500
    ''' <summary>
    ''' Section and item names for the INI table that CIni keeps in the brokerage database;
    ''' Initialize reads the DefaultPlan item from the TradePlans section and an override flag from
    ''' the Brokerage Options section.
    ''' </summary>
    Private Const INI_SECTION_TRADEPLANS As String = "TradePlans"
    ''' <summary>
    ''' Friend, so other classes in this assembly can read the same options section.
    ''' </summary>
    Friend Const INI_SECTION_OPTIONS As String = "Brokerage Options"
    Private Const INI_ITEM_STOP_MARKET_CONVERT As String = "Convert to Stop Market"
    Private Const INI_ITEM_AUTO_ENTER As String = "Auto Enter Trade"
    Private Const INI_ITEM_DEFAULT_PLAN As String = "DefaultPlan"
    Private Const INI_ITEM_ORDER_CONVERT As String = "Order Conversion"
    Private Const INI_ITEM_CONVERT_QUERY As String = "Ask for Order conversion"
    Private Const INI_ITEM_IGNORE_PAPER_WARNINGS As String = "Ignore Paper Broker Warnings"
    ''' <summary>
    ''' InitTradePlans spells the table name out in its SQL, so a new value here would also have to
    ''' be written into those queries.
    ''' </summary>
    Private Const TRADE_PLAN_TABLE As String = "TradePlans"
    Private Const TEMPLATES_TABLE As String = "Templates"

    Private moClient As IBrokerClient
    Private moDataManager As IDataManager
    Private moAnalyzeManager As IAnalyzeManager
    Private moFulcrumManager As IFulcrumManager
    Private moOTUtility As IOTUtility
    Private moActiveCache As CTradePlanCache
    Private moBrokerageDB As Database
    ''' <summary>
    ''' One SortedList is handed to each plan as FromBinary rebuilds it, so every loaded plan
    ''' receives the same collection.
    ''' </summary>
    Private mcolAllStops As SortedList
    Private WithEvents moTradePlanSetup As frmTradePlanSetup
    Private WithEvents moTradePlanLive As frmTradePlanLive
    Private WithEvents moTradePlanRemote As frmTradePlanSetupRemote
    Private WithEvents moTradePlanEditor As frmTradePlanEditor
    Private WithEvents moTemplateManager As frmTemplateManager
    Private WithEvents moTemplateEditor As frmTemplateEditor
    Private WithEvents moOptionFinder As frmOptionFinder
    ''' <summary>
    ''' Set as the first step of Dispose, before any member is released.
    ''' </summary>
    Private mbDisposing As Boolean
    ''' <summary>
    ''' Taken from the option finder settings when Initialize runs.
    ''' </summary>
    Private mfCurveCommissions As Single
    ''' <summary>
    ''' Read from the INI; if no template file of that name exists, it becomes the first name in the
    ''' template list.
    ''' </summary>
    Private msDefaultTemplate As String
    Private mbOverrideStopRequirement As Boolean
    ''' <summary>
    ''' Filled by AdviseOrderEvents and AdvisePositionEvents, and handed back to the matching
    ''' Unadvise calls in Dispose.
    ''' </summary>
    Private msOrderHandle As String
    Private msPositionHandle As String
    Private moOTWeb As COTWeb
    Private WithEvents moUpdateDBTimer As System.Timers.Timer
    ''' <summary>
    ''' Its values are CTradePlanPlotManager objects, each terminated in Dispose.
    ''' </summary>
    Private mcolTradePlanPlots As SortedList
    Private moVendorUtils As CVendorUtils
    Private moThreadSych As frmThreadSynch
    Private moSWLiveTradeServer As CSWLiveTradeServerAPI
    ''' <summary>
    ''' Created only when Initialize has a broker client.
    ''' </summary>
    Private mcolSWLiveTrades As Dictionary(Of String, Long)

    ''' <summary>
    ''' Made by the broker client once it has connected. The trade server and the thread-synch
    ''' window are kept before Initialize runs, because loading the plans already reaches them.
    ''' </summary>
    Public Sub New(ByVal oClient As IBrokerClient, _
                   ByVal oDataManager As IDataManager, _
                   ByVal oAnalyzeManager As IAnalyzeManager, _
                   ByVal oOTUtility As IOTUtility, _
                   ByVal oSWLiveTradeServer As CSWLiveTradeServerAPI, _
                   ByVal oThreadSynch As frmThreadSynch, _
                   ByVal oBrokerageDB As Database)
        moSWLiveTradeServer = oSWLiveTradeServer
        moThreadSych = oThreadSynch
        ' Both helpers made here are disposed in Dispose.
        moOTWeb = New COTWeb
        moVendorUtils = New CVendorUtils
        Initialize(oClient, oDataManager, oAnalyzeManager, oOTUtility, oBrokerageDB)
    End Sub

    ''' <summary>
    ''' Private, so it can be reached only through the IDisposable interface.
    ''' </summary>
    Private Sub Dispose() Implements IDisposable.Dispose
        Dim oGraph As CTradePlanPlotManager

        mbDisposing = True

        'Stop the database update timer
        If moUpdateDBTimer IsNot Nothing Then
            ' Stopping the timer first means it raises no further Elapsed events while the rest of
            ' the teardown runs.
            moUpdateDBTimer.Stop()
            moUpdateDBTimer.Close()
            moUpdateDBTimer.Dispose()
            moUpdateDBTimer = Nothing
        End If

        ' Must run before moActiveCache and moBrokerageDB are set to Nothing further down, because
        ' the plans are flushed through those references.
        EnsurePlansAreUpdated()

        'Terminate all trade plan plots
        If mcolTradePlanPlots IsNot Nothing Then
            ' Each value is cast to CTradePlanPlotManager; any other type in the list would throw
            ' here.
            For Each oGraph In mcolTradePlanPlots.Values
                oGraph.Terminate()
            Next oGraph
            mcolTradePlanPlots = Nothing
        End If

        If moFulcrumManager IsNot Nothing Then
            ' The cast throws if the object does not implement IDisposable; the CFulcrumManager
            ' created in Initialize does.
            DirectCast(moFulcrumManager, IDisposable).Dispose()
            moFulcrumManager = Nothing
        End If

        'Close any open forms
        If moTradePlanSetup IsNot Nothing Then
            moTradePlanSetup.Close()
            moTradePlanSetup = Nothing
        End If
        If moTradePlanLive IsNot Nothing Then
            moTradePlanLive.Close()
            moTradePlanLive = Nothing
        End If
        If moTradePlanEditor IsNot Nothing Then
            moTradePlanEditor.Shutdown()
            moTradePlanEditor = Nothing
        End If
        If moTemplateManager IsNot Nothing Then
            moTemplateManager.Shutdown()
            moTemplateManager = Nothing
        End If
        If moTemplateEditor IsNot Nothing Then
            moTemplateEditor.Shutdown()
            moTemplateEditor = Nothing
        End If
        If moOptionFinder IsNot Nothing Then
            moOptionFinder.Close()
            moOptionFinder = Nothing
        End If

        'Remove our notifications
        If moDataManager IsNot Nothing Then
            ' Undoes the AddNotifyTicks and Notify registrations made in InitTradePlans.
            moDataManager.RemoveNotifyTicks(Me)
        End If
        If moAnalyzeManager IsNot Nothing Then
            moAnalyzeManager.UnNotify(Me)
        End If
        If moClient IsNot Nothing Then
            ' When Initialize had no client, nothing was advised, and this block is skipped
            ' because moClient is Nothing.
            moClient.UnadviseOrderEvents(msOrderHandle)
            moClient.UnadvisePositionEvents(msPositionHandle)
        End If

        If moOTWeb IsNot Nothing Then
            moOTWeb.Dispose()
            moOTWeb = Nothing
        End If
        If moVendorUtils IsNot Nothing Then
            moVendorUtils.Dispose()
            moVendorUtils = Nothing
        End If

        moActiveCache = Nothing
        moClient = Nothing
        moDataManager = Nothing
        moAnalyzeManager = Nothing
        moOTUtility = Nothing
        moBrokerageDB = Nothing
        mcolAllStops = Nothing

        GC.SuppressFinalize(Me)
    End Sub

    Private Sub Initialize(ByVal oClient As IBrokerClient, _
                            ByVal oDataManager As IDataManager, _
                            ByVal oAnalyzeManager As IAnalyzeManager, _
                            ByVal oOTUtility As IOTUtility, _
                            ByVal oBrokerageDB As Database)
        Dim oIni As CIni
        Dim dirTemplates As DirectoryInfo
        Dim oSettings As COptionFinderSettings
        Dim colTemplateNames As List(Of String)

        ' The INI is read from a table in the brokerage database, not from a file.
        oIni = New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
        dirTemplates = New DirectoryInfo(CTradePlanUtils.TemplatePath)
        oSettings = New COptionFinderSettings

        ' Both collections exist even without a broker client, so Dispose can iterate the plot
        ' list in either case.
        mcolAllStops = New SortedList
        mcolTradePlanPlots = New SortedList
        ' The part's licence check, asked when templates of the licensed modules are cached.
        If goSecurity Is Nothing Then goSecurity = New CSecurity

        'Set our member variables to the passed in objects
        moClient = oClient
        moDataManager = oDataManager
        moAnalyzeManager = oAnalyzeManager
        moOTUtility = oOTUtility
        moBrokerageDB = oBrokerageDB

        'Load the option finder settings
        oSettings.Load()
        mfCurveCommissions = oSettings.Commissions

        'Instantiate the fulcrum manager
        moFulcrumManager = New CFulcrumManager(moClient, Me, moOTUtility, _
                                                moDataManager, moAnalyzeManager, _
                                                CDBUtils.BrokerageDBPath)

        ' The templates folder is created before the cache is built from it.
        If dirTemplates.Exists = False Then dirTemplates.Create()

        'Create our SDK Collection Global variable
        UpdateSDKCollections()

        'Load template names from the dir
        If gcolTemplates Is Nothing Then
            gcolTemplates = New Generic.SortedList(Of String, ITradePlanTemplate)
            CacheTemplates()
        End If

        msDefaultTemplate = oIni.LoadData(INI_SECTION_TRADEPLANS, INI_ITEM_DEFAULT_PLAN, "")
        ' For example, if the INI names a template with no matching file and TemplateNames returns
        ' {"Alpha","Beta"}, the default becomes "Alpha"; if the list is empty, the INI value is
        ' kept.
        If File.Exists(CTradePlanUtils.TemplatePath & msDefaultTemplate & CTradePlanUtils.TemplateExtension) = False Then
            'The default template does not exist...set it to the First Template
            colTemplateNames = TemplateNames()
            ' Falls back to the first cached template name, when the templates folder holds one.
            If colTemplateNames.Count > 0 Then msDefaultTemplate = colTemplateNames(0)
        End If
        ' Defaults to False when the key is missing.
        mbOverrideStopRequirement = oIni.LoadData(INI_SECTION_OPTIONS, "OmniPilotOverrideRequirements", False)

        oIni.Dispose()
        oIni = Nothing

        ' Without a client there is no cache, no plan table check, no event subscription, no plan
        ' loading and no timer.
        If moClient IsNot Nothing Then
            moActiveCache = New CTradePlanCache()
            mcolSWLiveTrades = New Dictionary(Of String, Long)

            ' The plans' table is made in the brokerage database at first use.
            If Not DAOFieldExists(moBrokerageDB, TRADE_PLAN_TABLE, "Active") Then
                ' TradePlanData holds the serialized plan that InitTradePlans reads back through
                ' CDBUtils.ReadBinaryData.
                moBrokerageDB.Execute("CREATE TABLE [" & TRADE_PLAN_TABLE & "] ([Brokerage] TEXT(255), [AccountName] TEXT(255), " & _
                                      "[Symbol] TEXT(255), [Country] TEXT(255), [Exchange] TEXT(255), [SymbolType] LONG, " & _
                                      "[Periodicity] LONG, [Compression] LONG, [TPExchange] TEXT(255), [TradePlanData] IMAGE, [Active] BIT)")
            End If

            ' Order and position events are subscribed before the stored plans are loaded.
            moClient.AdviseOrderEvents(Me, msOrderHandle)
            moClient.AdvisePositionEvents(Me, msPositionHandle)

            InitTradePlans()

            'Create the timer for updating the database
            moUpdateDBTimer = New System.Timers.Timer(500)
            moUpdateDBTimer.Start()
        End If
    End Sub


    ''' <summary>
    ''' Rebuilds each active stored plan for this client and compiles its script. It adds the plan
    ''' to the active cache, deletes rows that fail IsPlanViable, purges inactive rows, and then
    ''' triggers an analyzer pass and a resynch with live orders.
    ''' </summary>
    Private Sub InitTradePlans()
        Dim sqlTradePlans As String
        Dim rsTradePlans As Recordset
        Dim lSymbolType As enuSymbolType
        Dim oTradePlan As ITradePlan
        Dim sAccountName As String
        Dim sCountry As String
        Dim sError As String
        Dim sExchange As String = ""
        Dim sSymbol As String = ""
        Dim sTPExchange As String
        Dim lPeriodicity As enuPeriodicity
        Dim iCompression As Short
        Dim br As BinaryReader
        Dim oOrder As IOrder
        Dim oPosition As IPositionManager

        ' This progress text is cleared at the end of the method.
        goProcess.ProcessMajor = TL("Initializing Trade Plans for '%1'", moClient.Name)

        'Add ourselves to get TIK messages
        moDataManager.AddNotifyTicks(Me)

        ' The client name goes through SQLFixup before being placed inside the quoted literal.
        sqlTradePlans = "Select [AccountName], [Symbol], [Country], [Exchange], " & _
                    "[SymbolType],        [Periodicity], [Compression], " & _
                    "[TPExchange], " & "[TradePlanData] " & _
                    "From [TradePlans] Where [TradePlans].[Brokerage] = '" & SQLFixup(moClient.Name) & "' AND " & _
                    "      [TradePlans].[Active] = True"

        ' A dynaset is updatable in DAO, which lets the loop delete rejected rows in place.
        rsTradePlans = moBrokerageDB.OpenRecordset(sqlTradePlans, RecordsetTypeEnum.dbOpenDynaset)
        Do While rsTradePlans.EOF = False
            sAccountName = rsTradePlans.Fields("AccountName").Value
            sSymbol = rsTradePlans.Fields("Symbol").Value
            sCountry = rsTradePlans.Fields("Country").Value
            sExchange = rsTradePlans.Fields("Exchange").Value
            lSymbolType = rsTradePlans.Fields("SymbolType").Value
            lPeriodicity = rsTradePlans.Fields("Periodicity").Value
            iCompression = rsTradePlans.Fields("Compression").Value
            ' A null TPExchange column is passed on as an empty string.
            sTPExchange = CStr(If(IsDBNull(rsTradePlans.Fields("TPExchange").Value), "", rsTradePlans.Fields("TPExchange").Value))

            ' A rejected row is logged together with every open position and open order of the
            ' client, then deleted.
            If IsPlanViable(sAccountName, sSymbol, sCountry, sExchange, lSymbolType) = True Then
                br = CDBUtils.ReadBinaryData(rsTradePlans.Fields("TradePlanData"))

                ' When no binary data can be read, the row is neither loaded nor deleted.
                If br IsNot Nothing Then
                    oTradePlan = New CTradePlan()
                    oTradePlan.FromBinary(sAccountName, sSymbol, sCountry, sExchange, lSymbolType, _
                                            lPeriodicity, iCompression, sTPExchange, mcolAllStops, moOTUtility, br)
                    br.Close()
                    br = Nothing

                    ' A compile failure only shows a message; the plan is still cached and still
                    ' subscribed to ticks.
                    If CVBAUtils.CompilePlan(moOTUtility.Mode, oTradePlan, sError) = False Then
                        MsgBox(TL("A compiler error was encountered with your VBA Script: '%1'", sError), _
                                MsgBoxStyle.Information, TL("VBA Compiler Error"))
                    End If

                    moActiveCache.Add(sSymbol, sCountry, sExchange, lSymbolType, oTradePlan)
                    'Otherwise we will pick up Tik throggh the Quote feed 
                    If lSymbolType <> enuSymbolType.enuSymbolTypeForex Then
                        moDataManager.NotifyTicks(sSymbol, sCountry, sExchange, lSymbolType, Me)
                    End If

                End If
            Else
                CLogUtils.LogIt(String.Format("------------------------------------"), CLogUtils.enuLogFrequency.Infinite)
                CLogUtils.LogIt(String.Format("{0}, {1}: Trade Plan deleted as there is no existing position or open order!", sSymbol, sExchange), CLogUtils.enuLogFrequency.Infinite)
                CLogUtils.LogIt(String.Format("The current open positions are:"), CLogUtils.enuLogFrequency.Infinite)
                For Each oPosition In moClient.OpenPositionCollection.Positions
                    CLogUtils.LogIt(String.Format("'{0}','{1}','{2}','{3}',{4}", _
                    oPosition.AccountName, oPosition.Symbol, oPosition.Country, oPosition.Exchange, oPosition.SymbolType), _
                    CLogUtils.enuLogFrequency.Infinite)
                Next oPosition
                CLogUtils.LogIt(String.Format("The current open orders are:"), CLogUtils.enuLogFrequency.Infinite)
                For Each oOrder In moClient.OpenOrderCollection.Orders
                    CLogUtils.LogIt(String.Format("'{0}','{1}','{2}','{3}',{4}", _
                    oOrder.AccountName, oOrder.Symbol, oOrder.Country, oOrder.Exchange, oOrder.SymbolType), _
                    CLogUtils.enuLogFrequency.Infinite)
                Next oOrder
                CLogUtils.LogIt(String.Format("------------------------------------"), CLogUtils.enuLogFrequency.Infinite)

                ' After Delete the current record is no longer valid, so the MoveNext that follows
                ' is required to continue.
                rsTradePlans.Delete()
            End If
            rsTradePlans.MoveNext()
        Loop
        rsTradePlans.Close()

        ' Inactive rows for this brokerage are removed only after all active rows have been
        ' processed.
        sqlTradePlans = "Delete From [TradePlans] Where [Brokerage] = '" & SQLFixup(moClient.Name) & "' AND " & _
                        "      [Active] = False"
        moBrokerageDB.Execute(sqlTradePlans)
        'Force the entire cache to update in order to give all plans their initial
        moAnalyzeManager.Notify(Me)

        'Get the trade plans to resynch with live actions...
        SynchTradePlans()

        goProcess.ProcessMajor = ""
    End Sub

End Class
