Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70
Imports VTBrokerageUtility70
Imports VTBrokerageUI70

''' <summary>
''' The broker manager: the broker clients, the brokerage settings (the brokerage database), the
''' data the brokerage reads (the data manager over the program's signal watch) and the broker
''' window with its accounts/orders and positions lists. The core makes it at start
''' (goGlobals.goBrokerManager). It holds the Elite Broker client (016 CEliteClient, made by name,
''' since that part builds on the trade plans, which build on the core); the members not joined yet
''' log so.
''' </summary>
Public Class CBrokerManager
    Implements IBrokerManager

    ''' <summary>
    ''' The name under which the client is stored in moClients and read from the settings by
    ''' GetBrokerInfo. The collection compares names ignoring case.
    ''' </summary>
    Private Const ELITE_BROKER As String = "Elite Broker"
    ''' <summary>
    ''' Given to CreateObject, so the client type is found by name at run time and needs no
    ''' reference at build time.
    ''' </summary>
    Private Const ELITE_CLIENT_PROGID As String = "VTDalrizaBroker70.CEliteClient"

    ''' <summary>
    ''' The member names that NotJoined has already logged, so each one is logged once per manager.
    ''' </summary>
    Private ReadOnly mcolNotJoined As New Generic.HashSet(Of String)
    ''' <summary>
    ''' ReadOnly: Shutdown empties the collection, but the same object stays behind BrokerClients.
    ''' </summary>
    Private ReadOnly moClients As New CBrokerClientCollection
    ''' <summary>
    ''' Nothing until Initialize and again after Shutdown. BrokerList, EditSettings,
    ''' SetDefaultBroker, DefaultBroker and ConnectToElite all read it.
    ''' </summary>
    Private moSettings As CBrokerSettings
    Private moDataManager As CDataManager
    Private moAnalyzeManager As CAnalyzeManager
    ''' <summary>
    ''' Made on first use by ShowWindow and made again if it has been disposed.
    ''' </summary>
    Private mfrmBrokerManager As frmBrokerManager
    ''' <summary>
    ''' Nothing when the broker notify object does not implement IOTUtility.
    ''' </summary>
    Private moOTUtility As IOTUtility

    ''' <summary>
    ''' Friend, so code outside this assembly gets instances through Create.
    ''' </summary>
    Friend Sub New()
    End Sub

    ''' <summary>
    ''' Makes a broker manager; the core hands it its signal watch through Initialize.
    ''' </summary>
    Public Shared Function Create() As CBrokerManager
        ' Nothing is set up here. Initialize must run before any member that uses the settings,
        ' clients or managers.
        Return New CBrokerManager
    End Function

    Private Sub NotJoined(ByVal sMember As String)
        SyncLock mcolNotJoined
            ' HashSet.Add returns False for a name already present, so a repeated name exits here.
            ' The lock guards only the set; the log call runs outside it.
            If Not mcolNotJoined.Add(sMember) Then Exit Sub
        End SyncLock
        modOTError.Log("CBrokerManager.{0}: not joined yet", sMember)
    End Sub

#Region " Joined "

    ''' <summary>
    ''' Opens the brokerage settings, makes the data and analysis managers over the program's signal watch and
    ''' the Elite Broker client over them and the program's utility (the OT notify objects are it).
    ''' </summary>
    Public Sub Initialize(ByVal oSignalWatch As IOTSignalWatch, ByVal oDPManager As IOTDPMgr, ByVal oOTAlertNotify As IAlertNotify, ByVal oOTFulcrumNotify As IFulcrumNotify, ByVal oOTOrderNotify As IOrderEventsNotify, ByVal oOTPositionNotify As IPositionEventsNotify, ByVal oOTOrderNotificationNotify As IOrderNotificationEventsNotify, ByVal oOTBrokerNotify As IBrokerEventsNotify, ByVal nCustNum As Integer) Implements IBrokerManager.Initialize
        Dim sNativeInfo As String = String.Empty
        Try
            ' Settings, the data manager and the analysis manager are built first, because the
            ' client's Initialize receives the two managers.
            moSettings = New CBrokerSettings
            moDataManager = New CDataManager(oSignalWatch, oDPManager)
            moAnalyzeManager = New CAnalyzeManager(oSignalWatch)
            ' TryCast gives Nothing rather than throwing when the object lacks IOTUtility.
            moOTUtility = TryCast(oOTBrokerNotify, IOTUtility)

            ' Late bound under Option Strict Off. If the ProgID cannot be created, this throws,
            ' the client is never added, and the managers made above stay in place.
            Dim oEliteClient As Object = CreateObject(ELITE_CLIENT_PROGID)
            oEliteClient.Initialize(moOTUtility, moDataManager, moAnalyzeManager)
            ' The Object is converted implicitly to IBrokerClient. An object without that
            ' interface throws here and is not added.
            moClients.AddClient(ELITE_BROKER, oEliteClient)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Function BrokerList(ByRef asBrokers() As String) As Integer Implements IBrokerManager.BrokerList
        ' Returns whatever GetNames returns, with the names filled into asBrokers.
        Return moSettings.GetNames(asBrokers)
    End Function

    Public Function EditSettings() As Boolean Implements IBrokerManager.EditSettings
        ' The two SortedList arguments are passed new and empty.
        Return moSettings.EditSettings(moClients, New SortedList, New SortedList)
    End Function

    Public Function SetDefaultBroker(ByVal sBroker As String, ByRef sError As String) As Boolean Implements IBrokerManager.SetDefaultBroker
        ' The result is always True, and sError is left untouched.
        moSettings.SetDefaultBroker(sBroker)
        Return True
    End Function

    Public ReadOnly Property DefaultBroker() As IBrokerClient Implements IBrokerManager.DefaultBroker
        Get
            Dim sBroker As String = moSettings.GetDefaultBroker()
            ' A name with no client, including a Nothing name (which ContainsClient treats as
            ' empty), gives Nothing. The check also keeps the indexer from throwing.
            If moClients.ContainsClient(sBroker) Then Return moClients(sBroker)
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property BrokerClients() As IBrokerClientCollection Implements IBrokerManager.BrokerClients
        Get
            Return moClients
        End Get
    End Property

    Public ReadOnly Property DataManager() As IDataManager Implements IBrokerManager.DataManager
        Get
            Return moDataManager
        End Get
    End Property

    Public ReadOnly Property EliteConnected() As Boolean Implements IBrokerManager.EliteConnected
        Get
            ' AndAlso keeps the indexer from running for a missing name, where it would throw
            ' KeyNotFoundException.
            Return moClients.ContainsClient(ELITE_BROKER) AndAlso moClients(ELITE_BROKER).Connected
        End Get
    End Property

    ''' <summary>
    ''' Connects the Elite Broker client with its settings (its Brokers row, when there is one);
    ''' whether it is connected. Why it could not connect goes to the log.
    ''' </summary>
    Public Function ConnectToElite() As Boolean Implements IBrokerManager.ConnectToElite
        Dim sNativeInfo As String = String.Empty
        Try
            ' No client gives False. An existing connection gives True without connecting again.
            If Not moClients.ContainsClient(ELITE_BROKER) Then Return False
            If EliteConnected Then Return True

            Dim sUserID As String = String.Empty, sPassword As String = String.Empty, sHost As String = String.Empty
            Dim sForexSpotCode As String = String.Empty, sForexContributor As String = String.Empty, sError As String = String.Empty
            Dim nPort, nClientID, nTimeout As Integer
            Dim fMaxLeverage As Single = 1

            moSettings.GetBrokerInfo(ELITE_BROKER, sUserID, sPassword, sHost, nPort, nClientID, nTimeout, fMaxLeverage, sForexSpotCode, sForexContributor)
            ' A successful Connect returns True. On failure, the broker name and sError are logged
            ' in the form "name: error", and the method falls through to False.
            If moClients(ELITE_BROKER).Connect(sUserID, sPassword, ELITE_BROKER, sHost, nPort, nClientID, nTimeout, fMaxLeverage, sForexSpotCode, sForexContributor, sError) Then Return True
            modOTError.Log("{0}: {1}", ELITE_BROKER, sError)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        ' Reached after a failed connect and after a caught exception.
        Return False
    End Function

    Public ReadOnly Property OTUtility() As IOTUtility Implements IBrokerManager.OTUtility
        Get
            Return moOTUtility
        End Get
    End Property

    Public ReadOnly Property BrokerageDB() As Object Implements IBrokerManager.BrokerageDB
        Get
            ' Returns the path of the brokerage database, not an open connection.
            Return CDBUtils.BrokerageDBPath
        End Get
    End Property

    ''' <summary>
    ''' The broker window on its accounts and orders tab.
    ''' </summary>
    Public Sub ShowAccountInfo() Implements IBrokerManager.ShowAccountInfo
        ShowWindow(False)
    End Sub

    Public Sub ShowOrderInfo() Implements IBrokerManager.ShowOrderInfo
        ' Same call as ShowAccountInfo, so orders appear on the accounts and orders tab.
        ShowWindow(False)
    End Sub

    ''' <summary>
    ''' The broker window on its positions tab.
    ''' </summary>
    Public Sub ShowPositionInfo() Implements IBrokerManager.ShowPositionInfo
        ShowWindow(True)
    End Sub

    ''' <summary>
    ''' Shows the broker window on its positions tab or its accounts and orders tab: that of the
    ''' default broker when it is connected, else that of the Elite client (connected first); with
    ''' neither, the window of no broker, made at the first use.
    ''' </summary>
    Private Sub ShowWindow(ByVal bPositions As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oClient As IBrokerClient = DefaultBroker
            ' Falls back to ConnectToElite, which may open a connection as a side effect. If that
            ' connect fails, oClient becomes Nothing.
            If oClient Is Nothing OrElse Not oClient.Connected Then oClient = If(ConnectToElite(), moClients(ELITE_BROKER), Nothing)
            If Not oClient Is Nothing Then
                ' A connected client shows its own window, and this manager's form is left alone.
                If bPositions Then oClient.ShowPositionInfo() Else oClient.ShowAccountInfo()
                Exit Sub
            End If

            ' The form is built once and rebuilt only after disposal. It then keeps the account
            ' collection it was given at that first build.
            If mfrmBrokerManager Is Nothing OrElse mfrmBrokerManager.IsDisposed Then
                mfrmBrokerManager = New frmBrokerManager
                Dim oBroker As IBrokerClient = DefaultBroker
                ' Reaching this point means no client could be shown, so DefaultBroker is read
                ' again and may be Nothing. The form then gets a Nothing account collection.
                mfrmBrokerManager.Initialize(If(oBroker Is Nothing, Nothing, oBroker.AccountCollection), False, False, 0)
            End If
            If bPositions Then mfrmBrokerManager.ShowPositionInfo() Else mfrmBrokerManager.ShowAccountInfo()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Whether a broker window (this one's or a client's) is open.
    ''' </summary>
    Public ReadOnly Property WindowVisible() As Boolean
        Get
            ' Counts every open frmBrokerManager in the application, whether this manager's or a
            ' client's, and is True when any of them is visible.
            Return System.Windows.Forms.Application.OpenForms.OfType(Of frmBrokerManager).Any(Function(f) f.Visible)
        End Get
    End Property

    Public Sub HideWindow()
        ' Hides the form without disposing it, so ShowWindow can reuse it. Each client's
        ' CloseManagers is called as well.
        If Not mfrmBrokerManager Is Nothing AndAlso Not mfrmBrokerManager.IsDisposed Then mfrmBrokerManager.Hide()
        For Each oClient As IBrokerClient In moClients.Clients
            oClient.CloseManagers()
        Next oClient
    End Sub

    ''' <summary>
    ''' Closes the broker window and disconnects and ends the broker clients.
    ''' </summary>
    Public Sub Shutdown() Implements IBrokerManager.Shutdown, IDisposable.Dispose
        ' The form is shut down first, then each client is disconnected before it is disposed, and
        ' only then is the collection emptied.
        If Not mfrmBrokerManager Is Nothing AndAlso Not mfrmBrokerManager.IsDisposed Then mfrmBrokerManager.Shutdown()
        For Each oClient As IBrokerClient In moClients.Clients
            oClient.Disconnect()
            oClient.Dispose()
        Next oClient
        moClients.ClearClients()
        ' moSettings is Nothing afterwards, so the settings members need a new Initialize before
        ' use.
        If Not moSettings Is Nothing Then moSettings.Dispose()
        moSettings = Nothing
        ' Disposing the analysis manager unsubscribes every object that was still subscribed.
        If Not moAnalyzeManager Is Nothing Then moAnalyzeManager.Dispose()
    End Sub

    ''' <summary>
    ''' The broker clients' trade plans draw on a chart (chevrons beside its price scale, stops,
    ''' option curves) and take its mouse on them; each client with a trade plan manager is asked
    ''' in turn, and without clients there is nothing to draw.
    ''' </summary>
    Private Function TradePlanManagers() As Generic.List(Of ITradePlanManager)
        ' A fresh list on every call. Clients whose TradePlanManager is Nothing are skipped, so
        ' with no clients every loop below does nothing.
        Dim colManagers As New Generic.List(Of ITradePlanManager)

        For Each oClient As IBrokerClient In moClients.Clients
            If Not oClient Is Nothing AndAlso Not oClient.TradePlanManager Is Nothing Then colManagers.Add(oClient.TradePlanManager)
        Next
        Return colManagers
    End Function

    Public Sub DrawBuffers(ByVal sChartID As String) Implements IBrokerManager.DrawBuffers
        Dim sNativeInfo As String = String.Empty
        Try
            ' An exception from one manager ends the loop, so the managers after it are not called
            ' for this chart.
            For Each oManager As ITradePlanManager In TradePlanManagers()
                oManager.DrawBuffers(sChartID)
            Next
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String) Implements IBrokerManager.DrawIntoBuffers
        Dim sNativeInfo As String = String.Empty
        Try
            For Each oManager As ITradePlanManager In TradePlanManagers()
                oManager.DrawIntoBuffers(oDP, oPlot, sChartID)
            Next
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Sub DestroyPlot(ByVal sChartID As String) Implements IBrokerManager.DestroyPlot
        Dim sNativeInfo As String = String.Empty
        Try
            For Each oManager As ITradePlanManager In TradePlanManagers()
                oManager.DestroyPlot(sChartID)
            Next
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The mouse goes to the chart's trade plan plot (ITradePlanManager.GraphObject) of each
    ''' manager until one takes it.
    ''' </summary>
    Public Function MouseMove(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean Implements IBrokerManager.MouseMove
        ' Plots are asked in the order of the collection's values. The first one that returns True
        ' ends the search with True.
        For Each oPlot As CGraphBase In TradePlanPlots(sChartID)
            If oPlot.MouseMove(nButton, Shift, fX, fY, fOri_X, fOri_Y, fWidth, fHeight) Then Return True
        Next
        Return False
    End Function

    Public Function MouseDown(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean Implements IBrokerManager.MouseDown
        For Each oPlot As CGraphBase In TradePlanPlots(sChartID)
            If oPlot.MouseDown(nButton, Shift, fX, fY, fOri_X, fOri_Y, fWidth, fHeight) Then Return True
        Next
        Return False
    End Function

    Public Function MouseUp(ByVal Button As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean Implements IBrokerManager.MouseUp
        For Each oPlot As CGraphBase In TradePlanPlots(sChartID)
            If oPlot.MouseUp(Button, Shift, fX, fY, fOri_X, fOri_Y, fWidth, fHeight) Then Return True
        Next
        Return False
    End Function

    Private Function TradePlanPlots(ByVal sChartID As String) As Generic.List(Of CGraphBase)
        Dim colPlots As New Generic.List(Of CGraphBase)

        For Each oManager As ITradePlanManager In TradePlanManagers()
            ' Charts for which a manager has no plot are left out, so the mouse handlers never
            ' call a Nothing plot.
            If Not oManager.GraphObject(sChartID) Is Nothing Then colPlots.Add(oManager.GraphObject(sChartID))
        Next
        Return colPlots
    End Function

    ''' <summary>
    ''' The widest strip the managers' chevrons need on the chart.
    ''' </summary>
    Public Function ChevronAreaWidth(ByVal sChartID As String, ByVal oPicture As IOTPicture, ByVal oDP As CNSDPBase) As Integer Implements IBrokerManager.ChevronAreaWidth
        Dim sNativeInfo As String = String.Empty
        ' Starts at 0 and keeps the largest width. Widths 12 and 30 give 30, no managers give 0,
        ' and after an exception the maximum found so far is returned.
        Dim nWidth As Integer
        Try
            For Each oManager As ITradePlanManager In TradePlanManagers()
                nWidth = Math.Max(nWidth, oManager.ChevronAreaWidth(sChartID, oPicture, oDP))
            Next
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return nWidth
    End Function

    Public ReadOnly Property AnalyzeManager() As IAnalyzeManager Implements IBrokerManager.AnalyzeManager
        Get
            Return moAnalyzeManager
        End Get
    End Property

    ''' <summary>
    ''' The broker the reports are of: the default broker client when it is connected, else the
    ''' connected Elite client; Nothing with neither.
    ''' </summary>
    Public ReadOnly Property ReportBroker() As IBrokerClient
        Get
            Dim oBroker As IBrokerClient = DefaultBroker
            ' A default client that is connected wins. A missing or disconnected default gives way
            ' to a connected ELITE_BROKER client.
            If (oBroker Is Nothing OrElse Not oBroker.Connected) AndAlso EliteConnected Then oBroker = moClients(ELITE_BROKER)
            ' Covers the case where neither client is connected: the result is Nothing rather than
            ' a disconnected client.
            Return If(oBroker Is Nothing OrElse Not oBroker.Connected, Nothing, oBroker)
        End Get
    End Property

    ''' <summary>
    ''' The brokerage reports of the ReportBroker through the reporting engine: its accounts
    ''' (enuPortfolioAccountSummary), or an account's positions closed between the two
    ''' dates (enuPortfolioClosedPositions), shown in the report window. Other report types, or no
    ''' connected client, give False. The program has no printer, so bPrint shows the report too.
    ''' </summary>
    Public Function GenerateReport(ByVal oDPMgr As IOTDPMgr, ByVal nReportType As enuReportTypes, ByVal sAccountName As String, ByVal dBeginDate As Date, ByVal dEndDate As Date, ByVal bShortTerm As Boolean, ByVal bPrint As Boolean) As Boolean Implements IBrokerManager.GenerateReport
        Dim sNativeInfo As String = String.Empty
        Dim oBroker As IBrokerClient
        Dim oReport As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' One table, named Report, whose columns depend on the report type. It becomes the
        ' report's data source.
        Dim dtRows As New DataTable("Report")
        Dim colSortFields As New SortedList
        Dim sTitle As String

        Try
            oBroker = ReportBroker
            ' Without a connected broker, no report is built and the result is False.
            If oBroker Is Nothing Then Return False
            Select Case nReportType
                Case enuReportTypes.enuPortfolioAccountSummary
                    sTitle = TL("Accounts of %1", oBroker.Broker)
                    oReport = New VTReportingEngine70.CReportBrokerageAccounts
                    For Each sColumn As String In {"AccountName", "CurrentCash", "CurrentEquity", "CurrentBP", "Margin"}
                        ' AccountName holds text and the other four columns hold Double. Rows are
                        ' added in this same column order.
                        dtRows.Columns.Add(sColumn, If(sColumn = "AccountName", GetType(String), GetType(Double)))
                    Next
                    For Each oAccount As IAccount In oBroker.AccountCollection.Accounts
                        dtRows.Rows.Add(oAccount.AccountName, oAccount.CurrentCash, oAccount.CurrentEquity, oAccount.CurrentBP, oAccount.Margin)
                    Next
                    ' Sort fields are keyed by their position, so 0 is sorted first.
                    colSortFields.Add(0, "AccountName")
                Case enuReportTypes.enuPortfolioClosedPositions
                    sTitle = TL("Closed positions of %1", sAccountName)
                    oReport = New VTReportingEngine70.CReportBrokerageClosedPositions
                    dtRows.Columns.Add("Symbol", GetType(String))
                    dtRows.Columns.Add("EntryDate", GetType(Date))
                    dtRows.Columns.Add("ExitDate", GetType(Date))
                    dtRows.Columns.Add("EntryPrice", GetType(Double))
                    dtRows.Columns.Add("ExitPrice", GetType(Double))
                    dtRows.Columns.Add("RealizedPL", GetType(Double))
                    For Each oManager As IPositionManager In oBroker.HistPositionCollection.PositionsByAccount(sAccountName)
                        For Each oPosition As IPosition In oManager.Positions
                            ' Only the date parts are compared, and both ends are inclusive. A
                            ' position that exits late on the end day is therefore still listed.
                            If oPosition.ExitDate.Date >= dBeginDate.Date AndAlso oPosition.ExitDate.Date <= dEndDate.Date Then
                                dtRows.Rows.Add(oPosition.Symbol, oPosition.EntryDate, oPosition.ExitDate, oPosition.EntryPrice, oPosition.ExitPrice, oPosition.RealizedPL)
                            End If
                        Next
                    Next
                    ' These parameters belong to the closed positions report only. REPORT_TITLE
                    ' and Broker are set below for both report types.
                    oReport.SetParameterValue("Account_Name", sAccountName)
                    oReport.SetParameterValue("Begin_Date", dBeginDate)
                    oReport.SetParameterValue("End_Date", dEndDate)
                    colSortFields.Add(0, "ExitDate")
                    colSortFields.Add(1, "Symbol")
                Case Else
                    ' Any other report type returns before a report object is made.
                    Return False
            End Select
            ' The data source and parameters are set before Refresh, and ShowReport runs last with
            ' the sort fields built above.
            oReport.SetDataSource(dtRows)
            oReport.SetParameterValue("REPORT_TITLE", sTitle)
            oReport.SetParameterValue("Broker", oBroker.Broker)
            oReport.Refresh()
            Call New VTReportingEngine70.CReportingEngineLib().ShowReport(nReportType, oReport, sTitle, colSortFields)
            Return True
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

#End Region

#Region " Not joined yet "

    Public Sub EditEliteTraderSettings() Implements IBrokerManager.EditEliteTraderSettings
        ' Like every member in this region, it logs its name once and does nothing else.
        NotJoined("EditEliteTraderSettings")
    End Sub

    Public Sub SynchOpenPositions() Implements IBrokerManager.SynchOpenPositions
        NotJoined("SynchOpenPositions")
    End Sub

    Public Sub ReInitSecurity() Implements IBrokerManager.ReInitSecurity
        NotJoined("ReInitSecurity")
    End Sub

    Public Sub ImportPortfolio(ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String) Implements IBrokerManager.ImportPortfolio
        NotJoined("ImportPortfolio")
    End Sub

    Public Sub UpdatePortfolio() Implements IBrokerManager.UpdatePortfolio
        NotJoined("UpdatePortfolio")
    End Sub

    Public Sub ShowNotifications() Implements IBrokerManager.ShowNotifications
        NotJoined("ShowNotifications")
    End Sub

    Public Function GetSimulationAccounts(ByRef asAccountNames() As String) As Integer Implements IBrokerManager.GetSimulationAccounts
        NotJoined("GetSimulationAccounts")
        ' Nothing returned as an Integer is 0, and asAccountNames is left as it was passed.
        Return Nothing
    End Function

    Public Function GetSimulationOrdersFromPortfolio(ByVal sAccountName As String, ByRef aoOrders() As CEquityOrder) As Integer Implements IBrokerManager.GetSimulationOrdersFromPortfolio
        NotJoined("GetSimulationOrdersFromPortfolio")
        ' Returns 0, and aoOrders is left as it was passed.
        Return Nothing
    End Function

    Public ReadOnly Property GlobalTradePlanManager() As ITradePlanManager Implements IBrokerManager.GlobalTradePlanManager
        Get
            NotJoined("GlobalTradePlanManager")
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property GlobalFulcrumManager() As IFulcrumManager Implements IBrokerManager.GlobalFulcrumManager
        Get
            NotJoined("GlobalFulcrumManager")
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property TradePlanManager() As ITradePlanManager Implements IBrokerManager.TradePlanManager
        Get
            NotJoined("TradePlanManager")
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property AlertManager() As IAlertManager Implements IBrokerManager.AlertManager
        Get
            NotJoined("AlertManager")
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property GameControl() As IGameControl Implements IBrokerManager.GameControl
        Get
            NotJoined("GameControl")
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property LabControl() As ILabControl Implements IBrokerManager.LabControl
        Get
            NotJoined("LabControl")
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property PortfolioDateUpdated() As Date Implements IBrokerManager.PortfolioDateUpdated
        Get
            NotJoined("PortfolioDateUpdated")
            ' Nothing returned as a Date is Date.MinValue.
            Return Nothing
        End Get
    End Property
#End Region

End Class

''' <summary>
''' The broker clients by broker name.
''' </summary>
Public Class CBrokerClientCollection
    Implements IBrokerClientCollection

    ''' <summary>
    ''' Names are compared ordinally, ignoring case, so "ABC" and "abc" are the same client.
    ''' </summary>
    Private ReadOnly mcolClients As New Generic.Dictionary(Of String, IBrokerClient)(StringComparer.OrdinalIgnoreCase)

    Public Sub ClearClients() Implements IBrokerClientCollection.ClearClients
        mcolClients.Clear()
    End Sub

    Public Sub RemoveClient(ByVal sBrokerName As String) Implements IBrokerClientCollection.RemoveClient
        mcolClients.Remove(sBrokerName)
    End Sub

    Public Function ContainsClient(ByVal sBrokerName As String) As Boolean Implements IBrokerClientCollection.ContainsClient
        ' A Nothing name is looked up as an empty string, because Dictionary keys cannot be null.
        Return mcolClients.ContainsKey(If(sBrokerName, String.Empty))
    End Function

    Public Sub AddClient(ByVal sBrokerName As String, ByVal oBrokerClient As IBrokerClient) Implements IBrokerClientCollection.AddClient
        ' Assigning through the indexer replaces any client already under that name instead of
        ' throwing as Add would.
        mcolClients(sBrokerName) = oBrokerClient
    End Sub

    Default Public Property Client(ByVal sBrokerName As String) As IBrokerClient Implements IBrokerClientCollection.Client
        Get
            ' A missing name throws KeyNotFoundException, which is why callers test ContainsClient
            ' first.
            Return mcolClients(sBrokerName)
        End Get
        Set(ByVal Value As IBrokerClient)
            mcolClients(sBrokerName) = Value
        End Set
    End Property

    Public ReadOnly Property Clients() As IBrokerClient() Implements IBrokerClientCollection.Clients
        Get
            ' Returns a copy of the values. Callers can therefore loop over it while the
            ' collection changes, as Shutdown does before ClearClients.
            Return New Generic.List(Of IBrokerClient)(mcolClients.Values).ToArray
        End Get
    End Property

    Public ReadOnly Property NumClients() As Integer Implements IBrokerClientCollection.NumClients
        Get
            Return mcolClients.Count
        End Get
    End Property

End Class
