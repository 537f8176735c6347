Imports VTBase70
Imports VTUtility70

''' <summary>
''' The option chain of a symbol on one bar: its calls and puts that have not expired by then,
''' by expiration and strike, with their quotes. Opened as a dialog (the order editor) it returns
''' the contract picked; opened alone (the trade plan manager) it only shows the chain.
''' </summary>
Public Class frmOptionChain
    Inherits VTBase70.frmBase
    Implements IWindowInfo

    ''' <summary>
    ''' Series the chain was built from; set in Initialize before its checks run.
    ''' </summary>
    Private moDP As CNSDPBase
    ''' <summary>
    ''' Record of moDP the chain is for; GetValue hands it back as nRec.
    ''' </summary>
    Private mnRec As Integer
    ''' <summary>
    ''' When True, OK is visible and a double-click on the grid confirms the pick; otherwise the
    ''' form only shows the chain.
    ''' </summary>
    Private mbModal As Boolean
    Private mnWindowID As Short
    ''' <summary>
    ''' Set once the form has closed, so callers holding the IWindowInfo can tell through
    ''' IsFormClosed.
    ''' </summary>
    Private mbFormClosed As Boolean
    ''' <summary>
    ''' Data source of the grid, with one row per contract; row n is always mlistContracts(n), which
    ''' is what GetValue relies on to map a selected row back to its contract.
    ''' </summary>
    Private mdtChain As DataTable
    ''' <summary>
    ''' The contracts in the order of the table's rows; the expiration dates in date order.
    ''' </summary>
    Private mlistContracts As New List(Of IOptionContract)
    ''' <summary>
    ''' Only the expirations on or after the bar's date, in ascending order; the position of a date
    ''' here is the nExpirationIndex that GetValue reports.
    ''' </summary>
    Private mlistExpirations As New List(Of Date)
    Private moGridChain As CGrid

    ''' <summary>
    ''' Cancel is captioned Close because it is the only way out when the form is shown without OK.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Option Chain")
        Me.cmdOK.Text = TL("&OK")
        Me.cmdCancel.Text = TL("&Close")
    End Sub

    ''' <summary>
    ''' Fills the chain of oDP's symbol at record nRec. oParent is the window to centre on (a form,
    ''' or the main window's IWindowInfo). False, with the reason shown, when the symbol has no
    ''' chain there.
    ''' </summary>
    Public Function Initialize(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal bModal As Boolean, ByVal oParent As Object) As Boolean
        ' Filled by FilterNativeException with native exception details for the log.
        Dim sCookie As String = String.Empty
        Try
            ' A parent that does not implement IWindowInfo gives Nothing here, and the form keeps
            ' its default start position.
            Dim oParentInfo As IWindowInfo = TryCast(oParent, IWindowInfo)
            Dim dDate As Date

            moDP = oDP
            mnRec = nRec
            mbModal = bModal
            cmdOK.Visible = bModal

            ' OrElse stops at the first failing test, so NumRec and OptionData are never read when
            ' oDP is Nothing; nRec must lie in 0 to NumRec - 1.
            If oDP Is Nothing OrElse nRec < 0 OrElse nRec >= oDP.NumRec OrElse Not oDP.SupportsOptions OrElse oDP.OptionData Is Nothing OrElse Not oDP.OptionData.HasChain Then
                MsgBox(TL("There is no option chain for this symbol."), MsgBoxStyle.Information, TL("Option Chain"))
                Return False
            End If

            ' The time is dropped so that a contract expiring on the bar's own day is kept and
            ' only those expiring on an earlier day are skipped.
            dDate = oDP.Date(nRec).Date
            mdtChain = New DataTable("OptionChain")
            mdtChain.Columns.Add("Expiration", GetType(Date))
            mdtChain.Columns.Add("Strike", GetType(Single))
            mdtChain.Columns.Add("Type", GetType(String))
            mdtChain.Columns.Add("Symbol", GetType(String))
            mdtChain.Columns.Add("Bid", GetType(Single))
            mdtChain.Columns.Add("Ask", GetType(Single))
            mdtChain.Columns.Add("Last", GetType(Single))
            mdtChain.Columns.Add("IV", GetType(Single))

            ' Calls then puts of each expiration, each by strike.
            Dim colCalls As SortedList(Of Date, IOptionContract()) = oDP.OptionData.GetSortedChainGroupedByDate(True)
            Dim colPuts As SortedList(Of Date, IOptionContract()) = oDP.OptionData.GetSortedChainGroupedByDate(False)
            ' The union keeps expirations that have only calls or only puts, and the sorted set
            ' yields them in ascending order.
            Dim colDates As New SortedSet(Of Date)(colCalls.Keys)
            colDates.UnionWith(colPuts.Keys)
            For Each dExpiration As Date In colDates
                If dExpiration < dDate Then Continue For
                mlistExpirations.Add(dExpiration)
                If colCalls.ContainsKey(dExpiration) Then AddContracts(colCalls(dExpiration))
                If colPuts.ContainsKey(dExpiration) Then AddContracts(colPuts(dExpiration))
            Next
            ' The chain can exist and still be empty here when every expiration falls before the
            ' bar's date.
            If mlistContracts.Count = 0 Then
                MsgBox(TL("There are no option contracts for '%1' after %2.", oDP.Symbol, dDate.ToShortDateString()), MsgBoxStyle.Information, TL("Option Chain"))
                Return False
            End If

            ' The grid is bound only after the table is filled, and row 0 is then selected so that
            ' OK has a contract even if the user clicks nothing.
            CGrid.InitGrid(tdbChain)
            moGridChain = New CGrid(tdbChain, CGrid.enuMultiSelect.Single, True)
            tdbChain.SetDataBinding(mdtChain, "", True)
            moGridChain.SelectRow(0)

            Me.Text = TL("Option Chain") & " - " & oDP.Symbol
            If oParentInfo IsNot Nothing Then
                Me.StartPosition = FormStartPosition.Manual
                ' Centres on the parent using integer division; for example, a parent 1000 wide at
                ' Left 200 and a form 400 wide give Left = 200 + 300 = 500.
                Me.Location = New Point(oParentInfo.Left + (oParentInfo.Width - Me.Width) \ 2, oParentInfo.Top + (oParentInfo.Height - Me.Height) \ 2)
            End If
            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCookie)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCookie, True)
        End Try
        ' Reached only after an exception has passed the filter and been logged; any exception the
        ' filter rejects propagates to the caller instead.
        Return False
    End Function

    ''' <summary>
    ''' Each expiration's calls or puts are appended in ascending strike order, adding the table row
    ''' and the list entry together so that both stay at the same index.
    ''' </summary>
    Private Sub AddContracts(ByVal aoContracts() As IOptionContract)
        Dim oRow As DataRow

        For Each oContract As IOptionContract In aoContracts.OrderBy(Function(o) o.Contract.StrikePrice)
            oRow = mdtChain.NewRow
            oRow.Item("Expiration") = oContract.Contract.ExpirationDate
            oRow.Item("Strike") = oContract.Contract.StrikePrice
            oRow.Item("Type") = If(oContract.Contract.Call, TL("Call"), TL("Put"))
            oRow.Item("Symbol") = OptionContractDescriptionShort(oContract.Contract.Symbol, False)
            oRow.Item("Bid") = oContract.Bid
            oRow.Item("Ask") = oContract.Ask
            oRow.Item("Last") = oContract.Last
            oRow.Item("IV") = oContract.IV
            mdtChain.Rows.Add(oRow)
            mlistContracts.Add(oContract)
        Next
    End Sub

    ''' <summary>
    ''' The contract picked, Nothing without one (bSuccess False); with the index of its
    ''' expiration among the chain's, its index among that expiration's contracts, and the record
    ''' the chain is for.
    ''' </summary>
    Public Function GetValue(ByRef nExpirationIndex As Integer, ByRef nContractIndex As Integer, ByRef bSuccess As Boolean, ByRef nRec As Integer) As IOptionContract
        Dim oContract As IOptionContract = Nothing
        Dim nRow As Integer

        bSuccess = False
        nRec = mnRec
        ' With no selected row, the index arguments are left untouched and bSuccess stays False.
        If tdbChain.SelectedRows.Count > 0 Then
            nRow = tdbChain.SelectedRows(0)
            oContract = mlistContracts(nRow)
            nExpirationIndex = mlistExpirations.IndexOf(oContract.Contract.ExpirationDate)
            ' The index is counted from the first row of the same expiration, calls before puts;
            ' if that expiration starts at row 12 and row 15 is selected, nContractIndex is 3.
            ' This assumes the grid shows rows in table order.
            nContractIndex = nRow - mlistContracts.FindIndex(Function(o) o.Contract.ExpirationDate = oContract.Contract.ExpirationDate)
            bSuccess = True
        End If
        Return oContract
    End Function

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If tdbChain.SelectedRows.Count = 0 Then
            MsgBox(TL("Please select an option contract."), MsgBoxStyle.Information, TL("Option Chain"))
            Exit Sub
        End If
        ' Setting DialogResult closes the form when it is shown as a dialog; with nothing selected
        ' it stays open.
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Close is called explicitly because setting DialogResult alone does not close a form
        ' shown without ShowDialog.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub tdbChain_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tdbChain.DoubleClick
        ' In the non-modal view OK is hidden, so a double-click does nothing.
        If mbModal Then cmdOK.PerformClick()
    End Sub

    Private Sub frmOptionChain_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        mbFormClosed = True
    End Sub

#Region " IWindowInfo "

    Private ReadOnly Property IWindowInfo_Handle() As Integer Implements IWindowInfo.Handle
        Get
            Return Me.Handle.ToInt32()
        End Get
    End Property

    Private ReadOnly Property IWindowInfo_Left() As Integer Implements IWindowInfo.Left
        Get
            Return Me.Left
        End Get
    End Property

    Private ReadOnly Property IWindowInfo_Top() As Integer Implements IWindowInfo.Top
        Get
            Return Me.Top
        End Get
    End Property

    Private ReadOnly Property IWindowInfo_Width() As Integer Implements IWindowInfo.Width
        Get
            Return Me.Width
        End Get
    End Property

    Private ReadOnly Property IWindowInfo_Height() As Integer Implements IWindowInfo.Height
        Get
            Return Me.Height
        End Get
    End Property

    ''' <summary>
    ''' The scale is the client area in pixels, with 0,0 at its top left.
    ''' </summary>
    Private ReadOnly Property IWindowInfo_ScaleLeft() As Integer Implements IWindowInfo.ScaleLeft
        Get
            ' The scale origin is always the client area's top left, so ScaleLeft and ScaleTop are
            ' 0.
            Return 0
        End Get
    End Property

    Private ReadOnly Property IWindowInfo_ScaleTop() As Integer Implements IWindowInfo.ScaleTop
        Get
            Return 0
        End Get
    End Property

    Private ReadOnly Property IWindowInfo_ScaleWidth() As Integer Implements IWindowInfo.ScaleWidth
        Get
            Return Me.ClientSize.Width
        End Get
    End Property

    Private ReadOnly Property IWindowInfo_ScaleHeight() As Integer Implements IWindowInfo.ScaleHeight
        Get
            Return Me.ClientSize.Height
        End Get
    End Property

    Private Sub IWindowInfo_MoveIt(ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer) Implements IWindowInfo.MoveIt
        ' Sets position and size in one call, so the form is laid out once rather than once per
        ' property.
        Me.SetBounds(nLeft, nTop, nWidth, nHeight)
    End Sub

    Private Sub IWindowInfo_Refresh() Implements IWindowInfo.Refresh
        Me.Refresh()
    End Sub

    Private Sub IWindowInfo_Close() Implements IWindowInfo.Close
        Me.Close()
    End Sub

    Private Property IWindowInfo_WindowState() As Short Implements IWindowInfo.WindowState
        Get
            ' The Short is the FormWindowState value cast directly, so callers must use that
            ' enum's numbering.
            Return CShort(Me.WindowState)
        End Get
        Set(ByVal value As Short)
            Me.WindowState = CType(value, FormWindowState)
        End Set
    End Property

    Private Property IWindowInfo_WindowID() As Short Implements IWindowInfo.WindowID
        Get
            ' Stored for whoever manages the windows; the form itself never reads it.
            Return mnWindowID
        End Get
        Set(ByVal value As Short)
            mnWindowID = value
        End Set
    End Property

    Private ReadOnly Property IWindowInfo_IsFormClosed() As Boolean Implements IWindowInfo.IsFormClosed
        Get
            Return mbFormClosed
        End Get
    End Property

#End Region

End Class
