' Connects the trading program to the Elite Broker server through CSWLiveEliteBrokerAPI and
' exposes it as an IBrokerClient. Accounts, open and historical orders and open and historical
' positions are kept in local collections, and user or program requests become server calls.
' Initialize must run before Connect. Connect reads the stored login, opens the server connection,
' fills the collections through the Get*Progress callbacks, and then advises the broker manager
' window and builds the trade plan manager. Server callbacks update the collections and then raise
' notifications through moNotifyManager. DisconnectInternal sets the collections to Nothing, and
' the callbacks return early when they find them Nothing.
#Region " Imports "

Option Strict On
Option Explicit On

Imports SWLiveBase.CBrokerUtility
Imports VTBase70
Imports VTBase70.modLocalize
Imports VTBase70.modMain
Imports VTBase70.modOTError
Imports VTBrokerageUI70
Imports VTBrokerageUtility70
Imports VTTradePlanEngine70
Imports VTUtility70

#End Region

Public Class CEliteClient
    Implements VTBase70.IBrokerClient, SWLiveBase.ISWLiveEliteBrokerAPIClient

#Region " Member Variables "

    ''' <summary>
    ''' Section and key under which the chosen default account name is kept in the brokerage
    ''' database's INI table. OnAccountChanged writes the value, and GetAccountsProgress reads it
    ''' back on the next connect.
    ''' </summary>
    Private Const INI_SECTION As String = "EliteBroker"
    Private Const INI_ITEM_DEFAULT_ACCOUNT As String = "DefaultAccount"

    ''' <summary>
    ''' Every server request and the Connected state go through this object. It is created in
    ''' Initialize with Me as its client, so the server's callbacks come back into the
    ''' ISWLiveEliteBrokerAPIClient members of this class.
    ''' </summary>
    Private moEliteBroker As CSWLiveEliteBrokerAPI
    Private mnCurrentMode As VTBase70.enuMode
    Private moBrokerageDB As dao.Database
    Private moDataManager As VTBase70.IDataManager
    Private moAnalyzeManager As VTBase70.IAnalyzeManager
    Private moOTUtility As VTBase70.IOTUtility
    ''' <summary>
    ''' Used only by being passed to the trade plan manager built at the end of a successful
    ''' Connect.
    ''' </summary>
    Private moSWLiveTradeServer As CSWLiveTradeServerAPI
    Private moTradePlanManager As VTBase70.ITradePlanManager
    ''' <summary>
    ''' Holds the subscriber lists for broker, account, order, position and notification events, all
    ''' keyed by the Broker string. It is created in the constructor, so Advise calls work even
    ''' before Connect.
    ''' </summary>
    Private moNotifyManager As VTBrokerageUtility70.CNotificationManager

    ''' <summary>
    ''' These six collections are created on each successful server connect and set to Nothing by
    ''' DisconnectInternal. A Nothing collection therefore means "not connected", and several
    ''' callbacks and properties test for it.
    ''' </summary>
    Private mcolAccounts As VTBase70.IAccountCollection
    Private mcolOpenPositions As VTBase70.IPositionCollection
    Private mcolHistPositions As VTBase70.IPositionHistCollection
    Private mcolOpenOrders As VTBase70.IOrderCollection
    Private mcolHistOrders As VTBase70.IOrderCollection
    Private mcolRoutes As VTBase70.IRouteCollection
    ''' <summary>
    ''' Declared WithEvents so its user actions reach the moNSManager_* handlers below. A new window
    ''' is created on every connect and shut down on disconnect.
    ''' </summary>
    Private WithEvents moNSManager As VTBrokerageUI70.frmBrokerManager
    ''' <summary>
    ''' Server callbacks are posted onto this window's thread by OperationInvoke. Once this is set
    ''' to Nothing, callbacks are dropped.
    ''' </summary>
    Private moThreadSynch As VTUtility70.frmThreadSynch
    ''' <summary>
    ''' Handles returned when Connect advises the manager window for account, order and position
    ''' events. DisconnectInternal uses them to unadvise.
    ''' </summary>
    Private msAccountHandle As String
    Private msOrderHandle As String
    Private msPositionHandle As String

    ''' <summary>
    ''' Copied from the Connect arguments. mnTimeout is in seconds and bounds how long CancelOrder
    ''' waits for a cancel to show up. mfMaxLeverage is reported through OrderSupport and
    ''' MaxLeverage.
    ''' </summary>
    Private msAccountName As String
    Private msUserID As String
    Private msPassword As String
    Private mnTimeout As Integer
    Private mfMaxLeverage As Single

    ''' <summary>
    ''' Last text the server reported through Err_. Failing methods copy it into their error
    ''' argument. It is never cleared, so it always holds the most recent server error, which may
    ''' come from an earlier call.
    ''' </summary>
    Private msLastError As String

#End Region

#Region " Initialization "

    ''' <summary>
    ''' The broker manager makes the client by name (CreateObject) and then hands it the program's
    ''' services through Initialize; the notification manager is there from the start, since Connect
    ''' and the Advise calls use it before anything else.
    ''' </summary>
    Public Sub New()
        moNotifyManager = New CNotificationManager
    End Sub

    ''' <summary>
    ''' Sets up what Connect reads: the program's utility, data and analysis managers, the window
    ''' that brings the server's callbacks onto this thread, the Elite Broker and trade servers and
    ''' the brokerage database the trade plans keep.
    ''' </summary>
    Public Sub Initialize(ByVal oOTUtility As VTBase70.IOTUtility, ByVal oDataManager As VTBase70.IDataManager, ByVal oAnalyzeManager As VTBase70.IAnalyzeManager)
        ' FilterNativeException fills this with native exception details, so the log entry can
        ' include them.
        Dim sNativeError As String = String.Empty

        Try
            moOTUtility = oOTUtility
            moDataManager = oDataManager
            moAnalyzeManager = oAnalyzeManager

            ' The thread-sync window must exist before the API object is created, because server
            ' callbacks are posted to it through OperationInvoke.
            moThreadSynch = New VTUtility70.frmThreadSynch
            ' Reading the handle makes the window, which BeginInvoke needs.
            Dim hWnd As IntPtr = moThreadSynch.Handle

            ' Passing Me makes this class the API's callback target. Connected, Err_, the Progress
            ' callbacks and the Updated/Removed callbacks all arrive here.
            moEliteBroker = New CSWLiveEliteBrokerAPI(Me, moOTUtility, moDataManager)
            moSWLiveTradeServer = New CSWLiveTradeServerAPI
            ' Opened once for the client's lifetime. It is handed to every trade plan manager that
            ' Connect builds.
            moBrokerageDB = New dao.DBEngine().OpenDatabase(CDBUtils.BrokerageDBPath)

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeError)
            ' Exceptions the filter accepts are logged rather than rethrown. Any fields after the
            ' failing step stay Nothing.
            LogError(exc, Err.Number, Err.Description, exc.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeError, False)
        End Try
    End Sub

#End Region

#Region " IBrokerClient Methods "

    ''' <summary>
    ''' Disconnects and disposes the API object and drops the shared services. Unlike Disconnect, it
    ''' raises no beDisconnect and does not unadvise the manager window. Clearing moThreadSynch
    ''' makes OperationInvoke ignore any late callbacks.
    ''' </summary>
    Private Sub IDisposable_Dispose() Implements System.IDisposable.Dispose
        If Not moEliteBroker Is Nothing Then
            moEliteBroker.Disconnect()
            moEliteBroker.Dispose()
        End If

        moBrokerageDB = Nothing
        moOTUtility = Nothing
        moNotifyManager = Nothing
        moDataManager = Nothing
        moAnalyzeManager = Nothing
        moThreadSynch = Nothing

        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Only the account name, timeout and maximum leverage are kept from the arguments. The host,
    ''' port, client ID and forex arguments are not read, because the server address comes from
    ''' settings. On failure, sError gets a message and the method returns False.
    ''' </summary>
    Private Function IBrokerClient_Connect(ByVal sUserID As String, ByVal sPassword As String, ByVal sAccountName As String, ByVal sHost As String, ByVal nPort As Integer, ByVal nClientID As Integer, ByVal nTimeout As Integer, ByVal fMaxLeverage As Single, ByVal sForexSpotCode As String, ByVal sForexContributor As String, ByRef sError As String) As Boolean Implements VTBase70.IBrokerClient.Connect
        Dim oRoute As VTBase70.IRoute
        Dim oActiveWindow As VTBase70.IWindowInfo
        Dim bReturn As Boolean

        Dim sIniPath As String
        Dim sTradeServerAddress As String
        Dim oIni As VTUtility70.CIni

        'disconnect if we are already connected.
        Call DisconnectInternal()

        ' The user ID and password come from the stored registration values, filled in through the
        ' ByRef arguments, not from the sUserID and sPassword parameters.
        CDBUtils.GetNSLogin(msUserID, msPassword)

        If msUserID.Length <= 0 OrElse msPassword.Length <= 0 Then
            sError = TL("You must enter your Dalriza ID and Password in Help-->Registration before connecting.")
            Return False
        End If

        msAccountName = sAccountName
        mnTimeout = nTimeout
        mfMaxLeverage = fMaxLeverage

        bReturn = False

        ' A non-empty "Debug" value in the EliteBrokerServer section of the program database's INI
        ' table overrides the server address. Otherwise the BrokerServerAddress entry of the web
        ' INI file under the application path is used.
        oIni = New CIni(CDBUtils.OTDBPath, CDBUtils.INITableName)
        sIniPath = oIni.LoadData("EliteBrokerServer", "Debug", "")
        ' The INI helper is disposed as soon as the one value is read.
        oIni.Dispose()

        If sIniPath.Length > 0 Then
            sTradeServerAddress = sIniPath
        Else
            sTradeServerAddress = CIni.LoadStringFromIni(modAppUtils.AppPath + CDBUtils.WebINIPath, "EliteTrader", "BrokerServerAddress", "")
        End If

        Call Log(String.Format("Elite Broker connecting to: {0}", sTradeServerAddress))

        ' All six collections and the manager window must exist before the Get* calls. The
        ' Progress callbacks add into these collections and return at once while moNSManager is
        ' Nothing. Without them the load would silently stay empty.
        If moEliteBroker.Connect(sTradeServerAddress, msUserID, msPassword) Then
            mcolAccounts = New CAccountCollection
            mcolOpenOrders = New COrderCollection
            mcolHistOrders = New COrderCollection
            mcolOpenPositions = New CPositionCollection
            mcolHistPositions = New CPositionHistCollection
            mcolRoutes = New CRouteCollection

            moNSManager = New frmBrokerManager
            ' Fetches the main window's details so its handle can be given to the manager window.
            moOTUtility.MainWindowDetails(oActiveWindow)
            moNSManager.Initialize(mcolAccounts, True, False, oActiveWindow.Handle)
            ' Clears the program's open-position values before the server's open positions are
            ' loaded. GetOpenPositionsProgress then sets them again one by one.
            moOTUtility.ResetOpenPositions()

            ' Load order matters: accounts, open positions, open orders, historical positions,
            ' historical orders. GetHistoricalPositionsProgress files each historical position
            ' under its own manager in mcolHistPositions. A failing step tears
            ' everything down through Disconnect, which raises beDisconnect, and returns the last
            ' server error; beConnect is not raised on these paths.
            If Not moEliteBroker.GetAccounts() Then
                ' On a failed step the previous server error becomes the returned message.
                ' Disconnect then drops everything loaded so far.
                sError = msLastError
                Call Disconnect()
                Return False
            End If

            If Not moEliteBroker.GetOpenPositions() Then
                sError = msLastError
                Call Disconnect()
                Return False
            End If

            If Not moEliteBroker.GetOpenOrders() Then
                sError = msLastError
                Call Disconnect()
                Return False
            End If

            If Not moEliteBroker.GetHistoricalPositions() Then
                sError = msLastError
                Call Disconnect()
                Return False
            End If

            If Not moEliteBroker.GetHistoricalOrders() Then
                sError = msLastError
                Call Disconnect()
                Return False
            End If

            ' A single route is registered. Its name becomes the default route that OnPlaceOrder
            ' reads back through mcolRoutes.DefaultRoute.
            oRoute = New CDalrizaRoute
            mcolRoutes.AddRoute(oRoute.Name, oRoute)

            'advise the broker manager window for account, order, and position events
            moNotifyManager.AdviseAccountEvents(Broker, moNSManager, msAccountHandle)
            moNotifyManager.AdviseOrderEvents(Broker, moNSManager, msOrderHandle)
            moNotifyManager.AdvisePositionEvents(Broker, moNSManager, msPositionHandle)

            ' The trade plan manager is built only after all loads succeed. It receives this
            ' client, the shared services, the trade server, the thread-sync window and the
            ' brokerage database.
            moTradePlanManager = New VTTradePlanEngine70.CTradePlanManager(Me, moDataManager, moAnalyzeManager, moOTUtility, moSWLiveTradeServer, moThreadSynch, moBrokerageDB)

            ' beConnect and beServerTimeAvailable below are raised with this flag. They are raised
            ' both on success and when the initial server connect fails.
            bReturn = True
        Else
            ' Only the server connect itself failed here. Nothing was created, so there is nothing
            ' to tear down.
            sError = msLastError
        End If

        Call moNotifyManager.NotifyBrokerEvent(Broker, Name, CNotificationManager.enuBrokerEvent.beConnect, bReturn)

        Call moNotifyManager.NotifyBrokerEvent(Broker, Name, CNotificationManager.enuBrokerEvent.beServerTimeAvailable, bReturn)

        Return bReturn
    End Function

    ''' <summary>
    ''' Always returns True. Name is a constant, so beDisconnect is raised every time, after the
    ''' internal teardown.
    ''' </summary>
    Private Function Disconnect() As Boolean Implements VTBase70.IBrokerClient.Disconnect
        Call DisconnectInternal()

        If Not Name Is Nothing Then
            Call moNotifyManager.NotifyBrokerEvent(Broker, Name, CNotificationManager.enuBrokerEvent.beDisconnect, True)
        End If

        Return True
    End Function

    ''' <summary>
    ''' The window is only hidden here. Shutting it down is left to DisconnectInternal.
    ''' </summary>
    Private Sub IBrokerClient_CloseManagers() Implements VTBase70.IBrokerClient.CloseManagers
        If Not moNSManager Is Nothing Then
            Call moNSManager.Hide()
        End If
    End Sub

    ''' <summary>
    ''' These Show* methods do nothing while the server is disconnected. Otherwise they restore the
    ''' manager window from minimized, switch it to the requested view and bring it to the front.
    ''' </summary>
    Private Sub IBrokerClient_ShowAccountInfo() Implements VTBase70.IBrokerClient.ShowAccountInfo
        If Not moEliteBroker.Connected Then
            Exit Sub
        End If

        moNSManager.WindowState = System.Windows.Forms.FormWindowState.Normal
        Call moNSManager.ShowAccountInfo()
        Call moNSManager.BringToFront()
    End Sub

    Private Sub IBrokerClient_ShowPositionInfo() Implements VTBase70.IBrokerClient.ShowPositionInfo
        If Not moEliteBroker.Connected Then
            Exit Sub
        End If

        moNSManager.WindowState = System.Windows.Forms.FormWindowState.Normal
        Call moNSManager.ShowPositionInfo()
        Call moNSManager.BringToFront()
    End Sub

    Private Sub IBrokerClient_ShowOrderInfo() Implements VTBase70.IBrokerClient.ShowOrderInfo
        If Not moEliteBroker.Connected Then
            Exit Sub
        End If

        moNSManager.WindowState = System.Windows.Forms.FormWindowState.Normal
        Call moNSManager.ShowOrderInfo()
        Call moNSManager.BringToFront()
    End Sub

    Private Sub IBrokerClient_ShowNotifications() Implements VTBase70.IBrokerClient.ShowNotifications
        If Not moEliteBroker.Connected Then
            Exit Sub
        End If

        moNSManager.WindowState = System.Windows.Forms.FormWindowState.Normal
        Call moNSManager.ShowOrderInfo()
        Call moNSManager.BringToFront()
    End Sub

    Private Function IBrokerClient_EditSettings() As Boolean Implements VTBase70.IBrokerClient.EditSettings
    End Function

    ''' <summary>
    ''' Starts from the base support table and removes the Relative order type for index, option,
    ''' forex and stock symbols. Per-account limits are added only while connected. Each account's
    ''' equity is passed twice, alongside margin, buying power and the current value of its open
    ''' positions from AllPositionsValue.
    ''' </summary>
    Private Function IBrokerClient_OrderSupport() As VTBase70.IOrderSupport Implements VTBase70.IBrokerClient.OrderSupport
        Dim oOrderSupport As VTBase70.IOrderSupport
        Dim oAccount As VTBase70.IAccount

        oOrderSupport = COrderUtils.GetBaseOrderSupport

        oOrderSupport.RemoveOrderTypeSupport(enuSymbolType.enuSymbolTypeIndex, IOrder.enuOrderType.enuRelative)
        oOrderSupport.RemoveOrderTypeSupport(enuSymbolType.enuSymbolTypeOption, IOrder.enuOrderType.enuRelative)
        oOrderSupport.RemoveOrderTypeSupport(enuSymbolType.enuSymbolTypeForex, IOrder.enuOrderType.enuRelative)
        oOrderSupport.RemoveOrderTypeSupport(enuSymbolType.enuSymbolTypeOption, IOrder.enuOrderType.enuRelative)
        oOrderSupport.RemoveOrderTypeSupport(enuSymbolType.enuSymbolTypeStock, IOrder.enuOrderType.enuRelative)

        If Not mcolAccounts Is Nothing Then
            For Each oAccount In mcolAccounts.Accounts
                oOrderSupport.AddAccountSupport(oAccount.AccountName, oAccount.Margin, oAccount.CurrentEquity, oAccount.CurrentBP, oAccount.CurrentEquity, AllPositionsValue(oAccount.AccountName))
            Next oAccount
        End If
        ' The leverage cap is the value given to the last Connect, or zero if Connect never got
        ' past the login check.
        oOrderSupport.MaxLeverage = mfMaxLeverage

        Return oOrderSupport
    End Function

    ''' <summary>
    ''' Cancels one order and waits until it has left the open-order collection. In a Boolean
    ''' function, Return Nothing yields False, so a disconnected broker fails with the message set
    ''' here. The same holds for the other Return Nothing lines in this class.
    ''' </summary>
    Private Function CancelOrder(ByVal sOrderNumber As String, ByRef sError As String) As Boolean Implements VTBase70.IBrokerClient.CancelOrder
        Dim oOrder As VTBase70.IOrder
        Dim bReturn As Boolean

        If Not moEliteBroker.Connected Then
            sError = TL("Broker '%1' is not connected.", Broker)
            Return Nothing
        End If

        ' Only orders known locally can be cancelled. The number must match a key in
        ' mcolOpenOrders.
        If mcolOpenOrders.ContainsOrder(sOrderNumber) Then
            oOrder = mcolOpenOrders.Order(sOrderNumber).Clone
        Else
            sError = TL("The given order number does not exist to cancel: '%1'", sOrderNumber)
            Return False
        End If

        ' Order numbers are the server order IDs as text, set by OrderEliteToNS, so CLng turns
        ' them back into the server's numeric ID. A non-numeric number would throw here.
        bReturn = moEliteBroker.CancelOrder(CLng(oOrder.OrderNumber))

        If bReturn Then
            ' A True reply means only that the request was accepted. The wait succeeds once
            ' OrderUpdated has removed the order after a terminal event. Timeout is in seconds, so
            ' a Connect timeout of 30 allows up to 30 seconds.
            bReturn = WaitForOrderCancellation(oOrder.OrderNumber, TimeSpan.FromSeconds(Timeout))
            If Not bReturn Then
                sError = "Timeout waiting for order cancellation."
            End If
        Else
            sError = msLastError
        End If

        Return bReturn
    End Function

    ''' <summary>
    ''' Cancels each still-working order for one exact symbol, one by one through CancelOrder, so
    ''' each cancel waits for its confirmation. The first failure stops the loop and returns False,
    ''' with that failure's message in sError. No matching orders means True.
    ''' </summary>
    Private Function IBrokerClient_CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType, ByRef sError As String) As Boolean Implements VTBase70.IBrokerClient.CancelOrders
        Dim oOrder As VTBase70.IOrder
        Dim bReturn As Boolean

        If Not moEliteBroker.Connected Then
            sError = TL("Broker '%1' is not connected.", Broker)
            Return Nothing
        End If

        bReturn = True

        For Each oOrder In mcolOpenOrders.OrdersBySymbol(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
            ' Events at or below enuOrderLive count as still working. This depends on the order of
            ' enuOrderEvent, so reordering that enum changes which orders get cancelled.
            If oOrder.OrderEvent <= VTBase70.IOrder.enuOrderEvent.enuOrderLive Then
                bReturn = bReturn And CancelOrder(oOrder.OrderNumber, sError)

                If Not bReturn Then Return False
            End If
        Next oOrder

        Return bReturn
    End Function

    ''' <summary>
    ''' Same rule as the overload above, but matching on account, symbol and country only, so orders
    ''' on every exchange and symbol type of that symbol are included.
    ''' </summary>
    Private Function IBrokerClient_CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByRef sError As String) As Boolean Implements VTBase70.IBrokerClient.CancelOrders
        Dim oOrder As VTBase70.IOrder
        Dim bReturn As Boolean

        If Not moEliteBroker.Connected Then
            sError = TL("Broker '%1' is not connected.", Broker)
            Return Nothing
        End If

        bReturn = True

        For Each oOrder In mcolOpenOrders.OrdersBySymbol(sAccountName, sSymbol, sCountry)
            If oOrder.OrderEvent <= VTBase70.IOrder.enuOrderEvent.enuOrderLive Then
                bReturn = bReturn And CancelOrder(oOrder.OrderNumber, sError)

                If Not bReturn Then Return False
            End If
        Next oOrder

        Return bReturn
    End Function

    ''' <summary>
    ''' Matches orders by underlyer, not by symbol. ClosePosition calls this first so that no
    ''' working order on the underlyer is left alongside the closing market order.
    ''' </summary>
    Private Function CancelOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType, ByRef sError As String) As Boolean Implements VTBase70.IBrokerClient.CancelOrdersByUnderlyer
        Dim oOrder As VTBase70.IOrder
        Dim bReturn As Boolean

        If Not moEliteBroker.Connected Then
            sError = TL("Broker '%1' is not connected.", Broker)
            Return Nothing
        End If

        bReturn = True

        For Each oOrder In mcolOpenOrders.OrdersByUnderlyer(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
            If oOrder.OrderEvent <= VTBase70.IOrder.enuOrderEvent.enuOrderLive Then
                bReturn = bReturn And CancelOrder(oOrder.OrderNumber, sError)

                If Not bReturn Then Return False
            End If
        Next oOrder

        Return bReturn
    End Function

    ''' <summary>
    ''' Fails without a server call when the account is unknown or has no local open orders.
    ''' Otherwise one request cancels everything under the account number. Unlike CancelOrder, it
    ''' returns as soon as the server accepts and does not wait for the orders to leave the
    ''' collection.
    ''' </summary>
    Private Function CancelAllOrdersInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean Implements VTBase70.IBrokerClient.CancelAllOrdersInAccount
        Dim oAccount As VTBase70.IAccount
        Dim bReturn As Boolean

        If Not moEliteBroker.Connected Then
            sError = TL("Broker '%1' is not connected.", Broker)
            Return Nothing
        End If

        If mcolAccounts.ContainsAccount(sAccountName) Then
            If mcolOpenOrders.OrdersByAccount(sAccountName).Count > 0 Then
                oAccount = mcolAccounts.Account(sAccountName)
            Else
                sError = TL("The given account does not contain any open orders: '%1'.", sAccountName)
                Return False
            End If
        Else
            sError = TL("The given account to cancel orders under does not exist: '%1'.", sAccountName)
            Return False
        End If

        bReturn = moEliteBroker.CancelOrders(CLng(oAccount.AccountNumber))

        If Not bReturn Then
            sError = msLastError
        End If

        Return bReturn
    End Function

    ''' <summary>
    ''' Closes every position under one account and underlyer with a market day order on the default
    ''' route. bConfirmValues is not read. The first failing step stops the work and returns False
    ''' with its message.
    ''' </summary>
    Private Function ClosePosition(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType, ByVal bConfirmValues As Boolean, ByRef sError As String) As Boolean Implements VTBase70.IBrokerClient.ClosePosition
        Dim oOpenPosition As VTBase70.IPosition
        Dim sPlaceOrderToken As String
        Dim oOpenPositions As VTBase70.IPositionManager

        Dim bReturn As Boolean = True
        Dim tOrderDetails As IBrokerClient.TypePlaceOrderDetails

        Dim oOpenPositionManagers As VTBase70.IPositionManager

        If Not moEliteBroker.Connected Then
            sError = TL("Broker '%1' is not connected.", Broker)
            Return Nothing
        End If

        ' If any working order cannot be cancelled, nothing is closed.
        If Not CancelOrdersByUnderlyer(sAccountName, sSymbol, sCountry, sExchange, nSymbolType, sError) Then Return Nothing

        oOpenPositionManagers = mcolOpenPositions.Position(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)

        If Not oOpenPositionManagers Is Nothing Then
            ' The loop walks a clone, so removing zero-quantity positions from the real manager
            ' during the loop does not disturb the enumeration.
            oOpenPositions = oOpenPositionManagers.Clone
            For Each oOpenPosition In oOpenPositions.Positions
                ' A position with nothing left to close is dropped from the live manager and gets
                ' no order.
                If oOpenPosition.CloseableQuantity = 0 Then
                    Call oOpenPositionManagers.RemovePosition(oOpenPosition)
                    GoTo NextPosition
                End If

                With tOrderDetails
                    .sAccountName = sAccountName
                    .sSymbol = sSymbol
                    .nPeriodicity = oOpenPosition.Periodicity
                    .nCompression = oOpenPosition.Compression

                    ' The closing side is opposite the position. A closeable quantity of 200 gives
                    ' a sell of 200, and -200 gives a buy of 200. Prices are left at their
                    ' defaults, and PlaceOrder zeroes the stop price for market orders anyway.
                    If oOpenPosition.CloseableQuantity > 0 Then
                        .nOrderAction = VTBase70.IOrder.enuOrderAction.enuSell
                    Else
                        .nOrderAction = VTBase70.IOrder.enuOrderAction.enuBuy
                    End If

                    .nOrderType = VTBase70.IOrder.enuOrderType.enuMarket
                    .nOrderTIF = VTBase70.IOrder.enuTimeInForce.enuDay
                    .sOrderRoute = COrderUtils.DefaultRoute
                    .fQuantity = Math.Abs(oOpenPosition.CloseableQuantity)
                End With

                ' Use PlaceOrder
                bReturn = bReturn And PlaceOrder(tOrderDetails, sPlaceOrderToken)

                If Not bReturn Then
                    sError = sPlaceOrderToken
                    GoTo ProcError
                End If

NextPosition:
            Next oOpenPosition

            GoTo ProcExit
        Else
            ' No open-position manager matches the account and underlyer.
            sError = TL("The position for symbol '%1' under account '%2' could not be found.", sSymbol, sAccountName)

            bReturn = False
            GoTo ProcExit
        End If

ProcError:
ProcExit:
        Return bReturn
    End Function

    ''' <summary>
    ''' Calls ClosePosition for each position in each of the account's position managers. Each call
    ''' closes the whole underlyer. Unknown accounts return False with a message and no server call.
    ''' </summary>
    Private Function CloseAllPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean Implements VTBase70.IBrokerClient.CloseAllPositionsInAccount
        Dim oOpenPositions As VTBase70.IPositionManager
        Dim oOpenPosition As VTBase70.IPosition

        Dim bReturn As Boolean

        If Not mcolAccounts.ContainsAccount(sAccountName) Then
            sError = TL("The account does not exist: '%1'", sAccountName)
            Exit Function
        End If

        bReturn = True

        For Each oOpenPositions In mcolOpenPositions.PositionsByAccount(sAccountName)
            For Each oOpenPosition In oOpenPositions.Positions
                With oOpenPosition
                    ' Because And does not short-circuit, ClosePosition runs before the result is
                    ' combined. The check below then leaves the inner loop at the first failure.
                    bReturn = bReturn And ClosePosition(.AccountName, .Symbol, .Country, .Exchange, .SymbolType, False, sError)

                    If Not bReturn Then
                        Exit For
                    End If
                End With
            Next oOpenPosition
        Next oOpenPositions

        Return bReturn
    End Function

    ''' <summary>
    ''' Closes every underlyer holding a position with positive aggregate quantity, across all
    ''' accounts. AggregateQuantity is copied from CloseableQuantity in PositionEliteToNS. And does
    ''' not short-circuit, so every long position is tried even after a failure. The result is False
    ''' if any attempt failed, and sError holds the last message written.
    ''' </summary>
    Private Function IBrokerClient_CloseLongPositions(ByRef sError As String) As Boolean Implements VTBase70.IBrokerClient.CloseLongPositions
        Dim bReturn As Boolean = True

        Dim oOpenPositionManagers As VTBase70.IPositionManager

        Dim oOpenPosition As VTBase70.IPosition

        For Each oOpenPositionManagers In mcolOpenPositions.Positions

            For Each oOpenPosition In oOpenPositionManagers.Positions
                With oOpenPosition
                    If .AggregateQuantity > 0 Then
                        bReturn = bReturn And ClosePosition(.AccountName, .Symbol, .Country, .Exchange, .SymbolType, False, sError)
                    End If
                End With
            Next oOpenPosition

        Next oOpenPositionManagers

        Return bReturn
    End Function

    ''' <summary>
    ''' Mirror of CloseLongPositions for negative aggregate quantity. Every short position is tried,
    ''' and a single failure makes the result False.
    ''' </summary>
    Private Function IBrokerClient_CloseShortPositions(ByRef sError As String) As Boolean Implements VTBase70.IBrokerClient.CloseShortPositions
        Dim bReturn As Boolean = True

        Dim oOpenPositionManagers As VTBase70.IPositionManager

        Dim oOpenPosition As VTBase70.IPosition

        For Each oOpenPositionManagers In mcolOpenPositions.Positions

            For Each oOpenPosition In oOpenPositionManagers.Positions
                With oOpenPosition
                    If .AggregateQuantity < 0 Then
                        bReturn = bReturn And ClosePosition(.AccountName, .Symbol, .Country, .Exchange, .SymbolType, False, sError)
                    End If
                End With
            Next oOpenPosition

        Next oOpenPositionManagers

        Return bReturn
    End Function

    ''' <summary>
    ''' Tries every open position of every account without stopping on failure. The result is True
    ''' only when each ClosePosition call succeeded.
    ''' </summary>
    Private Function IBrokerClient_CloseAllPositions(ByRef sError As String) As Boolean Implements VTBase70.IBrokerClient.CloseAllPositions
        Dim bReturn As Boolean = True

        Dim oOpenPositionManagers As VTBase70.IPositionManager

        Dim oOpenPosition As VTBase70.IPosition

        For Each oOpenPositionManagers In mcolOpenPositions.Positions

            For Each oOpenPosition In oOpenPositionManagers.Positions
                With oOpenPosition
                    bReturn = bReturn And ClosePosition(.AccountName, .Symbol, .Country, .Exchange, .SymbolType, False, sError)
                End With
            Next oOpenPosition

        Next oOpenPositionManagers

        Return bReturn
    End Function

    ''' <summary>
    ''' The account is created on the server from its name, margin and cash only, because
    ''' AccountNSToElite copies just those three fields. oCommissions and bDefaultAccount are not
    ''' read, and the new account always becomes the default.
    ''' </summary>
    Private Function AddAccount(ByVal sAccountName As String, ByVal sAccountNumber As String, ByVal dCash As Double, ByRef oCommissions As VTBase70.ICommissions, ByVal dMargin As Double, ByVal bDefaultAccount As Boolean, ByRef sError As String) As Boolean Implements VTBase70.IBrokerClient.AddAccount
        Dim bReturn As Boolean
        Dim oAccount As VTBase70.IAccount
        Dim oAccountES As SWLiveBase.ISWLiveEliteAccount

        If Not moEliteBroker.Connected Then
            sError = TL("Broker '%1' is not connected.", Broker)
            Return Nothing
        End If

        ' Names must be unique. An existing name fails before any server call.
        If mcolAccounts.ContainsAccount(sAccountName) Then
            sError = TL("The given account name already exists: '%1'.", sAccountName)
            Return Nothing
        End If

        oAccount = New CAccount
        oAccount.AccountName = sAccountName
        oAccount.AccountNumber = sAccountNumber
        oAccount.Margin = dMargin
        oAccount.CurrentCash = dCash

        oAccountES = Me.AccountNSToElite(oAccount)

        bReturn = moEliteBroker.CreateAccount(oAccountES)

        If bReturn Then
            ' The server-assigned ID replaces the sAccountNumber passed in. Equity and buying
            ' power are read back from the server account object after CreateAccount.
            oAccount.AccountNumber = oAccountES.ID.ToString
            oAccount.TaxType = VTBase70.IAccount.enuTaxType.enuTaxExempt
            oAccount.CurrentEquity = oAccountES.CurrentEquity
            oAccount.CurrentBP = oAccountES.CurrentBP

            Call mcolAccounts.AddAccount(oAccount.AccountName, oAccount)
            Call mcolAccounts.SetDefaultAccount(oAccount.AccountName)
            ' Listeners receive aeAdd and then aeSetDefault for the same new account.
            Call moNotifyManager.NotifyAccountEvent(Broker, CNotificationManager.enuAccountEvent.aeAdd, oAccount)
            Call moNotifyManager.NotifyAccountEvent(Broker, CNotificationManager.enuAccountEvent.aeSetDefault, oAccount)
        Else
            sError = msLastError
        End If

        Return bReturn
    End Function

    Private Function IBrokerClient_ResetAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean Implements VTBase70.IBrokerClient.ResetAccount
    End Function

    ''' <summary>
    ''' Deletes one account on the server, then locally. The last remaining account can never be
    ''' deleted.
    ''' </summary>
    Private Function DeleteAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean Implements VTBase70.IBrokerClient.DeleteAccount
        Dim oAccount As VTBase70.IAccount
        Dim bReturn As Boolean

        If Not moEliteBroker.Connected Then
            sError = TL("Broker '%1' is not connected.", Broker)
            Return Nothing
        End If

        If mcolAccounts.NumAccounts <= 1 Then
            sError = TL("You must have at least one account at all times.")
            Return False
        End If

        If mcolAccounts.ContainsAccount(sAccountName) Then
            oAccount = mcolAccounts.Account(sAccountName)
        Else
            sError = TL("The account given does not exist: '%1'", sAccountName)
            Return False
        End If

        ' The account number is the server ID as text, so CLng turns it back into the numeric ID
        ' the server expects.
        bReturn = moEliteBroker.DeleteAccount(CLng(oAccount.AccountNumber))

        If bReturn Then
            Call mcolAccounts.RemoveAccount(oAccount.AccountName)
            ' If the deleted account was the default, the first remaining account takes over and
            ' listeners get aeSetDefault. That event comes before aeDelete.
            If oAccount.DefaultAccount Then Call DefaultToFirstAccount()
            Call moNotifyManager.NotifyAccountEvent(Broker, CNotificationManager.enuAccountEvent.aeDelete, oAccount)
        Else
            sError = msLastError
        End If

        Return bReturn
    End Function

    ''' <summary>
    ''' Always fails with a fixed message and never contacts the server.
    ''' </summary>
    Public Function DeleteAllAccounts(ByRef sError As String) As Boolean Implements VTBase70.IBrokerClient.DeleteAllAccounts
        Dim sNativeError As String = String.Empty
        Try

            sError = TL("Account deletion is not supported in Dalriza Client.")
            Return False

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeError)
            LogError(exc, Err.Number, Err.Description,
                     exc.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeError, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns False when disconnected or when the name is unknown. Unlike OnAccountChanged, it
    ''' does not save the choice to the INI table, so the next Connect may pick a different default.
    ''' </summary>
    Private Function IBrokerClient_SetDefaultAccount(ByVal sAccountName As String) As Boolean Implements VTBase70.IBrokerClient.SetDefaultAccount
        Dim oAccount As VTBase70.IAccount

        If Not moEliteBroker.Connected Then
            Exit Function
        End If

        If mcolAccounts.ContainsAccount(sAccountName) Then
            oAccount = mcolAccounts.Account(sAccountName)
        Else
            Return False
        End If

        If mcolAccounts.ContainsAccount(sAccountName) Then
            Return mcolAccounts.SetDefaultAccount(sAccountName)
        End If
    End Function

    ''' <summary>
    ''' On success sOrderToken receives the server-issued order token. On failure the same argument
    ''' receives the error text, which callers such as ClosePosition and OnPlaceOrder rely on.
    ''' </summary>
    Private Function PlaceOrder(ByVal tOrderDetails As IBrokerClient.TypePlaceOrderDetails, ByRef sOrderToken As String) As Boolean Implements VTBase70.IBrokerClient.PlaceOrder
        Dim bReturn As Boolean
        Dim oAccount As VTBase70.IAccount
        Dim oSymbol As VTBase70.INSSymbol
        Dim oOrder As SWLiveBase.ISWLiveEliteOrder

        If Not moEliteBroker.Connected Then
            sOrderToken = TL("Broker '%1' is not connected.", Broker)
            Return Nothing
        End If

        If mcolAccounts.ContainsAccount(tOrderDetails.sAccountName) Then
            oAccount = mcolAccounts.Account(tOrderDetails.sAccountName)
        Else
            sOrderToken = TL("The given account to place the order under does not exist: '%1'.", tOrderDetails.sAccountName)
            Return False
        End If

        ' The symbol is always looked up for the fixed country "US", whatever country the caller
        ' had in mind. An unknown symbol returns False with a message.
        If moOTUtility.GetSymbolInfo(tOrderDetails.sSymbol, Country, oSymbol) Then
            ' Only stock, optionable-equity and forex symbols are accepted.
            If oSymbol.SymbolType <> enuSymbolType.enuSymbolTypeStock AndAlso
               oSymbol.SymbolType <> enuSymbolType.enuSymbolTypeOptionableEquity AndAlso
               oSymbol.SymbolType <> enuSymbolType.enuSymbolTypeForex Then
                sOrderToken = TL("Symbol type is not supported with Elite Broker!")
                Return False
            End If

            If (SWLiveBase.CSWLiveSymbol.IsContinuousContract(oSymbol.Symbol)) Then
                sOrderToken = TL("Continuous contracts are not supported with Elite Broker!")
                Return False
            End If

            ' Market orders carry no stop price. A stop given by the caller is cleared so it is
            ' not sent.
            If COrderUtils.IsMarketOrder(tOrderDetails.nOrderType) Then
                tOrderDetails.dStopPrice = 0
            End If

            ' A token must be obtained from the server before the order can be built. If this
            ' fails, bReturn is False and sOrderToken is left as the API set it.
            bReturn = moEliteBroker.GetOrderToken(sOrderToken)

            If bReturn Then
                ' The order is built with the account's server ID and starts as not submitted.
                ' Later state changes arrive through OrderUpdated.
                oOrder = Me.CreateEliteOrder(oSymbol, oAccount, sOrderToken, tOrderDetails)
                bReturn = moEliteBroker.PlaceOrder(oOrder)

                If Not bReturn Then
                    sOrderToken = msLastError
                End If
            End If
        Else
            sOrderToken = TL("The given symbol does not exist: '%1'.", tOrderDetails.sSymbol)
        End If

        Return bReturn
    End Function

    ''' <summary>
    ''' Sends only the new stop and limit prices. Quantity, type and the other detail fields are not
    ''' read. The remaining arguments are fixed at 0, False and a constant date. When disconnected
    ''' it returns False with a message.
    ''' </summary>
    Private Function IBrokerClient_ReplaceOrder(ByVal sOrderNumber As String,
                                                ByVal tOrderDetails As IBrokerClient.TypePlaceOrderDetails,
                                                ByRef sError As String) As Boolean _
                                            Implements VTBase70.IBrokerClient.ReplaceOrder
        Dim bReturn As Boolean

        If Not moEliteBroker.Connected Then
            sError = TL("Broker '%1' is not connected.", Broker)
            Exit Function
        End If

        bReturn = moEliteBroker.ReplaceOrder(CLng(sOrderNumber), tOrderDetails.dStopPrice, tOrderDetails.dLimitPrice, 0, False, #1/1/1970#)
        If Not bReturn Then
            sError = msLastError
        End If

        Return bReturn
    End Function

    Private Sub IBrokerClient_AdviseBrokerEvents(ByVal oNotify As VTBase70.IBrokerEventsNotify, ByRef sHandle As String) Implements VTBase70.IBrokerClient.AdviseBrokerEvents
        ' This and the following Advise/Unadvise methods pass straight to the notification manager
        ' under the Broker key. The handle filled in here must be given back to unadvise.
        Call moNotifyManager.AdviseBrokerEvents(Broker, oNotify, sHandle)
    End Sub

    Private Sub IBrokerClient_UnadviseBrokerEvents(ByVal sHandle As String) Implements VTBase70.IBrokerClient.UnadviseBrokerEvents
        Call moNotifyManager.UnadviseBrokerEvents(Broker, sHandle)
    End Sub

    Private Sub IBrokerClient_AdviseAccountEvents(ByVal oNotify As VTBase70.IAccountEventsNotify, ByRef sHandle As String) Implements VTBase70.IBrokerClient.AdviseAccountEvents
        Call moNotifyManager.AdviseAccountEvents(Broker, oNotify, sHandle)
    End Sub

    Private Sub IBrokerClient_UnadviseAccountEvents(ByVal sHandle As String) Implements VTBase70.IBrokerClient.UnadviseAccountEvents
        Call moNotifyManager.UnadviseAccountEvents(Broker, sHandle)
    End Sub

    Private Sub IBrokerClient_AdviseOrderEvents(ByVal oNotify As VTBase70.IOrderEventsNotify, ByRef sHandle As String) Implements VTBase70.IBrokerClient.AdviseOrderEvents
        Call moNotifyManager.AdviseOrderEvents(Broker, oNotify, sHandle)
    End Sub

    Private Sub IBrokerClient_UnadviseOrderEvents(ByVal sHandle As String) Implements VTBase70.IBrokerClient.UnadviseOrderEvents
        Call moNotifyManager.UnadviseOrderEvents(Broker, sHandle)
    End Sub

    Private Sub IBrokerClient_AdviseOrderNotificationEvents(ByVal oNotify As IOrderNotificationEventsNotify, ByRef sHandle As String) Implements IBrokerClient.AdviseOrderNotificationEvents
        Call moNotifyManager.AdviseOrderNotificationEvents(Broker, oNotify, sHandle)
    End Sub

    Private Sub IBrokerClient_UnadviseOrderNotificationEvents(ByVal sHandle As String) Implements IBrokerClient.UnadviseOrderNotificationEvents
        Call moNotifyManager.UnadviseOrderNotificationEvents(Broker, sHandle)
    End Sub

    Private Sub IBrokerClient_AdvisePositionEvents(ByVal oNotify As VTBase70.IPositionEventsNotify, ByRef sHandle As String) Implements VTBase70.IBrokerClient.AdvisePositionEvents
        Call moNotifyManager.AdvisePositionEvents(Broker, oNotify, sHandle)
    End Sub

    Private Sub IBrokerClient_UnadvisePositionEvents(ByVal sHandle As String) Implements VTBase70.IBrokerClient.UnadvisePositionEvents
        Call moNotifyManager.UnadvisePositionEvents(Broker, sHandle)
    End Sub

    Private Sub IBrokerClient_ImportPortfolio(ByVal sDBPath As String) Implements VTBase70.IBrokerClient.ImportPortfolio
        ' Portfolio import is refused with an exception, not a False result, so callers must catch
        ' it.
        Throw New ApplicationException("Feature is not supported for Dalriza Brokerage!")
    End Sub

    Private Function IBrokerClient_SupportedMode(ByVal nMode As VTBase70.enuMode) As Boolean Implements VTBase70.IBrokerClient.SupportedMode
        ' Real, simulation and market-neutral modes are accepted. Any other mode is reported as
        ' unsupported.
        Return nMode = enuMode.REAL_MODE Or nMode = enuMode.SIMULATION_MODE Or nMode = enuMode.MARKET_NEUTRAL_MODE
    End Function

    Private Sub IBrokerClient_AddOpenNotification(ByVal oNotification As VTBase70.IOrderNotification) Implements VTBase70.IBrokerClient.AddOpenNotification
    End Sub

    Private Sub IBrokerClient_ClearOpenNotifications(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType) Implements VTBase70.IBrokerClient.ClearOpenNotifications
    End Sub

    Private Function IBrokerClient_ValidateTradePlan(ByVal oTradePlan As VTBase70.ITradePlan, ByRef sError As String) As Boolean Implements VTBase70.IBrokerClient.ValidateTradePlan
        ' Templates aimed at options are rejected. All other templates pass without further
        ' checks.
        If oTradePlan.TemplateTarget = VTBase70.ITradePlanTemplate.enuTemplateTarget.enuOptions Then
            sError = TL("Option based Trade Plans are not supported with '%1'.", Broker)
            Return False
        End If

        Return True
    End Function

    Private Sub IBrokerClient_ProcessSymbolPortfolio(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType, ByVal nPeriodicity As VTBase70.enuPeriodicity, ByVal nCompression As Short) Implements VTBase70.IBrokerClient.ProcessSymbolPortfolio
    End Sub

    Public Sub ProcessEntirePortfolio(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements VTBase70.IBrokerClient.ProcessEntirePortfolio
        Dim sNativeError As String = String.Empty

        Try

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeError)
            LogError(exc, Err.Number, Err.Description,
                     exc.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeError, False)
        End Try
    End Sub

    ''' <summary>
    ''' Every position is reported as safe to close. No check is made here.
    ''' </summary>
    Private Function IBrokerClient_SafeToClosePosition(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType, ByVal nPeriodicity As VTBase70.enuPeriodicity, ByVal nCompression As Short, ByRef sError As String) As Boolean Implements VTBase70.IBrokerClient.SafeToClosePosition
        Return True
    End Function

    Private Function IBrokerClient_GetBrokerSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType) As String Implements VTBase70.IBrokerClient.GetBrokerSymbol
        ' Broker symbols are the program's own symbols. No translation is applied.
        Return sSymbol
    End Function

    ''' <summary>
    ''' Name and Broker return the same text. Broker is the key every notification and subscription
    ''' in this class is filed under.
    ''' </summary>
    Private ReadOnly Property Name() As String Implements VTBase70.IBrokerClient.Name
        Get
            Return "Elite Broker"
        End Get
    End Property

    Private ReadOnly Property Broker() As String Implements VTBase70.IBrokerClient.Broker
        Get
            Return "Elite Broker"
        End Get
    End Property

    Private ReadOnly Property IBrokerClient_PaperBased() As Boolean Implements VTBase70.IBrokerClient.PaperBased
        Get
            Return False
        End Get
    End Property

    Private ReadOnly Property IBrokerClient_Connected() As Boolean Implements VTBase70.IBrokerClient.Connected
        Get
            ' The connection state comes directly from the API object, so it stays accurate even
            ' if the server drops the connection without a call to Disconnect.
            Return moEliteBroker.Connected
        End Get
    End Property

    Private ReadOnly Property IBrokerClient_DefaultAccount() As VTBase70.IAccount Implements VTBase70.IBrokerClient.DefaultAccount
        Get
            ' Returns Nothing while disconnected, because the collection is Nothing then.
            ' DefaultRoute below behaves the same way.
            If Not mcolAccounts Is Nothing Then Return mcolAccounts.DefaultAccount
        End Get
    End Property

    Private ReadOnly Property IBrokerClient_DefaultRoute() As VTBase70.IRoute Implements VTBase70.IBrokerClient.DefaultRoute
        Get
            If Not mcolRoutes Is Nothing Then Return mcolRoutes.DefaultRoute
        End Get
    End Property

    Private ReadOnly Property IBrokerClient_AccountCollection() As VTBase70.IAccountCollection Implements VTBase70.IBrokerClient.AccountCollection
        Get
            Return mcolAccounts
        End Get
    End Property

    ''' <summary>
    ''' Confirmation collections are not kept by this client, so both always return Nothing.
    ''' </summary>
    Private ReadOnly Property IBrokerClient_OpenConfirmationCollection() As VTBase70.IOrderCollection Implements VTBase70.IBrokerClient.OpenConfirmationCollection
        Get
            Return Nothing
        End Get
    End Property

    Private ReadOnly Property IBrokerClient_OpenOrderCollection() As VTBase70.IOrderCollection Implements VTBase70.IBrokerClient.OpenOrderCollection
        Get
            Return mcolOpenOrders
        End Get
    End Property

    Private ReadOnly Property IBrokerClient_HistConfirmationCollection() As VTBase70.IOrderCollection Implements VTBase70.IBrokerClient.HistConfirmationCollection
        Get
            Return Nothing
        End Get
    End Property

    Private ReadOnly Property IBrokerClient_HistOrderCollection() As VTBase70.IOrderCollection Implements VTBase70.IBrokerClient.HistOrderCollection
        Get
            Return mcolHistOrders
        End Get
    End Property

    Private ReadOnly Property IBrokerClient_OpenPositionCollection() As VTBase70.IPositionCollection Implements VTBase70.IBrokerClient.OpenPositionCollection
        Get
            Return mcolOpenPositions
        End Get
    End Property

    Private ReadOnly Property IBrokerClient_HistPositionCollection() As VTBase70.IPositionHistCollection Implements VTBase70.IBrokerClient.HistPositionCollection
        Get
            Return mcolHistPositions
        End Get
    End Property

    Private ReadOnly Property IBrokerClient_RouteCollection() As VTBase70.IRouteCollection Implements VTBase70.IBrokerClient.RouteCollection
        Get
            Return mcolRoutes
        End Get
    End Property

    Private ReadOnly Property IBrokerClient_TradePlanManager() As VTBase70.ITradePlanManager Implements VTBase70.IBrokerClient.TradePlanManager
        Get
            Return moTradePlanManager
        End Get
    End Property

    ''' <summary>
    ''' Fixed country used in every PlaceOrder symbol lookup.
    ''' </summary>
    Private ReadOnly Property Country() As String Implements VTBase70.IBrokerClient.Country
        Get
            Return "US"
        End Get
    End Property

    Private ReadOnly Property IBrokerClient_UserID() As String Implements VTBase70.IBrokerClient.UserID
        Get
            Return msUserID
        End Get
    End Property

    Private ReadOnly Property IBrokerClient_Password() As String Implements VTBase70.IBrokerClient.Password
        Get
            Return msPassword
        End Get
    End Property

    ''' <summary>
    ''' Seconds, as given to Connect. CancelOrder turns it into a TimeSpan for its wait.
    ''' </summary>
    Private ReadOnly Property Timeout() As Integer Implements VTBase70.IBrokerClient.Timeout
        Get
            Return mnTimeout
        End Get
    End Property

    ''' <summary>
    ''' Fixed values. Connect ignores host, port and client ID and reads the server address from
    ''' settings instead.
    ''' </summary>
    Private ReadOnly Property IBrokerClient_Host() As String Implements VTBase70.IBrokerClient.Host
        Get
            Return ""
        End Get
    End Property

    Private ReadOnly Property IBrokerClient_Port() As Integer Implements VTBase70.IBrokerClient.Port
        Get
            Return 0
        End Get
    End Property

    Private ReadOnly Property IBrokerClient_ClientID() As Integer Implements VTBase70.IBrokerClient.ClientID
        Get
            Return 0
        End Get
    End Property

    Private ReadOnly Property IBrokerClient_UsesSeperateHost() As Boolean Implements VTBase70.IBrokerClient.UsesSeperateHost
        Get
            Return False
        End Get
    End Property

    Private ReadOnly Property IBrokerClient_UsesForexTranslation() As Boolean Implements VTBase70.IBrokerClient.UsesForexTranslation
        Get
            Return False
        End Get
    End Property

    Private ReadOnly Property IBrokerClient_MaxLeverage() As Single Implements VTBase70.IBrokerClient.MaxLeverage
        Get
            Return mfMaxLeverage
        End Get
    End Property

    Private ReadOnly Property IBrokerClient_ForexSpotCode() As String Implements VTBase70.IBrokerClient.ForexSpotCode
        Get
            Return ""
        End Get
    End Property

    Private ReadOnly Property IBrokerClient_ForexContributor() As String Implements IBrokerClient.ForexContributor
        Get
            Return ""
        End Get
    End Property

#End Region

#Region " ISWLiveAPIClient Methods "

    ''' <summary>
    ''' Server callbacks reach the class through this method. BeginInvoke queues the delegate on the
    ''' thread-sync window's thread and returns at once, so the callback runs later, on that
    ''' window's thread. Once Dispose has cleared moThreadSynch, callbacks are dropped.
    ''' </summary>
    Private Sub OperationInvoke(ByVal oDelegate As System.Delegate, ByVal ParamArray aoArgs() As Object) Implements SWLiveBase.ISWLiveEliteBrokerAPIClient.OperationInvoke
        If Not moThreadSynch Is Nothing Then Call moThreadSynch.BeginInvoke(oDelegate, aoArgs)
    End Sub

    Private Sub Connected() Implements SWLiveBase.ISWLiveEliteBrokerAPIClient.Connected
        ' The connection state is relayed to the program. Disconnected below sends False and
        ' ignores the reason text.
        Call moOTUtility.RelayBrokerConnection(True)
    End Sub

    Private Sub Disconnected(ByVal sReason As String) Implements SWLiveBase.ISWLiveAPIClient.Disconnected
        Call moOTUtility.RelayBrokerConnection(False)
    End Sub

    Private Sub Status(ByVal sStatus As String) Implements SWLiveBase.ISWLiveAPIClient.Status
    End Sub

    ''' <summary>
    ''' Each server error is logged, and its text is kept as msLastError for the next failing method
    ''' to return.
    ''' </summary>
    Private Sub Err_(ByVal sError As String) Implements SWLiveBase.ISWLiveAPIClient.Error
        Call Log(String.Format("Elite Broker error encountered: {0}", sError))
        msLastError = sError
    End Sub

    Private Sub Heartbeat(ByVal dServerTime As Date) Implements SWLiveBase.ISWLiveAPIClient.Heartbeat
    End Sub

#End Region

#Region " ISWLiveEliteBrokerAPIClient Methods "

    ''' <summary>
    ''' Updates are applied in place. For a known account, the stored object keeps its default flag
    ''' and takes the new values through CopyProperties, so every holder of that object sees the
    ''' change. aeUpdate is raised with the converted copy even for an account not held locally.
    ''' </summary>
    Private Sub AccountUpdated(ByVal oEliteAccount As SWLiveBase.ISWLiveEliteAccount) Implements SWLiveBase.ISWLiveEliteBrokerAPIClient.AccountUpdated
        Dim oAccount As VTBase70.IAccount
        Dim oReturnAccount As VTBase70.IAccount

        ' A Nothing collection means disconnected, so late updates are ignored.
        If mcolAccounts Is Nothing Then
            Exit Sub
        End If

        oAccount = Me.AccountEliteToNS(oEliteAccount)

        If mcolAccounts.ContainsAccount(oAccount.AccountName) Then
            oReturnAccount = mcolAccounts.Account(oAccount.AccountName)
            oAccount.DefaultAccount = oReturnAccount.DefaultAccount
            oReturnAccount.CopyProperties(oAccount)
        End If

        Call moNotifyManager.NotifyAccountEvent(Broker, CNotificationManager.enuAccountEvent.aeUpdate, oAccount)
    End Sub

    ''' <summary>
    ''' Everything tied to the account is purged before the account itself: open and historical
    ''' orders, open and historical position managers, and trade plans. The account is matched by
    ''' name.
    ''' </summary>
    Private Sub AccountRemoved(ByVal oEliteAccount As SWLiveBase.ISWLiveEliteAccount) Implements SWLiveBase.ISWLiveEliteBrokerAPIClient.AccountRemoved
        Dim oAccount As VTBase70.IAccount
        Dim oOrder As VTBase70.IOrder
        Dim oPositionManager As VTBase70.IPositionManager

        If mcolAccounts Is Nothing Then
            Exit Sub
        End If

        oAccount = Me.AccountEliteToNS(oEliteAccount)

        For Each oOrder In mcolOpenOrders.OrdersByAccount(oAccount.AccountName)
            Call mcolOpenOrders.RemoveOrder(oOrder.OrderNumber)
        Next oOrder
        For Each oOrder In mcolHistOrders.OrdersByAccount(oAccount.AccountName)
            Call mcolHistOrders.RemoveOrder(oOrder.OrderNumber)
        Next oOrder

        For Each oPositionManager In mcolOpenPositions.PositionsByAccount(oAccount.AccountName)
            Call mcolOpenPositions.RemovePosition(oPositionManager)
        Next oPositionManager
        For Each oPositionManager In mcolHistPositions.PositionsByAccount(oAccount.AccountName)
            Call mcolHistPositions.RemovePosition(oPositionManager)
        Next oPositionManager

        If Not moTradePlanManager Is Nothing Then
            Call moTradePlanManager.RemovePlansByAccount(oAccount.AccountName)
        End If

        ' A new default is picked whenever a known account is removed, even if the removed account
        ' was not the default.
        If mcolAccounts.ContainsAccount(oAccount.AccountName) Then
            Call mcolAccounts.RemoveAccount(oAccount.AccountName)

            ' Listeners get aeSetDefault before aeDelete.
            Call DefaultToFirstAccount()

            Call moNotifyManager.NotifyAccountEvent(Broker, CNotificationManager.enuAccountEvent.aeDelete, oAccount)
        End If
    End Sub

    ''' <summary>
    ''' The first remaining name becomes the default, and listeners get aeSetDefault. When no
    ''' account is left, no default is set.
    ''' </summary>
    Private Sub DefaultToFirstAccount()
        Dim sAccountNames As String()
        Dim oDefaultAccount As VTBase70.IAccount

        If mcolAccounts.GetAccountNames(sAccountNames) > 0 Then
            Call mcolAccounts.SetDefaultAccount(sAccountNames(0))
            oDefaultAccount = mcolAccounts.DefaultAccount

            Call moNotifyManager.NotifyAccountEvent(Broker, CNotificationManager.enuAccountEvent.aeSetDefault, oDefaultAccount)
        End If
    End Sub

    ''' <summary>
    ''' Applies one server position change to the open-position collection, keyed by account and
    ''' underlyer. A closeable quantity of zero on a known underlyer moves its whole manager to
    ''' history. The program's position value is refreshed at the end, whichever branch ran.
    ''' </summary>
    Private Sub PositionUpdated(ByVal oElitePosition As SWLiveBase.ISWLiveElitePosition) Implements SWLiveBase.ISWLiveEliteBrokerAPIClient.PositionUpdated
        Dim oPositionManager As VTBase70.IPositionManager
        Dim oPosition As VTBase70.IPosition

        If mcolOpenPositions Is Nothing Then
            Exit Sub
        End If

        ' moNotifyManager is only Nothing after Dispose. Updates then are ignored.
        If moNotifyManager Is Nothing Then
            Exit Sub
        End If

        oPosition = PositionEliteToNS(oElitePosition)

        ' Positions whose symbol cannot be resolved are dropped. PositionEliteToNS has already
        ' logged them.
        If oPosition Is Nothing Then
            Exit Sub
        End If

        If Not mcolOpenPositions.ContainsPosition(oPosition.AccountName, oPosition.UnderlyerSymbol, oPosition.UnderlyerCountry, oPosition.UnderlyerExchange, oPosition.UnderlyerSymbolType) Then
            ' A new underlyer is only added when something can be closed. A position arriving
            ' already flat creates no entry and raises no event.
            oPositionManager = CBrokerUtils.CreatePosition(oPosition)
            If oPosition.CloseableQuantity <> 0 Then
                Call oPositionManager.AddPosition(oPosition)
                Call mcolOpenPositions.AddPosition(oPositionManager)
                Call moNotifyManager.NotifyPositionEvent(Broker, CNotificationManager.enuPositionEvent.peAdd, oPosition)
            End If
        Else
            oPositionManager = mcolOpenPositions.Position(oPosition.AccountName, oPosition.UnderlyerSymbol, oPosition.UnderlyerCountry, oPosition.UnderlyerExchange, oPosition.UnderlyerSymbolType)

            If oPositionManager.ContainsPosition(oPosition.UnderlyerSymbol, oPosition.UnderlyerSymbolType) Then
                ' Within a manager, a position is found by its symbol and symbol type. An existing
                ' entry is replaced by the new object, and a new one is added.
                oPositionManager.Position(oPosition.UnderlyerSymbol, oPosition.UnderlyerSymbolType) = oPosition
            Else
                Call oPositionManager.AddPosition(oPosition)
            End If

            ' When flat, listeners get peDelete, then the manager moves from open to historical
            ' positions, then peMove. Otherwise they get peUpdate.
            If oPosition.CloseableQuantity = 0 Then
                Call moNotifyManager.NotifyPositionEvent(Broker, CNotificationManager.enuPositionEvent.peDelete, oPosition)
                Call mcolOpenPositions.RemovePosition(oPositionManager)
                Call mcolHistPositions.AddPosition(oPositionManager)

                Call moNotifyManager.NotifyPositionEvent(Broker, CNotificationManager.enuPositionEvent.peMove, oPosition)
            Else
                Call moNotifyManager.NotifyPositionEvent(Broker, CNotificationManager.enuPositionEvent.peUpdate, oPosition)
            End If
        End If

        Call moOTUtility.SetFLPositionValue(oPosition)
    End Sub

    ''' <summary>
    ''' If the underlyer is held, the position is removed from its manager and the whole manager
    ''' leaves the open collection, even if other positions remain in it. Listeners get peUpdate,
    ''' not peDelete. Nothing is added to history.
    ''' </summary>
    Private Sub PositionRemoved(ByVal oElitePosition As SWLiveBase.ISWLiveElitePosition) Implements SWLiveBase.ISWLiveEliteBrokerAPIClient.PositionRemoved
        Dim oPositionManager As VTBase70.IPositionManager
        Dim oPosition As VTBase70.IPosition

        If mcolOpenPositions Is Nothing Then
            Exit Sub
        End If

        oPosition = PositionEliteToNS(oElitePosition)

        If oPosition Is Nothing Then
            Exit Sub
        End If

        If mcolOpenPositions.ContainsPosition(oPosition.AccountName, oPosition.UnderlyerSymbol, oPosition.UnderlyerCountry, oPosition.UnderlyerExchange, oPosition.UnderlyerSymbolType) Then
            oPositionManager = mcolOpenPositions.Position(oPosition.AccountName, oPosition.UnderlyerSymbol, oPosition.UnderlyerCountry, oPosition.UnderlyerExchange, oPosition.UnderlyerSymbolType)

            If oPositionManager.ContainsPosition(oPosition.UnderlyerSymbol, oPosition.UnderlyerSymbolType) Then
                Call oPositionManager.RemovePosition(oPosition)
            End If

            Call mcolOpenPositions.RemovePosition(oPositionManager)
            Call moNotifyManager.NotifyPositionEvent(Broker, CNotificationManager.enuPositionEvent.peUpdate, oPosition)
        End If

        Call moOTUtility.SetFLPositionValue(oPosition)
    End Sub

    ''' <summary>
    ''' Keeps mcolOpenOrders in step with server order events. A live order is added, or copied into
    ''' the existing entry. An acknowledged order changes nothing. Any other event moves the order
    ''' out of the open collection into history, which is what WaitForOrderCancellation waits for.
    ''' </summary>
    Private Sub OrderUpdated(ByVal oEliteOrder As SWLiveBase.ISWLiveEliteOrder) Implements SWLiveBase.ISWLiveEliteBrokerAPIClient.OrderUpdated
        Dim oOrder As VTBase70.IOrder
        Dim oReturnOrder As VTBase70.IOrder

        ' Nothing is recorded while disconnected, and orders with unknown symbols are skipped.
        If mcolOpenOrders Is Nothing Then
            Exit Sub
        End If

        oOrder = OrderEliteToNS(oEliteOrder)

        If oOrder Is Nothing Then
            Exit Sub
        End If

        ' Only enuOrderLive adds or updates the open entry; enuOrderAcknowleged changes nothing here.
        If oOrder.OrderEvent = VTBase70.IOrder.enuOrderEvent.enuOrderLive Then
            If Not mcolOpenOrders.ContainsOrder(oOrder.OrderNumber) Then
                Call mcolOpenOrders.AddOrder(oOrder.OrderNumber, oOrder)

                Call moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.oeAdd, oOrder)
            Else
                oReturnOrder = mcolOpenOrders.Order(oOrder.OrderNumber)
                Call oReturnOrder.CopyProperties(oOrder)
                Call moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.oeUpdate, oOrder)
            End If
        End If

        ' Example: a filled or cancelled event removes the open entry and raises oeDelete if the
        ' order was held. The order is then added to mcolHistOrders and oeDeleteFromHist is
        ' raised, even if the order was never in the open collection.
        If oOrder.OrderEvent <> VTBase70.IOrder.enuOrderEvent.enuOrderAcknowleged AndAlso
            oOrder.OrderEvent <> VTBase70.IOrder.enuOrderEvent.enuOrderLive Then
            If mcolOpenOrders.ContainsOrder(oOrder.OrderNumber) Then
                Call mcolOpenOrders.RemoveOrder(oOrder.OrderNumber)
                Call moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.oeDelete, oOrder)
            End If
            Call mcolHistOrders.AddOrder(oOrder.OrderNumber, oOrder)
            Call moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.oeDeleteFromHist, oOrder)
        End If
    End Sub

    ''' <summary>
    ''' Account batches may arrive in several calls. Each adds its accounts, and the default is
    ''' chosen only on the final one, when bComplete is True. Nothing is added unless moNSManager
    ''' exists, which only holds during and after a Connect.
    ''' </summary>
    Private Sub GetAccountsProgress(ByVal nProgress As Integer, ByVal aoAccounts() As SWLiveBase.ISWLiveEliteAccount, ByVal bComplete As Boolean) Implements SWLiveBase.ISWLiveEliteBrokerAPIClient.GetAccountsProgress
        Dim nLoopID1 As Integer
        Dim oAccount As VTBase70.IAccount
        Dim oIni As VTUtility70.CIni
        Dim sDefaultAccount As String

        If moNSManager Is Nothing Then
            Exit Sub
        End If

        For nLoopID1 = 0 To aoAccounts.Length - 1
            oAccount = AccountEliteToNS(aoAccounts(nLoopID1))
            Call mcolAccounts.AddAccount(oAccount.AccountName, oAccount)
        Next nLoopID1

        If bComplete Then
            oIni = New VTUtility70.CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
            ' The default saved by OnAccountChanged wins if that account still exists. Otherwise
            ' the first account in the collection becomes the default. With no accounts, no
            ' default is set.
            sDefaultAccount = oIni.LoadData(INI_SECTION, INI_ITEM_DEFAULT_ACCOUNT, "")
            If sDefaultAccount.Length > 0 AndAlso mcolAccounts.ContainsAccount(sDefaultAccount) Then
                mcolAccounts.Account(sDefaultAccount).DefaultAccount = True
            ElseIf mcolAccounts.NumAccounts > 0 Then
                mcolAccounts.Accounts(0).DefaultAccount = True
            End If
            Call oIni.Dispose()
            ' The window is given the accounts once, after the whole list has arrived.
            Call moNSManager.AccountsAdded(mcolAccounts)
        End If
    End Sub

    ''' <summary>
    ''' Orders with symbols that cannot be resolved are skipped. The window is refreshed once, on
    ''' the final batch.
    ''' </summary>
    Private Sub GetOpenOrdersProgress(ByVal nProgress As Integer, ByVal aoOrders() As SWLiveBase.ISWLiveEliteOrder, ByVal bComplete As Boolean) Implements SWLiveBase.ISWLiveEliteBrokerAPIClient.GetOpenOrdersProgress
        Dim nLoopID1 As Integer
        Dim oOrder As VTBase70.IOrder

        If moNSManager Is Nothing Then
            Exit Sub
        End If

        For nLoopID1 = 0 To aoOrders.Length - 1
            oOrder = OrderEliteToNS(aoOrders(nLoopID1))
            If Not oOrder Is Nothing Then mcolOpenOrders.AddOrder(oOrder.OrderNumber, oOrder)
        Next nLoopID1

        If bComplete Then Call moNSManager.OpenOrdersAdded(mcolOpenOrders)
    End Sub

    Private Sub GetHistoricalOrdersProgress(ByVal nProgress As Integer, ByVal aoOrders() As SWLiveBase.ISWLiveEliteOrder, ByVal bComplete As Boolean) Implements SWLiveBase.ISWLiveEliteBrokerAPIClient.GetHistoricalOrdersProgress
        Dim nLoopID1 As Integer
        Dim oOrder As VTBase70.IOrder

        If moNSManager Is Nothing Then
            Exit Sub
        End If

        For nLoopID1 = 0 To aoOrders.Length - 1
            oOrder = OrderEliteToNS(aoOrders(nLoopID1))
            If Not oOrder Is Nothing Then mcolHistOrders.AddOrder(oOrder.OrderNumber, oOrder)
        Next nLoopID1

        If bComplete Then Call moNSManager.HistOrdersAdded(mcolHistOrders)
    End Sub

    ''' <summary>
    ''' Positions are grouped by account and underlyer. A manager is created the first time an
    ''' underlyer appears, and a second position with the same symbol and type is ignored. Only
    ''' positions with at least one transaction are kept.
    ''' </summary>
    Private Sub GetOpenPositionsProgress(ByVal nProgress As Integer, ByVal aoPositions() As SWLiveBase.ISWLiveElitePosition, ByVal bComplete As Boolean) Implements SWLiveBase.ISWLiveEliteBrokerAPIClient.GetOpenPositionsProgress
        Dim nLoopID1 As Integer
        Dim oPositionManager As VTBase70.IPositionManager
        Dim oPosition As VTBase70.IPosition

        If moNSManager Is Nothing Then
            Exit Sub
        End If

        For nLoopID1 = 0 To aoPositions.Length - 1
            oPosition = PositionEliteToNS(aoPositions(nLoopID1))
            If Not oPosition Is Nothing Then
                oPositionManager = mcolOpenPositions.Position(oPosition.AccountName, oPosition.UnderlyerSymbol, oPosition.UnderlyerCountry, oPosition.UnderlyerExchange, oPosition.UnderlyerSymbolType)

                If oPosition.NumTransactions > 0 Then
                    If oPositionManager Is Nothing Then
                        oPositionManager = CBrokerUtils.CreatePosition(oPosition)
                        mcolOpenPositions.AddPosition(oPositionManager)
                    End If

                    If Not oPositionManager.ContainsPosition(oPosition.UnderlyerSymbol, oPosition.UnderlyerSymbolType) Then
                        oPositionManager.AddPosition(oPosition)
                    End If

                    ' Each loaded position's value is passed to the program. This refills what
                    ' Connect cleared with ResetOpenPositions.
                    Call moOTUtility.SetFLPositionValue(oPosition)
                End If
            End If
        Next nLoopID1

        If bComplete Then Call moNSManager.OpenPositionsAdded(mcolOpenPositions)
    End Sub

    Private Sub GetHistoricalPositionsProgress(ByVal nProgress As Integer, ByVal aoPositions() As SWLiveBase.ISWLiveElitePosition, ByVal bComplete As Boolean) Implements SWLiveBase.ISWLiveEliteBrokerAPIClient.GetHistoricalPositionsProgress
        Dim nLoopID1 As Integer
        Dim oPositionManager As VTBase70.IPositionManager
        Dim oPosition As VTBase70.IPosition

        If moNSManager Is Nothing Then
            Exit Sub
        End If

        For nLoopID1 = 0 To aoPositions.Length - 1
            oPosition = PositionEliteToNS(aoPositions(nLoopID1))

            If Not oPosition Is Nothing Then
                oPositionManager = CBrokerUtils.CreatePosition(oPosition)
                Call mcolHistPositions.AddPosition(oPositionManager)
                oPositionManager.AddPosition(oPosition)
            End If
        Next nLoopID1

        If bComplete Then Call moNSManager.HistPositionsAdded(mcolHistPositions)
    End Sub

#End Region

#Region " frmBrokerManager Event Handlers "

    ''' <summary>
    ''' Opens the account setup dialog with the names and numbers of the current accounts. On OK,
    ''' the entered values go through AddAccount, and an error is shown in the manager window.
    ''' </summary>
    Private Sub moNSManager_OnAccountAdd() Handles moNSManager.OnAccountAdd
        Dim sNativeError As String = String.Empty

        Try

            Dim nNumAccounts As Integer
            Dim asAccountNames As String()
            Dim asAccountNumbers As String()
            Dim eResp As System.Windows.Forms.DialogResult
            Dim oAccount As VTBase70.IAccount
            Dim fAccountSetup As frmAccountSetup
            Dim sError As String

            fAccountSetup = New frmAccountSetup
            asAccountNames = Nothing
            asAccountNumbers = Nothing
            ' The arrays grow by one per account with ReDim Preserve. With no accounts they stay
            ' Nothing, which is what the dialog then receives.
            For Each oAccount In mcolAccounts.Accounts
                ReDim Preserve asAccountNames(nNumAccounts)
                ReDim Preserve asAccountNumbers(nNumAccounts)
                asAccountNames(nNumAccounts) = oAccount.AccountName
                asAccountNumbers(nNumAccounts) = oAccount.AccountNumber
                nNumAccounts += 1
            Next oAccount
            Call fAccountSetup.Initialize(asAccountNames, asAccountNumbers, Nothing, True)

            eResp = fAccountSetup.ShowDialog(moNSManager)
            If eResp = System.Windows.Forms.DialogResult.OK Then
                oAccount = New CAccount
                ' The values are read out before the dialog is disposed. Cancelling the dialog
                ' just disposes it.
                Call fAccountSetup.GetValues(oAccount)
                Call fAccountSetup.Dispose()
                If Not Me.AddAccount(oAccount.AccountName, oAccount.AccountNumber, oAccount.CurrentCash, oAccount.Commissions, oAccount.Margin, True, sError) Then
                    Call moNSManager.ShowError(sError)
                End If
            Else
                Call fAccountSetup.Dispose()
            End If

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeError)
            ' Exceptions raised in window event handlers are logged with True as the last
            ' argument, where the non-UI methods pass False.
            LogError(exc, Err.Number, Err.Description, exc.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Makes the named account the only default, matching names case-insensitively. The choice is
    ''' saved to the INI table for the next connect, and aeSetDefault is raised for the match. An
    ''' unknown name clears every default flag and saves nothing.
    ''' </summary>
    Private Sub moNSManager_OnAccountChanged(ByVal sAccountName As String) Handles moNSManager.OnAccountChanged
        Dim sNativeError As String = String.Empty

        Try
            Dim oAccount As VTBase70.IAccount
            Dim oIni As CIni

            oIni = New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)

            For Each oAccount In mcolAccounts.Accounts
                If StrComp(oAccount.AccountName, sAccountName, CompareMethod.Text) = 0 Then
                    Call oIni.SaveData(INI_SECTION, INI_ITEM_DEFAULT_ACCOUNT, oAccount.AccountName)
                    oAccount.DefaultAccount = True
                    Call moNotifyManager.NotifyAccountEvent(Broker, CNotificationManager.enuAccountEvent.aeSetDefault, oAccount)
                Else
                    oAccount.DefaultAccount = False
                End If
            Next oAccount

            Call oIni.Dispose()

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeError)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeError, True)
        End Try
    End Sub

    Private Sub moNSManager_OnAccountRemove(ByVal sAccountName As String) Handles moNSManager.OnAccountRemove
        Dim sNativeError As String = String.Empty

        Try
            Dim sError As String

            ' DeleteAccount sets sError only when it fails, so a non-empty text is the signal to
            ' show an error.
            Call Me.DeleteAccount(sAccountName, sError)
            If Not sError Is Nothing AndAlso sError.Length > 0 Then
                Call moNSManager.ShowError(sError)
            End If

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeError)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeError, True)
        End Try
    End Sub

    Private Sub moNSManager_OnCancelOrder(ByVal sOrderNumber As String) Handles moNSManager.OnCancelOrder
        Dim sNativeError As String = String.Empty

        Try

            Dim sError As String

            If Not Me.CancelOrder(sOrderNumber, sError) Then
                Call moNSManager.ShowError(sError)
            End If

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeError)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeError, True)
        End Try
    End Sub

    Private Sub moNSManager_OnCancelAllOrdersByAcct(ByVal sAccountName As String) Handles moNSManager.OnCancelAllOrdersByAcct
        Dim sNativeError As String = String.Empty

        Try

            Dim sError As String

            If Not Me.CancelAllOrdersInAccount(sAccountName, sError) Then
                Call moNSManager.ShowError(sError)
            End If

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeError)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeError, True)
        End Try
    End Sub

    Private Sub moNSManager_OnClosePosition(ByVal sAccountName As String, ByVal sManagerID As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType) Handles moNSManager.OnClosePosition
        Dim sNativeError As String = String.Empty

        Try

            Dim sError As String

            ' The manager ID from the window is not used. The position is closed by account and
            ' underlyer.
            If Not Me.ClosePosition(sAccountName, sSymbol, sCountry, sExchange, nSymbolType, False, sError) Then
                Call moNSManager.ShowError(sError)
            End If

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeError)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the IBrokerClient CloseAllPositions, this stops at the first failure and shows that
    ''' error. Positions after it are left open.
    ''' </summary>
    Private Sub moNSManager_OnCloseAllPositions() Handles moNSManager.OnCloseAllPositions
        Dim sNativeError As String = String.Empty

        Try

            Dim oOpenPositionManager As VTBase70.IPositionManager
            Dim sError As String

            For Each oOpenPositionManager In mcolOpenPositions.Positions
                With oOpenPositionManager
                    If Not Me.ClosePosition(.AccountName, .Symbol, .Country, .Exchange, .SymbolType, False, sError) Then
                        Call moNSManager.ShowError(sError)
                        Exit Sub
                    End If
                End With
            Next oOpenPositionManager

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeError)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeError, True)
        End Try
    End Sub

    Private Sub moNSManager_OnCloseAllPositionsByAcct(ByVal sAccountName As String) Handles moNSManager.OnCloseAllPositionsByAcct
        Dim sNativeError As String = String.Empty

        Try

            Dim sError As String

            If Not Me.CloseAllPositionsInAccount(sAccountName, sError) Then
                Call moNSManager.ShowError(sError)
            End If

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeError)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the order entry dialog for the chosen account. The order entered there is completed
    ''' and sent through PlaceOrder.
    ''' </summary>
    Private Sub moNSManager_OnPlaceOrder(ByVal sAccountName As String) Handles moNSManager.OnPlaceOrder
        Dim sNativeError As String = String.Empty

        Try

            Dim oOrder As VTBase70.IOrder
            Dim fOrderSetup As frmOrderSetup
            Dim eResp As System.Windows.Forms.DialogResult
            Dim nCompression As Short
            Dim ePeriodicity As enuPeriodicity
            Dim oSymbol As VTBase70.INSSymbol
            Dim sError As String
            Dim tOrderDetails As IBrokerClient.TypePlaceOrderDetails

            fOrderSetup = New frmOrderSetup
            oOrder = New COrder
            oOrder.AccountName = sAccountName
            Call fOrderSetup.Initialize(oOrder, False, False, True)
            eResp = fOrderSetup.ShowDialog(moNSManager)

            If eResp = System.Windows.Forms.DialogResult.OK Then
                fOrderSetup.GetValues(oOrder)
                ' The symbol is looked up for the fixed country "US". Its country, exchange and
                ' type, the current periodicity and compression and the default route then
                ' complete the order.
                Call moOTUtility.GetSymbolInfo(oOrder.Symbol, Me.Country, oSymbol)
                If Not oSymbol Is Nothing Then
                    Call moOTUtility.GetCurrentPC(ePeriodicity, nCompression)
                    oOrder.Periodicity = ePeriodicity
                    oOrder.Compression = nCompression
                    oOrder.Token = ""
                    oOrder.Route = mcolRoutes.DefaultRoute.Name
                    oOrder.Country = oSymbol.Country
                    oOrder.Exchange = oSymbol.Exchange
                    oOrder.SymbolType = oSymbol.SymbolType

                    tOrderDetails.sAccountName = oOrder.AccountName
                    tOrderDetails.sSymbol = oOrder.Symbol
                    tOrderDetails.nPeriodicity = oOrder.Periodicity
                    tOrderDetails.nCompression = oOrder.Compression
                    tOrderDetails.nOrderAction = oOrder.OrderAction
                    tOrderDetails.nOrderType = oOrder.OrderType
                    tOrderDetails.nOrderTIF = oOrder.TimeInForce
                    tOrderDetails.sOrderRoute = oOrder.Route
                    tOrderDetails.fQuantity = oOrder.Quantity
                    tOrderDetails.dStopPrice = oOrder.StopPrice
                    tOrderDetails.dLimitPrice = oOrder.LimitPrice

                    ' Only the fields copied above reach PlaceOrder. The trail offset in the
                    ' details stays zero.
                    If Not Me.PlaceOrder(tOrderDetails, sError) Then
                        Call moNSManager.ShowError(sError)
                    End If
                Else
                    ' The dialog is disposed after this branch, whatever the outcome.
                    MsgBox(TL("Symbol Not found."), MsgBoxStyle.Information, TL("Invalid Symbol"))
                End If
            End If
            Call fOrderSetup.Dispose()

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeError)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeError, True)
        End Try
    End Sub

#End Region

#Region "  Private Method  "

    ''' <summary>
    ''' Adds up AllPositionsValue over every open-position manager of the account, using the
    ''' program's utility and data services. An account with no positions gives 0. It needs
    ''' mcolOpenPositions, so it is only valid while connected.
    ''' </summary>
    Private Function AllPositionsValue(ByVal sAccountName As String) As Double
        Dim oPositionManager As VTBase70.IPositionManager
        Dim dValue As Double

        For Each oPositionManager In mcolOpenPositions.PositionsByAccount(sAccountName)
            dValue += oPositionManager.AllPositionsValue(moOTUtility, moDataManager)
        Next oPositionManager

        Return dValue
    End Function

    ''' <summary>
    ''' Builds a new local account from a server account. The number is the server ID as text, and
    ''' the tax type is always exempt. The default flag is not set here, so callers carry it over
    ''' themselves, as AccountUpdated does.
    ''' </summary>
    Private Function AccountEliteToNS(ByVal oEliteAccount As SWLiveBase.ISWLiveEliteAccount) As VTBase70.IAccount
        Dim oAccount As VTBase70.IAccount

        oAccount = New CAccount

        oAccount.AccountName = oEliteAccount.AccountName
        oAccount.AccountNumber = oEliteAccount.ID.ToString
        oAccount.TaxType = VTBase70.IAccount.enuTaxType.enuTaxExempt
        oAccount.Margin = oEliteAccount.Margin
        oAccount.CurrentBP = oEliteAccount.CurrentBP
        oAccount.CurrentCash = oEliteAccount.CurrentCash
        oAccount.CurrentEquity = oEliteAccount.CurrentEquity
        oAccount.LongPositionsValue = oEliteAccount.LongPositionsValue
        oAccount.ShortPositionsValue = oEliteAccount.ShortPositionsValue

        Return oAccount
    End Function

    ''' <summary>
    ''' Only name, margin and cash go to the server. ID, equity and buying power are filled in on
    ''' the server side and read back in AddAccount.
    ''' </summary>
    Private Function AccountNSToElite(ByVal oAccount As VTBase70.IAccount) As SWLiveBase.ISWLiveEliteAccount
        Dim oAccountElite As SWLiveBase.ISWLiveEliteAccount

        oAccountElite = New SWLiveBase.CSWLiveEliteAccount()

        oAccountElite.AccountName = oAccount.AccountName
        oAccountElite.Margin = oAccount.Margin
        oAccountElite.CurrentCash = oAccount.CurrentCash

        Return oAccountElite
    End Function

    ''' <summary>
    ''' Returns Nothing, and logs at most once per hour, when the server symbol cannot be resolved
    ''' locally. Every caller skips such positions. Each position is its own underlyer, so the
    ''' symbol fields and underlyer fields are the same.
    ''' </summary>
    Private Function PositionEliteToNS(ByVal oElitePosition As SWLiveBase.ISWLiveElitePosition) As VTBase70.IPosition
        Dim oPosition As VTBase70.IPosition
        Dim oSymbol As VTBase70.INSSymbol
        Dim nLoopID1 As Integer

        moOTUtility.GetSymbolInfo(oElitePosition.SymbolObject.Symbol, oElitePosition.SymbolObject.Country, oSymbol)
        If oSymbol Is Nothing Then
            CLogUtils.LogIt(String.Format("{1},{0}: Symbol object could not be loaded.", "PositionEliteToNS", oElitePosition.SymbolObject.Symbol), CLogUtils.enuLogFrequency.OncePerHour)
            Return Nothing
        End If

        oPosition = New CPosition
        oPosition.AccountName = oElitePosition.AccountName

        oPosition.Symbol = oSymbol.Symbol
        oPosition.Country = oSymbol.Country
        oPosition.Exchange = oSymbol.Exchange
        oPosition.SymbolType = oSymbol.SymbolType
        oPosition.UnderlyerSymbol = oSymbol.Symbol
        oPosition.UnderlyerCountry = oSymbol.Country
        oPosition.UnderlyerExchange = oSymbol.Exchange
        oPosition.UnderlyerSymbolType = oSymbol.SymbolType
        oPosition.Margin = oElitePosition.SymbolObject.Margin
        oPosition.PriceFactor = oElitePosition.SymbolObject.PriceFactor

        oPosition.Periodicity = oElitePosition.Periodicity
        oPosition.Compression = oElitePosition.Compression

        ' Aggregate and closeable quantities are both taken from the server's closeable quantity.
        ' Close-long and close-short therefore test the same number that ClosePosition closes.
        oPosition.AggregateQuantity = oElitePosition.CloseableQuantity
        oPosition.CloseableQuantity = oElitePosition.CloseableQuantity

        oPosition.CurrentPL = oElitePosition.CurrentPL
        oPosition.EntryDate = oElitePosition.EntryDate
        oPosition.EntryPrice = oElitePosition.EntryPrice
        oPosition.ExitDate = oElitePosition.ExitDate
        oPosition.ExitPrice = oElitePosition.ExitPrice
        oPosition.PendingBuyQuantity = oElitePosition.PendingBuyQuantity
        oPosition.PendingSellQuantity = oElitePosition.PendingSellQuantity
        oPosition.RealizedPL = oElitePosition.RealizedPL

        oPosition.LastPrice = oElitePosition.LastPrice

        'for each transaction in the position
        If Not oElitePosition.Transactions Is Nothing Then
            For nLoopID1 = 0 To oElitePosition.Transactions.Count - 1
                With oElitePosition.Transactions.Item(nLoopID1)
                    ' Transaction quantities are converted by ToPositionQuantity from the order
                    ' quantity and action, so the transactions add up with the position's sign.
                    oPosition.AddTransaction(CStr(.ID), .OrderExecutionDate, .OrderAction,
                                             .OrderType, SWLiveBase.CBrokerUtility.ToPositionQuantity(.OrderQuantity, .OrderAction),
                                             .OrderExecutionPrice, .OrderCommission, .OrderTotal)
                End With

            Next nLoopID1
        End If
        Return oPosition
    End Function

    ''' <summary>
    ''' Returns Nothing, logged at most once per hour, when the symbol cannot be resolved. The order
    ''' number is the server ID as text, which CancelOrder and ReplaceOrder turn back with CLng.
    ''' LastPrice is taken from the execution price.
    ''' </summary>
    Private Function OrderEliteToNS(ByVal oEliteOrder As SWLiveBase.ISWLiveEliteOrder) As VTBase70.IOrder
        Dim oOrder As VTBase70.IOrder
        Dim oSymbol As VTBase70.INSSymbol

        moOTUtility.GetSymbolInfo(oEliteOrder.SymbolObject.Symbol, oEliteOrder.SymbolObject.Country, oSymbol)
        If oSymbol Is Nothing Then
            CLogUtils.LogIt(String.Format("{1},{0}: Symbol object could not be loaded.", "OrderEliteToNS", oEliteOrder.SymbolObject.Symbol), CLogUtils.enuLogFrequency.OncePerHour)
            Return Nothing
        End If

        oOrder = New COrder
        oOrder.AccountName = oEliteOrder.AccountName

        oOrder.Symbol = oSymbol.Symbol
        oOrder.Country = oSymbol.Country
        oOrder.Exchange = oSymbol.Exchange
        oOrder.SymbolType = oSymbol.SymbolType
        oOrder.UnderlyerSymbol = oSymbol.Symbol
        oOrder.UnderlyerCountry = oSymbol.Country
        oOrder.UnderlyerExchange = oSymbol.Exchange
        oOrder.UnderlyerSymbolType = oSymbol.SymbolType
        oOrder.Margin = oEliteOrder.SymbolObject.Margin
        oOrder.PriceFactor = oEliteOrder.SymbolObject.PriceFactor

        oOrder.Periodicity = oEliteOrder.Periodicity
        oOrder.Compression = oEliteOrder.Compression
        oOrder.Commission = oEliteOrder.OrderCommission
        oOrder.ExecutionDate = oEliteOrder.OrderExecutionDate
        oOrder.ExecutionPrice = oEliteOrder.OrderExecutionPrice
        oOrder.LimitPrice = oEliteOrder.OrderLimitPrice
        oOrder.LastPrice = oEliteOrder.OrderExecutionPrice
        oOrder.OrderAction = oEliteOrder.OrderAction
        oOrder.OrderDate = oEliteOrder.OrderDate
        oOrder.OrderEvent = oEliteOrder.OrderEvent
        oOrder.OrderNumber = oEliteOrder.ID.ToString
        oOrder.Token = oEliteOrder.OrderToken
        oOrder.OrderType = oEliteOrder.OrderType
        oOrder.Quantity = oEliteOrder.OrderQuantity
        oOrder.StopPrice = oEliteOrder.OrderStopPrice
        oOrder.TimeInForce = oEliteOrder.OrderTIF
        oOrder.TrailOffset = oEliteOrder.OrderTrailOffset
        oOrder.OrderAtTime = oEliteOrder.OrderTriggerTime
        oOrder.Message = oEliteOrder.OrderMessage

        Return oOrder
    End Function

    ''' <summary>
    ''' Builds a new server order for PlaceOrder. The symbol object carries only symbol and type.
    ''' The account is identified by its numeric ID, parsed from AccountNumber with CLng.
    ''' </summary>
    Private Function CreateEliteOrder(ByVal oSymbol As VTBase70.INSSymbol,
                                      ByVal oAccount As VTBase70.IAccount,
                                      ByVal sOrderToken As String,
                                      ByVal tOrderDetails As IBrokerClient.TypePlaceOrderDetails) _
                                  As SWLiveBase.ISWLiveEliteOrder

        Dim oOrder As SWLiveBase.ISWLiveEliteOrder = New SWLiveBase.CSWLiveEliteOrder

        oOrder.OrderToken = sOrderToken
        oOrder.AccountID = CLng(oAccount.AccountNumber)
        oOrder.AccountName = oAccount.AccountName

        oOrder.SymbolObject = New SWLiveBase.CSWLiveSymbol

        oOrder.SymbolObject.Symbol = oSymbol.Symbol
        oOrder.SymbolObject.SymbolType = oSymbol.SymbolType

        oOrder.Periodicity = tOrderDetails.nPeriodicity
        oOrder.Compression = tOrderDetails.nCompression
        oOrder.OrderLimitPrice = tOrderDetails.dLimitPrice
        oOrder.OrderAction = tOrderDetails.nOrderAction
        ' Every new order starts as enuOrderNotSubmitted.
        oOrder.OrderEvent = VTBase70.IOrder.enuOrderEvent.enuOrderNotSubmitted
        oOrder.OrderType = tOrderDetails.nOrderType
        oOrder.OrderQuantity = tOrderDetails.fQuantity
        oOrder.OrderStopPrice = tOrderDetails.dStopPrice
        oOrder.OrderTIF = tOrderDetails.nOrderTIF
        oOrder.OrderTrailOffset = tOrderDetails.dTrailOffset
        oOrder.OrderTriggerTime = #1/1/1970#

        Return oOrder
    End Function

    ''' <summary>
    ''' Disconnects the server first, then shuts down the manager window and disposes the trade
    ''' plans. The collections are then dropped, which makes late callbacks exit early. Last, the
    ''' three event handles from Connect are released. It is safe to call when never connected,
    ''' because each object is checked for Nothing first.
    ''' </summary>
    Private Sub DisconnectInternal()
        If Not moEliteBroker Is Nothing Then
            Call moEliteBroker.Disconnect()
        End If


        If Not moNSManager Is Nothing Then
            Call moNSManager.Shutdown()
        End If

        If Not moTradePlanManager Is Nothing Then
            Call moTradePlanManager.Dispose()
        End If

        mcolAccounts = Nothing
        mcolOpenPositions = Nothing
        mcolHistPositions = Nothing
        mcolOpenOrders = Nothing
        mcolHistOrders = Nothing
        mcolRoutes = Nothing
        moTradePlanManager = Nothing

        moNSManager = Nothing

        moNotifyManager.UnadviseAccountEvents(Broker, msAccountHandle)
        moNotifyManager.UnadviseOrderEvents(Broker, msOrderHandle)
        moNotifyManager.UnadvisePositionEvents(Broker, msPositionHandle)
    End Sub

    ''' <summary>
    ''' Polls every 10 ms until the order leaves mcolOpenOrders (True), the collection is gone after
    ''' a disconnect (False), or the timeout passes (False). DoEvents lets queued callbacks such as
    ''' OrderUpdated run while it waits. With no goProcess the loop exits and the function returns
    ''' False.
    ''' </summary>
    Private Function WaitForOrderCancellation(ByVal sOrderNumber As String, ByVal nTimeout As TimeSpan) As Boolean
        Dim dStart As Date
        Dim ex As Exception

        Try

            dStart = Date.Now

            Do
                If mcolOpenOrders Is Nothing Then Return False

                If Not mcolOpenOrders.ContainsOrder(sOrderNumber) Then Return True

                ' Compare is below zero once elapsed time exceeds the timeout. With a 0-second
                ' timeout, this ends the wait at the first check after the order was still
                ' present.
                If TimeSpan.Compare(nTimeout, Date.Now.Subtract(dStart)) < 0 Then Return False

                If goProcess Is Nothing Then Exit Do

                goProcess.DoEvents(True)

                Call Threading.Thread.Sleep(10)
            Loop

        Catch ex2 As Exception
            ex = ex2
            Throw ex
        End Try

    End Function

#End Region

End Class
