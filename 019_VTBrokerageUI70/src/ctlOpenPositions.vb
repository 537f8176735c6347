' Shows one trading account's open positions in a two-level grid, with the selected position's
' transactions in a child grid, and turns button and menu clicks into events for the host program
' to handle. Initialize must run first. It builds the two in-memory DataTables, wraps them in
' DataViews, restores their saved sort orders from the INI object and binds both grids. The host
' supplies data through AddOpenPositions, AddOpenPosition, UpdateOpenPosition, RemoveOpenPosition
' and RemoveByAccount, which keep rows in both tables matched on account, symbol, country,
' exchange and symbol type. ChangeAccount filters the positions view to one account, and selecting
' a position filters the transactions view to that position's key. Terminate saves the grid and
' sort settings and releases the tables, views and helpers.
Option Strict Off
Option Explicit On

Imports VTUtility70
Imports VTBase70
Imports VTBrokerageUtility70
Imports VTBrokerageUtility70.COrderUtils
Imports VTUtility70.CGrid
Imports VTUtility70.modDBUtils

''' <summary>
''' Overrides TranslateForm from ctlBase to set its localized captions. All data state lives in the
''' two tables and two views declared below, which every handler and public method reads through.
''' </summary>
Friend Class ctlOpenPositions
    Inherits ctlBase
    '------------------------------------------------------------------------------------------------------------------------------------
    '                                               CLASS DESCRIPTION
    'Open Positions control provides a user interface for open positions
    '------------------------------------------------------------------------------------------------------------------------------------

    '------------------------------------------------------------------------------------------------------------------------------------
    '                                               INI SECTIONS AND INI ITEMS
    '------------------------------------------------------------------------------------------------------------------------------------
    Private Const INI_SECTION_SETTINGS As String = "OpenPositions Control Settings"
    ''' <summary>
    ''' INI keys under which Terminate saves, and Initialize restores, each DataView's Sort
    ''' expression. The stored text is applied to the view unchanged, and the empty default leaves a
    ''' view unsorted.
    ''' </summary>
    Private Const INI_ITEM_OPEN_POSITIONS_SORT As String = "Open Positions Sort"
    Private Const INI_ITEM_OPEN_TRANSACTIONS_SORT As String = "Open Positions Transactions Sort"

    '------------------------------------------------------------------------------------------------------------------------------------
    '                                               DATA TABLES
    '------------------------------------------------------------------------------------------------------------------------------------
    Private Const POSITIONS_TABLE As String = "Positions"
    Private Const TRANSACTIONS_TABLE As String = "Transactions"

    '------------------------------------------------------------------------------------------------------------------------------------
    '                                               PUBLIC ENUMERATIONS & EVENT DELEGATES
    '------------------------------------------------------------------------------------------------------------------------------------
    Friend Event OnOpenPosition(ByVal sAccountName As String, ByVal bHistorical As Boolean)
    ''' <summary>
    ''' Every RaiseEvent in this class passes False as bHistorical.
    ''' </summary>
    Friend Event OnEditPosition(ByVal oPosition As VTBase70.IPosition, ByVal bHistorical As Boolean)
    ''' <summary>
    ''' Carries the same five values that form the positions table's primary key, plus the manager
    ''' ID, so the handler can identify the position without holding a row reference.
    ''' </summary>
    Friend Event OnClosePosition(ByVal sAccountName As String, ByVal sManagerID As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType)
    Friend Event OnCloseAllPositions()
    Friend Event OnCloseAllPositionsByAcct(ByVal sAccountName As String)
    Friend Event OnPositionUpdated(ByVal oPosition As VTBase70.IPosition, ByVal bHistorical As Boolean)
    Friend Event OnPositionRemoved(ByVal oPosition As VTBase70.IPosition, ByVal bHistorical As Boolean, ByVal bConfirm As Boolean)
    '------------------------------------------------------------------------------------------------------------------------------------
    '                                MODULE-LEVEL (PRIVATE) DATA MEMBERS AND OBJECTS
    '------------------------------------------------------------------------------------------------------------------------------------
    Private WithEvents moGridPositions As CGrid
    ''' <summary>
    ''' Both are created in InitializeGrids. WithEvents lets moGridPositions deliver
    ''' SelectionChanged into this class, and that event drives the transaction filter.
    ''' </summary>
    Private WithEvents moGridTransactions As CGrid

    ''' <summary>
    ''' Holds one row per position, keyed on account, symbol, country, exchange and symbol type.
    ''' mdvPositions is the view the top grid is bound to, so grid row indexes in the handlers are
    ''' indexes into this view, not into the table.
    ''' </summary>
    Private mdtPositions As DataTable
    Private mdvPositions As DataView
    ''' <summary>
    ''' Holds transaction rows that carry the same five key columns as the positions table.
    ''' mdvTransactions is bound to the child grid, and SelectionChanged rewrites its RowFilter each
    ''' time a position is selected.
    ''' </summary>
    Private mdtTransactions As DataTable
    Private mdvTransactions As DataView

    ''' <summary>
    ''' Keeps the positions grid's sort state across header clicks. It is seeded from the INI object
    ''' in Initialize and disposed in Terminate.
    ''' </summary>
    Private moCustomSort As CCustomSort
    ''' <summary>
    ''' Set only by ChangeAccount and Nothing until then. Both the Open Position action and the
    ''' Close All By Account action pass it on unchanged.
    ''' </summary>
    Private msAccountName As String
    ''' <summary>
    ''' Set once in Initialize. When True, the Open and Edit actions are hidden or disabled in both
    ''' the buttons and the context menu, and only closing remains.
    ''' </summary>
    Private mbVirtualBroker As Boolean
    '------------------------------------------------------------------------------------------------------------------------------------
    '													CONTROL MANAGEMENT FUNCTIONS
    '------------------------------------------------------------------------------------------------------------------------------------
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Routes each caption and the tooltip through TL so the texts follow the active language.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        cmdOpenPosition.Text = TL("&Open Position")
        cmdEditPosition.Text = TL("&Edit Position")
        cmdClosePosition.Text = TL("&Close Position")
        ttMain.SetToolTip(Me.tdbOpenPositions, TL("Open Positions"))
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------
    '															CONTROL EVENTS AND EVENT SUPPORT
    '------------------------------------------------------------------------------------------------------------------------------------
    Private Sub moGridPositions_SelectionChanged() Handles moGridPositions.SelectionChanged
        Dim sError As String = String.Empty

        Try
            ' Sets the button states first, then takes the single selected index and checks it
            ' against mdvPositions. It then rebuilds the transaction filter from that row's five
            ' key columns. String values pass through SQLFixup before being placed in single
            ' quotes, and SymbolType is written as an unquoted integer, giving a filter such as
            ' [Account Name] = 'Demo' AND [Symbol] = 'IBM' AND ... AND [SymbolType] = 1.
            Dim iSelectedRow As Integer
            Dim oDataRowV As DataRowView

            'Determine which buttons are enabled
            cmdEditPosition.Enabled = (tdbOpenPositions.SelectedRows.Count <> 0) And (Not mbVirtualBroker)
            cmdClosePosition.Enabled = (tdbOpenPositions.SelectedRows.Count <> 0)

            'Determine the selected row
            If tdbOpenPositions.SelectedRows.Count <= 0 Then Return
            ' The grid is single-select, so only the first selected index matters. It is an index
            ' into mdvPositions.
            iSelectedRow = tdbOpenPositions.SelectedRows(0)

            'Relationship mode dataviews don't reliably adjust current row for current row
            If iSelectedRow < 0 Or iSelectedRow >= mdvPositions.Count Then
                Exit Sub
            End If
            'Get the row
            oDataRowV = mdvPositions(iSelectedRow)

            'Filter transactions to those associated with selected positions
            mdvTransactions.RowFilter = "[Account Name] = '" & SQLFixup(oDataRowV("Account Name")) & _
               "' AND [Symbol] = '" & SQLFixup(oDataRowV("Symbol")) & _
               "' AND [Country] = '" & SQLFixup(oDataRowV("Country")) & _
               "' AND [Exchange] = '" & SQLFixup(oDataRowV("Exchange")) & _
               "' AND [SymbolType] = " & CInt(oDataRowV("SymbolType"))

        Catch oExcept As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
            ' Only exceptions for which FilterNativeException returns True are caught. The filter
            ' runs before the stack unwinds and fills sError, which is appended to the logged
            ' stack trace. Every handler in this class repeats this pattern.
            LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, True)
        End Try

    End Sub

    Private Sub tdbOpenPositions_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tdbOpenPositions.MouseUp
        Dim sError As String = String.Empty

        Try
            ' Only a right-button release opens the context menu, so other buttons keep the grid's
            ' normal behavior.
            If e.Button <> MouseButtons.Right Then Return

            'Disable options that don't apply to existing selection
            mnuPositionsOpen.Visible = Not mbVirtualBroker
            ' These rules mirror the buttons. Open is hidden for a virtual broker, Close and Edit
            ' need a selected row, and the separator and Close All By Account need at least one
            ' row in the current, account-filtered view.
            mnuPositionsClose.Visible = tdbOpenPositions.SelectedRows.Count > 0
            mnuPositionsEdit.Visible = (tdbOpenPositions.SelectedRows.Count > 0) And (Not mbVirtualBroker)
            mnuSeparator.Visible = mdvPositions.Count <> 0
            mnuPositionsCloseAllByAcct.Visible = mdvPositions.Count <> 0

            'Display context menu
            mnuPositions.Show(Me.tdbOpenPositions, New Point(e.X, e.Y))

        Catch oExcept As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
            LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, True)
        End Try

    End Sub

    Private Sub tdbOpenPositions_HeadClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbOpenPositions.HeadClick
        Dim sError As String = String.Empty

        Try
            'Use utility object to manage sorting -- allows sort state to be remembered across refreshes
            'and handles reverse sort
            Me.moGridPositions.SelectRow(-1)
            ' GetSort receives the clicked display column and returns the expression applied to
            ' the view. SetSort is then given all display columns together with that expression.
            ' Terminate later saves the same Sort text to the INI object.
            mdvPositions.Sort = moCustomSort.GetSort(Me.tdbOpenPositions.Splits(0).DisplayColumns(e.ColIndex))
            moCustomSort.SetSort(Me.tdbOpenPositions.Splits(0).DisplayColumns, mdvPositions.Sort)

        Catch oExcept As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
            LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, True)
        End Try
    End Sub

    Private Sub tdbOpenPositions_FormatText(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FormatTextEventArgs) Handles tdbOpenPositions.FormatText
        Dim sError As String = String.Empty

        Try
            Dim sField, sSymbol As String
            Dim dtEntryDate As DateTime
            Dim dPrice As Double
            Dim nType As VTBase70.enuSymbolType

            'Extract column name and row number
            sField = e.Column.DataField
            If e.Row < 0 Or e.Row >= mdvPositions.Count Then
                'Relationship mode dataviews don't reliably adjust current row for current row
                Exit Sub
            End If


            ' Only the listed columns have e.Value replaced. Any other column, and any date that
            ' is neither at or before the cutoff nor exactly at midnight, keeps the grid's own
            ' text. The name tests use StrComp with Text comparison, so they ignore case.
            If StrComp(sField, "Symbol", CompareMethod.Text) = 0 Then
                'Show option contracts by their short description
                nType = CType(mdvPositions(e.Row).Item("SymbolType"), VTBase70.enuSymbolType)
                sSymbol = CStr(mdvPositions(e.Row).Item(sField))

                If nType = VTBase70.enuSymbolType.enuSymbolTypeOption Then

                    ' For option contracts, the stored symbol is replaced by the short contract
                    ' description from modOptionsUtils. Every other type shows the stored symbol
                    ' as it is.
                    e.Value = VTUtility70.modOptionsUtils.OptionContractDescriptionShort(sSymbol, True)

                Else

                    e.Value = sSymbol          'This returns the symbol as is

                End If


            ElseIf StrComp(sField, "Entry Date", CompareMethod.Text) = 0 Then
                'Reduce date display to date only when time is midnight
                dtEntryDate = CDate(mdvPositions(e.Row).Item(sField))
                ' Entry dates at or before the cutoff in this condition display as the translated
                ' word Pending. A value whose time is exactly 00:00:00 shows only its date part.
                If dtEntryDate <= #1/1/1970# Then
                    e.Value = TL("Pending")
                ElseIf Hour(dtEntryDate).CompareTo(0) = 0 And Minute(dtEntryDate).CompareTo(0) = 0 And Second(dtEntryDate).CompareTo(0) = 0 Then
                    e.Value = CStr(dtEntryDate.Date)
                End If
            ElseIf StrComp(sField, "Last Price", CompareMethod.Text) = 0 Or StrComp(sField, "Entry Price", CompareMethod.Text) = 0 Then
                nType = CType(mdvPositions(e.Row).Item("SymbolType"), VTBase70.enuSymbolType)
                dPrice = CDbl(mdvPositions(e.Row).Item(sField))
                ' Forex and forex-base prices are passed to RoundPrice with a step of 0.00001, and
                ' every other type with a step of 0.01. Entry Price and Last Price share this
                ' branch.
                If nType = VTBase70.enuSymbolType.enuSymbolTypeForex Or nType = VTBase70.enuSymbolType.enuSymbolTypeForexBase Then
                    e.Value = RoundPrice(dPrice, 0.00001).ToString()
                Else
                    e.Value = RoundPrice(dPrice, 0.01).ToString()
                End If
            End If
        Catch oExcept As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
            LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, True)
        End Try

    End Sub

    Private Sub tdbOpenPositions_FetchCellStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs) Handles tdbOpenPositions.FetchCellStyle
        Dim sError As String = String.Empty

        Try
            Dim sField As String
            Dim dPL As Double

            'Get column name and row
            sField = e.Column.DataColumn.DataField
            If e.Row < 0 Or e.Row >= mdvPositions.Count Then
                'Relationship mode dataviews don't reliably adjust current row for current row
                Exit Sub
            End If

            ' Only Open P/L is colored, since FetchStyle is enabled just for that column in
            ' InitializeGrids. Values within a cent of zero stay black: 0.004, 0.01 and -0.01 are
            ' all black, while 0.02 is green and -0.02 is red. This CompareTo name test is
            ' case-sensitive, unlike the StrComp tests in FormatText.
            If sField.CompareTo("Open P/L") = 0 Then

                dPL = CDbl(mdvPositions(e.Row).Item(sField))

                If dPL > 0.01 Then
                    e.CellStyle.ForeColor = Color.Green

                ElseIf dPL < -0.01 Then
                    e.CellStyle.ForeColor = Color.Red

                Else
                    e.CellStyle.ForeColor = Color.Black
                End If

            End If

        Catch oExcept As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
            LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, True)
        End Try

    End Sub

    Private Sub tdbOPTransactions_FormatText(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FormatTextEventArgs) Handles tdbOPTransactions.FormatText
        Dim sError As String = String.Empty

        Try
            Dim sField As String
            Dim dtDate As DateTime
            Dim nOrderType As VTBase70.IOrder.enuOrderType
            Dim nAction As VTBase70.IOrder.enuOrderAction
            Dim dPrice As Double
            Dim nType As VTBase70.enuSymbolType

            'Extract column name and row number
            sField = e.Column.DataField
            If e.Row < 0 Or e.Row >= mdvTransactions.Count Then
                'Relationship mode dataviews don't reliably adjust current row for current row
                Exit Sub
            End If

            ' Order Action and Order Type are stored as Int16 codes and turned into text by
            ' COrderUtils. The date and price branches follow the same rules as the positions
            ' grid, except that there is no Pending case.
            If StrComp(sField, "Order Action", CompareMethod.Text) = 0 Then
                nAction = CType(mdvTransactions(e.Row).Item(sField), VTBase70.IOrder.enuOrderAction)
                e.Value = VTBrokerageUtility70.COrderUtils.OrderActionToString(nAction)
            ElseIf StrComp(sField, "Order Type", CompareMethod.Text) = 0 Then
                nOrderType = CType(mdvTransactions(e.Row).Item(sField), VTBase70.IOrder.enuOrderType)
                e.Value = VTBrokerageUtility70.COrderUtils.OrderTypeToString(nOrderType)


            ElseIf StrComp(sField, "Transaction Date", CompareMethod.Text) = 0 Then
                'Reduce date display to date only when time is midnight
                dtDate = CDate(mdvTransactions(e.Row).Item(sField))
                If Hour(dtDate).CompareTo(0) = 0 And Minute(dtDate).CompareTo(0) = 0 And Second(dtDate).CompareTo(0) = 0 Then
                    e.Value = CStr(dtDate.Date)
                End If
            ElseIf StrComp(sField, "Price", CompareMethod.Text) = 0 Then
                ' Price is stored as Single in this table, so CDbl widens it before rounding.
                ' SymbolType is read from the transaction row itself, not from the selected
                ' position.
                nType = CType(mdvTransactions(e.Row).Item("SymbolType"), VTBase70.enuSymbolType)
                dPrice = CDbl(mdvTransactions(e.Row).Item(sField))
                If nType = VTBase70.enuSymbolType.enuSymbolTypeForex Or nType = VTBase70.enuSymbolType.enuSymbolTypeForexBase Then
                    e.Value = RoundPrice(dPrice, 0.00001).ToString()
                Else
                    e.Value = RoundPrice(dPrice, 0.01).ToString()
                End If
            End If
        Catch oExcept As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
            LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, True)
        End Try

    End Sub


    Private Sub tdbOPTransactions_FetchCellStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs) Handles tdbOPTransactions.FetchCellStyle
        Dim sError As String = String.Empty

        Try
            Dim sField As String
            Dim dAmount As Double

            'Get column name and row
            sField = e.Column.DataColumn.DataField
            If e.Row < 0 Or e.Row >= mdvTransactions.Count Then
                'Relationship mode dataviews don't reliably adjust current row for current row
                Exit Sub
            End If

            ' Unlike Open P/L, there is no tolerance band here. Any positive amount is green, any
            ' negative amount is red, and exactly zero is black. Both names are upper-cased, so
            ' the match ignores case.
            If sField.ToUpper.CompareTo("Transaction Amount".ToUpper) = 0 Then

                dAmount = CDbl(mdvTransactions(e.Row).Item(sField))

                If dAmount > 0.0# Then
                    e.CellStyle.ForeColor = Color.Green

                ElseIf dAmount < 0.0# Then
                    e.CellStyle.ForeColor = Color.Red

                Else
                    e.CellStyle.ForeColor = Color.Black
                End If
            End If


        Catch oExcept As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
            LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, True)
        End Try
    End Sub

    Private Sub tdbOPTransactions_BindingContextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tdbOPTransactions.BindingContextChanged
        Dim sError As String = String.Empty

        'Adjust the height of the grid in relation to the number of rows available for viewing
        Try

            ' The height is the caption plus rows times (row height + 2), plus the horizontal
            ' scrollbar, plus 8. For example, a 20-pixel caption, 4 rows of 18 pixels and a
            ' 17-pixel scrollbar give 20 + 80 + 17 + 8 = 125 pixels.
            tdbOPTransactions.Height = tdbOPTransactions.CaptionHeight + tdbOPTransactions.Splits(0).Rows.Count * (tdbOPTransactions.RowHeight + 2) + tdbOPTransactions.Splits(0).HScrollBar.Height + 8

        Catch oExcept As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
            LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, True)
        End Try
    End Sub

    Private Sub cmdOpenPosition_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOpenPosition.Click, mnuPositionsOpen.Click
        Dim sError As String = String.Empty

        Try
            ' The host opens the entry dialog. The name of the account last passed to
            ' ChangeAccount goes with it.
            RaiseEvent OnOpenPosition(msAccountName, False)

        Catch oExcept As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
            LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, True)
        End Try

    End Sub

    Private Sub cmdEditPosition_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPositionsEdit.Click, cmdEditPosition.Click
        Dim sError As String = String.Empty

        Try

            ' The button is already disabled without a selection, but the context menu path also
            ' reaches this handler, so the check is repeated here.
            If tdbOpenPositions.SelectedRows.Count <= 0 Then
                MsgBox(TL("Select a position to edit."), MsgBoxStyle.Information, TL("Edit Position"))
                Return
            End If

            Dim iRow As Integer = tdbOpenPositions.SelectedRows(0)
            Dim oPos As VTBase70.IPosition

            'Build  position representing the current position
            oPos = New CPosition
            oPos.Symbol = CStr(mdvPositions(iRow).Item("Symbol"))
            oPos.Country = CStr(mdvPositions(iRow).Item("Country"))
            oPos.Exchange = CStr(mdvPositions(iRow).Item("Exchange"))
            oPos.SymbolType = CType(mdvPositions(iRow).Item("SymbolType"), VTBase70.enuSymbolType)
            oPos.AccountName = CStr(mdvPositions(iRow).Item("Account Name"))
            oPos.EntryDate = CType(mdvPositions(iRow).Item("Entry Date"), Date)
            oPos.EntryPrice = CDbl(mdvPositions(iRow).Item("Entry Price"))
            oPos.ManagerID = CStr(mdvPositions(iRow).Item("ManagerID"))

            'Call event to inform program that edit position is associated with symbol
            'The program can present the user editing dialog
            RaiseEvent OnEditPosition(oPos, False)

        Catch oExcept As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
            LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, True)
        End Try

    End Sub

    Private Sub cmdClosePosition_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPositionsClose.Click, cmdClosePosition.Click
        Dim sError As String = String.Empty

        Try
            ' The key values are read from the selected view row, so the OnClosePosition handler
            ' receives the position's full key plus its manager ID.
            If tdbOpenPositions.SelectedRows.Count > 0 Then
                Dim iRow As Integer = tdbOpenPositions.SelectedRows(0)
                Dim nType As VTBase70.enuSymbolType
                Dim sSymbol, sAccountName, sCountry, sExchange, sManagerID As String

                sManagerID = CStr(mdvPositions(iRow).Item("ManagerID"))
                sSymbol = CStr(mdvPositions(iRow).Item("Symbol"))
                sAccountName = CStr(mdvPositions(iRow).Item("Account Name"))
                sCountry = CStr(mdvPositions(iRow).Item("Country"))
                sExchange = CStr(mdvPositions(iRow).Item("Exchange"))
                nType = CType(mdvPositions(iRow).Item("SymbolType"), VTBase70.enuSymbolType)
                'Call event to inform program that symbol is to be closed
                RaiseEvent OnClosePosition(sAccountName, sManagerID, sSymbol, sCountry, sExchange, nType)
            Else
                MsgBox(TL("Select a position to close."), MsgBoxStyle.Information, TL("Close Position"))
            End If

        Catch oExcept As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
            LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, True)
        End Try

    End Sub



    Private Sub mnuPositionsCloseAllByAcct_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPositionsCloseAllByAcct.Click
        Dim sError As String = String.Empty

        Try
            ' Passes msAccountName, the account last given to ChangeAccount, rather than an
            ' account read from a grid row.
            RaiseEvent OnCloseAllPositionsByAcct(msAccountName)


        Catch oExcept As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
            LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, True)
        End Try

    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------
    '                                               PUBLIC CONTROL SPECIFIC METHODS & PROPERTIES
    '------------------------------------------------------------------------------------------------------------------------------------
    Friend Sub Initialize(ByVal oINI As CIni, ByVal bVirtualBroker As Boolean)

        ' The order matters. The tables must exist before the views wrap them, the views must
        ' exist before their Sort is restored, and InitializeGrids binds the grids to those views.
        mbVirtualBroker = bVirtualBroker
        InitializeDataTables()


        'Establish in-use dataview
        mdvPositions = New DataView(mdtPositions)
        mdvTransactions = New DataView(mdtTransactions)

        'Apply the custom sort to the default guiding column
        moCustomSort = New CCustomSort
        ' LoadData's third argument is the default, so with no saved entry both views start with
        ' an empty Sort. The restored expressions are then handed to moCustomSort for each grid's
        ' display columns.
        mdvPositions.Sort = oINI.LoadData(INI_SECTION_SETTINGS, INI_ITEM_OPEN_POSITIONS_SORT, "")
        mdvTransactions.Sort = oINI.LoadData(INI_SECTION_SETTINGS, INI_ITEM_OPEN_TRANSACTIONS_SORT, "")
        moCustomSort.SetSort(Me.tdbOpenPositions.Splits(0).DisplayColumns, mdvPositions.Sort)
        moCustomSort.SetSort(Me.tdbOPTransactions.Splits(0).DisplayColumns, mdvTransactions.Sort)


        'Initialize the grid
        InitializeGrids(oINI)

        'Enable authorized actions
        cmdOpenPosition.Enabled = (Not mbVirtualBroker)
        ' For a virtual broker, Open is both disabled and hidden, and Edit is hidden. Close stays
        ' visible and is moved into Open's slot.
        cmdOpenPosition.Visible = cmdOpenPosition.Enabled

        ' Edit and Close start enabled only if the grid already reports a selected row. Otherwise
        ' SelectionChanged enables them later.
        cmdEditPosition.Enabled = (tdbOpenPositions.SelectedRows.Count <> 0) And (Not mbVirtualBroker)
        cmdEditPosition.Visible = (Not mbVirtualBroker)
        cmdClosePosition.Enabled = (tdbOpenPositions.SelectedRows.Count <> 0)

        If mbVirtualBroker = True Then
            cmdClosePosition.Location = cmdOpenPosition.Location
        End If


    End Sub
    Private Sub InitializeDataTables()
        ' Keys(4) declares five elements, at indexes 0 to 4, one for each primary-key column.
        Dim Keys(4) As DataColumn

        'Construct the open positions member data table
        mdtPositions = New DataTable(POSITIONS_TABLE)
        mdtPositions.Columns.Add("Account Name", Type.GetType("System.String"))
        mdtPositions.Columns.Add("Symbol", Type.GetType("System.String"))
        mdtPositions.Columns.Add("Country", Type.GetType("System.String"))
        mdtPositions.Columns.Add("Exchange", Type.GetType("System.String"))
        ' SymbolType is Int16, so enumeration values are stored as their numeric codes, and the
        ' filters compare them as numbers.
        mdtPositions.Columns.Add("SymbolType", Type.GetType("System.Int16"))
        mdtPositions.Columns.Add("Entry Date", Type.GetType("System.DateTime"))
        mdtPositions.Columns.Add("Long/Short", Type.GetType("System.String"))
        mdtPositions.Columns.Add("Entry Price", Type.GetType("System.Double"))
        mdtPositions.Columns.Add("Quantity", Type.GetType("System.Single"))
        mdtPositions.Columns.Add("Last Price", Type.GetType("System.Double"))
        mdtPositions.Columns.Add("Open P/L", Type.GetType("System.Double"))
        mdtPositions.Columns.Add("ManagerID", Type.GetType("System.String"))
        mdtPositions.Columns.Add("Memo", Type.GetType("System.String"))

        Keys(0) = mdtPositions.Columns("Account Name")
        Keys(1) = mdtPositions.Columns("Symbol")
        Keys(2) = mdtPositions.Columns("Country")
        Keys(3) = mdtPositions.Columns("Exchange")
        Keys(4) = mdtPositions.Columns("SymbolType")
        ' The five-column primary key makes Rows.Add reject a second row with the same account,
        ' symbol, country, exchange and symbol type. AddOpenPosition therefore removes any
        ' existing match before adding.
        mdtPositions.PrimaryKey = Keys

        'Construct the open positions transactions member data table
        mdtTransactions = New DataTable(TRANSACTIONS_TABLE)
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
        mdtTransactions.Columns.Add("Quantity", Type.GetType("System.Single"))
        ' Price and Commission are Single here, while the positions table stores its prices as
        ' Double.
        mdtTransactions.Columns.Add("Price", Type.GetType("System.Single"))
        mdtTransactions.Columns.Add("Commission", Type.GetType("System.Single"))
        mdtTransactions.Columns.Add("Transaction Amount", Type.GetType("System.Double"))

    End Sub
    Private Sub InitializeGrids(ByVal oINI As CIni)
        ' Ten default widths for the positions grid and seven for the transactions grid. Each
        ' array is passed to LoadGrid together with the INI object.
        Dim adPositionsWidths() As Integer = New Integer() {130, 130, 70, 130, 100, 100, 100, 100, 100, 100}
        Dim adTransactionsWidths() As Integer = New Integer() {120, 80, 100, 50, 60, 70, 90}

        'Load the custom grid display settings
        'Note that this routine must be called before the grid bindings are applied
        InitGrid(Me.tdbOpenPositions)
        InitGrid(Me.tdbOPTransactions)
        LoadGrid(oINI, Me.tdbOpenPositions, adPositionsWidths)
        LoadGrid(oINI, Me.tdbOPTransactions, adTransactionsWidths)

        'Apply the grid utIlIty object
        Me.moGridPositions = New CGrid(Me.tdbOpenPositions, enuMultiSelect.Single, True)
        Me.moGridTransactions = New CGrid(Me.tdbOPTransactions, enuMultiSelect.Single, True)
        Me.moGridPositions.PageOneRow = True
        Me.moGridTransactions.PageOneRow = True

        'Hide the row marquee
        Me.tdbOpenPositions.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee
        Me.tdbOPTransactions.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee

        'Disable column selection on click
        Me.tdbOpenPositions.AllowColSelect = False
        Me.tdbOPTransactions.AllowColSelect = False

        'Hide the account name and enforce a minimum width for some of the fields
        Me.tdbOpenPositions.Splits(0).DisplayColumns("Account Name").Visible = False
        ' Account Name stays in the table for filtering and keys but is hidden. ChangeAccount
        ' filters the view to one account, so the column would repeat a single value. Symbol is
        ' widened to at least 72 pixels.
        If Me.tdbOpenPositions.Splits(0).DisplayColumns("Symbol").Width < 72 Then Me.tdbOpenPositions.Splits(0).DisplayColumns("Symbol").Width = 72

        ' Setting NumberFormat to FormatText Event makes the grid raise FormatText for these
        ' columns, which is where the option, date and price display rules live. Open P/L,
        ' Commission and Transaction Amount use currency formatting instead.
        Me.tdbOpenPositions.Splits(0).DisplayColumns("Symbol").DataColumn.NumberFormat = "FormatText Event"
        Me.tdbOpenPositions.Splits(0).DisplayColumns("Entry Date").DataColumn.NumberFormat = "FormatText Event"
        Me.tdbOpenPositions.Splits(0).DisplayColumns("Entry Price").DataColumn.NumberFormat = "FormatText Event"
        Me.tdbOpenPositions.Splits(0).DisplayColumns("Last Price").DataColumn.NumberFormat = "FormatText Event"
        Me.tdbOpenPositions.Splits(0).DisplayColumns("Open P/L").DataColumn.NumberFormat = "Currency"

        Me.tdbOPTransactions.Splits(0).DisplayColumns("Order Action").DataColumn.NumberFormat = "FormatText Event"
        Me.tdbOPTransactions.Splits(0).DisplayColumns("Order Type").DataColumn.NumberFormat = "FormatText Event"
        Me.tdbOPTransactions.Splits(0).DisplayColumns("Price").DataColumn.NumberFormat = "FormatText Event"
        Me.tdbOPTransactions.Splits(0).DisplayColumns("Commission").DataColumn.NumberFormat = "Currency"
        Me.tdbOPTransactions.Splits(0).DisplayColumns("Transaction Amount").DataColumn.NumberFormat = "Currency"


        ' FetchStyle turns on the FetchCellStyle handlers for just these two columns, and
        ' row-level style fetching stays off.
        Me.tdbOpenPositions.Splits(0).DisplayColumns("Open P/L").FetchStyle = True
        Me.tdbOPTransactions.Splits(0).DisplayColumns("Transaction Amount").FetchStyle = True

        Me.tdbOpenPositions.FetchRowStyles = False
        Me.tdbOPTransactions.FetchRowStyles = False

        'Establish grid bindings
        Me.tdbOpenPositions.SetDataBinding(mdvPositions, "", True)
        Me.tdbOpenPositions.ChildGrid = Me.tdbOPTransactions
        Me.tdbOPTransactions.SetDataBinding(mdvTransactions, "", True)

    End Sub
    ''' <summary>
    ''' Settings are saved before anything is disposed because mdvPositions.Sort and
    ''' mdvTransactions.Sort are read here. Afterwards every data field is Nothing, so any method
    ''' that uses the tables, views or grid wrappers fails until Initialize runs again.
    ''' </summary>
    Friend Sub Terminate(ByVal oINI As CIni)
        'Save the grid settings
        SaveGrid(oINI, Me.tdbOpenPositions)
        SaveGrid(oINI, Me.tdbOPTransactions)

        'Save the custom sort terms
        oINI.SaveData(INI_SECTION_SETTINGS, INI_ITEM_OPEN_POSITIONS_SORT, mdvPositions.Sort)
        oINI.SaveData(INI_SECTION_SETTINGS, INI_ITEM_OPEN_TRANSACTIONS_SORT, mdvTransactions.Sort)

        'Termination code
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


    '------------------------------------------------------------------------------------------------------------------------------------
    '                                               PUBLIC CONTROL GENERIC METHODS & PROPERTIES
    '------------------------------------------------------------------------------------------------------------------------------------
    Friend Sub AddOpenPositions(ByVal colOpenPositions As VTBase70.IPositionCollection)
        Dim dr As DataRow
        Dim dr2 As DataRow
        Dim oPosition As VTBase70.IPosition
        Dim oPositionManager As VTBase70.IPositionManager
        Dim tTrans As VTBase70.IPosition.TypePositionTransaction

        ' Walks every position manager and every position it holds, adding one positions row per
        ' position and one transactions row per transaction. Unlike AddOpenPosition, nothing is
        ' removed first, so the table must not already hold any of these keys.
        For Each oPositionManager In colOpenPositions.Positions
            For Each oPosition In oPositionManager.Positions
                dr = mdtPositions.NewRow
                dr.Item("Account Name") = oPosition.AccountName
                dr.Item("Symbol") = oPosition.Symbol
                dr.Item("Country") = oPosition.Country
                dr.Item("Exchange") = oPosition.Exchange
                dr.Item("SymbolType") = oPosition.SymbolType
                dr.Item("Entry Date") = oPosition.EntryDate
                dr.Item("Long/Short") = DeterminePositionDirection(oPosition.Transactions)
                dr.Item("Entry Price") = oPosition.EntryPrice
                ' Quantity shows the absolute aggregate. The direction appears separately in the
                ' Long/Short column, which DeterminePositionDirection derives from the signed
                ' transaction quantities.
                dr.Item("Quantity") = Math.Abs(oPosition.AggregateQuantity)
                dr.Item("Last Price") = oPosition.LastPrice
                dr.Item("Open P/L") = oPosition.CurrentPL
                dr.Item("ManagerID") = oPosition.ManagerID
                dr.Item("Memo") = oPosition.Memo

                mdtPositions.Rows.Add(dr)
                ' Each row is committed as soon as it is added, leaving the table with no pending
                ' changes. The remove methods likewise commit after deleting.
                mdtPositions.AcceptChanges()

                For Each tTrans In oPosition.Transactions
                    dr2 = mdtTransactions.NewRow
                    dr2.Item("Account Name") = oPosition.AccountName
                    dr2.Item("Symbol") = oPosition.Symbol
                    dr2.Item("Country") = oPosition.Country
                    dr2.Item("Exchange") = oPosition.Exchange
                    dr2.Item("SymbolType") = oPosition.SymbolType
                    dr2.Item("Entry Date") = oPosition.EntryDate
                    dr2.Item("Exit Date") = oPosition.ExitDate
                    dr2.Item("Transaction Date") = tTrans.dTransDate
                    dr2.Item("Order Action") = tTrans.nOrderAction
                    dr2.Item("Order Type") = tTrans.nOrderType
                    ' Transaction quantities are also stored as absolute values. The Order Action
                    ' column is shown beside them in the child grid.
                    dr2.Item("Quantity") = Math.Abs(tTrans.fQuantity)
                    dr2.Item("Price") = tTrans.dPrice
                    dr2.Item("Commission") = tTrans.dCommission
                    dr2.Item("Transaction Amount") = tTrans.dAmount
                    mdtTransactions.Rows.Add(dr2)
                    mdtTransactions.AcceptChanges()
                Next tTrans
            Next oPosition
        Next oPositionManager

    End Sub

    Friend Sub AddOpenPosition(ByVal oPosition As VTBase70.IPosition)
        ' Replaces rather than adds. Any row and transactions under the same five-part key are
        ' removed first, with bCollapseChild False so an open child grid is expanded again, and
        ' the new row then goes in without breaking the primary key.
        Dim dr As DataRow

        'Remove any position in the open positions list associated with the specified account and symbol
        'that is currently in the open positions member
        RemoveOpenPosition(oPosition, False)

        'Add the specified position to the list
        dr = mdtPositions.NewRow
        dr.Item("Account Name") = oPosition.AccountName
        dr.Item("Symbol") = oPosition.Symbol
        dr.Item("Country") = oPosition.Country
        dr.Item("Exchange") = oPosition.Exchange
        dr.Item("SymbolType") = oPosition.SymbolType
        dr.Item("Entry Date") = oPosition.EntryDate
        dr.Item("Long/Short") = DeterminePositionDirection(oPosition.Transactions)
        dr.Item("Entry Price") = oPosition.EntryPrice
        dr.Item("Quantity") = Math.Abs(oPosition.AggregateQuantity)
        dr.Item("Last Price") = oPosition.LastPrice
        dr.Item("Open P/L") = oPosition.CurrentPL
        dr.Item("ManagerID") = oPosition.ManagerID
        dr.Item("Memo") = oPosition.Memo

        mdtPositions.Rows.Add(dr)
        ' AddTransactions deletes by the same key again, finding nothing after the removal above,
        ' and then inserts this position's transactions.
        mdtPositions.AcceptChanges()

        'Add transactions
        AddTransactions(oPosition)

    End Sub

    Friend Sub UpdateOpenPosition(ByVal oPosition As VTBase70.IPosition)
        Dim bExpanded As Boolean

        'Update the level one row data respecting the current expansion mode of the level two setting
        'Update the transactions and the level one row
        Dim dvwOpenPositions As New DataView(mdtPositions)

        ' The child grid's visibility is captured before the rows change so it can be expanded
        ' again afterwards.
        bExpanded = Me.tdbOpenPositions.ChildGrid.Visible
        ' A separate DataView is used so the bound mdvPositions keeps its account filter and sort
        ' while the matching row is located.
        dvwOpenPositions.RowFilter = "[Account Name] = '" & SQLFixup(oPosition.AccountName) & _
            "' AND [Symbol] = '" & SQLFixup(oPosition.Symbol) & _
            "' AND [Country] = '" & SQLFixup(oPosition.Country) & _
            "' AND [Exchange] = '" & SQLFixup(oPosition.Exchange) & _
            "' AND [SymbolType] = '" & CStr(oPosition.SymbolType) & "'"

        ' When no row matches, nothing is added and the transactions are left alone. Only the
        ' non-key columns listed here change; the key columns and ManagerID keep their existing
        ' values.
        If dvwOpenPositions.Count > 0 Then
            dvwOpenPositions(0).Item("Entry Date") = oPosition.EntryDate
            dvwOpenPositions(0).Item("Long/Short") = DeterminePositionDirection(oPosition.Transactions)
            dvwOpenPositions(0).Item("Entry Price") = oPosition.EntryPrice
            dvwOpenPositions(0).Item("Quantity") = Math.Abs(oPosition.AggregateQuantity)
            dvwOpenPositions(0).Item("Last Price") = oPosition.LastPrice
            dvwOpenPositions(0).Item("Open P/L") = oPosition.CurrentPL
            dvwOpenPositions(0).Item("Memo") = oPosition.Memo

            ' The row changes are committed before AddTransactions replaces the position's
            ' transaction rows.
            mdtPositions.AcceptChanges()
            AddTransactions(oPosition)
        End If

        If bExpanded Then
            Me.tdbOpenPositions.ExpandChild()
        End If

    End Sub

    ''' <summary>
    ''' With bCollapseChild True, the child grid is collapsed and bExpanded stays False, so it
    ''' remains collapsed. With False, its visibility is recorded and restored after the deletions,
    ''' which is how AddOpenPosition calls this method.
    ''' </summary>
    Friend Sub RemoveOpenPosition(ByVal oPosition As VTBase70.IPosition, ByVal bCollapseChild As Boolean)
        Dim bExpanded As Boolean

        'Filter the transactions and level one row table according to the specified key
        Dim dvwOpenPositions As New DataView(mdtPositions)
        Dim dvwTransactions As New DataView(mdtTransactions)

        dvwOpenPositions.RowFilter = "[Account Name] = '" & SQLFixup(oPosition.AccountName) & _
            "' AND [Symbol] = '" & SQLFixup(oPosition.Symbol) & _
            "' AND [Country] = '" & SQLFixup(oPosition.Country) & _
            "' AND [Exchange] = '" & SQLFixup(oPosition.Exchange) & _
            "' AND [SymbolType] = " & CStr(oPosition.SymbolType)

        ' Both tables use the same names for the five key columns, so the positions filter text is
        ' reused unchanged for transactions.
        dvwTransactions.RowFilter = dvwOpenPositions.RowFilter
        'Delete the records pertaining to the filtered level one and two rows
        'NOTE: USER MANUAL OR SECOND CLOSE ORDER COULD NOT HAVE UPDATED
        'POSITION FROM SERVER, BUT POSITION WOULD BE DELETED WHEN CLOSE
        'ORDER IS EXECUTED -- THIS HANDLES THAT CONDITION
        If bCollapseChild Then
            'Close the transactions
            Me.tdbOpenPositions.CollapseChild()
        Else
            'Verify the transactions
            bExpanded = Me.tdbOpenPositions.ChildGrid.Visible()
        End If

        'Delete the position row
        Do While dvwOpenPositions.Count > 0
            ' Delete(0) works in a loop because a deleted row drops out of the view's default
            ' row-state filter, so Count falls by one on each pass. The primary key allows at most
            ' one positions row here, while the transactions loop may remove many rows.
            dvwOpenPositions.Delete(0)
        Loop
        mdtPositions.AcceptChanges()

        'Delete the transactions
        Do While dvwTransactions.Count > 0
            dvwTransactions.Delete(0)
        Loop
        mdtTransactions.AcceptChanges()

        If bExpanded Then
            Me.tdbOpenPositions.ExpandChild()
        End If


    End Sub

    Friend Sub RemoveByAccount(ByVal sAccountName As String)
        'Filter the transactions and level one row table according to the specified key
        Dim dvwOpenPositions As New DataView(mdtPositions)
        Dim dvwTransactions As New DataView(mdtTransactions)

        ' Removes every position row and transaction row for one account. Unlike
        ' RemoveOpenPosition, it neither collapses nor expands the child grid again.
        dvwOpenPositions.RowFilter = "[Account Name] = '" & SQLFixup(sAccountName) & "'"
        dvwTransactions.RowFilter = dvwOpenPositions.RowFilter
        'Delete the records pertaining to the filtered level one and two rows
        'NOTE: USER MANUAL OR SECOND CLOSE ORDER COULD NOT HAVE UPDATED
        'POSITION FROM SERVER, BUT POSITION WOULD BE DELETED WHEN CLOSE
        'ORDER IS EXECUTED -- THIS HANDLES THAT CONDITION
        'Delete the position row
        Do While dvwOpenPositions.Count > 0
            dvwOpenPositions.Delete(0)
        Loop
        mdtPositions.AcceptChanges()

        'Delete the transactions
        Do While dvwTransactions.Count > 0
            dvwTransactions.Delete(0)
        Loop
        mdtTransactions.AcceptChanges()

    End Sub

    'Adjust position transactions list
    Private Sub AddTransactions(ByVal oPosition As VTBase70.IPosition)
        ' AddOpenPosition and UpdateOpenPosition call this to make the position's transaction rows
        ' match oPosition.Transactions exactly. It deletes every existing row under the key and
        ' then adds one row per transaction, so an empty array leaves no rows.
        Dim dvwTransactions As New DataView(mdtTransactions)
        Dim drTrans As DataRow
        Dim tTrans As VTBase70.IPosition.TypePositionTransaction

        'Delete all existing transactions relating to the specified position
        dvwTransactions.RowFilter = "[Account Name] = '" & SQLFixup(oPosition.AccountName) & _
            "' AND [Symbol] = '" & SQLFixup(oPosition.Symbol) & _
            "' AND [Country] = '" & SQLFixup(oPosition.Country) & _
            "' AND [Exchange] = '" & SQLFixup(oPosition.Exchange) & _
            "' AND [SymbolType] = '" & CStr(oPosition.SymbolType) & "'"

        Do While dvwTransactions.Count > 0
            dvwTransactions.Delete(0)
        Loop
        mdtTransactions.AcceptChanges()

        '   Add the updated position's transactions
        For Each tTrans In oPosition.Transactions
            drTrans = mdtTransactions.NewRow
            drTrans.Item("Account Name") = oPosition.AccountName
            drTrans.Item("Symbol") = oPosition.Symbol
            drTrans.Item("Country") = oPosition.Country
            drTrans.Item("Exchange") = oPosition.Exchange
            drTrans.Item("SymbolType") = oPosition.SymbolType
            drTrans.Item("Entry Date") = oPosition.EntryDate
            drTrans.Item("Exit Date") = oPosition.ExitDate
            drTrans.Item("Transaction Date") = tTrans.dTransDate
            drTrans.Item("Order Action") = tTrans.nOrderAction
            drTrans.Item("Order Type") = tTrans.nOrderType
            drTrans.Item("Quantity") = Math.Abs(tTrans.fQuantity)
            drTrans.Item("Price") = tTrans.dPrice
            drTrans.Item("Commission") = tTrans.dCommission
            drTrans.Item("Transaction Amount") = tTrans.dAmount
            mdtTransactions.Rows.Add(drTrans)
        Next tTrans
        ' A single AcceptChanges after the loop commits all the new rows at once, unlike
        ' AddOpenPositions, which commits after each row.
        mdtTransactions.AcceptChanges()
    End Sub

    Friend Sub ChangeAccount(ByVal oAccount As VTBase70.IAccount)
        ' Only the positions view is filtered by account. The transactions view follows the
        ' selected position through SelectionChanged. The SelectRow(-1) call afterwards is the
        ' same one the header-click handler makes before re-sorting.
        msAccountName = oAccount.AccountName

        'Filter the open positions by the account name
        mdvPositions.RowFilter = "[Account Name] = '" & SQLFixup(msAccountName) & "'"

        'reset the grids with new rowfilter
        moGridPositions.SelectRow(-1)
    End Sub



    '------------------------------------------------------------------------------------------------------------------------------------
    '                                               PRIVATE CONTROL SPECIFIC METHODS & PROPERTIES
    '------------------------------------------------------------------------------------------------------------------------------------
    Private Function DeterminePositionDirection(ByVal tTransactions() As VTBase70.IPosition.TypePositionTransaction) As String
        ' Sums the signed transaction quantities. For example, +100 and -40 give 60, so the result
        ' is Long. +100 and -100 give 0, which is not greater than zero, so the result is Short.
        ' An empty array gives an empty string.
        Dim fQuantity As Single
        Dim oTransaction As VTBase70.IPosition.TypePositionTransaction

        If tTransactions.Length <= 0 Then Return ""

        For Each oTransaction In tTransactions
            fQuantity += oTransaction.fQuantity
        Next oTransaction
        If fQuantity > 0 Then Return "Long"
        Return "Short"

    End Function

End Class
