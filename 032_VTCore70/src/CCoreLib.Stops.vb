Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70

''' <summary>
''' The core's host services for the plug-ins (IOTUtility): it makes the exit stops from their
''' ProgID, hands out the indicator library and the program's mode, finds symbols in the price-data
''' store and gives the main window; it tells the analysis' subscribers of its votes, shows the
''' brokers' positions in the focus list and switches the chart a trade plan's chevron names.
''' </summary>
Partial Public Class CCoreLib
    Implements IOTUtility

    Private WithEvents moAnalyzeServer As VTProcess70.CAnalyzeServer
    ''' <summary>
    ''' The analysis' subscribers (SubscribeAnalyzeNotification) by their handles.
    ''' </summary>
    Private ReadOnly mcolAnalyzeNotify As New Generic.Dictionary(Of String, INSAnalyzeNotify)
    ''' <summary>
    ''' The brokerage options' send-to-Elite flags of the brokers' accounts.
    ''' </summary>
    Private ReadOnly moEliteAccounts As New VTBrokerageEngine70.CEliteAccountManager

    ''' <summary>
    ''' Makes the stop of ProgID sProgID ("Assembly.Class", e.g.
    ''' "VTOptionSupport70.CStops_PositionFixedLoss"); Nothing, with a line in the log, when no stop
    ''' can be made from it.
    ''' </summary>
    Private Function IOTUtility_CreateStop(ByVal sProgID As String) As CStopBase Implements IOTUtility.CreateStop
        Dim sNativeInfo As String = String.Empty
        Dim oStop As CStopBase = Nothing
        Try
            oStop = TryCast(CreateObject(sProgID), CStopBase)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' CreateObject raises error 429 for a ProgID that names no class; the line below logs it.
        End Try
        If oStop Is Nothing Then modOTError.Log("CreateStop: no stop can be made from {0}", sProgID)
        Return oStop
    End Function

    Private Function IOTUtility_IndicatorLib() As CIndicatorLibBase Implements IOTUtility.IndicatorLib
        Return New VTIndi70.CIndicatorLib
    End Function

    Private ReadOnly Property IOTUtility_Mode() As enuMode Implements IOTUtility.Mode
        Get
            Return goGlobals.Mode
        End Get
    End Property

    Private Function IOTUtility_SimMode() As Boolean Implements IOTUtility.SimMode
        Return goGlobals.Mode = enuMode.SIMULATION_MODE
    End Function

    Private ReadOnly Property IOTUtility_Name() As String Implements IBrokerEventsNotify.Name, IOrderEventsNotify.Name, IPositionEventsNotify.Name, IOrderNotificationEventsNotify.Name, IAlertNotify.Name, IFulcrumNotify.Name
        Get
            NotJoined("IOTUtility.Name")
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The Elite client's connection state (its Connected and Disconnected callbacks), handed on
    ''' as the Elite connection's.
    ''' </summary>
    Private Sub IOTUtility_RelayBrokerConnection(ByVal bConnection As Boolean) Implements IOTUtility.RelayBrokerConnection
        IOTUtility_RelayEliteConnection(bConnection)
    End Sub

    ''' <summary>
    ''' Clears the positions the focus list shows, before a broker loads its open positions; False
    ''' with no profile open.
    ''' </summary>
    Private Function IOTUtility_ResetOpenPositions() As Boolean Implements IOTUtility.ResetOpenPositions, IOTSignalWatch.ResetOpenPositions
        If goProfile Is Nothing Then Return False
        CType(goProfile, CProfile).ClearPositions()
        FLRefresh()
        Return True
    End Function

    ''' <summary>
    ''' Shows a broker's position on the focus list's row of its symbol: the quantity held (negative
    ''' when short), its current price and the date of its last trade; a closed position clears
    ''' them.
    ''' </summary>
    Private Sub IOTUtility_SetFLPositionValue(ByVal oPosition As IPosition) Implements IOTUtility.SetFLPositionValue
        Dim dLastTrade As Date = Nothing

        If goProfile Is Nothing OrElse oPosition Is Nothing Then Exit Sub
        If Not oPosition.Transactions Is Nothing Then
            For Each tTransaction As IPosition.TypePositionTransaction In oPosition.Transactions
                If tTransaction.dTransDate > dLastTrade Then dLastTrade = tTransaction.dTransDate
            Next tTransaction
        End If
        CType(goProfile, CProfile).SetPosition(oPosition.UnderlyerSymbol, oPosition.UnderlyerCountry, oPosition.CloseableQuantity, oPosition.LastPrice, dLastTrade)
        FLRefresh()
    End Sub

    ''' <summary>
    ''' The program's main window.
    ''' </summary>
    Private Sub IOTUtility_MainWindowDetails(ByRef oWindow As IWindowInfo) Implements IOTUtility.MainWindowDetails
        oWindow = goMainWindow
    End Sub

    ''' <summary>
    ''' The symbol of the country as the price-data store holds it (with its exchange), of the type
    ''' the profile gives it (as its chart has it), else a stock; False, and oSymbol Nothing, when the
    ''' store has no bars of it.
    ''' </summary>
    Private Function IOTUtility_GetSymbolInfo(ByVal sSymbol As String, ByVal sCountry As String, ByRef oSymbol As INSSymbol) As Boolean Implements IOTUtility.GetSymbolInfo
        Dim tInfo As TypeSymbolInfo = Nothing
        Dim nSymbolType As enuSymbolType = enuSymbolType.enuSymbolTypeStock

        oSymbol = Nothing
        If goGlobals.goLoadSave Is Nothing OrElse Not goGlobals.goLoadSave.GetSymbolInfo(String.Empty, sSymbol, tInfo) Then Return False
        If Not String.Equals(tInfo.sCountry, sCountry, StringComparison.OrdinalIgnoreCase) Then Return False
        If Not goWorld Is Nothing Then goWorld.FindSymbolEx(sSymbol, Nothing, Nothing, Nothing, Nothing, Nothing, nSymbolType)
        oSymbol = New VTProcess70.CSymbol().GetSymbol(sSymbol, tInfo.sCountry, tInfo.sExchange, nSymbolType)
        Return True
    End Function

    Private Sub IOTUtility_GetCurrentPC(ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short) Implements IOTUtility.GetCurrentPC
        If mfrmChart Is Nothing Then Exit Sub
        nPeriodicity = mfrmChart.Periodicity
        nCompression = mfrmChart.Compression
    End Sub

    ''' <summary>
    ''' The stops' ProgIDs by name (modSDK); the indicator and system collections are not joined yet.
    ''' </summary>
    Private Function IOTUtility_GetSDKCollection(ByVal nType As IOTUtility.enuSDKCollectionType) As SortedList Implements IOTUtility.GetSDKCollection
        If nType = IOTUtility.enuSDKCollectionType.enuStops Then Return gcolAllStops
        NotJoined("IOTUtility.GetSDKCollection")
        Return Nothing
    End Function

    Private Sub IOTUtility_RefreshChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements IOTUtility.RefreshChart
        For Each frm As frmChart In Application.OpenForms.OfType(Of frmChart).Where(Function(f) String.Equals(f.RTData.Symbol, sSymbol, StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(f.RTData.Country, sCountry, StringComparison.OrdinalIgnoreCase)).ToList
            frm.Redraw()
        Next
    End Sub

    Private Sub IOTUtility_RefreshCharts() Implements IOTUtility.RefreshCharts
        For Each frm As frmChart In Application.OpenForms.OfType(Of frmChart).ToList
            frm.Redraw()
        Next
    End Sub

    Private Function IOTUtility_GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotify) As IOTRTData Implements IOTUtility.GetDataReference
        NotJoined("IOTUtility.GetDataReference")
        Return Nothing
    End Function

    Private Sub IOTUtility_FreeDataReference(ByVal oData As IOTRTData, ByVal oDataNotify As IOTDataNotify) Implements IOTUtility.FreeDataReference
        NotJoined("IOTUtility.FreeDataReference")
    End Sub

    ''' <summary>
    ''' Keeps oNotify under a new handle: after each analysis of a symbol it is told of the vote of
    ''' the timeframe analysed and of the patterns found (moAnalyzeServer_Voted).
    ''' </summary>
    Private Sub IOTUtility_SubscribeAnalyzeNotification(ByVal oNotify As INSAnalyzeNotify, ByRef sHandle As String) Implements IOTUtility.SubscribeAnalyzeNotification, IOTSignalWatch.SubscribeAnalyzeNotification
        sHandle = Guid.NewGuid.ToString
        SyncLock mcolAnalyzeNotify
            mcolAnalyzeNotify.Add(sHandle, oNotify)
        End SyncLock
        moAnalyzeServer = VTProcess70.goAnalyzeServer
    End Sub

    Private Sub IOTUtility_UnSubscribeAnalyzeNotification(ByVal sHandle As String) Implements IOTUtility.UnSubscribeAnalyzeNotification, IOTSignalWatch.UnSubscribeAnalyzeNotification
        SyncLock mcolAnalyzeNotify
            mcolAnalyzeNotify.Remove(sHandle)
        End SyncLock
    End Sub

    ''' <summary>
    ''' A symbol's analysis voted on a timeframe: each subscriber is told of the vote (the current
    ''' and previous bar's signal and advisor of the strategy shown) and of the patterns found, for
    ''' the profile open.
    ''' </summary>
    Private Sub moAnalyzeServer_Voted(ByVal oAnalysis As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Handles moAnalyzeServer.Voted
        Dim sNativeInfo As String = String.Empty
        Try
            Dim aoNotify() As INSAnalyzeNotify
            Dim nSignal, nPreviousSignal, nSignalOP, nPreviousSignalOP As Integer
            Dim nAdv, nPreviousAdv As Short
            Dim sStrategy As String = String.Empty
            Dim atPatterns() As TypePatternInfo = Nothing

            SyncLock mcolAnalyzeNotify
                aoNotify = mcolAnalyzeNotify.Values.ToArray
            End SyncLock
            If aoNotify.Length = 0 Then Exit Sub
            oAnalysis.GetSignalInfo(nPeriodicity, nCompression, nSignal, nAdv, nPreviousSignal, nPreviousAdv, nSignalOP, nPreviousSignalOP, sStrategy)
            oAnalysis.GetPatternInfo(nPeriodicity, nCompression, atPatterns)
            For Each oNotify As INSAnalyzeNotify In aoNotify
                oNotify.NotifyVote(oAnalysis.Symbol, oAnalysis.Country, oAnalysis.Exchange, oAnalysis.SymbolType, nPeriodicity, nCompression, OpenProfileName(), sStrategy, nSignal, nAdv, nPreviousSignal, nPreviousAdv, nSignalOP, nPreviousSignalOP)
                If Not atPatterns Is Nothing AndAlso atPatterns.Length > 0 Then oNotify.NotifyPattern(oAnalysis.Symbol, oAnalysis.Country, oAnalysis.Exchange, oAnalysis.SymbolType, nPeriodicity, nCompression, OpenProfileName(), atPatterns)
            Next oNotify
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the graph to the price plot of the open chart of the symbol's bars of that timeframe
    ''' and draws it; False while no such chart is open.
    ''' </summary>
    Private Function IOTUtility_AddGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean Implements IOTUtility.AddGraph
        Dim frm As frmChart = FindChart(sSymbol, sCountry, nSymbolType, nPeriodicity, nCompression)

        If frm Is Nothing Then Return False
        frm.Chart.AddGraph(oGraph, enuPCDChartZone.enuChartZonePricePlot)
        frm.Redraw()
        Return True
    End Function

    Private Function IOTUtility_ChangeGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean Implements IOTUtility.ChangeGraph
        NotJoined("IOTUtility.ChangeGraph")
        Return Nothing
    End Function

    Private Function IOTUtility_DeleteGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean Implements IOTUtility.DeleteGraph
        Dim frm As frmChart = FindChart(sSymbol, sCountry, nSymbolType, nPeriodicity, nCompression)
        Dim oDeleted As Object = oGraph

        If frm Is Nothing Then Return False
        CType(frm.Chart, IOTGraphManager).DeleteGraph(oDeleted)
        frm.Redraw()
        Return True
    End Function

    Private Function IOTUtility_GetGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nGraphType As enuGraphType, ByVal nTag As Integer) As IOTGraph Implements IOTUtility.GetGraph
        NotJoined("IOTUtility.GetGraph")
        Return Nothing
    End Function

    ''' <summary>
    ''' Selects the graph on the open chart of the symbol's bars of that timeframe that holds it;
    ''' False while no such chart holds it.
    ''' </summary>
    Private Function IOTUtility_SelectGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean Implements IOTUtility.SelectGraph
        Dim frm As frmChart = FindChart(sSymbol, sCountry, nSymbolType, nPeriodicity, nCompression)

        If frm Is Nothing OrElse Not oGraph.PictureObject Is frm.Chart Then Return False
        CType(frm.Chart, IOTPicture).GraphSelChange(oGraph)
        frm.Redraw()
        Return True
    End Function

    Private Function IOTUtility_GetMarketDate(ByVal oTP As INSTradePeriodPC) As Date Implements IOTUtility.GetMarketDate
        NotJoined("IOTUtility.GetMarketDate")
        Return Nothing
    End Function

    Private Sub IOTUtility_EnableTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nAlertID As Integer, ByVal bEnable As Boolean, ByVal nAlertLine As Short) Implements IOTUtility.EnableTrendlineAlert
        NotJoined("IOTUtility.EnableTrendlineAlert")
    End Sub

    Private Sub IOTUtility_RemoveTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nAlertID As Integer, ByVal bRemoveChart As Boolean) Implements IOTUtility.RemoveTrendlineAlert
        NotJoined("IOTUtility.RemoveTrendlineAlert")
    End Sub

    Private Sub IOTUtility_RemoveFulcrum(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFulcrumID As Integer) Implements IOTUtility.RemoveFulcrum
        NotJoined("IOTUtility.RemoveFulcrum")
    End Sub

    Private Function IOTUtility_LoadedPCs(ByRef anPeriodicities() As enuPeriodicity, ByRef anCompressions() As Short) As Long Implements IOTUtility.LoadedPCs
        NotJoined("IOTUtility.LoadedPCs")
        Return Nothing
    End Function

    Private Sub IOTUtility_SetBroker(ByVal sBroker As String) Implements IOTUtility.SetBroker
        NotJoined("IOTUtility.SetBroker")
    End Sub

    Private Sub IOTUtility_RefreshRowFL(ByVal sSymbol As String) Implements IOTUtility.RefreshRowFL
        NotJoined("IOTUtility.RefreshRowFL")
    End Sub

    Private Function IOTUtility_EnsureSymbolInFL(ByVal oSymbol As INSSymbol) As Boolean Implements IOTUtility.EnsureSymbolInFL
        NotJoined("IOTUtility.EnsureSymbolInFL")
        Return Nothing
    End Function

    Private Sub IOTUtility_ReplaceChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IOTUtility.ReplaceChart
        ReplaceChart(sSymbol, False, False)
    End Sub

    ''' <summary>
    ''' Switches the active chart to the bars of that periodicity and compression.
    ''' </summary>
    Private Sub IOTUtility_PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IOTUtility.PeriodicityCompression, IOTSignalWatch.PeriodicityCompression
        If mfrmChart Is Nothing Then Exit Sub
        ShowChart(mfrmChart.RTData.Symbol, mfrmChart.RTData.Country, mfrmChart.RTData.Exchange, mfrmChart.RTData.SymbolType, nPeriodicity, nCompression)
    End Sub

    Private Sub IOTUtility_MainChartDetails(ByRef oWindow As IWindowInfo) Implements IOTUtility.MainChartDetails
        NotJoined("IOTUtility.MainChartDetails")
    End Sub

    Private Sub IOTUtility_NotificationsAlert(ByVal bEnable As Boolean) Implements IOTUtility.NotificationsAlert
        NotJoined("IOTUtility.NotificationsAlert")
    End Sub

    Private Sub IOTUtility_PerformDalrizaSubCheck() Implements IOTUtility.PerformDalrizaSubCheck
        NotJoined("IOTUtility.PerformDalrizaSubCheck")
    End Sub

    Private Sub IOTUtility_RefreshBrokerList() Implements IOTUtility.RefreshBrokerList
        NotJoined("IOTUtility.RefreshBrokerList")
    End Sub

    ''' <summary>
    ''' The Elite connection changed: its client keeps the state (the broker manager's
    ''' EliteConnected reads it there), and the change is logged.
    ''' </summary>
    Private Sub IOTUtility_RelayEliteConnection(ByVal bConnection As Boolean) Implements IOTUtility.RelayEliteConnection, IOTSignalWatch.EliteConnectionUpdate
        modOTError.Log("Elite Broker {0}", If(bConnection, "connected", "disconnected"))
    End Sub

    Private Function IOTUtility_DoBrokerageAgreementCheck() As Boolean Implements IOTUtility.DoBrokerageAgreementCheck
        NotJoined("IOTUtility.DoBrokerageAgreementCheck")
        Return Nothing
    End Function

    ''' <summary>
    ''' Whether the trades of the broker's account are sent to Elite: the brokerage options' flag
    ''' (CEliteAccountManager), False until set.
    ''' </summary>
    Private Function IOTUtility_GetSendTradesToElite(ByVal sBroker As String, ByVal sAccountName As String) As Boolean Implements IOTUtility.GetSendTradesToElite
        Return moEliteAccounts(sBroker, sAccountName)
    End Function

    Private Sub IOTUtility_SetSendTradesToElite(ByVal sBroker As String, ByVal sAccountName As String, ByVal bSend As Boolean) Implements IOTUtility.SetSendTradesToElite
        moEliteAccounts(sBroker, sAccountName) = bSend
    End Sub

    ''' <summary>
    ''' The current vote of the symbol's analysis of that timeframe: the date of the bar the signal
    ''' began on, of the bar after it (the entry; the signal's own on the last bar), its advisor, and
    ''' the closest stop (the strategies make no stops: none, at 0); False, the arguments as they
    ''' were, when the profile's symbol has no signal there.
    ''' </summary>
    Private Function IOTUtility_CurrentOrderDetails(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single) As Boolean Implements IOTUtility.CurrentOrderDetails, IOTSignalWatch.CurrentOrderDetails
        Dim oWorld As CWorld = TryCast(goWorld, CWorld)
        Dim tStats As TSTATS = Nothing

        If oWorld Is Nothing Then Return False
        For j As Integer = 0 To oWorld.NumSymbols - 1
            Dim oData As VTProcess70.CRTData = oWorld.SymbolData(j)
            If String.Equals(oData.Symbol, sSymbol, StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(oData.Country, sCountry, StringComparison.OrdinalIgnoreCase) Then
                Dim oDP As IOTDP = oData.DP(nPeriodicity, nCompression)
                Dim oSignals As INSVotingSignals = CType(oWorld.SymbolAnalysis(j), IAnalyze).SignalsPC(String.Empty, nPeriodicity, nCompression)
                If oDP Is Nothing OrElse oSignals Is Nothing Then Return False
                oSignals.VotedStatistics(nPeriodicity, nCompression, tStats)
                If tStats.sig = enuVotingSignals.novs_none OrElse tStats.DaysInSig <= 0 OrElse tStats.DaysInSig > oDP.NumRec Then Return False
                dSignalDate = oDP.Date(oDP.NumRec - tStats.DaysInSig)
                dEntryDate = oDP.Date(Math.Min(oDP.NumRec - tStats.DaysInSig + 1, oDP.NumRec - 1))
                nAdvisor = tStats.adv
                sClosestStop = String.Empty
                fClosestStopLevel = 0
                Return True
            End If
        Next j
        Return False
    End Function

    ''' <summary>
    ''' The program has one view of a symbol's sessions: the symbol's chart is shown in the active
    ''' chart's timeframe (daily without one).
    ''' </summary>
    Private Sub IOTUtility_SwitchSessionsView(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements IOTUtility.SwitchSessionsView, IOTSignalWatch.SwitchSessionsView
        If mfrmChart Is Nothing Then
            ShowChart(sSymbol, sCountry, sExchange, nSymbolType, enuPeriodicity.enuPeriodDaily, 1)
        Else
            ShowChart(sSymbol, sCountry, sExchange, nSymbolType, mfrmChart.Periodicity, mfrmChart.Compression)
        End If
    End Sub

    Private ReadOnly Property IOTUtility_ActiveChartHandle() As Integer Implements IOTUtility.ActiveChartHandle
        Get
            Return If(mfrmChart Is Nothing, 0, mfrmChart.Handle.ToInt32)
        End Get
    End Property

    Private ReadOnly Property IOTUtility_ProUser() As Boolean Implements IOTUtility.ProUser
        Get
            NotJoined("IOTUtility.ProUser")
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The customer number of this installation's registration: registration is refused here
    ''' (CSecurity), so there is none, 0, as the broker manager is given at start.
    ''' </summary>
    Private ReadOnly Property IOTUtility_CustNum() As Integer Implements IOTUtility.CustNum
        Get
            Return 0
        End Get
    End Property

    Private ReadOnly Property IOTUtility_ProfileName() As String Implements IOTUtility.ProfileName
        Get
            Return OpenProfileName()
        End Get
    End Property

    Private Sub IOTUtility_OnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean) Implements IBrokerEventsNotify.OnLogon
        NotJoined("IOTUtility.OnLogon")
    End Sub

    Private Sub IOTUtility_OnConnect(ByVal sBroker As String) Implements IBrokerEventsNotify.OnConnect
        NotJoined("IOTUtility.OnConnect")
    End Sub

    Private Sub IOTUtility_OnDisconnect(ByVal sBroker As String) Implements IBrokerEventsNotify.OnDisconnect
        NotJoined("IOTUtility.OnDisconnect")
    End Sub

    Private Sub IOTUtility_QuotesOnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean) Implements IBrokerEventsNotify.QuotesOnLogon
        NotJoined("IOTUtility.QuotesOnLogon")
    End Sub

    Private Sub IOTUtility_QuotesOnConnect(ByVal sBroker As String) Implements IBrokerEventsNotify.QuotesOnConnect
        NotJoined("IOTUtility.QuotesOnConnect")
    End Sub

    Private Sub IOTUtility_QuotesOnDisconnect(ByVal sBroker As String) Implements IBrokerEventsNotify.QuotesOnDisconnect
        NotJoined("IOTUtility.QuotesOnDisconnect")
    End Sub

    Private Sub IOTUtility_OrderSubmitted(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderSubmitted
        NotJoined("IOTUtility.OrderSubmitted")
    End Sub

    Private Sub IOTUtility_OrderAcknowledged(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderAcknowledged
        NotJoined("IOTUtility.OrderAcknowledged")
    End Sub

    Private Sub IOTUtility_OrderExecuted(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderExecuted
        NotJoined("IOTUtility.OrderExecuted")
    End Sub

    Private Sub IOTUtility_OrderExecuting(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderExecuting
        NotJoined("IOTUtility.OrderExecuting")
    End Sub

    Private Sub IOTUtility_OrderReplacePlaced(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderReplacePlaced
        NotJoined("IOTUtility.OrderReplacePlaced")
    End Sub

    Private Sub IOTUtility_OrderReplaceRejected(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderReplaceRejected
        NotJoined("IOTUtility.OrderReplaceRejected")
    End Sub

    Private Sub IOTUtility_OrderRemoved(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderRemoved
        NotJoined("IOTUtility.OrderRemoved")
    End Sub

    ''' <summary>
    ''' An order could not be submitted or processed: the log and the user are told why.
    ''' </summary>
    Private Sub IOTUtility_OrderSubmissionError(ByVal oOrder As IOrder, ByVal sError As String) Implements IOrderEventsNotify.OrderSubmissionError
        modOTError.Log("Order submission error, {0}: {1}", If(oOrder Is Nothing, String.Empty, oOrder.Symbol), sError)
        If Not gbAutoTesting Then Call New VTBrokerageUI70.frmAlert().ShowAlert(TL("Order Failed"), sError, 60)
    End Sub

    Private Sub IOTUtility_OrderHistoryAdded(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderHistoryAdded
        NotJoined("IOTUtility.OrderHistoryAdded")
    End Sub

    Private Sub IOTUtility_OrderHistoryRemoved(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderHistoryRemoved
        NotJoined("IOTUtility.OrderHistoryRemoved")
    End Sub

    Private Sub IOTUtility_PositionAdded(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionAdded
        NotJoined("IOTUtility.PositionAdded")
    End Sub

    Private Sub IOTUtility_PositionRemoved(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionRemoved
        NotJoined("IOTUtility.PositionRemoved")
    End Sub

    Private Sub IOTUtility_PositionUpdated(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionUpdated
        NotJoined("IOTUtility.PositionUpdated")
    End Sub

    Private Sub IOTUtility_PositionHistoryAdded(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionHistoryAdded
        NotJoined("IOTUtility.PositionHistoryAdded")
    End Sub

    Private Sub IOTUtility_PositionHistoryRemoved(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionHistoryRemoved
        NotJoined("IOTUtility.PositionHistoryRemoved")
    End Sub

    Private Sub IOTUtility_PositionHistoryUpdated(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionHistoryUpdated
        NotJoined("IOTUtility.PositionHistoryUpdated")
    End Sub

    Private Sub IOTUtility_OrderNotificationSubmitted(ByVal oOrder As IOrder) Implements IOrderNotificationEventsNotify.OrderNotificationSubmitted
        NotJoined("IOTUtility.OrderNotificationSubmitted")
    End Sub

    Private Sub IOTUtility_OrderNotificationAcknowledged(ByVal oOrder As IOrder) Implements IOrderNotificationEventsNotify.OrderNotificationAcknowledged
        NotJoined("IOTUtility.OrderNotificationAcknowledged")
    End Sub

    Private Sub IOTUtility_OrderNotificationRemoved(ByVal oOrder As IOrder) Implements IOrderNotificationEventsNotify.OrderNotificationRemoved
        NotJoined("IOTUtility.OrderNotificationRemoved")
    End Sub

    Private Sub IOTUtility_OrderNotificationHistoryAdded(ByVal oOrder As IOrder) Implements IOrderNotificationEventsNotify.OrderNotificationHistoryAdded
        NotJoined("IOTUtility.OrderNotificationHistoryAdded")
    End Sub

    Private Sub IOTUtility_OrderNotificationHistoryDeleted(ByVal oOrder As IOrder) Implements IOrderNotificationEventsNotify.OrderNotificationHistoryDeleted
        NotJoined("IOTUtility.OrderNotificationHistoryDeleted")
    End Sub

    Private Sub IOTUtility_AlertFired(ByVal oAlert As IAlert) Implements IAlertNotify.AlertFired
        NotJoined("IOTUtility.AlertFired")
    End Sub

    Private Sub IOTUtility_FulcrumFired(ByVal oFulcrum As IFulcrum) Implements IFulcrumNotify.FulcrumFired
        NotJoined("IOTUtility.FulcrumFired")
    End Sub

    Private Sub IOTUtility_Dispose() Implements System.IDisposable.Dispose
        NotJoined("IOTUtility.Dispose")
    End Sub

End Class
