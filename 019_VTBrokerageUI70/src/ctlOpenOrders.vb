' Shows one account's open orders in a grid and turns button, menu and mouse actions into events
' that the host handles; the control never places, edits or cancels orders itself. The host fills
' one DataTable through the Add, Update and Remove methods. A sorted DataView over that table,
' filtered to the current account, is bound to the grid, so every grid row index refers to that
' view. Initialize must run before any other Friend method, because it creates the table, the
' view, the grid wrapper and the timer, and Terminate releases them. A removal that arrives before
' its row exists is queued and retried by a 25 ms timer.
Option Strict Off
Option Explicit On
Imports VTBase70
Imports VTUtility70
Imports VTBrokerageUtility70

Friend Class ctlOpenOrders
    Inherits ctlBase

#Region " Local Constants "

    Private Const INI_SECTION_SETTINGS As String = "OpenOrders Control Settings"
    Private Const INI_ITEM_OPEN_ORDERS_SORT As String = "Open Orders Sort"

    ''' <summary>
    ''' OLE color values for row backgrounds, converted with ColorTranslator.FromOle in
    ''' tdbOpenOrders_FetchRowStyle; STOP_COLOR is shared by Sell and Cover rows.
    ''' </summary>
    Private Const STOP_COLOR As Integer = 13602577
    Private Const BUY_COLOR As Integer = 8454016

#End Region

#Region " Local Variables "

    ''' <summary>
    ''' Wrapper around tdbOpenOrders, created in InitializeGrid; it is declared WithEvents so that
    ''' its SelectionChanged event can re-enable the buttons.
    ''' </summary>
    Private WithEvents moGridOpenOrders As VTUtility70.CGrid

    ''' <summary>
    ''' Holds the order rows for every account the host has pushed, whatever account is currently
    ''' shown; each Add, Update and Remove method ends with AcceptChanges, so rows are Unchanged
    ''' between calls.
    ''' </summary>
    Private mdtOpenOrders As DataTable
    ''' <summary>
    ''' Bound to the grid, sorted by Date and then Order Number, and filtered to msAccountName by
    ''' ChangeAccount; e.Row and SelectedRows index this view, not mdtOpenOrders.
    ''' </summary>
    Private mdvOpenOrders As DataView
    ''' <summary>
    ''' Nothing until ChangeAccount runs; sent with OnPlaceOrder and OnCancelAllOrdersByAcct.
    ''' </summary>
    Private msAccountName As String
    ''' <summary>
    ''' When True, Edit is hidden and disabled and Place is disabled and removed from the menu,
    ''' while Cancel stays available.
    ''' </summary>
    Private mbLiveBroker As Boolean
    ''' <summary>
    ''' Order numbers whose removal was asked for before a matching row existed; RemoveOpenOrder
    ''' adds each number at most once and moCleanTimer_Tick drains them.
    ''' </summary>
    Private mcolOrdersToClean As Specialized.StringCollection
    ''' <summary>
    ''' Created and started in Initialize, stopped in Terminate; each Tick retries the queued
    ''' removals.
    ''' </summary>
    Private WithEvents moCleanTimer As Timer

#End Region

    Public Sub New()

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Button captions and the grid tooltip are passed through TL; the &amp; sets each button's
    ''' access key.
    ''' </summary>
    Protected Overrides Sub TranslateForm()

        cmdPlaceOrder.Text = TL("&Place Order")
        cmdEditOrder.Text = TL("&Edit Order")
        cmdCancelOrder.Text = TL("&Cancel Order")
        ttMain.SetToolTip(tdbOpenOrders, TL("Open Orders"))

    End Sub

#Region " Private Form Procedures "

    ''' <summary>
    ''' Edit needs a selected row and a non-live broker, and Cancel needs only a selected row;
    ''' Initialize applies the same rules once before any selection event fires.
    ''' </summary>
    Private Sub moGridOpenOrders_SelectionChanged() Handles moGridOpenOrders.SelectionChanged

        Const THIS_PROC As String = "moGridOpenOrders_SelectionChanged"

        ' The Catch below runs only when FilterNativeException returns True for the exception,
        ' otherwise it propagates; sCurVer is appended to the logged stack text under the
        ' native-exception heading. Every handler in this control uses the same pattern.
        Dim sCurVer As String = ""

        Try

            cmdEditOrder.Enabled = (tdbOpenOrders.SelectedRows.Count <> 0) And Not mbLiveBroker
            cmdCancelOrder.Enabled = (tdbOpenOrders.SelectedRows.Count <> 0)

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCurVer)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCurVer, True)

        End Try

    End Sub

    ''' <summary>
    ''' Menu items are shown or hidden on each right-click rather than disabled: the per-order items
    ''' need a selected row, and Cancel-all and its separator need at least one row in the filtered
    ''' view.
    ''' </summary>
    Private Sub tdbOpenOrders_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tdbOpenOrders.MouseUp

        Const THIS_PROC As String = "tdbOpenOrders_MouseUp"

        Dim sCurVer As String = ""

        Try

            If e.Button = MouseButtons.Right Then
                mnuOrdersCancel.Visible = (tdbOpenOrders.SelectedRows.Count > 0)
                mnuOrdersEdit.Visible = (tdbOpenOrders.SelectedRows.Count > 0) And Not mbLiveBroker
                mnuSeparator.Visible = Not (mdvOpenOrders.Count = 0)
                mnuOrdersCancelAllByAcct.Visible = Not (mdvOpenOrders.Count = 0)
                ' The menu opens at the click point, given in grid coordinates.
                mnuOrders.Show(tdbOpenOrders, New System.Drawing.Point(e.X, e.Y))
            End If

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCurVer)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCurVer, True)

        End Try

    End Sub

    ''' <summary>
    ''' A header click passes -1 to SelectRow, as ChangeAccount does; the row order itself comes
    ''' only from the view's Sort because AllowSort is False.
    ''' </summary>
    Private Sub tdbOpenOrders_HeadClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbOpenOrders.HeadClick

        Const THIS_PROC As String = "tdbOpenOrders_HeadClick"

        Dim sCurVer As String = ""

        Try

            moGridOpenOrders.SelectRow(-1)

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCurVer)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCurVer, True)

        End Try

    End Sub

    ''' <summary>
    ''' Called per row because InitializeGrid sets FetchRowStyles; an action not listed in the
    ''' Select keeps the default style.
    ''' </summary>
    Private Sub tdbOpenOrders_FetchRowStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs) Handles tdbOpenOrders.FetchRowStyle

        Const THIS_PROC As String = "tdbOpenOrders_FetchRowStyle"

        Dim sCurVer As String = ""

        Try

            ' An index outside the filtered view returns before the view is read, which prevents
            ' an out-of-range lookup.
            If (e.Row < 0) Or (e.Row >= mdvOpenOrders.Count) Then Exit Sub

            ' The column holds an Int16, which is cast back to the enum here.
            Select Case CType(mdvOpenOrders.Item(e.Row).Item("Order Action"), IOrder.enuOrderAction)

                Case IOrder.enuOrderAction.enuBuy
                    e.CellStyle.BackColor = ColorTranslator.FromOle(BUY_COLOR)

                Case IOrder.enuOrderAction.enuSell
                    e.CellStyle.BackColor = ColorTranslator.FromOle(STOP_COLOR)

                Case IOrder.enuOrderAction.enuCover
                    e.CellStyle.BackColor = ColorTranslator.FromOle(STOP_COLOR)

                ' Sell short gets its own color; Sell and Cover share STOP_COLOR.
                Case IOrder.enuOrderAction.enuSellShort
                    e.CellStyle.BackColor = Color.Tomato

            End Select

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCurVer)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCurVer, True)

        End Try

    End Sub

    ''' <summary>
    ''' Runs for the columns whose NumberFormat InitializeGrid sets to "FormatText Event"; e.Value
    ''' replaces the displayed text, and leaving it untouched keeps the grid's default text.
    ''' </summary>
    Private Sub tdbOpenOrders_FormatText(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FormatTextEventArgs) Handles tdbOpenOrders.FormatText

        Const THIS_PROC As String = "tdbOpenOrders_FormatText"

        Dim sCurVer As String = ""

        Try

            Dim sFields As String = e.Column.DataField
            Dim dtDate As DateTime
            Dim dPrice As Double
            Dim eOpenOrderAction As IOrder.enuOrderAction
            Dim eSymbolType As enuSymbolType
            Dim eOrderType As IOrder.enuOrderType

            If (e.Row < 0) Or (e.Row >= mdvOpenOrders.Count) Then Exit Sub

            ' Column names are compared case-insensitively with CompareMethod.Text.
            If (StrComp(sFields, "Order Action", CompareMethod.Text) = 0) Then

                eOpenOrderAction = CType(mdvOpenOrders(e.Row).Item(sFields), IOrder.enuOrderAction)
                e.Value = COrderUtils.OrderActionToString(eOpenOrderAction)

            ElseIf (StrComp(sFields, "Order Type", CompareMethod.Text) = 0) Then

                eOrderType = CType(mdvOpenOrders(e.Row).Item(sFields), IOrder.enuOrderType)
                e.Value = COrderUtils.OrderTypeToString(eOrderType)

            ElseIf (StrComp(sFields, "Date", CompareMethod.Text) = 0) Then

                dtDate = CType(mdvOpenOrders(e.Row).Item(sFields), Date)

                Dim nHour As Integer = Hour(dtDate)
                ' A timestamp whose hour, minute and second are all 0 is shown as the date part
                ' alone; any other time keeps the default text.
                If (nHour.CompareTo(0) = 0) And (Minute(dtDate).CompareTo(0) = 0) And (Second(dtDate).CompareTo(0) = 0) Then
                    e.Value = dtDate.Date
                End If

            ElseIf (StrComp(sFields, "Last Price", CompareMethod.Text) = 0) Or (StrComp(sFields, "Limit Price", CompareMethod.Text) = 0) Or (StrComp(sFields, "Stop Price", CompareMethod.Text) = 0) Then

                ' SymbolType lives in a hidden column and only chooses the rounding step.
                eSymbolType = CType(mdvOpenOrders(e.Row).Item("SymbolType"), enuSymbolType)
                dPrice = CType(mdvOpenOrders(e.Row).Item(sFields), Double)

                ' The step passed to RoundPrice is 0.00001 for the two forex symbol types and 0.01
                ' for every other type.
                If (eSymbolType = enuSymbolType.enuSymbolTypeForex) Or (eSymbolType = enuSymbolType.enuSymbolTypeForexBase) Then
                    e.Value = COrderUtils.RoundPrice(dPrice, 0.00001).ToString
                Else
                    e.Value = COrderUtils.RoundPrice(dPrice, 0.01).ToString
                End If

            End If

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCurVer)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCurVer, True)

        End Try

    End Sub

    ''' <summary>
    ''' Shared by the Cancel button and the context-menu item; only the first selected row is used,
    ''' and the host receives the order number through OnCancelOrder.
    ''' </summary>
    Private Sub cmdCancelOrder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancelOrder.Click, mnuOrdersCancel.Click

        Const THIS_PROC As String = "cmdCancelOrder_Click"

        Dim sCurVer As String = ""

        Try

            If (tdbOpenOrders.SelectedRows.Count > 0) Then
                Dim nRow As Integer = tdbOpenOrders.SelectedRows(0)
                ' The row index is looked up in mdvOpenOrders, not mdtOpenOrders, because the view
                ' is filtered and sorted differently from the table.
                Dim sOrderNumber As String = CType(mdvOpenOrders(nRow).Item("Order Number"), String)
                RaiseEvent OnCancelOrder(sOrderNumber)
            Else
                MsgBox(TL("Select an order to cancel."), MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, TL("Cancel Order"))
            End If

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCurVer)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCurVer, True)

        End Try

    End Sub

    ''' <summary>
    ''' Shared by the button and menu item; with a live broker, Initialize disables the button and
    ''' hides the menu item.
    ''' </summary>
    Private Sub cmdPlaceOrder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPlaceOrder.Click, mnuOrdersPlace.Click

        Const THIS_PROC As String = "cmdPlaceOrder_Click"

        Dim sCurVer As String = ""

        Try

            RaiseEvent OnPlaceOrder(msAccountName)

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCurVer)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCurVer, True)

        End Try

    End Sub

    ''' <summary>
    ''' Same lookup as cancel, but it raises OnEditOrder; with a live broker the button and menu
    ''' item are hidden, so this does not run from them.
    ''' </summary>
    Private Sub cmdEditOrder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEditOrder.Click, mnuOrdersEdit.Click

        Const THIS_PROC As String = "cmdEditOrder_Click"

        Dim sCurVer As String = ""

        Try

            If (tdbOpenOrders.SelectedRows.Count > 0) Then
                Dim nRow As Integer = tdbOpenOrders.SelectedRows(0)
                Dim sOrderNumber As String = CType(mdvOpenOrders(nRow).Item("Order Number"), String)
                RaiseEvent OnEditOrder(sOrderNumber)
            Else
                MsgBox(TL("Select an order to edit."), MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, TL("Edit Order"))
            End If

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCurVer)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCurVer, True)

        End Try

    End Sub

    ''' <summary>
    ''' Only raises the event; removing the rows is left to a later RemoveByAccount call from the
    ''' host.
    ''' </summary>
    Private Sub mnuOrdersCancelAllByAcct_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOrdersCancelAllByAcct.Click

        Const THIS_PROC As String = "mnuOrdersCancelAllByAcct_Click"

        Dim sCurVer As String = ""

        Try

            RaiseEvent OnCancelAllOrdersByAcct(msAccountName)

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCurVer)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCurVer, True)

        End Try

    End Sub

#Region " Timer for 'Delayed Delete' "

    ''' <summary>
    ''' Uses a new DataView with no account filter, so a queued number matches rows of any account.
    ''' A number with no match stays queued and is tried again on the next tick, every 25 ms, until
    ''' a row with that Order Number appears.
    ''' </summary>
    Private Sub moCleanTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles moCleanTimer.Tick

        Const THIS_PROC As String = "moCleanTimer_Tick"

        Dim sCurVer As String = ""

        Try

            Dim dTempTable As New DataView(mdtOpenOrders)

            If (mcolOrdersToClean.Count > 0) Then

                Dim sOrders() As String
                ' The numbers are copied to an array first because the loop removes entries from
                ' mcolOrdersToClean, and enumerating the StringCollection while changing it would
                ' throw.
                ReDim sOrders(0 To (mcolOrdersToClean.Count - 1))
                mcolOrdersToClean.CopyTo(sOrders, 0)
                Dim sOrderNumber As String

                For Each sOrderNumber In sOrders
                    ' The number goes through SQLFixup before it is placed inside the quoted
                    ' filter literal.
                    dTempTable.RowFilter = "[Order Number] = '" & SQLFixup(sOrderNumber) & "'"
                    If (dTempTable.Count > 0) Then
                        ' Only the first matching row is deleted for each queued number, and the
                        ' number is then dropped from the queue.
                        dTempTable.Delete(0)
                        mcolOrdersToClean.Remove(sOrderNumber)
                    End If
                Next

                ' Commits the deletes, so deleted rows leave the table and the bound view; it also
                ' runs when no row matched.
                mdtOpenOrders.AcceptChanges()

            End If

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCurVer)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCurVer, True)

        End Try

    End Sub

#End Region

#End Region

#Region " Friend Events "

    ''' <summary>
    ''' These events are the only way the control acts on orders: a single order is identified by
    ''' Order Number, and placing or cancelling all is scoped by account name.
    ''' </summary>
    Friend Event OnCancelOrder(ByVal sOrderNumber As String)
    Friend Event OnEditOrder(ByVal sOrderNumber As String)
    Friend Event OnPlaceOrder(ByVal sAccountName As String)
    Friend Event OnCancelAllOrdersByAcct(ByVal sAccountName As String)

#End Region

#Region " Friend Procedures "

    ''' <summary>
    ''' The order of steps matters: the table must exist before the view wraps it, and the view
    ''' before InitializeGrid binds it. Until ChangeAccount sets a RowFilter, the view shows every
    ''' account's rows.
    ''' </summary>
    Friend Sub Initialize(ByVal oINI As CIni, ByVal bLiveBroker As Boolean)

        mbLiveBroker = bLiveBroker

        'Create the DataTable, DataView
        InitializeDataTable()
        mdvOpenOrders = New DataView(mdtOpenOrders)

        'We want the DataView sorted by time, ascending
        mdvOpenOrders.Sort = "[Date], [Order Number] Asc"

        'Initialize the tdbGrid
        InitializeGrid(oINI)

        'Set initial values of controls
        cmdEditOrder.Visible = Not mbLiveBroker
        cmdEditOrder.Enabled = (tdbOpenOrders.SelectedRows.Count <> 0) And Not mbLiveBroker
        ' When Edit is hidden, Cancel moves into Edit's place so that no gap is left among the
        ' buttons.
        If cmdEditOrder.Visible = False Then cmdCancelOrder.Location = cmdEditOrder.Location
        cmdPlaceOrder.Enabled = Not bLiveBroker
        mnuOrdersPlace.Visible = Not bLiveBroker
        cmdCancelOrder.Enabled = (tdbOpenOrders.SelectedRows.Count <> 0)

        'Initialize and Start Timer
        mcolOrdersToClean = New Specialized.StringCollection
        moCleanTimer = New Timer
        ' An interval of 25 ms means about 40 ticks per second while any removal is queued.
        moCleanTimer.Interval = 25
        moCleanTimer.Start()

    End Sub

    ''' <summary>
    ''' Builds the 14-column schema; the primary key spans 7 columns and excludes Order Token, so
    ''' Rows.Add throws a ConstraintException only when all 7 key values repeat.
    ''' </summary>
    Private Sub InitializeDataTable()

        Dim dcPK(0 To 6) As DataColumn

        'Create DataTable
        mdtOpenOrders = New DataTable("OpenOrders")

        mdtOpenOrders.Columns.Add("Account Name", Type.GetType("System.String"))
        mdtOpenOrders.Columns.Add("Order Number", Type.GetType("System.String"))
        mdtOpenOrders.Columns.Add("Order Token", Type.GetType("System.String"))
        mdtOpenOrders.Columns.Add("Symbol", Type.GetType("System.String"))
        mdtOpenOrders.Columns.Add("Country", Type.GetType("System.String"))
        mdtOpenOrders.Columns.Add("Exchange", Type.GetType("System.String"))
        ' SymbolType, Order Action and Order Type store enum values as Int16; the display handlers
        ' cast them back.
        mdtOpenOrders.Columns.Add("SymbolType", Type.GetType("System.Int16"))
        mdtOpenOrders.Columns.Add("Date", Type.GetType("System.DateTime"))
        mdtOpenOrders.Columns.Add("Quantity", Type.GetType("System.Single"))
        mdtOpenOrders.Columns.Add("Order Action", Type.GetType("System.Int16"))
        mdtOpenOrders.Columns.Add("Order Type", Type.GetType("System.Int16"))
        mdtOpenOrders.Columns.Add("Last Price", Type.GetType("System.Double"))
        mdtOpenOrders.Columns.Add("Limit Price", Type.GetType("System.Double"))
        mdtOpenOrders.Columns.Add("Stop Price", Type.GetType("System.Double"))

        'Primary key
        dcPK(0) = mdtOpenOrders.Columns("Account Name")
        dcPK(1) = mdtOpenOrders.Columns("Order Number")
        dcPK(2) = mdtOpenOrders.Columns("Symbol")
        dcPK(3) = mdtOpenOrders.Columns("Country")
        dcPK(4) = mdtOpenOrders.Columns("Exchange")
        dcPK(5) = mdtOpenOrders.Columns("SymbolType")
        dcPK(6) = mdtOpenOrders.Columns("Date")
        mdtOpenOrders.PrimaryKey = dcPK

    End Sub

    ''' <summary>
    ''' LoadGrid gets the same INI handle that Terminate later passes to SaveGrid, together with
    ''' default widths.
    ''' </summary>
    Private Sub InitializeGrid(ByVal oINI As VTUtility70.CIni)

        Dim lWidths() As Integer = New Integer() {130, 130, 130, 65, 65, 65, 65, 65, 120, 80, 95, 70, 70, 70, 70}

        CGrid.InitGrid(tdbOpenOrders)
        CGrid.LoadGrid(oINI, tdbOpenOrders, lWidths)
        moGridOpenOrders = New CGrid(tdbOpenOrders, CGrid.enuMultiSelect.SingleCell, True)

        moGridOpenOrders.PageOneRow = True
        tdbOpenOrders.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee
        tdbOpenOrders.AllowColSelect = False
        ' Hidden columns are still read by the handlers: Order Number for edit and cancel,
        ' SymbolType for price rounding.
        tdbOpenOrders.Splits(0).DisplayColumns("Account Name").Visible = False
        tdbOpenOrders.Splits(0).DisplayColumns("Order Number").Visible = False
        tdbOpenOrders.Splits(0).DisplayColumns("Country").Visible = False
        tdbOpenOrders.Splits(0).DisplayColumns("Exchange").Visible = False
        tdbOpenOrders.Splits(0).DisplayColumns("SymbolType").Visible = False
        tdbOpenOrders.Splits(0).AllowColMove = False

        ' This format routes these columns' display text through tdbOpenOrders_FormatText.
        tdbOpenOrders.Splits(0).DisplayColumns("Order Action").DataColumn.NumberFormat = "FormatText Event"
        tdbOpenOrders.Splits(0).DisplayColumns("Order Type").DataColumn.NumberFormat = "FormatText Event"
        tdbOpenOrders.Splits(0).DisplayColumns("Last Price").DataColumn.NumberFormat = "FormatText Event"
        tdbOpenOrders.Splits(0).DisplayColumns("Limit Price").DataColumn.NumberFormat = "FormatText Event"
        tdbOpenOrders.Splits(0).DisplayColumns("Stop Price").DataColumn.NumberFormat = "FormatText Event"

        ' Required for tdbOpenOrders_FetchRowStyle to be called.
        tdbOpenOrders.FetchRowStyles = True

        'Bind the grid to the DataView
        tdbOpenOrders.AllowSort = False
        ' The grid binds to the view, not the table, so it follows the account filter and the Date
        ' and Order Number sort; AllowSort False keeps header clicks from overriding that order.
        tdbOpenOrders.SetDataBinding(mdvOpenOrders, "", True)

    End Sub

    ''' <summary>
    ''' The timer stops first so that no Tick can run against the table once it is disposed and set
    ''' to Nothing; after this call every other Friend method would fail on Nothing fields.
    ''' </summary>
    Friend Sub Terminate(ByVal oINI As CIni)

        moCleanTimer.Stop()

        ' Save the columns widths and order for next session
        CGrid.SaveGrid(oINI, tdbOpenOrders)

        mdtOpenOrders.Dispose()
        mdvOpenOrders.Dispose()

        mcolOrdersToClean = Nothing
        moCleanTimer = Nothing
        mdtOpenOrders = Nothing
        mdvOpenOrders = Nothing
        moGridOpenOrders = Nothing

    End Sub

    ''' <summary>
    ''' Appends without clearing existing rows. A repeated primary key makes Rows.Add throw a
    ''' ConstraintException that this method does not catch, so AcceptChanges is then skipped.
    ''' </summary>
    Friend Sub AddOpenOrders(ByVal colOpenOrders As VTBase70.IOrderCollection)

        Dim oNewRow As DataRow
        Dim oOrder As IOrder

        For Each oOrder In colOpenOrders.Orders
            oNewRow = mdtOpenOrders.NewRow
            oNewRow.Item("Account Name") = oOrder.AccountName
            oNewRow.Item("Order Number") = oOrder.OrderNumber
            oNewRow.Item("Order Token") = oOrder.Token
            oNewRow.Item("Symbol") = oOrder.Symbol
            oNewRow.Item("Country") = oOrder.Country
            oNewRow.Item("Exchange") = oOrder.Exchange
            oNewRow.Item("SymbolType") = oOrder.SymbolType
            oNewRow.Item("Date") = oOrder.OrderDate
            oNewRow.Item("Order Action") = oOrder.OrderAction
            oNewRow.Item("Order Type") = oOrder.OrderType
            oNewRow.Item("Quantity") = oOrder.Quantity
            oNewRow.Item("Last Price") = oOrder.LastPrice
            oNewRow.Item("Limit Price") = oOrder.LimitPrice
            oNewRow.Item("Stop Price") = oOrder.StopPrice
            mdtOpenOrders.Rows.Add(oNewRow)
        Next

        ' Commits the batch so every new row is Unchanged before any later Update or Remove.
        mdtOpenOrders.AcceptChanges()

    End Sub

    ''' <summary>
    ''' Uses the same column mapping as AddOpenOrders, so a column change must be made in both
    ''' places.
    ''' </summary>
    Friend Sub AddOpenOrder(ByVal oOrder As IOrder)

        Dim oNewRow As DataRow = mdtOpenOrders.NewRow

        oNewRow.Item("Account Name") = oOrder.AccountName
        oNewRow.Item("Order Number") = oOrder.OrderNumber
        oNewRow.Item("Order Token") = oOrder.Token
        oNewRow.Item("Symbol") = oOrder.Symbol
        oNewRow.Item("Country") = oOrder.Country
        oNewRow.Item("Exchange") = oOrder.Exchange
        oNewRow.Item("SymbolType") = oOrder.SymbolType
        oNewRow.Item("Date") = oOrder.OrderDate
        oNewRow.Item("Order Action") = oOrder.OrderAction
        oNewRow.Item("Order Type") = oOrder.OrderType
        oNewRow.Item("Quantity") = oOrder.Quantity
        oNewRow.Item("Last Price") = oOrder.LastPrice
        oNewRow.Item("Limit Price") = oOrder.LimitPrice
        oNewRow.Item("Stop Price") = oOrder.StopPrice
        mdtOpenOrders.Rows.Add(oNewRow)

        mdtOpenOrders.AcceptChanges()

    End Sub

    ''' <summary>
    ''' Finds the row by Order Token in every account and changes only the first match; Token,
    ''' account, symbol, country, exchange and SymbolType stay as they were. Date and Order Number
    ''' are key columns, so changing them re-keys the row and may move it in the sorted view. If no
    ''' row matches, nothing changes.
    ''' </summary>
    Friend Sub UpdateOpenOrder(ByVal oOrder As IOrder)

        Dim dTempTable As New DataView(mdtOpenOrders)

        dTempTable.RowFilter = "[Order Token] = '" & SQLFixup(oOrder.Token) & "'"

        If (dTempTable.Count > 0) Then
            dTempTable.Item(0).Item("Date") = oOrder.OrderDate
            dTempTable.Item(0).Item("Order Number") = oOrder.OrderNumber
            dTempTable.Item(0).Item("Order Action") = oOrder.OrderAction
            dTempTable.Item(0).Item("Order Type") = oOrder.OrderType
            dTempTable.Item(0).Item("Quantity") = oOrder.Quantity
            dTempTable.Item(0).Item("Last Price") = oOrder.LastPrice
            dTempTable.Item(0).Item("Limit Price") = oOrder.LimitPrice
            dTempTable.Item(0).Item("Stop Price") = oOrder.StopPrice
            mdtOpenOrders.AcceptChanges()
        End If

    End Sub

    ''' <summary>
    ''' Matches by Order Token, but when no row matches it queues the Order Number instead, because
    ''' moCleanTimer_Tick filters on Order Number.
    ''' </summary>
    Friend Sub RemoveOpenOrder(ByVal oOrder As IOrder)

        Dim dTempTable As New DataView(mdtOpenOrders)

        dTempTable.RowFilter = "[Order Token] = '" & SQLFixup(oOrder.Token) & "'"

        If (dTempTable.Count > 0) Then
            dTempTable.Delete(0)
        Else
            'We have successfully saved the order to the database, but the status returned is for an Open order

            If Not mcolOrdersToClean.Contains(oOrder.OrderNumber) Then
                'We've found out about this order through a (re)load of the OpenOrders, but
                'the order has at this point been canceled. We need to remove it from the grid,
                'but since a 'Load' removes all rows in the grid then adds the newly fetched
                'open orders, we need create a delayed delete process. I.E. wait a very short time
                'before we delete the canceled order from the grid then AcceptChanges(), therefore
                'make it able to be deleted.  So, the new order(s) will have been added to the grid,
                'then we will erase the canceled order from the grid. When we issue AcceptChanges(),
                'the grid apparently still shows the order as deleted, but will NOT reflect the
                'deletion if when it's refreshed.

                'In the end, we want to remove the successfully canceled order from the grid, 
                'and if the order was partially filled on cancel, then we reload the OpenOrders list
                'which in turn sends us a 'Read' if our database cannot give us the true status

                mcolOrdersToClean.Add(oOrder.OrderNumber)

            End If
        End If

        ' Runs in both branches; in the queued branch nothing in the table has changed.
        mdtOpenOrders.AcceptChanges()

    End Sub

    ''' <summary>
    ''' The loop ends because a row deleted through the view drops out of its default current-rows
    ''' state filter, so Count shrinks by one each pass until it reaches 0. Order numbers already
    ''' queued for the timer are left in the queue.
    ''' </summary>
    Friend Sub RemoveByAccount(ByVal sAccountName As String)

        Dim dTempTable As New DataView(mdtOpenOrders)

        dTempTable.RowFilter = "[Account Name] = '" & SQLFixup(sAccountName) & "'"
        While (dTempTable.Count > 0)
            dTempTable.Delete(0)
        End While

        mdtOpenOrders.AcceptChanges()

    End Sub

    ''' <summary>
    ''' Rows of other accounts stay in mdtOpenOrders and reappear when their account is selected
    ''' again; msAccountName set here is the account sent by the Place and Cancel-all events.
    ''' </summary>
    Friend Sub ChangeAccount(ByVal oAccount As IAccount)

        msAccountName = oAccount.AccountName
        mdvOpenOrders.RowFilter = "[Account Name] = '" & SQLFixup(msAccountName) & "'"
        moGridOpenOrders.SelectRow(-1)

    End Sub

#End Region

End Class
