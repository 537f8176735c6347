' Shows closed trading positions for one account in a master grid, with each position's buy and
' sell transactions in a linked child grid, and reports user requests to add, edit or delete a
' position through events. Initialize must run first: it builds the two DataTables, wraps them in
' the DataViews the grids bind to, and restores saved sort and grid layout. Outside code fills and
' maintains the tables through AddHistPositions, AddHistPosition, UpdateHistPosition,
' RemoveHistPosition and RemoveByAccount. Positions and transactions are tied together only by the
' same seven key values (account, symbol, country, exchange, symbol type, entry date, exit date),
' which every filter here rebuilds. ChangeAccount and the position grid's selection handler both
' rewrite the transactions view's RowFilter, so the latest of the two decides what the child grid
' shows. Terminate saves layout and sort, then disposes everything.
Imports System.Runtime.InteropServices
Imports C1.Win.C1TrueDBGrid
Imports VTBase70
Imports enuOrderAction = VTBase70.IOrder.enuOrderAction
Imports enuOrderType = VTBase70.IOrder.enuOrderType
Imports VTBrokerageUtility70
Imports VTBrokerageUtility70.COrderUtils
Imports VTUtility70
Imports VTUtility70.CGrid
Imports VTUtility70.modDBUtils

Partial Friend Class ctlHistPositions

    ''' <summary>
    ''' Raised by the Insert button and the Add menu item with the current account name; bHistorical
    ''' is always True when this control raises any of these events.
    ''' </summary>
    Friend Event OnOpenPosition(ByVal sAccountName As String, ByVal bHistorical As Boolean)
    ''' <summary>
    ''' Raised with a new CPosition that carries only the key fields and ManagerID of the selected
    ''' row, not prices, P/L or memo.
    ''' </summary>
    Friend Event OnEditPosition(ByVal oPosition As VTBase70.IPosition, ByVal bHistorical As Boolean)
    Friend Event OnPositionUpdated(ByVal oPosition As VTBase70.IPosition, ByVal bHistorical As Boolean)
    ''' <summary>
    ''' Raised by the Delete button and Remove menu item with every column of the selected row
    ''' copied into a CPosition; bConfirm is always passed as True.
    ''' </summary>
    Friend Event OnPositionRemoved(ByVal oPosition As VTBase70.IPosition, ByVal bHistorical As Boolean, ByVal bConfirm As Boolean)

    ''' <summary>
    ''' INI section and keys under which Initialize reads, and Terminate writes, the DataView sort
    ''' strings of both grids.
    ''' </summary>
    Private Const INI_SECTION_SETTINGS As String = "HistPositions Control Settings"
    Private Const INI_ITEM_HIST_POSITIONS_SORT As String = "Hist Positions Sort"
    Private Const INI_ITEM_HIST_TRANSACTIONS_SORT As String = "Hist Positions Transactions Sort"

    ''' <summary>
    ''' Table names given to the two DataTables built in InitializeDataTables.
    ''' </summary>
    Private Const POSITIONS_TABLE As String = "Positions"
    Private Const TRANSACTIONS_TABLE As String = "Transactions"

    ''' <summary>
    ''' Helper wrappers over the two grids, created in InitializeGrids; WithEvents lets
    ''' moGridPositions drive the transaction filter when the selection changes.
    ''' </summary>
    Private WithEvents moGridPositions As CGrid
    Private WithEvents moGridTransactions As CGrid

    ''' <summary>
    ''' Backing tables; mdtPositions has a seven-column primary key, while mdtTransactions has no
    ''' key and holds any number of rows for each position.
    ''' </summary>
    Private mdtPositions As DataTable
    Private mdtTransactions As DataTable
    ''' <summary>
    ''' Views bound to the grids; their Sort and RowFilter decide what the user sees, and
    ''' mdvTransactions.RowFilter is overwritten by both ChangeAccount and the selection handler.
    ''' </summary>
    Private mdvPositions As DataView
    Private mdvTransactions As DataView

    ''' <summary>
    ''' Shared by both grids' header-click handlers to work out and show the sort order; restored
    ''' from the INI file in Initialize and disposed in Terminate.
    ''' </summary>
    Private moCustomSort As CCustomSort

    ''' <summary>
    ''' Last account passed to ChangeAccount; it lets repeated calls for the same account be skipped
    ''' and supplies the name sent with OnOpenPosition.
    ''' </summary>
    Private msAccountName As String
    ''' <summary>
    ''' When True, Initialize hides the insert, edit and delete buttons, the context menu is
    ''' suppressed, and selection never enables edit or delete.
    ''' </summary>
    Private mbVirtualBroker As Boolean

    Public Sub New()
        Call InitializeComponent()
    End Sub

    ''' <summary>
    ''' Labels and tooltip text pass through TL so the control follows the application's language.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.cmdInsertPosition.Text = TL("&Insert Position")
        Me.cmdEditPosition.Text = TL("&Edit Position")
        Me.cmdDeletePosition.Text = TL("&Delete Position")
        Me.ttMain.SetToolTip(Me.tdbHistPositions, TL("Historical Positions"))
    End Sub

    ''' <summary>
    ''' Runs on each selection change in the positions grid, re-enabling edit and delete and
    ''' narrowing the child transactions view to the selected position.
    ''' </summary>
    Private Sub moGridPositions_SelectionChanged() Handles moGridPositions.SelectionChanged
        Dim sNativeInfo As String = String.Empty
        Try
            ' Both buttons need a selected row and a real broker; at startup Initialize applies
            ' the same rule before any selection event has fired.
            cmdEditPosition.Enabled = (tdbHistPositions.SelectedRows.Count <> 0) And (Not mbVirtualBroker)
            cmdDeletePosition.Enabled = (tdbHistPositions.SelectedRows.Count <> 0) And (Not mbVirtualBroker)

            If tdbHistPositions.SelectedRows.Count > 0 Then
                Dim iRow As Integer = tdbHistPositions.SelectedRows(0)
                ' SelectedRows holds grid row indexes, which can fall outside the view after a
                ' filter or delete; in that case the current transaction filter is left as it is.
                If iRow < 0 Or iRow >= mdvPositions.Count Then Exit Sub

                Dim oCurRowView As DataRowView = mdvPositions(iRow)
                ' The filter matches every one of the positions table's primary key columns, so
                ' transactions from another position with the same symbol but different dates stay
                ' hidden. Text values go through SQLFixup before being placed between quotes, and
                ' the dates are written into the string by VB's default Date to string conversion.
                mdvTransactions.RowFilter = "[Account Name] = '" & SQLFixup(CType(oCurRowView.Item("Account Name"), String)) & _
                                            "' AND [Symbol] = '" & SQLFixup(CType(oCurRowView.Item("Symbol"), String)) & _
                                            "' AND [Country] = '" & SQLFixup(CType(oCurRowView.Item("Country"), String)) & _
                                            "' AND [Exchange] = '" & SQLFixup(CType(oCurRowView.Item("Exchange"), String)) & _
                                            "' AND [SymbolType] = " & CInt(oCurRowView.Item("SymbolType")) & _
                                            " AND [Entry Date] = '" & CDate(oCurRowView.Item("Entry Date")) & _
                                            "' AND [Exit Date] = '" & CDate(oCurRowView.Item("Exit Date")) & _
                                            "'"
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' The When filter lets FilterNativeException decide whether this handler catches the
            ' exception; exceptions it rejects are not caught here. The same pattern guards every
            ' event handler in this class.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    Private Sub tdbHistPositions_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tdbHistPositions.MouseUp
        Dim sNativeInfo As String = String.Empty
        Try
            ' For a virtual broker no context menu opens at all, matching the hidden buttons.
            If mbVirtualBroker = True Then Exit Sub
            If e.Button = Windows.Forms.MouseButtons.Right Then
                ' Add is always offered, while Edit and Remove appear only when a row is selected,
                ' because their handlers work on SelectedRows(0).
                mnuPositionsEdit.Visible = (tdbHistPositions.SelectedRows.Count > 0)
                mnuPositionsRemove.Visible = (tdbHistPositions.SelectedRows.Count > 0)
                mnuPositions.Show(tdbHistPositions, New System.Drawing.Point(e.X, e.Y))
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    Private Sub tdbHistPositions_HeadClick(ByVal sender As Object, ByVal e As ColEventArgs) Handles tdbHistPositions.HeadClick
        Dim sNativeInfo As String = String.Empty
        Try
            ' SelectRow is passed -1 before re-sorting, so no old row index is left pointing at a
            ' row that has moved.
            moGridPositions.SelectRow(-1)
            ' The sort string that moCustomSort returns for the clicked column becomes the view's
            ' Sort; the same string goes back to SetSort with all display columns so the headers
            ' show the new order. Terminate saves this string for the next Initialize.
            mdvPositions.Sort = moCustomSort.GetSort(tdbHistPositions.Splits(0).DisplayColumns(e.ColIndex))
            moCustomSort.SetSort(tdbHistPositions.Splits(0).DisplayColumns, mdvPositions.Sort)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same re-sort sequence as the positions header click, applied to the child transactions grid
    ''' and its view.
    ''' </summary>
    Private Sub tdbHPTransactions_HeadClick(ByVal sender As Object, ByVal e As ColEventArgs) Handles tdbHPTransactions.HeadClick
        Dim sNativeInfo As String = String.Empty
        Try
            moGridTransactions.SelectRow(-1)
            mdvTransactions.Sort = moCustomSort.GetSort(tdbHPTransactions.Splits(0).DisplayColumns(e.ColIndex))
            moCustomSort.SetSort(tdbHPTransactions.Splits(0).DisplayColumns, mdvTransactions.Sort)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Supplies display text for the columns whose NumberFormat InitializeGrids sets to "FormatText
    ''' Event"; when no branch assigns e.Value, the grid's own text is kept.
    ''' </summary>
    Private Sub tdbHistPositions_FormatText(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FormatTextEventArgs) Handles tdbHistPositions.FormatText
        Dim sNativeInfo As String = String.Empty
        Try
            Dim dtValue As Date
            Dim dValue As Double
            Dim nSymbolType As enuSymbolType
            Dim sColName As String = e.Column.DataField

            ' The grid can ask for a row index the filtered view no longer holds, so anything out
            ' of range is skipped rather than indexed.
            If e.Row < 0 Or e.Row >= mdvPositions.Count Then Exit Sub

            If StrComp(sColName, "Symbol", CompareMethod.Text) = 0 Then
                nSymbolType = CType(mdvPositions(e.Row).Item("SymbolType"), enuSymbolType)
                Dim sSymbol As String = CType(mdvPositions(e.Row).Item(sColName), String)
                Select Case nSymbolType
                    ' Option symbols are replaced by the short contract description; every other
                    ' symbol type shows the raw symbol.
                    Case enuSymbolType.enuSymbolTypeOption
                        e.Value = OptionContractDescriptionShort(sSymbol, True)
                    Case Else
                        e.Value = sSymbol
                End Select
            ElseIf StrComp(sColName, "Entry Date", CompareMethod.Text) = 0 Or StrComp(sColName, "Exit Date", CompareMethod.Text) = 0 Then
                dtValue = CDate(mdvPositions(e.Row).Item(sColName))
                ' Dates on or before the cutoff in the code mean the position has no such date,
                ' and show "No Entry" or "No Exit" depending on the column being drawn.
                If dtValue <= #1/1/1970# Then
                    Select Case StrComp(sColName, "Entry Date", CompareMethod.Text)
                        Case 0
                            e.Value = TL("No Entry")
                        Case Else
                            e.Value = TL("No Exit")
                    End Select
                ElseIf Hour(dtValue).CompareTo(0) = 0 And Minute(dtValue).CompareTo(0) = 0 And Second(dtValue).CompareTo(0) = 0 Then
                    e.Value = CStr(dtValue.Date)
                End If
            ElseIf StrComp(sColName, "Entry Price", CompareMethod.Text) = 0 Or StrComp(sColName, "Exit Price", CompareMethod.Text) = 0 Then
                nSymbolType = CType(mdvPositions(e.Row).Item("SymbolType"), enuSymbolType)
                dValue = mdvPositions(e.Row).Item(sColName)
                ' Forex and forex-base prices are rounded to a 0.00001 step and all other types to
                ' 0.01, so a price with five decimals keeps them only for currencies.
                If nSymbolType = enuSymbolType.enuSymbolTypeForex Or nSymbolType = enuSymbolType.enuSymbolTypeForexBase Then
                    e.Value = RoundPrice(dValue, 0.00001).ToString
                Else
                    e.Value = RoundPrice(dValue, 0.01).ToString
                End If
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Colours the Realized P/L cell, the only position column InitializeGrids marks with
    ''' FetchStyle.
    ''' </summary>
    Private Sub tdbHistPositions_FetchCellStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs) Handles tdbHistPositions.FetchCellStyle
        Dim sNativeInfo As String = String.Empty
        Try
            Dim dValue As Double
            Dim sColName As String = e.Column.DataColumn.DataField

            If e.Row < 0 Or e.Row >= mdvPositions.Count Then Exit Sub

            If sColName.CompareTo("Realized P/L") = 0 Then
                ' The value passes through CSng, so it is compared at single precision.
                dValue = CSng(mdvPositions(e.Row).Item(sColName))
                ' A dead band of 0.01 keeps rounding leftovers black: 0.005 stays black, 0.02
                ' turns green and -0.02 turns red.
                If dValue > 0.01 Then
                    e.CellStyle.ForeColor = Color.Green
                ElseIf dValue < -0.01 Then
                    e.CellStyle.ForeColor = Color.Red
                Else
                    e.CellStyle.ForeColor = Color.Black
                End If
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Turns the stored Int16 codes for order action and order type into text through the
    ''' COrderUtils converters, and formats transaction dates and prices with the same rules as the
    ''' positions grid.
    ''' </summary>
    Private Sub tdbHPTransactions_FormatText(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FormatTextEventArgs) Handles tdbHPTransactions.FormatText
        Dim sNativeInfo As String = String.Empty
        Try
            Dim dtValue As Date
            Dim dValue As Double
            Dim nOrderAction As enuOrderAction
            Dim nSymbolType As enuSymbolType
            Dim nOrderType As enuOrderType
            Dim sColName As String = e.Column.DataField

            ' Same bounds guard as in the positions grid, applied to the filtered transactions
            ' view.
            If e.Row < 0 Or e.Row >= mdvTransactions.Count Then Exit Sub

            If StrComp(sColName, "Order Action", CompareMethod.Text) = 0 Then
                nOrderAction = CType(mdvTransactions(e.Row).Item(sColName), enuOrderAction)
                e.Value = OrderActionToString(nOrderAction)
            ElseIf StrComp(sColName, "Order Type", CompareMethod.Text) = 0 Then
                nOrderType = CType(mdvTransactions(e.Row).Item(sColName), enuOrderType)
                e.Value = OrderTypeToString(nOrderType)
            ElseIf StrComp(sColName, "Transaction Date", CompareMethod.Text) = 0 Then
                dtValue = CDate(mdvTransactions(e.Row).Item(sColName))
                ' Midnight transaction dates show only the date part; other values keep the
                ' default text, and no cutoff check is made here.
                If Hour(dtValue).CompareTo(0) = 0 And Minute(dtValue).CompareTo(0) = 0 And Second(dtValue).CompareTo(0) = 0 Then
                    e.Value = CStr(dtValue.Date)
                End If
            ElseIf StrComp(sColName, "Price", CompareMethod.Text) = 0 Then
                nSymbolType = CType(mdvTransactions(e.Row).Item("SymbolType"), enuSymbolType)
                dValue = mdvTransactions(e.Row).Item(sColName)
                ' The view row's own SymbolType picks the rounding step: 0.00001 for forex types,
                ' 0.01 otherwise.
                If nSymbolType = enuSymbolType.enuSymbolTypeForex Or nSymbolType = enuSymbolType.enuSymbolTypeForexBase Then
                    e.Value = RoundPrice(dValue, 0.00001).ToString
                Else
                    e.Value = RoundPrice(dValue, 0.01).ToString
                End If
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    Private Sub tdbHPTransactions_FetchCellStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs) Handles tdbHPTransactions.FetchCellStyle
        Dim sNativeInfo As String = String.Empty
        Try
            Dim dValue As Double
            Dim sColName As String = e.Column.DataColumn.DataField

            If e.Row < 0 Or e.Row >= mdvTransactions.Count Then Exit Sub

            ' Both sides are upper-cased, so the column name matches without regard to case.
            If sColName.ToUpper.CompareTo("Transaction Amount".ToUpper) = 0 Then
                dValue = mdvTransactions(e.Row).Item(sColName)
                ' Unlike Realized P/L there is no dead band: any positive amount is green and any
                ' negative amount red, and only an exact zero stays black.
                If dValue > 0 Then
                    e.CellStyle.ForeColor = Color.Green
                ElseIf dValue < 0 Then
                    e.CellStyle.ForeColor = Color.Red
                Else
                    e.CellStyle.ForeColor = Color.Black
                End If
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Sizes the child grid to fit its rows whenever its binding context changes. Example: caption
    ''' 20, three rows of height 16 and a 17-pixel scroll bar give 20 + 3 × 18 + 17 + 8 = 99.
    ''' </summary>
    Private Sub tdbHPTransactions_BindingContextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tdbHPTransactions.BindingContextChanged
        Dim sNativeInfo As String = String.Empty
        Try
            tdbHPTransactions.Height = (tdbHPTransactions.CaptionHeight + (tdbHPTransactions.Splits(0).Rows.Count * (tdbHPTransactions.RowHeight + 2))) + _
                tdbHPTransactions.Splits(0).HScrollBar.Height + 8
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    Private Sub cmdInsertPosition_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdInsertPosition.Click, mnuPositionsAdd.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' Only raises the event; any new position comes back through AddHistPosition.
            RaiseEvent OnOpenPosition(msAccountName, True)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try

    End Sub

    Private Sub cmdEditPosition_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEditPosition.Click, mnuPositionsEdit.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' Only key fields and ManagerID are copied; the receiver is expected to look up the
            ' rest itself.
            Dim oView As DataView = New DataView(mdtTransactions)

            If tdbHistPositions.SelectedRows.Count > 0 Then
                ' Only the first selected row is used, even when several rows are selected.
                Dim iRow As Integer = tdbHistPositions.SelectedRows(0)
                Dim oPosition As IPosition = New CPosition

                oPosition.AccountName = CType(mdvPositions(iRow).Item("Account Name"), String)
                oPosition.Symbol = CType(mdvPositions(iRow).Item("Symbol"), String)
                oPosition.Country = CType(mdvPositions(iRow).Item("Country"), String)
                oPosition.Exchange = CType(mdvPositions(iRow).Item("Exchange"), String)
                oPosition.SymbolType = CType(mdvPositions(iRow).Item("SymbolType"), enuSymbolType)
                oPosition.EntryDate = CDate(mdvPositions(iRow).Item("Entry Date"))
                oPosition.ExitDate = CDate(mdvPositions(iRow).Item("Exit Date"))
                oPosition.ManagerID = CType(mdvPositions(iRow).Item("ManagerID"), String)

                ' The table is not changed here; updated data arrives through UpdateHistPosition.
                RaiseEvent OnEditPosition(oPosition, True)
            Else
                MsgBox(TL("Select a position to edit."), MsgBoxStyle.Information, TL("Edit Position"))
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    Private Sub cmdDeletePosition_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDeletePosition.Click, mnuPositionsRemove.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' Reached from both the button and the menu item; without a selection the user is told
            ' to pick a row.
            If tdbHistPositions.SelectedRows.Count > 0 Then
                Dim iRow As Integer = tdbHistPositions.SelectedRows(0)
                Dim oPosition As IPosition = New CPosition

                oPosition.AccountName = CType(mdvPositions(iRow).Item("Account Name"), String)
                oPosition.Symbol = CType(mdvPositions(iRow).Item("Symbol"), String)
                oPosition.Country = CType(mdvPositions(iRow).Item("Country"), String)
                oPosition.Exchange = CType(mdvPositions(iRow).Item("Exchange"), String)
                oPosition.SymbolType = CType(mdvPositions(iRow).Item("SymbolType"), enuSymbolType)
                oPosition.EntryDate = CDate(mdvPositions(iRow).Item("Entry Date"))
                oPosition.ExitDate = CDate(mdvPositions(iRow).Item("Exit Date"))
                ' Unlike edit, the full row including prices, P/L and memo is copied, so a
                ' listener can show or log what is about to be deleted.
                oPosition.EntryPrice = CDbl(mdvPositions(iRow).Item("Entry Price"))
                oPosition.ExitPrice = CDbl(mdvPositions(iRow).Item("Exit Price"))
                oPosition.RealizedPL = CDbl(mdvPositions(iRow).Item("Realized P/L"))
                oPosition.ManagerID = CType(mdvPositions(iRow).Item("ManagerID"), String)
                oPosition.Memo = CType(mdvPositions(iRow).Item("Memo"), String)

                ' Rows are not removed here; RemoveHistPosition does that when the owner calls it.
                RaiseEvent OnPositionRemoved(oPosition, True, True)
            Else
                MsgBox(TL("Select a position to delete."), MsgBoxStyle.Information, TL("Delete Position"))
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Must be called once before any other Friend method, since every other method uses the
    ''' tables, views or grid wrappers created here.
    ''' </summary>
    Friend Sub Initialize(ByVal oINI As VTUtility70.CIni, ByVal bVirtualBroker As Boolean)
        mbVirtualBroker = bVirtualBroker
        ' Tables must exist before the views are built on them, and the views must exist before
        ' the saved sort strings are applied and before InitializeGrids binds the grids to them.
        InitializeDataTables()
        mdvPositions = New DataView(mdtPositions)
        mdvTransactions = New DataView(mdtTransactions)

        moCustomSort = New CCustomSort
        ' Saved sort strings are applied to the views first, then passed to SetSort so the column
        ' headers match the restored order.
        mdvPositions.Sort = oINI.LoadData(INI_SECTION_SETTINGS, INI_ITEM_HIST_POSITIONS_SORT, "")
        mdvTransactions.Sort = oINI.LoadData(INI_SECTION_SETTINGS, INI_ITEM_HIST_TRANSACTIONS_SORT, "")
        moCustomSort.SetSort(tdbHistPositions.Splits(0).DisplayColumns, mdvPositions.Sort)
        moCustomSort.SetSort(tdbHPTransactions.Splits(0).DisplayColumns, mdvTransactions.Sort)

        ' Runs after the sort is set, so the grids bind to views that are already sorted.
        InitializeGrids(oINI)

        ' Insert needs only a real broker; edit and delete also need a selected row, the same rule
        ' the selection handler applies later.
        cmdInsertPosition.Enabled = Not mbVirtualBroker
        cmdEditPosition.Enabled = (tdbHistPositions.SelectedRows.Count <> 0) And (Not mbVirtualBroker)
        cmdDeletePosition.Enabled = (tdbHistPositions.SelectedRows.Count <> 0) And (Not mbVirtualBroker)

        cmdInsertPosition.Visible = Not mbVirtualBroker
        cmdEditPosition.Visible = Not mbVirtualBroker
        cmdDeletePosition.Visible = Not mbVirtualBroker

    End Sub

    ''' <summary>
    ''' Builds both table schemas; column names here must match every RowFilter, Item lookup and
    ''' DisplayColumns name in this class.
    ''' </summary>
    Private Sub InitializeDataTables()
        ' Seven slots, indexes 0 to 6, for the composite primary key.
        Dim oColumns(6) As DataColumn
        ' Create Positions table
        mdtPositions = New DataTable(POSITIONS_TABLE)
        mdtPositions.Columns.Add("Account Name", Type.GetType("System.String"))
        mdtPositions.Columns.Add("Symbol", Type.GetType("System.String"))
        mdtPositions.Columns.Add("Country", Type.GetType("System.String"))
        mdtPositions.Columns.Add("Exchange", Type.GetType("System.String"))
        ' SymbolType is Int16 in both tables; readers cast it to enuSymbolType and filters compare
        ' it as a number.
        mdtPositions.Columns.Add("SymbolType", Type.GetType("System.Int16"))
        mdtPositions.Columns.Add("Long/Short", Type.GetType("System.String"))
        mdtPositions.Columns.Add("Entry Date", Type.GetType("System.DateTime"))
        mdtPositions.Columns.Add("Exit Date", Type.GetType("System.DateTime"))
        mdtPositions.Columns.Add("Entry Price", Type.GetType("System.Double"))
        mdtPositions.Columns.Add("Exit Price", Type.GetType("System.Double"))
        mdtPositions.Columns.Add("Realized P/L", Type.GetType("System.Double"))
        mdtPositions.Columns.Add("ManagerID", Type.GetType("System.String"))
        mdtPositions.Columns.Add("Memo", Type.GetType("System.String"))

        oColumns(0) = mdtPositions.Columns("Account Name")
        oColumns(1) = mdtPositions.Columns("Symbol")
        oColumns(2) = mdtPositions.Columns("Country")
        oColumns(3) = mdtPositions.Columns("Exchange")
        oColumns(4) = mdtPositions.Columns("SymbolType")
        oColumns(5) = mdtPositions.Columns("Entry Date")
        oColumns(6) = mdtPositions.Columns("Exit Date")
        ' With this key, adding a second row with all seven values equal makes Rows.Add throw;
        ' AddHistPosition checks first, while AddHistPositions does not.
        mdtPositions.PrimaryKey = oColumns

        ' Create Transactions table
        mdtTransactions = New DataTable(TRANSACTIONS_TABLE)
        ' Transaction rows repeat the position's seven key values so filters can find them without
        ' a relation between the tables.
        mdtTransactions.Columns.Add("Account Name", Type.GetType("System.String"))
        mdtTransactions.Columns.Add("Symbol", Type.GetType("System.String"))
        mdtTransactions.Columns.Add("Country", Type.GetType("System.String"))
        mdtTransactions.Columns.Add("Exchange", Type.GetType("System.String"))
        mdtTransactions.Columns.Add("SymbolType", Type.GetType("System.Int16"))
        mdtTransactions.Columns.Add("Entry Date", Type.GetType("System.DateTime"))
        mdtTransactions.Columns.Add("Exit Date", Type.GetType("System.DateTime"))
        mdtTransactions.Columns.Add("Transaction Date", Type.GetType("System.DateTime"))
        mdtTransactions.Columns.Add("Order Action", Type.GetType("System.Int16"))
        mdtTransactions.Columns.Add("Order Type", Type.GetType("System.Int16"))
        ' Quantity is stored unsigned; the sign survives only in the position's Long/Short column
        ' and in Order Action.
        mdtTransactions.Columns.Add("Quantity", Type.GetType("System.Single"))
        mdtTransactions.Columns.Add("Price", Type.GetType("System.Double"))
        mdtTransactions.Columns.Add("Commission", Type.GetType("System.Double"))
        mdtTransactions.Columns.Add("Transaction Amount", Type.GetType("System.Double"))
    End Sub

    ''' <summary>
    ''' Sets up both grids, restores saved column widths or the defaults, routes chosen columns to
    ''' the FormatText and FetchCellStyle handlers, and binds the views.
    ''' </summary>
    Private Sub InitializeGrids(ByVal oINI As VTUtility70.CIni)
        ' Default column widths handed to LoadGrid for each grid.
        Dim iDefPosWidths() As Integer = {130, 130, 70, 80, 130, 130, 70, 70, 65, 50}
        Dim iDefTransWidths() As Integer = {120, 80, 100, 50, 60, 70, 90}

        InitGrid(tdbHistPositions)
        InitGrid(tdbHPTransactions)

        LoadGrid(oINI, tdbHistPositions, iDefPosWidths)
        LoadGrid(oINI, tdbHPTransactions, iDefTransWidths)

        ' The wrappers are created after LoadGrid, and their SelectionChanged event feeds
        ' moGridPositions_SelectionChanged.
        moGridPositions = New CGrid(tdbHistPositions, 1%, True)
        moGridTransactions = New CGrid(tdbHPTransactions, 1%, True)

        moGridPositions.PageOneRow = True
        moGridTransactions.PageOneRow = True

        tdbHistPositions.MarqueeStyle = MarqueeEnum.NoMarquee
        tdbHPTransactions.MarqueeStyle = MarqueeEnum.NoMarquee

        tdbHistPositions.AllowColSelect = False
        tdbHPTransactions.AllowColSelect = False

        ' Account name is hidden because ChangeAccount already limits the view to one account.
        tdbHistPositions.Splits(0).DisplayColumns.Item("Account Name").Visible = False

        ' Symbol is widened to at least 90 even when the saved width was smaller.
        If tdbHistPositions.Splits(0).DisplayColumns.Item("Symbol").Width < 90 Then
            tdbHistPositions.Splits(0).DisplayColumns.Item("Symbol").Width = 90
        End If
        ' This NumberFormat value makes the grid ask the FormatText handlers for these cells'
        ' text.
        tdbHistPositions.Splits(0).DisplayColumns.Item("Symbol").DataColumn.NumberFormat = "FormatText Event"
        tdbHistPositions.Splits(0).DisplayColumns.Item("Entry Date").DataColumn.NumberFormat = "FormatText Event"
        tdbHistPositions.Splits(0).DisplayColumns.Item("Exit Date").DataColumn.NumberFormat = "FormatText Event"
        tdbHistPositions.Splits(0).DisplayColumns.Item("Entry Price").DataColumn.NumberFormat = "FormatText Event"
        tdbHistPositions.Splits(0).DisplayColumns.Item("Exit Price").DataColumn.NumberFormat = "FormatText Event"
        tdbHistPositions.Splits(0).DisplayColumns.Item("Realized P/L").DataColumn.NumberFormat = "Currency"

        tdbHPTransactions.Splits(0).DisplayColumns.Item("Transaction Date").DataColumn.NumberFormat = "FormatText Event"
        tdbHPTransactions.Splits(0).DisplayColumns.Item("Order Action").DataColumn.NumberFormat = "FormatText Event"
        tdbHPTransactions.Splits(0).DisplayColumns.Item("Order Type").DataColumn.NumberFormat = "FormatText Event"
        tdbHPTransactions.Splits(0).DisplayColumns.Item("Price").DataColumn.NumberFormat = "FormatText Event"
        tdbHPTransactions.Splits(0).DisplayColumns.Item("Commission").DataColumn.NumberFormat = "Currency"
        tdbHPTransactions.Splits(0).DisplayColumns.Item("Transaction Amount").DataColumn.NumberFormat = "Currency"

        ' Only these two columns raise FetchCellStyle; row-level style fetching is turned off.
        tdbHistPositions.Splits(0).DisplayColumns.Item("Realized P/L").FetchStyle = True
        tdbHPTransactions.Splits(0).DisplayColumns.Item("Transaction Amount").FetchStyle = True

        tdbHistPositions.FetchRowStyles = False
        tdbHPTransactions.FetchRowStyles = False

        ' The child grid is linked after the positions grid is bound and before its own view is
        ' bound.
        tdbHistPositions.SetDataBinding(mdvPositions, "", True)
        tdbHistPositions.ChildGrid = tdbHPTransactions
        tdbHPTransactions.SetDataBinding(mdvTransactions, "", True)
    End Sub

    ''' <summary>
    ''' Saves grid layout and both sort strings, then disposes and clears the tables, views and
    ''' sorter; no other method may be called afterwards, since they would all reach a field that is
    ''' now Nothing.
    ''' </summary>
    Friend Sub Terminate(ByVal oINI As VTUtility70.CIni)
        SaveGrid(oINI, tdbHistPositions)
        SaveGrid(oINI, tdbHPTransactions)
        oINI.SaveData(INI_SECTION_SETTINGS, INI_ITEM_HIST_POSITIONS_SORT, mdvPositions.Sort)
        oINI.SaveData(INI_SECTION_SETTINGS, INI_ITEM_HIST_TRANSACTIONS_SORT, mdvTransactions.Sort)

        mdtPositions.Dispose()
        mdvPositions.Dispose()
        mdtTransactions.Dispose()
        mdvTransactions.Dispose()
        moCustomSort.Dispose()

        mdtPositions = Nothing
        mdvPositions = Nothing
        mdtTransactions = Nothing
        mdvTransactions = Nothing
        moCustomSort = Nothing
        moGridPositions = Nothing
        moGridTransactions = Nothing
    End Sub

    ''' <summary>
    ''' Filters both views to one account and clears the grid selection; a call for the account
    ''' already shown does nothing.
    ''' </summary>
    Friend Sub ChangeAccount(ByVal oAccount As VTBase70.IAccount)
        If msAccountName = oAccount.AccountName Then Exit Sub
        msAccountName = oAccount.AccountName
        ' This replaces any per-position transaction filter, so the child view shows every
        ' transaction of the account until a position row is selected again.
        mdvTransactions.RowFilter = "[Account Name] = '" & SQLFixup(msAccountName) & "'"
        mdvPositions.RowFilter = mdvTransactions.RowFilter
        ' SelectRow receives -1 after the filter change, as the header-click handlers do before
        ' re-sorting.
        moGridPositions.SelectRow(-1)
    End Sub

    ''' <summary>
    ''' Bulk load that walks every position manager and every position in the collection, adding one
    ''' position row and one row per transaction.
    ''' </summary>
    Friend Sub AddHistPositions(ByVal colHistPositions As VTBase70.IPositionHistCollection)
        Dim oRow As DataRow
        Dim oTransRow As DataRow
        Dim oPosition As VTBase70.IPosition
        Dim oPositionMgr As VTBase70.IPositionManager
        Dim oTransaction As VTBase70.IPosition.TypePositionTransaction

        For Each oPositionMgr In colHistPositions.Positions
            For Each oPosition In oPositionMgr.Positions
                oRow = mdtPositions.NewRow
                oRow("Account Name") = oPosition.AccountName
                oRow("Symbol") = oPosition.Symbol
                oRow("Country") = oPosition.Country
                oRow("Exchange") = oPosition.Exchange
                oRow("SymbolType") = oPosition.SymbolType
                If oPosition.Transactions.Length > 0 Then
                    ' Direction comes from the sign of the first transaction's quantity: -100
                    ' gives Short, 50 gives Long, and zero also gives Short; with no transactions
                    ' the column stays empty.
                    oRow("Long/Short") = CStr(IIf(oPosition.Transactions(0).fQuantity > 0, "Long", "Short"))
                End If
                oRow("Entry Date") = oPosition.EntryDate
                oRow("Exit Date") = oPosition.ExitDate
                oRow("Entry Price") = oPosition.EntryPrice
                oRow("Exit Price") = oPosition.ExitPrice
                oRow("Realized P/L") = oPosition.RealizedPL
                oRow("ManagerID") = oPosition.ManagerID
                oRow("Memo") = oPosition.Memo
                ' No duplicate check is made, so a position whose seven key values already exist
                ' makes Rows.Add throw.
                mdtPositions.Rows.Add(oRow)
                ' AcceptChanges leaves rows Unchanged, so a later DataView Delete marks them
                ' Deleted and the following AcceptChanges removes them outright.
                mdtPositions.AcceptChanges()

                For Each oTransaction In oPosition.Transactions()
                    oTransRow = mdtTransactions.NewRow()
                    oTransRow("Account Name") = oPosition.AccountName
                    oTransRow("Symbol") = oPosition.Symbol
                    oTransRow("Country") = oPosition.Country
                    oTransRow("Exchange") = oPosition.Exchange
                    oTransRow("SymbolType") = oPosition.SymbolType
                    oTransRow("Entry Date") = oPosition.EntryDate
                    oTransRow("Exit Date") = oPosition.ExitDate
                    oTransRow("Transaction Date") = oTransaction.dTransDate
                    oTransRow("Order Action") = oTransaction.nOrderAction
                    oTransRow("Order Type") = oTransaction.nOrderType
                    ' Stored as an absolute value, for example -100 becomes 100.
                    oTransRow("Quantity") = Math.Abs(oTransaction.fQuantity)
                    oTransRow("Price") = oTransaction.dPrice
                    oTransRow("Commission") = oTransaction.dCommission
                    oTransRow("Transaction Amount") = oTransaction.dAmount
                    mdtTransactions.Rows.Add(oTransRow)
                    mdtTransactions.AcceptChanges()
                Next oTransaction
            Next oPosition
        Next oPositionMgr
    End Sub

    ''' <summary>
    ''' Adds one position with its transactions, but only when no row with the same seven key values
    ''' exists; an existing position is left untouched.
    ''' </summary>
    Friend Sub AddHistPosition(ByVal oPosition As IPosition)
        Dim oRow As DataRow
        Dim oView As DataView = New DataView(mdtPositions)

        oView.RowFilter = "[Account Name] = '" & SQLFixup(oPosition.AccountName) & _
                          "' AND [Symbol] = '" & SQLFixup(oPosition.Symbol) & _
                          "' AND [Country] = '" & SQLFixup(oPosition.Country) & _
                          "' AND [Exchange] = '" & SQLFixup(oPosition.Exchange) & _
                          "' AND [SymbolType] = " & CInt(oPosition.SymbolType) & _
                          " AND [Entry Date] = '" & CDate(oPosition.EntryDate) & _
                          "' AND [Exit Date] = '" & CDate(oPosition.ExitDate) & _
                          "'"


        ' A zero count means the key is free, so Rows.Add cannot hit the primary key constraint.
        If oView.Count = 0 Then
            oRow = mdtPositions.NewRow
            oRow("Account Name") = oPosition.AccountName
            oRow("Symbol") = oPosition.Symbol
            oRow("Country") = oPosition.Country
            oRow("Exchange") = oPosition.Exchange
            oRow("SymbolType") = oPosition.SymbolType

            If oPosition.Transactions.Length > 0 Then
                oRow("Long/Short") = CStr(IIf(oPosition.Transactions(0).fQuantity > 0, "Long", "Short"))
            End If
            oRow("Entry Date") = oPosition.EntryDate
            oRow("Exit Date") = oPosition.ExitDate
            oRow("Entry Price") = oPosition.EntryPrice
            oRow("Exit Price") = oPosition.ExitPrice
            oRow("Realized P/L") = oPosition.RealizedPL
            oRow("ManagerID") = oPosition.ManagerID
            oRow("Memo") = oPosition.Memo
            mdtPositions.Rows.Add(oRow)
            mdtPositions.AcceptChanges()

            ' Transactions are written through AddTransactions, which first clears any rows left
            ' over under the same key.
            AddTransactions(oPosition)
        End If
    End Sub

    ''' <summary>
    ''' Finds the row by its seven key values and overwrites the non-key columns; when no row
    ''' matches, nothing happens, not even an insert.
    ''' </summary>
    Friend Sub UpdateHistPosition(ByVal oPosition As IPosition)
        Dim oView As DataView = New DataView(mdtPositions)
        Dim oRow As DataRowView

        oView.RowFilter = "[Account Name] = '" & SQLFixup(oPosition.AccountName) & _
                      "' AND [Symbol] = '" & SQLFixup(oPosition.Symbol) & _
                      "' AND [Country] = '" & SQLFixup(oPosition.Country) & _
                      "' AND [Exchange] = '" & SQLFixup(oPosition.Exchange) & _
                      "' AND [SymbolType] = " & CInt(oPosition.SymbolType) & _
                      " AND [Entry Date] = '" & CDate(oPosition.EntryDate) & _
                      "' AND [Exit Date] = '" & CDate(oPosition.ExitDate) & _
                      "'"

        If oView.Count > 0 Then
            oRow = oView(0)
            ' An empty transaction list sets Long/Short to an empty string, unlike the add paths,
            ' which leave the column untouched.
            oRow("Long/Short") = CStr(If(oPosition.Transactions.Length > 0, If(oPosition.Transactions(0).fQuantity > 0, "Long", "Short"), ""))
            ' Entry and exit dates are written back with the values just used to find the row, so
            ' the key does not change; ManagerID is not updated here.
            oRow("Entry Date") = oPosition.EntryDate
            oRow("Exit Date") = oPosition.ExitDate
            oRow("Entry Price") = oPosition.EntryPrice
            oRow("Exit Price") = oPosition.ExitPrice
            oRow("Realized P/L") = oPosition.RealizedPL
            oRow("Memo") = oPosition.Memo
            ' Changes made through the DataRowView are committed on the table so the row returns
            ' to Unchanged.
            mdtPositions.AcceptChanges()

            ' Replaces the position's transactions with the current list rather than appending to
            ' it.
            AddTransactions(oPosition)
        End If
    End Sub

    ''' <summary>
    ''' Deletes positions matching the given key, together with their transactions, from both
    ''' tables.
    ''' </summary>
    Friend Sub RemoveHistPosition(ByVal oPosition As IPosition)
        Dim oPositions As DataView = New DataView(mdtPositions)
        Dim oTransactions As DataView = New DataView(mdtTransactions)

        ' An entry or exit date on or before the cutoff is left out of the filter, so such a call
        ' matches every position with the same symbol key whatever its dates; both date conditions
        ' present means exactly one row.
        oPositions.RowFilter = "[Account Name] = '" & SQLFixup(oPosition.AccountName) & _
            "' AND [Symbol] = '" & SQLFixup(oPosition.Symbol) & _
            "' AND [Country] = '" & SQLFixup(oPosition.Country) & _
            "' AND [Exchange] = '" & SQLFixup(oPosition.Exchange) & _
            "' AND [SymbolType] = " & CInt(oPosition.SymbolType) & " " & _
            CStr(IIf(oPosition.EntryDate > #1/1/1970#, "AND [Entry Date] = '" & oPosition.EntryDate & "' ", "")) & _
            CStr(IIf(oPosition.ExitDate > #1/1/1970#, "AND [Exit Date] = '" & oPosition.ExitDate & "'", ""))
        ' Transactions carry the same key columns, so the position filter string works unchanged
        ' on them.
        oTransactions.RowFilter = oPositions.RowFilter

        ' The expanded child transactions grid is closed before the rows under it are deleted.
        tdbHistPositions.CollapseChild()

        ' Deleting index 0 repeatedly works because a deleted row drops out of the view, so Count
        ' falls by one each time until the loop ends.
        Do While oPositions.Count > 0
            oPositions.Delete(0)
        Loop
        ' AcceptChanges removes the rows marked Deleted from the table.
        mdtPositions.AcceptChanges()

        Do While oTransactions.Count > 0
            oTransactions.Delete(0)
        Loop
        mdtTransactions.AcceptChanges()

    End Sub

    ''' <summary>
    ''' Clears every position and transaction of one account from both tables, whatever the views
    ''' are currently filtered to.
    ''' </summary>
    Friend Sub RemoveByAccount(ByVal sAccountName As String)
        Dim oPositions As DataView = New DataView(mdtPositions)
        Dim oTransactions As DataView = New DataView(mdtTransactions)

        oPositions.RowFilter = "[Account Name] = '" & SQLFixup(sAccountName) & "'"
        oTransactions.RowFilter = oPositions.RowFilter

        ' Same shrinking-view delete loop as in RemoveHistPosition.
        Do While oPositions.Count > 0
            oPositions.Delete(0)
        Loop
        mdtPositions.AcceptChanges()

        Do While oTransactions.Count > 0
            oTransactions.Delete(0)
        Loop
        mdtTransactions.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Replaces a position's transactions: first deletes every row with the same seven key values,
    ''' then adds one row per transaction in the position's list.
    ''' </summary>
    Private Sub AddTransactions(ByVal oPosition As IPosition)
        Dim oTransRow As DataRow
        Dim oTransaction As VTBase70.IPosition.TypePositionTransaction
        Dim oView As DataView

        oView = New DataView(mdtTransactions)
        oView.RowFilter = "[Account Name] = '" & SQLFixup(oPosition.AccountName) & _
                          "' AND [Symbol] = '" & SQLFixup(oPosition.Symbol) & _
                          "' AND [Country] = '" & SQLFixup(oPosition.Country) & _
                          "' AND [Exchange] = '" & SQLFixup(oPosition.Exchange) & _
                          "' AND [SymbolType] = " & CInt(oPosition.SymbolType) & _
                          " AND [Entry Date] = '" & CDate(oPosition.EntryDate) & _
                          "' AND [Exit Date] = '" & CDate(oPosition.ExitDate) & _
                          "'"
        ' Old rows must be gone before the new ones are added, since the table has no key and both
        ' sets would otherwise stay.
        Do While oView.Count > 0
            oView.Delete(0)
        Loop
        ' Deletions are committed before the new rows are added, so the final AcceptChanges only
        ' commits the additions.
        mdtTransactions.AcceptChanges()

        ' An empty transaction list leaves the position with no transaction rows at all.
        For Each oTransaction In oPosition.Transactions
            oTransRow = mdtTransactions.NewRow()
            oTransRow("Account Name") = oPosition.AccountName
            oTransRow("Symbol") = oPosition.Symbol
            oTransRow("Country") = oPosition.Country
            oTransRow("Exchange") = oPosition.Exchange
            oTransRow("SymbolType") = oPosition.SymbolType
            oTransRow("Entry Date") = oPosition.EntryDate
            oTransRow("Exit Date") = oPosition.ExitDate
            oTransRow("Transaction Date") = oTransaction.dTransDate
            oTransRow("Order Action") = oTransaction.nOrderAction
            oTransRow("Order Type") = oTransaction.nOrderType
            ' Quantity is made unsigned, as in AddHistPositions.
            oTransRow("Quantity") = Math.Abs(oTransaction.fQuantity)
            oTransRow("Price") = oTransaction.dPrice
            oTransRow("Commission") = oTransaction.dCommission
            oTransRow("Transaction Amount") = oTransaction.dAmount
            mdtTransactions.Rows.Add(oTransRow)
        Next
        mdtTransactions.AcceptChanges()
    End Sub

End Class
