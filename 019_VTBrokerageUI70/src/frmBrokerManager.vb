Option Strict Off
Option Explicit On

Imports VTBase70
Imports VTUtility70
Imports VTBrokerageUtility70

''' <summary>
''' A broker client's window: the accounts and the current account's open orders on one tab, its
''' open and historical positions on the other. The client fills the lists (AccountsAdded,
''' OpenOrdersAdded, ...), keeps them current through the notify interfaces it is advised with,
''' and carries out what the user asks through the events. Closing the window hides it; Shutdown
''' ends it.
''' </summary>
Public Class frmBrokerManager
    Implements IAccountEventsNotify
    Implements IOrderEventsNotify
    Implements IPositionEventsNotify

    ''' <summary>
    ''' Returned by NotifyName as the Name of each of the three notify interfaces this window
    ''' implements.
    ''' </summary>
    Private Const NOTIFY_NAME As String = "Broker Manager"

    Public Event OnAccountAdd()
    Public Event OnAccountChanged(ByVal sAccountName As String)
    Public Event OnAccountRemove(ByVal sAccountName As String)
    Public Event OnCancelOrder(ByVal sOrderNumber As String)
    Public Event OnCancelAllOrdersByAcct(ByVal sAccountName As String)
    ''' <summary>
    ''' The account, manager ID and full symbol identity (symbol, country, exchange, type) come from
    ''' the positions list and are relayed unchanged.
    ''' </summary>
    Public Event OnClosePosition(ByVal sAccountName As String, ByVal sManagerID As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Public Event OnCloseAllPositions()
    Public Event OnCloseAllPositionsByAcct(ByVal sAccountName As String)
    Public Event OnPlaceOrder(ByVal sAccountName As String)

    ''' <summary>
    ''' The client's accounts, kept current by the client; the list shows their names.
    ''' </summary>
    Private mcolAccounts As IAccountCollection
    ''' <summary>
    ''' Set only by Shutdown; while it is False, a close the user starts is turned into a hide.
    ''' </summary>
    Private mbShutdown As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Broker Manager")
        tabAccounts.Text = TL("Accounts / Orders")
        tabPositions.Text = TL("Positions")
        lblAccount.Text = TL("Account:")
        cmdAddAccount.Text = TL("&Add Account")
        cmdRemoveAccount.Text = TL("&Remove Account")
    End Sub

#Region " Public Procedures "

    ''' <summary>
    ''' Sets up the lists (column layouts and sorts from the brokerage settings) and lists the
    ''' accounts. bLiveBroker: orders can't be placed or edited here; bVirtualBroker: positions
    ''' can't be opened or edited here. nParentHandle: the window this one stays in front of.
    ''' </summary>
    Public Sub Initialize(ByVal colAccounts As IAccountCollection, ByVal bLiveBroker As Boolean, ByVal bVirtualBroker As Boolean, ByVal nParentHandle As Integer)
        ' One settings store serves all three lists and is disposed once they have read their
        ' column layouts and sorts.
        Using oIni As New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
            ' Only the orders list gets bLiveBroker; the positions and history lists both get
            ' bVirtualBroker.
            ctlOrders.Initialize(oIni, bLiveBroker)
            ctlPositions.Initialize(oIni, bVirtualBroker)
            ctlHistory.Initialize(oIni, bVirtualBroker)
        End Using
        ' Control.FromHandle gives Nothing for a handle with no .NET control behind it, and
        ' TryCast gives Nothing for a control that is not a Form; either way the window has no
        ' owner.
        Me.Owner = TryCast(Control.FromHandle(New IntPtr(nParentHandle)), Form)
        ' The lists must already be initialized here: selecting an account below raises
        ' SelectedIndexChanged, which switches all three lists to it.
        AccountsAdded(colAccounts)
    End Sub

    Public Sub ShowAccountInfo()
        ShowTab(tabAccounts)
    End Sub

    ''' <summary>
    ''' Orders share the accounts tab, so this shows the same tab as ShowAccountInfo.
    ''' </summary>
    Public Sub ShowOrderInfo()
        ShowTab(tabAccounts)
    End Sub

    Public Sub ShowPositionInfo()
        ShowTab(tabPositions)
    End Sub

    Public Sub ShowError(ByVal sError As String)
        MsgBox(sError, MsgBoxStyle.Exclamation, Me.Text)
    End Sub

    ''' <summary>
    ''' Lists the accounts' names and shows the default account (the first when none is).
    ''' </summary>
    Public Sub AccountsAdded(ByVal colAccounts As IAccountCollection)
        Dim oAccount As IAccount

        ' The collection is stored even when it is Nothing, so later lookups by name use the
        ' latest collection handed in.
        mcolAccounts = colAccounts
        cboAccounts.Items.Clear()
        ' With no collection the list is left empty and nothing is selected.
        If colAccounts Is Nothing Then Exit Sub
        For Each oAccount In colAccounts.Accounts
            cboAccounts.Items.Add(oAccount.AccountName)
        Next oAccount
        ' Example: with accounts A, B and C and default B, B is selected; with no default, A
        ' (index 0) is; with no accounts, nothing is.
        oAccount = colAccounts.DefaultAccount
        If Not oAccount Is Nothing Then
            cboAccounts.SelectedItem = oAccount.AccountName
        ElseIf cboAccounts.Items.Count > 0 Then
            cboAccounts.SelectedIndex = 0
        End If
    End Sub

    Public Sub OpenOrdersAdded(ByVal colOrders As IOrderCollection)
        ' The orders list does all the work; this form only forwards the collection.
        ctlOrders.AddOpenOrders(colOrders)
    End Sub

    ''' <summary>
    ''' The window lists no historical orders: none of its lists shows them.
    ''' </summary>
    Public Sub HistOrdersAdded(ByVal colOrders As IOrderCollection)
    End Sub

    Public Sub OpenPositionsAdded(ByVal colPositions As IPositionCollection)
        ctlPositions.AddOpenPositions(colPositions)
    End Sub

    Public Sub HistPositionsAdded(ByVal colPositions As IPositionHistCollection)
        ctlHistory.AddHistPositions(colPositions)
    End Sub

    ''' <summary>
    ''' Saves the lists' layouts and sorts and closes the window for good.
    ''' </summary>
    Public Sub Shutdown()
        ' The same settings store that Initialize read from receives each list's layout and sort.
        Using oIni As New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
            ctlOrders.Terminate(oIni)
            ctlPositions.Terminate(oIni)
            ctlHistory.Terminate(oIni)
        End Using
        ' The flag must be set before Close, or FormClosing would cancel the close and hide the
        ' window instead.
        mbShutdown = True
        Me.Close()
    End Sub

#End Region

#Region " Private Procedures "

    Private Sub ShowTab(ByVal oTab As TabPage)
        ' Selecting the tab first means a hidden window reappears already on the requested tab.
        tabMain.SelectedTab = oTab
        Me.Show()
    End Sub

    ''' <summary>
    ''' Shows the account's cash and equity when it is the one shown.
    ''' </summary>
    Private Sub ShowAccount(ByVal oAccount As IAccount)
        ' AccountUpdated reports changes for every account, so only the one selected in the list
        ' updates the label; the name comparison ignores case.
        If StrComp(oAccount.AccountName, CStr(cboAccounts.SelectedItem), CompareMethod.Text) <> 0 Then Exit Sub
        ' The two currency-formatted amounts fill the %1 and %2 placeholders of the translated
        ' text.
        lblAccountInfo.Text = TL("Cash: %1  Equity: %2", FormatCurrency(oAccount.CurrentCash), FormatCurrency(oAccount.CurrentEquity))
    End Sub

    Private Sub frmBrokerManager_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Example: the user clicks the close box before Shutdown, so the close is cancelled and
        ' the window is hidden; any other close reason, or a close after Shutdown, goes through.
        If mbShutdown Or e.CloseReason <> CloseReason.UserClosing Then Exit Sub
        e.Cancel = True
        Me.Hide()
    End Sub

    Private Sub cboAccounts_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboAccounts.SelectedIndexChanged
        ' FilterNativeException fills this with native details while it decides whether to catch.
        Dim sNativeInfo As String = String.Empty

        Try
            ' Looked up in the collection last passed to AccountsAdded, by the name now selected.
            Dim oAccount As IAccount = mcolAccounts.Account(CStr(cboAccounts.SelectedItem))

            ' All three lists and the cash label follow the same account, so they always show one
            ' account together.
            ctlOrders.ChangeAccount(oAccount)
            ctlPositions.ChangeAccount(oAccount)
            ctlHistory.ChangeAccount(oAccount)
            ShowAccount(oAccount)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' The user's choice becomes the client's default account.
    ''' </summary>
    Private Sub cboAccounts_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles cboAccounts.SelectionChangeCommitted
        ' SelectionChangeCommitted fires only for the user's own choice, not when code sets
        ' SelectedItem, so programmatic selections never raise OnAccountChanged.
        RaiseEvent OnAccountChanged(CStr(cboAccounts.SelectedItem))
    End Sub

    Private Sub cmdAddAccount_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAddAccount.Click
        RaiseEvent OnAccountAdd()
    End Sub

    Private Sub cmdRemoveAccount_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRemoveAccount.Click
        ' With no account selected there is nothing to remove, so no event is raised.
        If cboAccounts.SelectedItem Is Nothing Then Exit Sub
        RaiseEvent OnAccountRemove(CStr(cboAccounts.SelectedItem))
    End Sub

    ''' <summary>
    ''' These handlers relay the lists' requests outward unchanged, so the client handles every
    ''' order and position action.
    ''' </summary>
    Private Sub ctlOrders_OnCancelOrder(ByVal sOrderNumber As String) Handles ctlOrders.OnCancelOrder
        RaiseEvent OnCancelOrder(sOrderNumber)
    End Sub

    Private Sub ctlOrders_OnCancelAllOrdersByAcct(ByVal sAccountName As String) Handles ctlOrders.OnCancelAllOrdersByAcct
        RaiseEvent OnCancelAllOrdersByAcct(sAccountName)
    End Sub

    Private Sub ctlOrders_OnPlaceOrder(ByVal sAccountName As String) Handles ctlOrders.OnPlaceOrder
        RaiseEvent OnPlaceOrder(sAccountName)
    End Sub

    Private Sub ctlPositions_OnClosePosition(ByVal sAccountName As String, ByVal sManagerID As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Handles ctlPositions.OnClosePosition
        RaiseEvent OnClosePosition(sAccountName, sManagerID, sSymbol, sCountry, sExchange, nSymbolType)
    End Sub

    Private Sub ctlPositions_OnCloseAllPositions() Handles ctlPositions.OnCloseAllPositions
        RaiseEvent OnCloseAllPositions()
    End Sub

    Private Sub ctlPositions_OnCloseAllPositionsByAcct(ByVal sAccountName As String) Handles ctlPositions.OnCloseAllPositionsByAcct
        RaiseEvent OnCloseAllPositionsByAcct(sAccountName)
    End Sub

#End Region

#Region " Notify Interfaces "

    ''' <summary>
    ''' A single private property answers the Name member of all three interfaces.
    ''' </summary>
    Private ReadOnly Property NotifyName() As String Implements IAccountEventsNotify.Name, IOrderEventsNotify.Name, IPositionEventsNotify.Name
        Get
            Return NOTIFY_NAME
        End Get
    End Property

    Private Sub AccountAdded(ByVal oAccount As IAccount) Implements IAccountEventsNotify.AccountAdded
        ' The Contains check keeps a name from appearing twice when an account is reported again.
        If Not cboAccounts.Items.Contains(oAccount.AccountName) Then cboAccounts.Items.Add(oAccount.AccountName)
        ' The first account to arrive in an empty selection becomes selected, which also switches
        ' the lists to it.
        If cboAccounts.SelectedItem Is Nothing Then cboAccounts.SelectedItem = oAccount.AccountName
    End Sub

    Private Sub AccountRemoved(ByVal oAccount As IAccount) Implements IAccountEventsNotify.AccountRemoved
        ' Removing the name from the list comes first; each list then drops its own rows for that
        ' account.
        cboAccounts.Items.Remove(oAccount.AccountName)
        ctlOrders.RemoveByAccount(oAccount.AccountName)
        ctlPositions.RemoveByAccount(oAccount.AccountName)
        ctlHistory.RemoveByAccount(oAccount.AccountName)
    End Sub

    ''' <summary>
    ''' Both an update and a change only refresh the cash and equity label, and only for the
    ''' selected account.
    ''' </summary>
    Private Sub AccountUpdated(ByVal oAccount As IAccount) Implements IAccountEventsNotify.AccountUpdated, IAccountEventsNotify.AccountChanged
        ShowAccount(oAccount)
    End Sub

    Private Sub AccountDefaultChanged(ByVal oAccount As IAccount) Implements IAccountEventsNotify.AccountDefaultChanged
        ' Setting SelectedItem in code switches the lists through SelectedIndexChanged but raises
        ' no OnAccountChanged, so the client is not told back about its own change.
        cboAccounts.SelectedItem = oAccount.AccountName
    End Sub

    Private Sub OrderSubmitted(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderSubmitted
        ' A submitted order becomes a new row in the open orders list.
        ctlOrders.AddOpenOrder(oOrder)
    End Sub

    ''' <summary>
    ''' Acknowledgement, execution in progress and replace placed or rejected all only refresh the
    ''' order's existing row.
    ''' </summary>
    Private Sub OrderUpdated(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderAcknowledged, IOrderEventsNotify.OrderExecuting, IOrderEventsNotify.OrderReplacePlaced, IOrderEventsNotify.OrderReplaceRejected
        ctlOrders.UpdateOpenOrder(oOrder)
    End Sub

    ''' <summary>
    ''' An executed order leaves the open orders list, just as a removed one does.
    ''' </summary>
    Private Sub OrderRemoved(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderExecuted, IOrderEventsNotify.OrderRemoved
        ctlOrders.RemoveOpenOrder(oOrder)
    End Sub

    ''' <summary>
    ''' Submission errors are shown in a modal message box titled with the window's caption.
    ''' </summary>
    Private Sub OrderSubmissionError(ByVal oOrder As IOrder, ByVal sError As String) Implements IOrderEventsNotify.OrderSubmissionError
        ShowError(sError)
    End Sub

    ''' <summary>
    ''' Order history notifications are accepted but change nothing, since no list here shows
    ''' historical orders.
    ''' </summary>
    Private Sub OrderHistoryChanged(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderHistoryAdded, IOrderEventsNotify.OrderHistoryRemoved
    End Sub

    Private Sub PositionAdded(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionAdded
        ' Open positions go to the positions list; history notifications below go only to the
        ' history list.
        ctlPositions.AddOpenPosition(oPosition)
    End Sub

    Private Sub PositionRemoved(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionRemoved
        ctlPositions.RemoveOpenPosition(oPosition, True)
    End Sub

    Private Sub PositionUpdated(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionUpdated
        ctlPositions.UpdateOpenPosition(oPosition)
    End Sub

    Private Sub PositionHistoryAdded(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionHistoryAdded
        ' Historical positions are added, updated and removed one at a time, complementing the
        ' whole collection HistPositionsAdded loads.
        ctlHistory.AddHistPosition(oPosition)
    End Sub

    Private Sub PositionHistoryRemoved(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionHistoryRemoved
        ctlHistory.RemoveHistPosition(oPosition)
    End Sub

    Private Sub PositionHistoryUpdated(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionHistoryUpdated
        ctlHistory.UpdateHistPosition(oPosition)
    End Sub

#End Region

End Class
