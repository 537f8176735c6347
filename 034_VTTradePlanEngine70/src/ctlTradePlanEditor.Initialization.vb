' Sets up and tears down the trade-plan editor control and routes its stop and virtual-condition
' edits. Initialize builds in-memory tables for plan steps, selectable virtual conditions, and
' each stop's parameters and options, then binds three grids to them. Stop rows come from raising
' OnCreateStop so the host supplies a CStopBase for each name; its values are copied into the
' tables and the object is disposed. Edits from the parameter grid, the unit combo and the option
' buttons all go to UpdateStopData, while the broker-stop checkbox adds or removes the underlyer
' leg's order on the selected condition. mbInit is raised while controls are filled from code so
' handlers that test it skip their work, and Terminate undoes the menu wiring and saves layout to
' the INI object.
Option Strict Off
Option Explicit On

Imports C1.Win.C1TrueDBGrid
Imports stdole._ADO
Imports VTBrokerageUtility70
Imports VTBase70

Imports Editor
Imports VTIndicators70
Imports VTVBA70
Imports VTReportingEngine70
Imports VTBrokerageUI70

Partial Public Class ctlTradePlanEditor
    Inherits VTBase70.ctlBase

    'events to the tradeplanform:
    Public Event OnCreateStop As OnCreateStopEventHandler

    ''' <summary>
    ''' Stop name left out of the virtual list; InitVirtualsData compares against it
    ''' case-insensitively.
    ''' </summary>
    Private Const REVERSING_SIGNALS As String = "Reversing Signals"

    ''' <summary>
    ''' Section and key under which Terminate saves the bottom panel height.
    ''' </summary>
    Private Const INI_SECTION_EDITOR As String = "Trade Plan Editor"
    Private Const INI_ITEM_PANEL_HEIGHT As String = "Panel_Height"

    ''' <summary>
    ''' Plan whose steps, conditions and orders the handlers read and change; none of the methods
    ''' here assign it.
    ''' </summary>
    Private moTradePlan As VTBase70.ITradePlan
    ''' <summary>
    ''' Supplies the DefaultRoute given to the broker stop order built when the checkbox is ticked.
    ''' </summary>
    Private moOrderSupport As VTBase70.IOrderSupport
    Private WithEvents moGridTradePlan As VTUtility70.CGrid

    ''' <summary>
    ''' Bound straight to tdbTPView; only its columns are defined here.
    ''' </summary>
    Private mdtTradePlan As DataTable

    ''' <summary>
    ''' One row per selectable virtual condition, OmniScript last; the grid binds to the view, not
    ''' the table.
    ''' </summary>
    Private mdtVirtuals As DataTable
    Private mdvVirtuals As DataView
    Private WithEvents moGridVirtuals As VTUtility70.CGrid

    ''' <summary>
    ''' The Base tables hold rows for every stop, and the views over them are what the grids and the
    ''' defaults button read, with row 0 taken as the current stop.
    ''' </summary>
    Private mdtStopParamsBase As DataTable
    Private mdtStopOptionsBase As DataTable
    Private mdtStopParams As DataTable
    Private mdvStopParams As DataView
    Private mdvStopOptions As DataView
    Private WithEvents moGridStopParams As VTUtility70.CGrid

    Private mdCurrentClose As Double

    ''' <summary>
    ''' Raised while controls are set from code; handlers that test it return early so those
    ''' programmatic changes are not treated as user edits.
    ''' </summary>
    Private mbInit As Boolean
    ''' <summary>
    ''' When set, a left click on a parameter row sends that parameter to the builder, and the
    ''' parameter grid shows a hand cursor.
    ''' </summary>
    Private mdelAddParam As VTBase70.CStrategyBlockBase.DelegateAddStrategyFinderParameter

    Friend WithEvents tdbVirtuals As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents optClosePrice As System.Windows.Forms.RadioButton
    Friend WithEvents cmbVirtualUnits As System.Windows.Forms.ComboBox
    Friend WithEvents mnuInsertStep As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDeleteStep As System.Windows.Forms.MenuItem
    Friend WithEvents mnuStartStep As System.Windows.Forms.MenuItem
    Friend WithEvents tdbTPView As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents tdbStopParams As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents mnuAddCondition As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRemoveCondition As System.Windows.Forms.MenuItem

#Region " INITIALIZATION OF USER CONTROL/GRID "

    ''' <summary>
    ''' Checks the typed text as a Single, matching the Value column's type, and puts the old text
    ''' back if it fails. The grid comes from sender because the expanded-view dialog also uses this
    ''' handler.
    ''' </summary>
    Private Sub tdbStopParams_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles tdbStopParams.BeforeColUpdate
        Dim sNativeStack As String = String.Empty
        Try
            Dim tdb As C1TrueDBGrid

            tdb = TryCast(sender, C1TrueDBGrid)
            If tdb Is Nothing Then Exit Sub
            ' Validation is skipped when the grid has no valid (non-negative) bookmark and no selected row.
            If tdb.Bookmark < 0 AndAlso tdb.SelectedRows.Count = 0 Then Exit Sub

            ' A failed check does not cancel the edit; the old text is restored so the column
            ' keeps a valid number.
            If Not VTUtility70.CGrid.ValidateGridData(e, System.Type.GetType("System.Single"), tdb.Columns(e.ColIndex).Text) Then
                tdb.Columns.Item(e.ColIndex).Text = CType(e.OldValue, String)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Each committed parameter edit goes through UpdateStopData.
    ''' </summary>
    Private Sub tdbStopParams_AfterColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbStopParams.AfterColUpdate
        Dim sNativeStack As String = String.Empty
        Try
            UpdateStopData()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Left click passes the clicked parameter to the builder delegate; right click opens the
    ''' parameter menu.
    ''' </summary>
    Private Sub tdbStopParams_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tdbStopParams.MouseUp
        Dim sNativeStack As String = String.Empty
        Dim sFieldInfo() As String
        Try
            ' This local shadows the field of the same name and holds the sender, which can be the
            ' expanded view's grid.
            Dim tdbStopParams As C1TrueDBGrid

            tdbStopParams = TryCast(sender, C1TrueDBGrid)
            If tdbStopParams Is Nothing Then Exit Sub

            If e.Button = Windows.Forms.MouseButtons.Left Then

                If mdelAddParam Is Nothing Then Exit Sub

                Dim iStep, iCondition As Integer
                Dim bIsOrder As Boolean
                Dim sCondition, sFieldName As String

                GetCurrentSelections(iStep, iCondition, bIsOrder)
                ' Nothing is sent unless both a step and a condition are selected.
                If iStep < 0 Or iCondition < 0 Then Exit Sub

                ' The condition name comes from the current row of the virtuals grid, the
                ' parameter name from the clicked parameter row.
                sCondition = CType(tdbVirtuals.Columns("Condition").CellValue(tdbVirtuals.Row), String)
                sFieldName = CType(tdbStopParams.Columns("Parameter Name").CellValue(tdbStopParams.Row), String)
                ' ReDim (6) gives seven slots, 0 to 6; the first three stay Nothing. Step and
                ' condition are shown 1-based, so iStep 0 and iCondition 2 become "Step 1" and
                ' "Condition 3".
                ReDim sFieldInfo(6)
                sFieldInfo(0) = Nothing
                sFieldInfo(1) = Nothing
                sFieldInfo(2) = Nothing
                sFieldInfo(3) = "Step " + (iStep + 1).ToString()
                sFieldInfo(4) = "Condition " + (iCondition + 1).ToString()
                sFieldInfo(5) = sCondition
                sFieldInfo(6) = sFieldName

                ' The field is passed as a Single type, matching the Value column.
                mdelAddParam(sFieldInfo, VTBase70.enuFieldType.enuFieldTypeSingle, False, 0, 0, 0)

            ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                ' Only the embedded grid opens mnuStopParams; a right click in the expanded
                ' dialog's grid does nothing here.
                If sender Is Me.tdbStopParams Then
                    Me.mnuStopParams.Show(tdbStopParams, New System.Drawing.Point(e.X, e.Y))
                    Exit Sub
                End If
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStack, True)
        End Try
    End Sub

#End Region


    ''' <summary>
    ''' Changing the stop unit goes through UpdateStopData.
    ''' </summary>
    Private Sub Virtuals_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbVirtualUnits.SelectedIndexChanged
        Dim sNativeStack As String = String.Empty
        Try
            UpdateStopData()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' One handler for every entry-calculation and option button, so any toggle goes through
    ''' UpdateStopData.
    ''' </summary>
    Private Sub Virtuals_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles optEntryOpen.CheckedChanged, optEntryHighLow.CheckedChanged, optEntryEntry.CheckedChanged, _
        optEntryClose.CheckedChanged, optUseThreshold.CheckedChanged, optTestBar.CheckedChanged, optClosePrice.CheckedChanged
        Dim sNativeStack As String = String.Empty
        Try
            UpdateStopData()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps a broker order on the underlyer leg in step with the checkbox for the selected
    ''' condition's stop virtual.
    ''' </summary>
    Private Sub chkVirtualBrokerStop_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles chkVirtualBrokerStop.CheckedChanged

        Dim sNativeStack As String = String.Empty
        Dim bHasVirtualDependent, bIsBuy As Boolean
        Dim iStep, iCondition, iLegNumber As Integer
        Dim bIsOrder As Boolean
        Dim oCondition As VTBase70.ITradeCondition
        Dim order As VTBase70.ITradePlanOrder
        Dim copy As VTBase70.ITradePlanOrder
        Dim oOrders As List(Of VTBase70.ITradePlanOrder)
        Dim view As DataView

        Try
            ' Skipped while the form is being filled from code.
            If mbInit Then Exit Sub
            ' A fresh view over all stop options, filtered below to the condition's stop.
            view = New DataView(mdtStopOptionsBase)
            ' A negative leg ID means the plan has no underlyer leg, so there is nothing to attach
            ' an order to.
            iLegNumber = moTradePlan.UnderlyerLegID()
            If iLegNumber < 0 Then Exit Sub

            GetCurrentSelections(iStep, iCondition, bIsOrder)
            If iStep < 0 OrElse iCondition < 0 Then Exit Sub
            oCondition = moTradePlan.Steps(iStep).Conditions.Item(iCondition)
            ' Only conditions with a stop virtual get a linked broker order; all other types are
            ' ignored.
            If oCondition.VirtualType <> VTBase70.ITradeCondition.enuVirtualType.enuStop Then Exit Sub

            ' SQLFixup escapes the stop name so it can sit inside the quoted RowFilter literal.
            view.RowFilter = "[StopName] = '" + VTUtility70.modDBUtils.SQLFixup(oCondition.StopInfo.sName) + "'"
            view.RowFilter = "[StopName] = '" + VTUtility70.modDBUtils.SQLFixup(oCondition.StopInfo.sName) + "'"

            ' With no options row for the stop there is no StopLossType to choose the order type,
            ' so nothing changes.
            If view.Count > 0 Then
                bIsBuy = CBool(view.Item(0).Item("StopLossType"))
            Else
                Exit Sub
            End If

            ' This result picks the branch: ticked with no dependent adds an order, unticked with
            ' one removes the leg's orders, and other combinations change nothing.
            bHasVirtualDependent = COrderUtils.HasVirtualDependent(oCondition, iLegNumber, bIsBuy)
            If Me.chkVirtualBrokerStop.Checked Then
                If Not bHasVirtualDependent Then
                    iLegNumber = moTradePlan.UnderlyerLegID()

                    ' Any orders already on the underlyer leg are dropped first, so the condition
                    ' ends up with exactly one order for that leg.
                    For Each order In oCondition.OrdersCopy
                        If order.LegID = iLegNumber Then
                            oCondition.Orders.Remove(order)
                        End If
                    Next

                    'ADD AS NEW/DEFAULT STOP ORDER
                    copy = New CTradePlanOrder()
                    copy.LegID = iLegNumber

                    ' The underlyer's leg takes the stock/future class on every target.
                    If Me.moTradePlan.TemplateTarget = VTBase70.ITradePlanTemplate.enuTemplateTarget.enuStocksFutures Then
                        copy.OrderClass = VTBase70.IOrder.enuOrderClass.enuStockFuture
                    Else
                        copy.OrderClass = VTBase70.IOrder.enuOrderClass.enuStockFuture
                    End If
                    ' No time in force; the route is the order support's default and the action
                    ' comes from SetOrderAction for this step.
                    copy.OrderTIF = VTBase70.IOrder.enuTimeInForce.enuNone

                    copy.OrderRoute = Me.moOrderSupport.DefaultRoute
                    SetOrderAction(copy, iStep)

                    ' The order is added before its type is set; copy still refers to the same
                    ' object, so the settings below reach the stored order.
                    oCondition.Orders.Add(copy)

                    ' StopLossType from the options row picks the order type: True gives a Stop
                    ' order and False gives a Limit order, priced at the virtual stop's level.
                    If bIsBuy Then
                        copy.OrderType = VTBase70.IOrder.enuOrderType.enuStopMarket
                        copy.StopOffsetUnit = VTBase70.IOrder.enuOffsetUnit.enuOffsetVirtualLevel
                    Else
                        copy.OrderType = VTBase70.IOrder.enuOrderType.enuLimit
                        copy.LimitOffsetUnit = VTBase70.IOrder.enuOffsetUnit.enuOffsetVirtualLevel
                    End If

                    ' Called only after orders were actually changed, in both branches.
                    ConditionDataChanged(True)
                End If
            ElseIf Not Me.chkVirtualBrokerStop.Checked Then 'if the box was unchecked then check to see if trailing stop needs to be deleted
                ' Every order whose LegID is the underlyer leg is removed from the condition.
                If bHasVirtualDependent Then
                    oOrders = oCondition.OrdersCopy
                    'check the conditions for the step, if it is the underlyer then remove
                    For Each order In oOrders
                        If order.LegID = iLegNumber Then
                            oCondition.Orders.Remove(order)
                        End If
                    Next

                    ConditionDataChanged(True)
                End If
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Resets the current stop's parameters to the fixed values of a newly created stop and sets
    ''' the option controls from it.
    ''' </summary>
    Private Sub cmdVirtualDefaults_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdVirtualDefaults.Click
        Dim sNativeStack As String = String.Empty
        Try
            If mbInit Then Exit Sub

            ' An empty parameter view means no stop is shown, so there is nothing to reset.
            If mdvStopParams.Count <= 0 Then Exit Sub

            Dim sName As String
            Dim oStopBase As VTBase70.CStopBase
            Dim iRow As Integer

            ' The stop is named by the first row, and the loop writes parameter iRow into view row
            ' iRow, so it relies on the view holding just this stop's rows in parameter order, as
            ' AddStopParams adds them.
            sName = CStr(mdvStopParams(0).Item("StopName"))
            ' The host fills oStopBase through the event; if no handler sets it, it stays Nothing
            ' and the reset stops here.
            RaiseEvent OnCreateStop(oStopBase, sName)
            If oStopBase Is Nothing Then Exit Sub

            For iRow = 0 To oStopBase.NumParameters - 1
                mdvStopParams(iRow).Item("Value") = oStopBase.ParameterFixedValue(iRow)
                mdtStopParams.AcceptChanges()
            Next

            ' mbInit is raised while the controls are set so handlers that test it skip their
            ' work; Finally clears it even if a setter throws, and one UpdateStopData call
            ' follows.
            mbInit = True
            Try
                ' Without an underlyer leg the entry calculation is forced to Close before the
                ' buttons are set.
                If moTradePlan.UnderlyerLegID() < 0 Then
                    oStopBase.EntryCalcOption = VTBase70.INSStops.enuEntryCalcOptions.enuClose
                End If

                Select Case oStopBase.EntryCalcOption
                    Case VTBase70.INSStops.enuEntryCalcOptions.enuHighLow
                        optEntryHighLow.Checked = True
                    Case VTBase70.INSStops.enuEntryCalcOptions.enuClose
                        optEntryClose.Checked = True
                    Case VTBase70.INSStops.enuEntryCalcOptions.enuEntry
                        optEntryEntry.Checked = True
                    Case VTBase70.INSStops.enuEntryCalcOptions.enuOpen
                        optEntryOpen.Checked = True
                End Select

                optClosePrice.Checked = oStopBase.UseClosePrice
                optUseThreshold.Checked = True
                optTestTick.Checked = True
                ' The combo index is Unit minus 1, so a Unit value of 1 selects the first item,
                ' ATR, in the order Initialize adds them.
                cmbVirtualUnits.SelectedIndex = CInt(oStopBase.Unit) - 1

                oStopBase.Dispose()
            Finally
                mbInit = False
            End Try

            UpdateStopData()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStack, True)
        End Try
    End Sub

#Region "Events from Editor Control"

    ''' <summary>
    ''' Stores the editor's trimmed text as the selected condition's VBARule and copies it into the
    ''' first row of the stop options view.
    ''' </summary>
    Private Sub moTextEditorControl_DocumentChanged(ByVal sender As Object, ByVal e As Editor.Document.DocumentEventArgs) Handles moTextEditorControl.DocumentChanged
        Dim sNativeStack As String = String.Empty
        Try

            Dim bIsOrder As Boolean
            Dim iStep, iCondition As Integer
            Dim oCondition As VTBase70.ITradeCondition

            GetCurrentSelections(iStep, iCondition, bIsOrder)
            oCondition = moTradePlan.Steps.Item(iStep).Conditions.Item(iCondition)

            oCondition.VBARule = e.Document.TextContent.Trim
            mdvStopOptions(0).Item("VBARule") = oCondition.VBARule

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' The dialog gets the same parameter view and the same three handlers, so its edits pass the
    ''' same validation and update path as the embedded grid.
    ''' </summary>
    Private Sub mnuStopParamsExpandedView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuStopParamsExpandedView.Click
        Dim sNativeStack As String = String.Empty
        Try
            Dim ofrm As frmStopParameters = New frmStopParameters()

            ofrm.Initialize(mdvStopParams, AddressOf tdbStopParams_BeforeColUpdate, AddressOf tdbStopParams_AfterColUpdate,
                            AddressOf tdbStopParams_MouseUp)

            ofrm.ShowDialog(Me)
            ofrm.Dispose()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStack, True)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Apply runs ApplyVBA.
    ''' </summary>
    Private Sub cmdApply_Click( sender As Object,  e As EventArgs) Handles cmdApply.Click
        Dim sNativeStack As String = String.Empty
        Try
            ApplyVBA()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Adds an order through AddOrder.
    ''' </summary>
    Private Sub cmdOrderAdd_Click( sender As Object,  e As EventArgs) Handles cmdOrderAdd.Click
        Dim sNativeStack As String = String.Empty
        Try
            AddOrder()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Caches the order support, close price and builder delegate, then builds the tables before
    ''' binding the grids, since each grid binds to a table or view that must already exist.
    ''' </summary>
    Friend Sub Initialize(ByVal oOrderSupport As VTBase70.IOrderSupport, ByVal colStops As SortedList,
                        ByVal dCurrentClose As Double, ByVal delAddParam As VTBase70.CStrategyBlockBase.DelegateAddStrategyFinderParameter)

        moOrderSupport = oOrderSupport

        'cache current price so we can use it for virtual stops
        mdCurrentClose = dCurrentClose
        'cache delegate to add fields to formula/parameter builder
        mdelAddParam = delAddParam

        ' Attached here and detached in Terminate; calling Initialize again without Terminate
        ' would attach each handler a second time and run it twice per click.
        AddHandler mnuInsertStep.Click, AddressOf InsertTradeStep
        AddHandler mnuDeleteStep.Click, AddressOf DeleteTradeStep
        AddHandler mnuStartStep.Click, AddressOf StartTradeStep
        AddHandler mnuAddCondition.Click, AddressOf AddCondition
        AddHandler mnuRemoveCondition.Click, AddressOf RemoveCondition

        ' The item order matters: cmdVirtualDefaults maps a stop's Unit to index Unit minus 1.
        Me.cmbVirtualUnits.Items.Add(VTBase70.modLocalize.TL("ATR"))
        Me.cmbVirtualUnits.Items.Add(VTBase70.modLocalize.TL("Percent"))
        Me.cmbVirtualUnits.Items.Add(VTBase70.modLocalize.TL("Points"))
        Me.cmbVirtualUnits.SelectedIndex = 0

        InitTradePlanData()

        ' Parameter and options tables must exist before InitVirtualsData, which fills them for
        ' each stop.
        InitStopParamsData()
        InitStopOptionsData()
        InitVirtualsData(colStops)

        InitTradePlanGrid()
        InitVirtualsGrid()
        InitStopParamsGrid()

        ' The hand cursor shows that parameter rows can be clicked into the builder.
        If Not Me.mdelAddParam Is Nothing Then
            Me.tdbStopParams.Cursor = Cursors.Hand
        End If

        ' Right padding equals the vertical scrollbar width, keeping order panels clear of the
        ' scrollbar.
        flpOrders.Padding = New System.Windows.Forms.Padding(flpOrders.Padding.Left, flpOrders.Padding.Top,
                                                             System.Windows.Forms.SystemInformation.VerticalScrollBarWidth, flpOrders.Padding.Bottom)

    End Sub


    ''' <summary>
    ''' Step, Condition, OrdersSummary and Next are shown; StepNumber, ConditionNumber and Locked
    ''' are hidden by InitTradePlanGrid.
    ''' </summary>
    Private Sub InitTradePlanData()
        mdtTradePlan = New DataTable("TradePlanData")
        mdtTradePlan.Columns.Add("Step", GetType(Integer))
        mdtTradePlan.Columns.Add("Condition", GetType(String))
        mdtTradePlan.Columns.Add("OrdersSummary", GetType(String))
        mdtTradePlan.Columns.Add("Next", GetType(Integer))

        mdtTradePlan.Columns.Add("StepNumber", GetType(Integer))
        mdtTradePlan.Columns.Add("ConditionNumber", GetType(Integer))
        mdtTradePlan.Columns.Add("Locked", GetType(Boolean))

    End Sub

    ''' <summary>
    ''' Binds the plan grid with only the Next column editable, and routes display of some columns
    ''' through grid events.
    ''' </summary>
    Private Sub InitTradePlanGrid()
        VTUtility70.CGrid.InitGrid(tdbTPView)
        tdbTPView.AllowUpdate = True
        moGridTradePlan = New VTUtility70.CGrid(tdbTPView, VTUtility70.CGrid.enuMultiSelect.ColumnSelect, False)

        tdbTPView.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee

        ' FetchRowStyles makes the grid raise FetchRowStyle so each row's style can be set in
        ' code.
        tdbTPView.FetchRowStyles = True
        ' This NumberFormat value makes the grid raise FormatText, so Step and Next show text
        ' produced in code rather than the raw integer.
        tdbTPView.Columns("Step").NumberFormat = "FormatText Event"
        tdbTPView.Columns("Next").NumberFormat = "FormatText Event"

        ' FetchStyle makes the grid raise FetchCellStyle for each cell of these columns.
        tdbTPView.Splits(0).DisplayColumns("OrdersSummary").FetchStyle = True
        tdbTPView.Splits(0).DisplayColumns("Next").FetchStyle = True

        tdbTPView.Splits(0).DisplayColumns("StepNumber").Visible = False
        tdbTPView.Splits(0).DisplayColumns("ConditionNumber").Visible = False
        tdbTPView.Splits(0).DisplayColumns("Locked").Visible = False

        tdbTPView.Splits(0).DisplayColumns("Step").Merge = C1.Win.C1TrueDBGrid.ColumnMergeEnum.None
        tdbTPView.Splits(0).DisplayColumns("Step").Locked = True

        tdbTPView.Splits(0).DisplayColumns("Condition").Locked = True
        tdbTPView.Splits(0).DisplayColumns("OrdersSummary").Locked = True
        tdbTPView.Splits(0).DisplayColumns("Next").Locked = False

        tdbTPView.SetDataBinding(mdtTradePlan, "", True)
    End Sub

    ''' <summary>
    ''' Adds one virtual row per stop name except Reversing Signals, then OmniScript. SortedList
    ''' keys come sorted, so with keys "A Stop" and "Reversing Signals" the rows are A Stop then
    ''' OmniScript.
    ''' </summary>
    Private Sub InitVirtualsData(ByVal colStops As SortedList)
        Dim sName As String

        mdtVirtuals = New DataTable("Virtuals")
        mdtVirtuals.Columns.Add(New DataColumn("Enabled", GetType(Boolean)))
        mdtVirtuals.Columns.Add(New DataColumn("Condition", GetType(String)))
        mdtVirtuals.Columns.Add(New DataColumn("Show", GetType(Boolean)))
        mdvVirtuals = New DataView(mdtVirtuals)

        For Each sName In colStops.Keys
            If StrComp(sName, REVERSING_SIGNALS, CompareMethod.Text) <> 0 Then
                AddVirtualCondition(sName)
            End If
        Next

        ' OmniScript has no stop object; AddVirtualCondition gives it a fixed options row and no
        ' parameters.
        AddVirtualCondition("OmniScript")
    End Sub

    Private Sub InitVirtualsGrid()
        VTUtility70.CGrid.InitGrid(tdbVirtuals)
        tdbVirtuals.AllowUpdate = True
        moGridVirtuals = New VTUtility70.CGrid(tdbVirtuals, VTUtility70.CGrid.enuMultiSelect.ColumnSelect, False)
        ' Column index 2 is Show in the table built by InitVirtualsData.
        moGridVirtuals.AddColToNoSelectList(2)

        tdbVirtuals.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee
        tdbVirtuals.AllowColSelect = False

        tdbVirtuals.Splits(0).DisplayColumns("Condition").Locked = True

        tdbVirtuals.SetDataBinding(mdvVirtuals, "", True)
    End Sub

    ''' <summary>
    ''' Value is a Single, the type tdbStopParams_BeforeColUpdate validates against.
    ''' </summary>
    Private Sub InitStopParamsData()
        mdtStopParamsBase = New DataTable("StopParameters")
        mdtStopParamsBase.Columns.Add("StopName", GetType(String))
        mdtStopParamsBase.Columns.Add("Parameter Num", GetType(Integer))
        mdtStopParamsBase.Columns.Add("Parameter Name", GetType(String))
        mdtStopParamsBase.Columns.Add("Value", GetType(Single))
        mdvStopParams = New DataView(mdtStopParamsBase)
    End Sub

    ''' <summary>
    ''' One row per stop holds its entry option, flags, unit and rule text; the broker-stop checkbox
    ''' reads StopLossType from here.
    ''' </summary>
    Private Sub InitStopOptionsData()
        mdtStopOptionsBase = New DataTable("StopOptions")
        mdtStopOptionsBase.Columns.Add("StopName", GetType(String))
        mdtStopOptionsBase.Columns.Add("EntryCalcOption", GetType(Integer))
        mdtStopOptionsBase.Columns.Add("UseClose", GetType(Boolean))
        mdtStopOptionsBase.Columns.Add("UseInitialOrderLevel", GetType(Boolean))
        mdtStopOptionsBase.Columns.Add("UseThreshold", GetType(Boolean))
        mdtStopOptionsBase.Columns.Add("TestTick", GetType(Boolean))
        mdtStopOptionsBase.Columns.Add("PriceBased", GetType(Boolean))
        mdtStopOptionsBase.Columns.Add("StopLossType", GetType(Boolean))
        mdtStopOptionsBase.Columns.Add("StopUnit", GetType(Integer))
        mdtStopOptionsBase.Columns.Add("VBARule", GetType(String))

        mdvStopOptions = New DataView(mdtStopOptionsBase)
    End Sub

    ''' <summary>
    ''' Only Value is editable; the hidden StopName and Parameter Num columns key the rows.
    ''' </summary>
    Private Sub InitStopParamsGrid()
        VTUtility70.CGrid.InitGrid(tdbStopParams)
        tdbStopParams.AllowUpdate = True
        moGridStopParams = New VTUtility70.CGrid(tdbStopParams, VTUtility70.CGrid.enuMultiSelect.ColumnSelect, False)

        tdbStopParams.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee
        tdbStopParams.Splits(0).DisplayColumns("Parameter Name").Locked = True
        ' The stop's name and the parameter's number only key the rows (the layout the designer's
        ' resources held).
        tdbStopParams.Splits(0).DisplayColumns("StopName").Visible = False
        tdbStopParams.Splits(0).DisplayColumns("Parameter Num").Visible = False
        tdbStopParams.SetDataBinding(mdvStopParams, "", True)
    End Sub

    ''' <summary>
    ''' Adds a disabled row for the name; Show is left unset. A real stop is created through
    ''' OnCreateStop, copied into the parameter and options tables, then disposed.
    ''' </summary>
    Private Sub AddVirtualCondition(ByVal sName As String)
        Dim oRow As DataRow
        oRow = mdtVirtuals.NewRow
        oRow.Item("Enabled") = False
        oRow.Item("Condition") = sName
        mdtVirtuals.Rows.Add(oRow)

        Dim oStop As VTBase70.CStopBase

        If StrComp(sName, "OmniScript", CompareMethod.Text) <> 0 Then
            RaiseEvent OnCreateStop(oStop, sName)
            AddStopParams(oStop)
            AddStopOptions(oStop)
            oStop.Dispose()
        Else
            ' OmniScript options: Entry calculation, points unit, every flag False and an empty
            ' rule.
            oRow = mdtStopOptionsBase.NewRow
            oRow.Item("StopName") = "OmniScript"
            oRow.Item("EntryCalcOption") = VTBase70.INSStops.enuEntryCalcOptions.enuEntry
            oRow.Item("UseClose") = False
            oRow.Item("UseInitialOrderLevel") = False
            oRow.Item("UseThreshold") = False
            oRow.Item("TestTick") = False
            oRow.Item("PriceBased") = False
            oRow.Item("StopLossType") = False
            oRow.Item("StopUnit") = VTBase70.enuPriceUnit.enuPriceUnitPoints
            oRow.Item("VBARule") = ""
            mdtStopOptionsBase.Rows.Add(oRow)

        End If

    End Sub

    ''' <summary>
    ''' One row per parameter with a 0-based Parameter Num; a stop with three parameters adds rows
    ''' 0, 1 and 2. Value takes ParameterValue, while the defaults button uses ParameterFixedValue.
    ''' </summary>
    Private Sub AddStopParams(ByVal oStop As VTBase70.CStopBase)
        Dim iRow As Integer
        Dim oRow As DataRow

        For iRow = 0 To oStop.NumParameters - 1
            oRow = mdtStopParamsBase.NewRow
            oRow.Item("StopName") = oStop.Name
            oRow.Item("Parameter Num") = iRow
            oRow.Item("Parameter Name") = oStop.ParameterName(iRow)
            oRow.Item("Value") = oStop.ParameterValue(iRow)
            mdtStopParamsBase.Rows.Add(oRow)
        Next
    End Sub

    ''' <summary>
    ''' Entry calculation starts at HighLow with threshold and tick testing on; close use, price
    ''' basis, loss type and unit come from the stop.
    ''' </summary>
    Private Sub AddStopOptions(ByVal oStop As VTBase70.CStopBase)
        Dim oRow As DataRow

        oRow = mdtStopOptionsBase.NewRow
        oRow.Item("StopName") = oStop.Name
        oRow.Item("EntryCalcOption") = VTBase70.INSStops.enuEntryCalcOptions.enuHighLow
        oRow.Item("UseClose") = oStop.UseClosePrice
        oRow.Item("UseInitialOrderLevel") = False
        oRow.Item("UseThreshold") = True
        oRow.Item("TestTick") = True
        oRow.Item("PriceBased") = oStop.PriceBased
        oRow.Item("StopLossType") = oStop.StopLossType
        oRow.Item("StopUnit") = oStop.Unit
        oRow.Item("VBARule") = ""
        mdtStopOptionsBase.Rows.Add(oRow)

    End Sub

    ''' <summary>
    ''' Clears the builder delegate, deletes the VBA_EDIT_PLAN files, detaches the menu handlers
    ''' added in Initialize, then saves the three grid layouts and the panel height to oIni.
    ''' </summary>
    Friend Sub Terminate(ByVal oIni As VTUtility70.CIni)
        mdelAddParam = Nothing

        CVBAUtils.DeleteAllVBAFiles(VTBase70.enuMode.REAL_MODE, "VBA_EDIT_PLAN", "", "", VTBase70.enuSymbolType.enuSymbolTypeInvalid)

        RemoveHandler mnuInsertStep.Click, AddressOf InsertTradeStep
        RemoveHandler mnuDeleteStep.Click, AddressOf DeleteTradeStep
        RemoveHandler mnuStartStep.Click, AddressOf StartTradeStep
        RemoveHandler mnuAddCondition.Click, AddressOf AddCondition
        RemoveHandler mnuRemoveCondition.Click, AddressOf RemoveCondition

        'save user settings from grids:
        VTUtility70.CGrid.SaveGrid(oIni, tdbTPView)
        VTUtility70.CGrid.SaveGrid(oIni, tdbVirtuals)
        VTUtility70.CGrid.SaveGrid(oIni, tdbStopParams)

        ' Stored under the section and key constants so the height can be restored later.
        oIni.SaveData(INI_SECTION_EDITOR, INI_ITEM_PANEL_HEIGHT, Me.pnlBottom.Height)

    End Sub

End Class
