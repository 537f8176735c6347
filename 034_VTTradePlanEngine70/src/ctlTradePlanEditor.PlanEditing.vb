' Option Compare Text makes every StrComp and string comparison in the file ignore case. This
' partial control edits a trade plan in a grid of steps and their conditions, plus each
' condition's virtual stop and its orders. EditTradePlan takes the plan, builds per-condition
' copies of the stop tables keyed "step_condition", and calls DisplayTradePlan to fill
' mdtTradePlan with one header row per step (ConditionNumber -1) followed by a row per condition.
' GetCurrentSelections turns the selected grid row back into step and condition indexes. SetupTabs
' fills the virtual or order tab for that row, and edits flow through ConditionDataChanged, which
' writes the grid's next step into the plan, refreshes summaries and raises OnRefreshChart. The
' shared flag mbInit is set while the control writes its own grids, so that the change handlers
' those writes trigger return early.
Option Compare Text

Imports C1.Win.C1TrueDBGrid
Imports VTBase70
Imports VTUtility70
Imports VTBrokerageUtility70

Partial Public Class ctlTradePlanEditor
    Inherits ctlBase

    ''' <summary>
    ''' Raised by ConditionDataChanged after a condition's data is pushed into the plan, and by
    ''' SetupTabs when a step header row is set up, so a listener can redraw.
    ''' </summary>
    Public Event OnRefreshChart As OnRefreshChartEventHandler

    'Trade Plan Data

    'Virtual Stop Data
    Private mdtStopOptions As DataTable
    ''' <summary>
    ''' Stop-parameter tables, one for each condition, keyed by step and condition index, e.g. "2_0"
    ''' for step 2, condition 0. Each entry is a DataTable.Copy of mdtStopParamsBase, so values
    ''' edited for one condition never show in another.
    ''' </summary>
    Private mcolStopParams As New SortedList
    ''' <summary>
    ''' Stop-option tables, keyed the same way as mcolStopParams. Code that adds or removes an entry
    ''' in one list does the same in the other, so the two hold the same keys.
    ''' </summary>
    Private mcolStopOptions As New SortedList

    'Order Data
    Private mcolOrderLegs As New SortedList(Of Int32, String)
    ''' <summary>
    ''' The order controls for the selected condition, in the same order as its Orders list.
    ''' UpdateOrder indexes both lists with the same number.
    ''' </summary>
    Private mlistOrderContols As New List(Of ctlOrder)

    'Internal use
    Private mnAllowedClass As IOrder.enuOrderClass
    ''' <summary>
    ''' When set, the grid's Next column, the menus, the order controls and the virtual frames are
    ''' made read-only whatever the lock state of the single row.
    ''' </summary>
    Private mbLockEditing As Boolean
    ''' <summary>
    ''' Handed to each ctlOrder when DisplayOrders creates it.
    ''' </summary>
    Private moDP As CNSDPBase

    Friend WithEvents fraVirtuals As GroupBox
    ''' <summary>
    ''' SetupTabs always sets this frame's Enabled to match fraVirtuals.
    ''' </summary>
    Friend WithEvents fraStopParams As GroupBox

#Region " Public properties and methods "

    ''' <summary>
    ''' The chart's data that the order editor prices the plan's orders on.
    ''' </summary>
    Friend WriteOnly Property DP() As CNSDPBase
        Set(ByVal value As CNSDPBase)
            ' Only stores the value. Order controls created afterwards by DisplayOrders receive
            ' it, and controls that already exist keep the value they were given.
            moDP = value
        End Set
    End Property

    ''' <summary>
    ''' Loads a plan for editing and resets all per-plan state before showing it. The plan is kept
    ''' by reference, so edits made here change the caller's object. nSelectedStep and
    ''' nSelectedCondition choose the row selected afterwards (a condition of -1 selects the step
    ''' header), bReApply shows the start-step menu, and bLockEditing makes the editor read-only.
    ''' </summary>
    Friend Sub EditTradePlan(ByRef oTradePlan As ITradePlan, ByVal nSelectedStep As Int32, ByVal nSelectedCondition As Int32, ByVal bReApply As Boolean, ByVal bLockEditing As Boolean)
        mbInit = True

        ' mbInit is set before the Try, so the Finally clears it even if the reset throws.
        Try
            moTradePlan = oTradePlan
            mbLockEditing = bLockEditing

            ' Selections are cleared while mbInit is set, so selection-change handlers do not act
            ' on the plan that was there before.
            tdbTPView.SelectedRows.Clear()
            tdbVirtuals.SelectedRows.Clear()

            ' Stock and future plans take stock/future orders, option plans take option (call)
            ' orders, and spread plans take spread orders.
            If moTradePlan.TemplateTarget = ITradePlanTemplate.enuTemplateTarget.enuStocksFutures Then
                mnAllowedClass = IOrder.enuOrderClass.enuStockFuture
            ElseIf moTradePlan.TemplateTarget = ITradePlanTemplate.enuTemplateTarget.enuOptions Then
                mnAllowedClass = IOrder.enuOrderClass.enuCall
            Else
                ' Any target other than the two tested above gets spread orders.
                mnAllowedClass = IOrder.enuOrderClass.enuSpread
            End If

            ' The start-step menu is offered only when the plan is being reapplied.
            mnuStartStep.Visible = bReApply
            mnuStartStep.Enabled = bReApply

            'Step params and options
            Dim nStep As Int32
            Dim oStep As ITradeStep
            Dim nCondition As Int32
            Dim sKey As String

            ' Both lists are rebuilt from scratch with one fresh pair of tables for each existing
            ' condition, so any stop values edited for the previous plan are dropped.
            mcolStopParams.Clear()
            mcolStopOptions.Clear()
            For nStep = 0 To moTradePlan.NumSteps - 1
                oStep = moTradePlan.Steps(nStep)
                For nCondition = 0 To oStep.NumConditions - 1
                    ' For example, step 1, condition 2 gives the key "1_2".
                    sKey = CStr(nStep) & "_" & CStr(nCondition)
                    mcolStopParams.Add(sKey, mdtStopParamsBase.Copy)
                    mcolStopOptions.Add(sKey, mdtStopOptionsBase.Copy)
                Next nCondition
            Next

            ' Leaves no order control from the previous plan on screen or in the list.
            flpOrders.Controls.Clear()
            mlistOrderContols.Clear()

            CVBAUtils.DeleteAllVBAFiles(enuMode.REAL_MODE, "VBA_EDIT_PLAN", "", "", enuSymbolType.enuSymbolTypeInvalid)

        Finally
            ' Cleared before DisplayTradePlan, so the row selection made there is not ignored by
            ' handlers that check mbInit.
            mbInit = False
        End Try

        ' DisplayTradePlan runs after the reset so that it reads the new plan's steps.
        DisplayTradePlan(moTradePlan, COrderUtils.DefaultRoute, nSelectedStep, nSelectedCondition)

        ' The Next column can be typed into only while editing is unlocked. It is set after the
        ' grid is filled.
        tdbTPView.Splits(0).DisplayColumns.Item("Next").Locked = mbLockEditing
    End Sub

    ''' <summary>
    ''' Reads the hidden StepNumber, ConditionNumber and Locked columns of the first selected grid
    ''' row. A step header row gives its step with condition -1, e.g. step 2 gives (2, -1, locked
    ''' flag). With no selection the result is (-1, -1, False), which every caller tests before
    ''' indexing the plan.
    ''' </summary>
    Friend Sub GetCurrentSelections(ByRef nStep As Int32, ByRef nCondition As Int32, ByRef bLocked As Boolean)
        Dim nIndex As Int32

        If tdbTPView.SelectedRows.Count > 0 Then
            nIndex = tdbTPView.SelectedRows(0)

            nStep = CType(tdbTPView.Columns.Item("StepNumber").CellValue(nIndex), Int32)
            nCondition = CType(tdbTPView.Columns.Item("ConditionNumber").CellValue(nIndex), Int32)
            bLocked = CType(tdbTPView.Columns.Item("Locked").CellValue(nIndex), Boolean)
        Else
            nStep = -1
            nCondition = -1
            bLocked = False
        End If
    End Sub

    ''' <summary>
    ''' The value is used as a row index into the plan grid, whose rows are each step's header
    ''' followed by that step's condition rows.
    ''' </summary>
    Friend Sub SetSelectedStep(ByVal nStep As Integer)
        moGridTradePlan.SelectRow(nStep)
    End Sub

    ''' <summary>
    ''' Refreshes one condition after it was changed from outside the editor. The virtual tab is
    ''' redrawn only when that condition is the selected one, but its grid row's summaries and next
    ''' step are always rewritten. The call does nothing while another guarded operation is running.
    ''' </summary>
    Friend Sub UpdateCondition(ByVal nStep As Int32, ByVal nCondition As Int32)

        Dim oCondition As ITradeCondition
        Dim nSelectedStep As Int32
        Dim nSelectedCondition As Int32
        Dim bLocked As Boolean

        If moTradePlan Is Nothing Then Exit Sub
        If mbInit Then Exit Sub

        mbInit = True

        Try
            GetCurrentSelections(nSelectedStep, nSelectedCondition, bLocked)
            ' Exit Sub inside the Try still runs the Finally, so mbInit is cleared.
            If (nStep < 0) Or (nCondition < 0) Then Exit Sub

            'Get the condition
            oCondition = moTradePlan.Steps(nStep).Conditions(nCondition)

            ' Only the selected condition has its virtual data on screen, so other conditions need
            ' only their grid row updated.
            If (nStep = nSelectedStep) And (nCondition = nSelectedCondition) Then
                'Make sure we have all rows in params
                EnsureConditionType(oCondition)

                'Show the condition
                ShowVirtualData(oCondition, nStep, bLocked)
            End If

            ' Calls the five-argument private overload, which writes the summaries into the
            ' matching grid row.
            UpdateCondition(nStep, nCondition, oCondition.ConditionSummary, oCondition.OrdersSummary(False, 0, Nothing, -1, False), oCondition.NextStep)

        Finally
            mbInit = False
        End Try
    End Sub

    ''' <summary>
    ''' Like UpdateCondition, but also pushes order nOrderIndex of the selected condition into its
    ''' ctlOrder. nOrderIndex must be valid both for the condition's Orders and for
    ''' mlistOrderContols. DisplayOrders builds the controls in Orders order, which lets one index
    ''' serve both lists.
    ''' </summary>
    Friend Sub UpdateOrder(ByVal nStep As Int32, ByVal nCondition As Int32, ByVal nOrderIndex As Int32)
        Dim oCondition As ITradeCondition
        Dim oOrder As ITradePlanOrder
        Dim nSelectedStep As Int32
        Dim nSelectedCondition As Int32
        Dim ctlOrder As ctlOrder
        Dim bLocked As Boolean

        If moTradePlan Is Nothing Then Exit Sub
        If mbInit Then Exit Sub

        mbInit = True

        Try
            GetCurrentSelections(nSelectedStep, nSelectedCondition, bLocked)

            'Get the condition
            oCondition = moTradePlan.Steps(nStep).Conditions(nCondition)

            If (nStep = nSelectedStep) And (nCondition = nSelectedCondition) AndAlso oCondition.Orders.Count > 0 Then
                'Make sure we have all rows in params
                EnsureConditionType(oCondition)

                'Show the condition
                ShowVirtualData(oCondition, nStep, bLocked)

                'Update the order
                oOrder = oCondition.Orders()(nOrderIndex)
                ' Picks the control at the same position as the order in the condition's Orders.
                ctlOrder = mlistOrderContols(nOrderIndex)

                ctlOrder.SetValues(nSelectedStep, oOrder)
            End If

            UpdateCondition(nStep, nCondition, oCondition.ConditionSummary, oCondition.OrdersSummary(False, 0, Nothing, -1, False), oCondition.NextStep)

        Finally
            mbInit = False
        End Try
    End Sub

#End Region

#Region " Grid Related "

    ''' <summary>
    ''' Rebuilds mdtTradePlan from the plan and selects a row. For a plan whose step 0 has one
    ''' condition and step 1 has two, the rows are (0,-1), (0,0), (1,-1), (1,0), (1,1) as
    ''' (StepNumber, ConditionNumber). If no row matches nSelectStep and nSelectCondition, nothing
    ''' is selected.
    ''' </summary>
    Private Sub DisplayTradePlan(ByVal oTradePlan As ITradePlan, ByVal sDefaultRoute As String, ByVal nSelectStep As Int32, ByVal nSelectCondition As Int32)
        Dim bLocked As Boolean
        Dim bOrdersLocked As Boolean
        Dim nCondition As Int32 = 0
        Dim nStepNum As Int32 = 0
        Dim nRow As Int32
        Dim oCondition As ITradeCondition
        Dim oStep As ITradeStep

        If oTradePlan Is Nothing Then Exit Sub
        If mdtTradePlan Is Nothing Then Exit Sub

        mdtTradePlan.Clear()

        ' Cleared before refilling, so a selection left from the old rows cannot point at
        ' different data.
        moGridTradePlan.ClearRowSelections()

        For Each oStep In oTradePlan.Steps
            ' Steps before the plan's current step are locked. For example, CurrentStep 2 locks
            ' every row of steps 0 and 1.
            bOrdersLocked = oTradePlan.CurrentStep > nStepNum
            If nStepNum > 0 Then
                ' The summary is read from moTradePlan. Every caller in this file passes
                ' moTradePlan as oTradePlan.
                AddTradePlanRow(nStepNum, -1, moTradePlan.GetStepSummary(nStepNum), "", -1, bOrdersLocked)
            Else
                AddTradePlanRow(nStepNum, -1, TL("Initial Order"), "", -1, bOrdersLocked)
            End If


            For Each oCondition In oStep.Conditions
                ' A condition with no submitted orders is never locked on its own account.
                ' Otherwise HasAdjustableOrders decides.
                If oCondition.SubmittedOrders.Count > 0 Then
                    bLocked = oCondition.HasAdjustableOrders
                Else
                    bLocked = False
                End If
                ' A condition row is locked if either the condition itself or its step is locked.
                AddTradePlanRow(nStepNum, nCondition, oCondition.ConditionSummary, oCondition.OrdersSummary(False, 0, Nothing, -1, False), oCondition.NextStep, bLocked Or bOrdersLocked)

                nCondition += 1
            Next oCondition

            ' Step and condition numbers come from enumeration order, so they match the indexes
            ' used with Steps() and Conditions().
            nStepNum += 1
            nCondition = 0
        Next oStep

        ' Linear search for the first row matching both numbers. Passing condition -1 selects the
        ' step's header row.
        For nRow = 0 To mdtTradePlan.Rows.Count - 1
            If CInt(mdtTradePlan.Rows(nRow)("StepNumber")) = nSelectStep And CInt(mdtTradePlan.Rows(nRow)("ConditionNumber")) = nSelectCondition Then
                moGridTradePlan.SelectRow(nRow)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Configures the condition tabs for the selected grid row. A step header row disables the
    ''' virtual frames, hides the orders and lets conditions be added. A condition row fills
    ''' whichever tab is shown: the virtual tab with that condition's own stop tables, or the order
    ''' tab with fresh leg labels and order controls. When nothing is selected, neither branch runs.
    ''' </summary>
    Private Sub SetupTabs()

        Dim oCondition As ITradeCondition
        Dim nStep As Int32
        Dim nCondition As Int32
        Dim bLocked As Boolean
        Dim sKey As String
        Dim dictLegs As Dictionary(Of Int32, IOrderClassInfo)
        Dim OrderClass As IOrderClassInfo

        GetCurrentSelections(nStep, nCondition, bLocked)

        ' Header rows carry condition -1. Such a row has no virtual and no orders to edit, and it
        ' cannot be removed as a condition.
        If nStep > -1 And nCondition = -1 Then
            fraVirtuals.Enabled = False
            fraStopParams.Enabled = fraVirtuals.Enabled
            mnuAddCondition.Enabled = Not mbLockEditing
            mnuRemoveCondition.Enabled = False
            ShowHideOrders(False)
            cmdOrderAdd.Enabled = False
            RaiseEvent OnRefreshChart()
        ElseIf nCondition > -1 Then
            oCondition = moTradePlan.Steps(nStep).Conditions(nCondition)
            If tabCondition.SelectedTab Is tpVirtual Then
                fraVirtuals.Enabled = Not mbLockEditing
                fraStopParams.Enabled = fraVirtuals.Enabled
                tdbVirtuals.SelectedRows.Clear()
                tdbStopParams.SelectedRows.Clear()

                'Step params and options
                sKey = CStr(nStep) & "_" & CStr(nCondition)
                ' If either table of the pair is missing, both are recreated, so the lists stay in
                ' step. SortedList.Remove does nothing for a key it does not hold.
                If Not mcolStopParams.Contains(sKey) OrElse Not mcolStopOptions.Contains(sKey) Then
                    mcolStopParams.Remove(sKey)
                    mcolStopOptions.Remove(sKey)

                    mcolStopParams.Add(sKey, mdtStopParamsBase.Copy)
                    mcolStopOptions.Add(sKey, mdtStopOptionsBase.Copy)
                End If

                ' From here on, mdtStopParams and mdtStopOptions point at this condition's copies.
                ' ShowVirtualData, UpdateStopData and GetVirtualParameters all read and write
                ' through them.
                mdtStopParams = CType(mcolStopParams(sKey), DataTable)
                mdvStopParams = New DataView(mdtStopParams)
                ' Parameters are listed by their number rather than in table order.
                mdvStopParams.Sort = "[Parameter Num] Asc"

                mdtStopOptions = CType(mcolStopOptions(sKey), DataTable)
                mdvStopOptions = New DataView(mdtStopOptions)

                tdbStopParams.SetDataBinding(mdvStopParams, "", True)

                'Show the condition
                ShowVirtualData(oCondition, nStep, bLocked)
            Else
                ' Leg labels are rebuilt for each selected condition from the legs the plan
                ' expects at this step. Each label is "Leg " followed by
                ' CTradePlanUtils.LegIDToAlpha of the leg ID, keyed by LegID. They must be filled
                ' before DisplayOrders hands them to the order controls.
                mcolOrderLegs.Clear()
                dictLegs = moTradePlan.GetExpectedLegs(nStep, Nothing, -1)
                For Each OrderClass In dictLegs.Values
                    mcolOrderLegs.Add(OrderClass.LegID, String.Format("Leg {0}", CTradePlanUtils.LegIDToAlpha(OrderClass.LegID)))
                Next

                DisplayOrders(nStep, oCondition, bLocked)
            End If

            ' Pushes the grid's next step into the plan and raises OnRefreshChart without
            ' rewriting the row summaries.
            ConditionDataChanged(False)

            mnuAddCondition.Enabled = Not mbLockEditing
            mnuRemoveCondition.Enabled = Not mbLockEditing
            ' Orders can be added only when editing is unlocked and no strategy-wizard
            ' parameter delegate is set. Outside option plans, the condition must also have no
            ' orders yet.
            cmdOrderAdd.Enabled = Not mbLockEditing AndAlso mdelAddParam Is Nothing AndAlso (moTradePlan.TemplateTarget = ITradePlanTemplate.enuTemplateTarget.enuOptions OrElse oCondition.Orders.Count = 0)
        End If
    End Sub

    ''' <summary>
    ''' Commits the selected condition's edits to the plan. It sets the condition type, copies the
    ''' grid's Next value into the plan, and, when bUpdateDescription is set, rewrites the summaries
    ''' of the selected row and of later-step conditions whose NextStep is 0. It then raises
    ''' OnRefreshChart. It returns at once while mbInit is set, and with no condition selected it
    ''' ends without raising the event.
    ''' </summary>
    Private Sub ConditionDataChanged(ByVal bUpdateDescription As Boolean)

        Dim oCondition As ITradeCondition
        Dim nStep As Int32
        Dim nCondition As Int32
        Dim oTestCondition As ITradeCondition
        Dim nTestStep As Int32
        Dim nTestCondition As Int32
        Dim bLocked As Boolean

        If mbInit Then Exit Sub
        mbInit = True

        Try
            GetCurrentSelections(nStep, nCondition, bLocked)
            If (nStep < 0) Or (nCondition < 0) Then Exit Sub

            oCondition = moTradePlan.Steps(nStep).Conditions(nCondition)
            EnsureConditionType(oCondition)

            ' The grid's Next column is the source here: NextStepUpdated reads it and writes it
            ' into the plan.
            NextStepUpdated(nStep, nCondition, bUpdateDescription)

            ' The loop always runs, but a row is rewritten only for later-step conditions whose
            ' NextStep is 0, and only when bUpdateDescription is set.
            For nTestStep = nStep + 1 To moTradePlan.NumSteps - 1
                For nTestCondition = 0 To moTradePlan.Steps(nTestStep).NumConditions - 1
                    oTestCondition = moTradePlan.Steps(nTestStep).Conditions(nTestCondition)
                    If oTestCondition.NextStep = 0 Then
                        If bUpdateDescription Then UpdateCondition(nTestStep, nTestCondition, oTestCondition.ConditionSummary, oTestCondition.OrdersSummary(False, 0, Nothing, -1, False), oTestCondition.NextStep)
                    End If
                Next nTestCondition
            Next nTestStep

            If bUpdateDescription Then
                UpdateCondition(nStep, nCondition, oCondition.ConditionSummary, oCondition.OrdersSummary(False, 0, Nothing, -1, False), oCondition.NextStep)
            End If

            ' Raised after the plan has the new values, so a listener reads the updated plan.
            RaiseEvent OnRefreshChart()

        Finally
            mbInit = False
        End Try
    End Sub

    ''' <summary>
    ''' Passes one order field of the selected condition to the strategy-wizard delegate as a
    ''' parameter. It does nothing when no delegate is set, while mbInit is set, or with no
    ''' condition selected. The labels are 1-based, e.g. step 0, condition 1, order 0 give "Step 1",
    ''' "Condition 2", "Order 1". The first three entries are left Nothing.
    ''' </summary>
    Private Sub AddStrategyWizardOrderParam(ByVal nOrderIndex As Int32, ByVal sField As String)
        If mdelAddParam Is Nothing Or mbInit Then Exit Sub

        Dim nStep As Int32
        Dim nCondition As Int32
        Dim bLocked As Boolean
        ' A bound of 6 gives seven entries, indexes 0 to 6.
        Dim asDescriptions(6) As String

        GetCurrentSelections(nStep, nCondition, bLocked)

        If (nStep < 0) Or (nCondition < 0) Then Exit Sub

        asDescriptions(0) = Nothing
        asDescriptions(1) = Nothing
        asDescriptions(2) = Nothing
        asDescriptions(3) = "Step " & (nStep + 1).ToString
        asDescriptions(4) = "Condition " & (nCondition + 1).ToString
        asDescriptions(5) = "Order " & (nOrderIndex + 1).ToString
        asDescriptions(6) = sField

        mdelAddParam(asDescriptions, enuFieldType.enuFieldTypeLong, False, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Appends one grid row. Header rows pass condition -1 and next step -1. StepNumber and
    ''' ConditionNumber are the columns that every DataView filter in this file matches on. The Step
    ''' column is always written as 0.
    ''' </summary>
    Private Sub AddTradePlanRow(ByVal nStepNumber As Int32, ByVal nConditionNumber As Int32, ByVal sConditionDesc As String, ByVal sOrderDesc As String, ByVal nNextStep As Int32, ByVal bLocked As Boolean)
        Dim dtRow As DataRow

        dtRow = mdtTradePlan.NewRow
        dtRow.Item("Step") = 0
        dtRow.Item("Condition") = sConditionDesc
        dtRow.Item("OrdersSummary") = sOrderDesc
        dtRow.Item("Next") = nNextStep
        dtRow.Item("StepNumber") = nStepNumber
        dtRow.Item("ConditionNumber") = nConditionNumber
        dtRow.Item("Locked") = bLocked
        mdtTradePlan.Rows.Add(dtRow)
    End Sub

#End Region

#Region " Trade Plan Functionality "

    ''' <summary>
    ''' A condition row takes precedence. A header row reports a step, and no selection reports
    ''' none.
    ''' </summary>
    Private Function CurrentSelectedType() As enuTradePlanSelection
        Dim nStepIndex As Int32
        Dim nConditionIndex As Int32
        Dim bLocked As Boolean

        GetCurrentSelections(nStepIndex, nConditionIndex, bLocked)
        If nConditionIndex > -1 Then
            Return enuTradePlanSelection.enuTradeCondition
        ElseIf nStepIndex > -1 Then
            Return enuTradePlanSelection.enuTradeStep
        Else
            Return enuTradePlanSelection.enuNone
        End If
    End Function

    ''' <summary>
    ''' Returns the Next column of the grid row for the given step and condition. If no row matches,
    ''' Return Nothing yields 0 for an Int32 function, e.g. (5, 0) in a plan with two steps gives 0.
    ''' </summary>
    Private Function NextStep(ByVal nStepIndex As Int32, ByVal nConditionIndex As Int32) As Int32
        Dim dv As DataView

        dv = New DataView(mdtTradePlan)
        ' Builds the row filter text from the two integers, e.g. "[StepNumber] = 1 AND
        ' [ConditionNumber] = 0".
        dv.RowFilter = "[StepNumber] = " & nStepIndex & " AND [ConditionNumber] = " & nConditionIndex
        If dv.Count > 0 Then
            Return CType(dv(0)("Next"), Int32)
        Else
            dv.Dispose()
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Rewrites a step header row's text only when it differs. Under Option Compare Text, a change
    ''' of letter case alone counts as no difference. The grid is refreshed only after an actual
    ''' change.
    ''' </summary>
    Private Sub UpdateStep(ByVal nStepIndex As Int32, ByVal sDescription As String)
        Dim bUpdated As Boolean
        Dim dv As DataView

        dv = New DataView(mdtTradePlan)
        dv.RowFilter = "[StepNumber] = " & nStepIndex & " And [ConditionNumber] = -1"
        If dv.Count > 0 Then
            If StrComp(CType(dv(0)("Condition"), String), sDescription) <> 0 Then
                dv(0)("Condition") = sDescription
                bUpdated = True
            End If
        End If
        dv.Dispose()

        If bUpdated Then
            tdbTPView.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Writes a condition row's summaries and next step. AcceptChanges commits them so the table
    ''' holds no pending edits. If the row is not in the grid, nothing happens.
    ''' </summary>
    Private Sub UpdateCondition(ByVal nStepIndex As Int32, ByVal nConditionIndex As Int32, ByVal sVirtualDesc As String, ByVal sOrderDesc As String, ByVal nNextStep As Int32)
        Dim dv As DataView

        dv = New DataView(mdtTradePlan)
        dv.RowFilter = "[StepNumber] = " & nStepIndex & " And [ConditionNumber] = " & nConditionIndex

        If dv.Count > 0 Then
            dv(0)("Condition") = sVirtualDesc
            dv(0)("OrdersSummary") = sOrderDesc
            dv(0)("Next") = nNextStep
            mdtTradePlan.AcceptChanges()
        End If

        dv.Dispose()
    End Sub

    ''' <summary>
    ''' Menu handler. It inserts a new step after the selected one, or goes through AddTradeStep's
    ''' no-selection path when nothing is selected (index -1). The When filter runs before the stack
    ''' unwinds. Only exceptions for which FilterNativeException returns True are caught and logged
    ''' with its native stack text, and others propagate.
    ''' </summary>
    Private Sub InsertTradeStep(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim SubName As String = String.Empty

        Dim bLocked As Boolean
        Dim nStepIndex As Int32
        Dim nConditionIndex As Int32
        Try
            GetCurrentSelections(nStepIndex, nConditionIndex, bLocked)
            AddTradeStep(nStepIndex)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, SubName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & SubName, True)
        End Try
    End Sub

    Private Sub DeleteTradeStep(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim SubName As String = String.Empty

        Dim bLocked As Boolean
        Dim nStepIndex As Int32
        Dim nConditionIndex As Int32
        Try
            GetCurrentSelections(nStepIndex, nConditionIndex, bLocked)
            ' Any row of a step, header or condition, selects that step.
            If nStepIndex < 0 Then
                MsgBox(TL("Please select a step to remove before trying to remove a step."), MsgBoxStyle.Information, TL("No Step Selected"))
                Exit Sub
            End If

            ' The flag is that of the selected row. For a header row it is the step's locked state
            ' from DisplayTradePlan.
            If bLocked Then
                MsgBox(TL("The selected step is locked due to an order being submitted or filled within in it."), MsgBoxStyle.Information, TL("Selected Step Locked"))
                Exit Sub
            End If

            RemoveTradeStep(nStepIndex)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, SubName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & SubName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Menu handler that makes the selected step the plan's current step. The redisplay then locks
    ''' every step before it and keeps the same row selected. A step whose Completed flag is set is
    ''' refused.
    ''' </summary>
    Private Sub StartTradeStep(ByVal sender As Object, ByVal e As EventArgs)
        Dim SubName As String = String.Empty

        Dim bLocked As Boolean
        Dim nStepIndex As Int32
        Dim nConditionIndex As Int32
        Try
            GetCurrentSelections(nStepIndex, nConditionIndex, bLocked)
            If nStepIndex < 0 Then
                MsgBox(TL("Please select a step to start from."), MsgBoxStyle.Information, TL("No Step Selected"))
                Exit Sub
            End If

            If moTradePlan.Steps(nStepIndex).Completed Then
                MsgBox(TL("You cannot start from this step as it has already completed or been used."), MsgBoxStyle.Information, TL("Invalid Start Step"))
                Exit Sub
            End If

            moTradePlan.CurrentStep = nStepIndex
            DisplayTradePlan(moTradePlan, moOrderSupport.DefaultRoute, nStepIndex, nConditionIndex)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, SubName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & SubName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Menu handler. It appends a new order-type condition to the selected step, from either its
    ''' header or one of its conditions. On step 0 the condition points to step 1; elsewhere it is
    ''' given Nothing. It then selects the new condition's row and commits it with summaries
    ''' refreshed.
    ''' </summary>
    Private Sub AddCondition(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim SubName As String = String.Empty

        Dim bLocked As Boolean
        Dim nStepIndex As Int32
        Dim nConditionIndex As Int32
        Dim oCondition As ITradeCondition
        Dim oStep As ITradeStep
        Dim sKey As String

        Try
            GetCurrentSelections(nStepIndex, nConditionIndex, bLocked)
            If nStepIndex < 0 Then
                MsgBox(TL("Please selected a step to add the condition under before trying to add a condition."), MsgBoxStyle.Information, TL("No Step Selected"))
                Exit Sub
            End If

            If bLocked Then
                MsgBox(TL("You cannot add a condition to this trade step as it already has completed."), MsgBoxStyle.Information, TL("Step Completed"))
                Exit Sub
            End If

            oStep = moTradePlan.Steps(nStepIndex)

            oCondition = New CTradeCondition
            oCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder
            If nStepIndex = 0 Then
                oCondition.NextStep = 1
            Else
                ' Assigning Nothing to a value-typed property gives its type's default value.
                oCondition.NextStep = Nothing
            End If
            oStep.AddCondition(oCondition)

            ' The new condition is last, e.g. a step that had two conditions gets index 2 and key
            ' "s_2". Keys of other conditions are not changed.
            sKey = CStr(nStepIndex) & "_" & CStr(oStep.NumConditions - 1)
            If Not mcolStopParams.Contains(sKey) Then
                mcolStopParams.Add(sKey, mdtStopParamsBase.Copy)
                mcolStopOptions.Add(sKey, mdtStopOptionsBase.Copy)
            End If

            DisplayTradePlan(moTradePlan, moOrderSupport.DefaultRoute, nStepIndex, oStep.NumConditions - 1)

            ' Runs after DisplayTradePlan has selected the new row, because ConditionDataChanged
            ' works on the selection.
            ConditionDataChanged(True)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, SubName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & SubName, True)
        End Try
    End Sub

    Private Sub RemoveCondition(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim SubName As String = String.Empty

        Dim bLocked As Boolean
        Dim nStepIndex As Int32
        Dim nConditionIndex As Int32
        Dim oStep As ITradeStep
        Dim oCondition As ITradeCondition

        Try
            If CurrentSelectedType() = enuTradePlanSelection.enuTradeCondition Then
                GetCurrentSelections(nStepIndex, nConditionIndex, bLocked)
                If bLocked Then
                    MsgBox(TL("The current condition cannot be edited due to an order in it being submitted or filled."), MsgBoxStyle.Information, TL("Condition Locked"))
                    Exit Sub
                End If

                oStep = moTradePlan.Steps(nStepIndex)
                oCondition = oStep.Conditions(nConditionIndex)
                oStep.RemoveCondition(oCondition)

                ' Selects the previous condition and commits it. When the first condition was
                ' removed, the step's header row is selected and nothing is committed.
                If nConditionIndex > 0 Then
                    DisplayTradePlan(moTradePlan, moOrderSupport.DefaultRoute, nStepIndex, nConditionIndex - 1)
                    ConditionDataChanged(True)
                Else
                    DisplayTradePlan(moTradePlan, moOrderSupport.DefaultRoute, nStepIndex, -1)
                End If
            Else
                MsgBox(TL("Please select the condition you want to remove from the plan view before trying to remove a condition."), MsgBoxStyle.Information, TL("No Condition Selected"))
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, SubName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & SubName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Creates a step holding one order-type condition with a default order. With no selection (-1)
    ''' the step goes through the plan's AddTradeStep, and its condition points to step 1. Otherwise
    ''' it is inserted at nSelectedStep + 1 with a next step of Nothing. Non-zero NextStep values in
    ''' the steps after it are then raised by one.
    ''' </summary>
    Private Sub AddTradeStep(ByVal nSelectedStep As Int32)

        Dim i As Int32
        Dim nStepIndex As Int32
        Dim oStep As ITradeStep
        Dim oCondition As ITradeCondition
        Dim oTestCondition As ITradeCondition
        Dim sKey As String

        If nSelectedStep < 0 Then
            nStepIndex = 0
        Else
            nStepIndex = nSelectedStep + 1
        End If

        'Create new step
        oStep = New CTradeStep
        'Create new condition
        oCondition = New CTradeCondition
        oCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder

        If nSelectedStep < 0 Then
            oCondition.NextStep = 1
        Else
            oCondition.NextStep = Nothing
        End If
        oStep.AddCondition(oCondition)

        ' The new step has one condition, so the key is the step index with "_0", e.g. inserting
        ' after step 1 gives "2_0".
        sKey = CStr(nStepIndex) & "_" & CStr(oStep.NumConditions - 1)
        If Not mcolStopParams.Contains(sKey) Then
            mcolStopParams.Add(sKey, mdtStopParamsBase.Copy)
            mcolStopOptions.Add(sKey, mdtStopOptionsBase.Copy)
        End If

        'Insert step at this point
        If nSelectedStep < 0 Then
            moTradePlan.AddTradeStep(oStep)
        Else
            moTradePlan.InsertTradeStep(nStepIndex, oStep)
        End If

        'Adjust all conditions after that to increment next step
        For i = nStepIndex + 1 To moTradePlan.NumSteps - 1
            For Each oTestCondition In moTradePlan.Steps(i).Conditions
                If oTestCondition.NextStep Then oTestCondition.NextStep += 1
            Next oTestCondition
        Next

        'Add a default order based on what type of plan this is
        AddOrderToCondition(oCondition, nStepIndex)

        ' With no previous selection this selects step 0, condition 0. Otherwise it selects the
        ' new step's first condition.
        DisplayTradePlan(moTradePlan, moOrderSupport.DefaultRoute, nSelectedStep + 1, 0)
        ConditionDataChanged(True)
    End Sub

    ''' <summary>
    ''' Removes a step, then lowers every non-zero NextStep in the steps that followed it by one.
    ''' For example, removing step 1 makes the old step 2 into step 1, and its NextStep 3 becomes 2.
    ''' The same index is then selected, or the previous step when the removed step was the last.
    ''' </summary>
    Private Sub RemoveTradeStep(ByVal nStepIndex As Int32)

        Dim i As Int32
        Dim oCondition As ITradeCondition

        moTradePlan.RemoveTradeStep(nStepIndex)

        'Adjust all conditions after that to decrement next step
        For i = nStepIndex To moTradePlan.NumSteps - 1
            For Each oCondition In moTradePlan.Steps(i).Conditions
                If oCondition.NextStep Then oCondition.NextStep -= 1
            Next oCondition
        Next

        ' After removing the last step no step has that index, so the one before it is selected.
        If moTradePlan.NumSteps > nStepIndex Then
            DisplayTradePlan(moTradePlan, moOrderSupport.DefaultRoute, nStepIndex, -1)
        Else
            DisplayTradePlan(moTradePlan, moOrderSupport.DefaultRoute, nStepIndex - 1, -1)
        End If
    End Sub

    ''' <summary>
    ''' Copies the next step typed into the grid row into the plan through UpdateNextStep. When
    ''' bUpdateDescription is set, it rewrites that row's summaries. It also refreshes the target
    ''' step's header text when the target is a real later step, i.e. 1 to NumSteps - 1; e.g. with
    ''' four steps, 3 is refreshed, while 0 or 4 is skipped. Negative indexes do nothing.
    ''' </summary>
    Private Sub NextStepUpdated(ByVal nStepIndex As Int32, ByVal nConditionIndex As Int32, ByVal bUpdateDescription As Boolean)

        Dim nNextStep As Int32
        Dim oCondition As ITradeCondition
        Dim oStep As ITradeStep

        If (nStepIndex >= 0) And (nConditionIndex >= 0) Then

            'Figure out the next step
            nNextStep = NextStep(nStepIndex, nConditionIndex)

            'Update the condition
            moTradePlan.UpdateNextStep(nStepIndex, nConditionIndex, nNextStep)

            oStep = moTradePlan.Steps(nStepIndex)
            oCondition = oStep.Conditions(nConditionIndex)
            If bUpdateDescription Then UpdateCondition(nStepIndex, nConditionIndex, oCondition.ConditionSummary, oCondition.OrdersSummary(False, 0, Nothing, -1, False), oCondition.NextStep)

            'See if we need to add a description to any steps
            If (nNextStep > 0) And (nNextStep <= moTradePlan.NumSteps - 1) Then
                oStep = moTradePlan.Steps(nNextStep)
                UpdateStep(nNextStep, moTradePlan.GetStepSummary(nNextStep))
            End If
        End If
    End Sub

#End Region

#Region " Virtuals "

    ''' <summary>
    ''' Shows the condition's own virtual: its row is the one enabled, its stop's parameters and
    ''' options (or its script) come from the condition, and the entry-stop options apply to the
    ''' first step only. Read-only while bLocked or editing is locked. The virtuals tab is filled
    ''' only while it is shown (SetupTabs fills it when it is chosen).
    ''' </summary>
    Private Sub ShowVirtualData(ByVal oCondition As ITradeCondition, ByVal nStep As Int32, ByVal bLocked As Boolean)
        Dim sName As String = String.Empty
        Dim tStopInfo As ITradeCondition.TypeStopInfo
        Dim nParam As Int32
        Dim nRow As Int32
        Dim aoRows() As DataRow
        ' The caller's guard state is saved and restored rather than cleared, so callers that
        ' already hold mbInit (UpdateCondition, UpdateOrder) keep it after this returns.
        Dim bInit As Boolean = mbInit

        ' Nothing is shown until the virtual tab is visible and SetupTabs has chosen this
        ' condition's tables.
        If tabCondition.SelectedTab IsNot tpVirtual OrElse mdtStopParams Is Nothing Then Exit Sub

        If oCondition.VirtualType = ITradeCondition.enuVirtualType.enuVBA Then
            sName = "OmniScript"
        ElseIf oCondition.VirtualType <> ITradeCondition.enuVirtualType.enuNone AndAlso oCondition.StopInfo.sName IsNot Nothing Then
            sName = oCondition.StopInfo.sName
        End If

        mbInit = True
        Try
            ' The condition's saved values go into its own tables, so the grids show them.
            If sName = "OmniScript" Then
                aoRows = mdtStopOptions.Select("[StopName] = 'OmniScript'")
                If aoRows.Length > 0 Then aoRows(0).Item("VBARule") = oCondition.VBARule
            ElseIf sName.Length > 0 Then
                tStopInfo = oCondition.StopInfo
                ' Each saved parameter goes to the row with the same stop name and parameter
                ' number, e.g. parameter 1 of the condition's stop goes to the row with [Parameter
                ' Num] = 1.
                For nParam = 0 To tStopInfo.nNumParams - 1
                    aoRows = mdtStopParams.Select("[StopName] = '" & SQLFixup(sName) & "' AND [Parameter Num] = " & nParam)
                    If aoRows.Length > 0 Then aoRows(0).Item("Value") = tStopInfo.afParamValues(nParam)
                Next
                aoRows = mdtStopOptions.Select("[StopName] = '" & SQLFixup(sName) & "'")
                If aoRows.Length > 0 Then
                    aoRows(0).Item("EntryCalcOption") = tStopInfo.nEntryCalcOption
                    aoRows(0).Item("UseClose") = tStopInfo.bUseClosePrice
                    aoRows(0).Item("StopUnit") = tStopInfo.nUnit
                    ' The table keeps the inverse of the condition's flags: UseThreshold is Not
                    ' StopAlwaysActive, and TestTick is Not SimBasedTesting. GetVirtualParameters
                    ' inverts them back.
                    aoRows(0).Item("UseThreshold") = Not oCondition.StopAlwaysActive
                    aoRows(0).Item("TestTick") = Not oCondition.SimBasedTesting
                End If
            End If
            ' Committing here leaves the grids' tables with no pending edits from this display.
            mdtStopParams.AcceptChanges()
            mdtStopOptions.AcceptChanges()

            For nRow = 0 To mdvVirtuals.Count - 1
                ' Each row whose Condition text equals sName, ignoring case, is marked enabled and
                ' selected, and every other row is disabled.
                mdvVirtuals(nRow).Item("Enabled") = (StrComp(CStr(mdvVirtuals(nRow).Item("Condition")), sName, CompareMethod.Text) = 0)
                If CBool(mdvVirtuals(nRow).Item("Enabled")) Then moGridVirtuals.SelectRow(nRow)
            Next
            mdtVirtuals.AcceptChanges()

            ' A non-Nothing moRenderVirtuals is what marks the display read-only.
            ' ShowVirtualParameters reads it, so it must be set before that call.
            If bLocked OrElse mbLockEditing Then
                moRenderVirtuals = oCondition
            Else
                moRenderVirtuals = Nothing
            End If

            ShowVirtualParameters(oCondition, sName)

            ' The entry-stop options can be changed only for step 0, and only while the virtual is
            ' editable.
            fraAdjustEntryStop.Enabled = (nStep = 0) AndAlso moRenderVirtuals Is Nothing
            chkVirtualBrokerStop.Checked = COrderUtils.HasVirtualDependent(oCondition)
        Finally
            mbInit = bInit
        End Try
    End Sub

    ''' <summary>
    ''' Shows the parameters and options of the virtual sVirtualName as this condition's tables
    ''' hold them (the stop's defaults until changed), or the script editor for OmniScript.
    ''' </summary>
    Private Sub ShowVirtualParameters(ByVal oCondition As ITradeCondition, ByVal sVirtualName As String)
        Dim bScript As Boolean = (StrComp(sVirtualName, "OmniScript", CompareMethod.Text) = 0)
        ' Depends on moRenderVirtuals as ShowVirtualData set it just before calling here.
        Dim bEditable As Boolean = moRenderVirtuals Is Nothing
        Dim bInit As Boolean = mbInit

        ' Both views are narrowed to the named virtual's rows, and the first options row is the
        ' one shown and later edited by UpdateStopData.
        mdvStopParams.RowFilter = "[StopName] = '" & SQLFixup(sVirtualName) & "'"
        mdvStopOptions.RowFilter = "[StopName] = '" & SQLFixup(sVirtualName) & "'"

        fraVBAEditor.Visible = bScript
        fraStopParams.Visible = Not bScript

        mbInit = True
        Try
            If bScript Then
                ' The script text comes from the options row's VBARule column, where
                ' ShowVirtualData put the condition's rule.
                If mdvStopOptions.Count > 0 Then moTextEditorControl.Text = CStr(mdvStopOptions(0).Item("VBARule"))
                moTextEditorControl.Enabled = bEditable
                cmdApply.Enabled = bEditable
            ElseIf mdvStopOptions.Count > 0 Then
                With mdvStopOptions(0)
                    Select Case CType(.Item("EntryCalcOption"), INSStops.enuEntryCalcOptions)
                        Case INSStops.enuEntryCalcOptions.enuHighLow
                            optEntryHighLow.Checked = True
                        Case INSStops.enuEntryCalcOptions.enuClose
                            optEntryClose.Checked = True
                        Case INSStops.enuEntryCalcOptions.enuEntry
                            optEntryEntry.Checked = True
                        Case INSStops.enuEntryCalcOptions.enuOpen
                            optEntryOpen.Checked = True
                    End Select
                    ' Each pair of option buttons is set from one stored flag, with the second
                    ' button as its opposite.
                    optClosePrice.Checked = CBool(.Item("UseClose"))
                    optHighLowPrice.Checked = Not optClosePrice.Checked
                    optUseThreshold.Checked = CBool(.Item("UseThreshold"))
                    optIgnoreThreshold.Checked = Not optUseThreshold.Checked
                    optTestTick.Checked = CBool(.Item("TestTick"))
                    optTestBar.Checked = Not optTestTick.Checked
                    ' Units 1 to 3 (ATR, Percent, Points) are the combo's items 0 to 2.
                    If CInt(.Item("StopUnit")) >= 1 AndAlso CInt(.Item("StopUnit")) <= cmbVirtualUnits.Items.Count Then
                        cmbVirtualUnits.SelectedIndex = CInt(.Item("StopUnit")) - 1
                    End If
                    ' A price-based stop sets its level in prices, not in units.
                    cmbVirtualUnits.Enabled = bEditable AndAlso Not CBool(.Item("PriceBased"))
                End With
            End If
            tdbStopParams.Enabled = bEditable
            ' Restoring defaults is offered only when the shown stop has parameters.
            cmdVirtualDefaults.Enabled = bEditable AndAlso mdvStopParams.Count > 0
            fraAdjustStop.Enabled = bEditable
            fraThresholdStop.Enabled = bEditable
            fraTestStop.Enabled = bEditable
            chkVirtualBrokerStop.Enabled = bEditable
        Finally
            mbInit = bInit
        End Try
    End Sub

    ''' <summary>
    ''' Puts the options shown into the shown virtual's row and, when it is the condition's
    ''' enabled virtual, into the condition's stop.
    ''' </summary>
    Private Sub UpdateStopData()
        Dim nStep As Int32
        Dim nCondition As Int32
        Dim bLocked As Boolean
        Dim oCondition As ITradeCondition

        If mbInit OrElse moTradePlan Is Nothing Then Exit Sub
        GetCurrentSelections(nStep, nCondition, bLocked)
        ' Nothing is written while mbInit is set (the control itself is filling these fields),
        ' with no condition selected, or when no options row is shown.
        If nStep < 0 OrElse nCondition < 0 OrElse mdvStopOptions.Count = 0 Then Exit Sub

        With mdvStopOptions(0)
            If optEntryHighLow.Checked Then
                .Item("EntryCalcOption") = INSStops.enuEntryCalcOptions.enuHighLow
            ElseIf optEntryClose.Checked Then
                .Item("EntryCalcOption") = INSStops.enuEntryCalcOptions.enuClose
            ElseIf optEntryEntry.Checked Then
                .Item("EntryCalcOption") = INSStops.enuEntryCalcOptions.enuEntry
            ElseIf optEntryOpen.Checked Then
                .Item("EntryCalcOption") = INSStops.enuEntryCalcOptions.enuOpen
            End If
            .Item("UseClose") = optClosePrice.Checked
            .Item("UseThreshold") = optUseThreshold.Checked
            .Item("TestTick") = optTestTick.Checked
            ' Inverse of the mapping in ShowVirtualParameters: combo index 0 is stored as unit 1.
            ' With no combo selection, the stored unit is left unchanged.
            If cmbVirtualUnits.SelectedIndex >= 0 Then .Item("StopUnit") = cmbVirtualUnits.SelectedIndex + 1
        End With
        ' The options are saved in this condition's table even if the code below returns early.
        mdtStopOptions.AcceptChanges()

        oCondition = moTradePlan.Steps(nStep).Conditions(nCondition)
        ' The stop itself is updated only when the shown row belongs to the condition's current
        ' stop. Edits to another virtual's row stay in the table, where GetVirtualParameters reads
        ' them if that stop later becomes the condition's stop.
        If oCondition.Stop Is Nothing OrElse StrComp(oCondition.Stop.Name, CStr(mdvStopOptions(0).Item("StopName")), CompareMethod.Text) <> 0 Then Exit Sub

        GetVirtualParameters(oCondition)
        ' Commits the condition and refreshes its grid row summaries.
        ConditionDataChanged(True)
    End Sub

    ''' <summary>
    ''' Sets the condition's stop from this condition's tables: its parameter values, its entry,
    ''' close-price and unit options, and the condition's threshold and test settings.
    ''' </summary>
    Private Sub GetVirtualParameters(ByVal oCondition As ITradeCondition)
        Dim oStop As CStopBase = oCondition.Stop
        Dim oRow As DataRow
        Dim aoRows() As DataRow
        Dim nParam As Int32

        ' A condition without a stop object is left unchanged.
        If oStop Is Nothing Then Exit Sub

        For Each oRow In mdtStopParams.Select("[StopName] = '" & SQLFixup(oStop.Name) & "'")
            nParam = CInt(oRow.Item("Parameter Num"))
            ' Rows numbered beyond the stop's parameter count, and rows with no value, are
            ' skipped, so the stop keeps its own values for them.
            If nParam < oStop.NumParameters AndAlso Not IsDBNull(oRow.Item("Value")) Then oStop.ParameterValue(nParam) = CSng(oRow.Item("Value"))
        Next

        aoRows = mdtStopOptions.Select("[StopName] = '" & SQLFixup(oStop.Name) & "'")
        If aoRows.Length > 0 Then
            oStop.EntryCalcOption = CType(aoRows(0).Item("EntryCalcOption"), INSStops.enuEntryCalcOptions)
            oStop.UseClosePrice = CBool(aoRows(0).Item("UseClose"))
            oStop.Unit = CType(aoRows(0).Item("StopUnit"), enuPriceUnit)
            ' Inverts the flags stored by ShowVirtualData back into the condition's own settings.
            oCondition.StopAlwaysActive = Not CBool(aoRows(0).Item("UseThreshold"))
            oCondition.SimBasedTesting = Not CBool(aoRows(0).Item("TestTick"))
        End If

        ' Called after all the stop's settings are written, so the refresh sees the final values.
        oCondition.RefreshStopInfo()
    End Sub

    ''' <summary>
    ''' Sets the condition's type from what it holds: a virtual, orders, both or neither.
    ''' </summary>
    Private Sub EnsureConditionType(ByVal oCondition As ITradeCondition)
        Dim bVirtual As Boolean
        Dim bOrders As Boolean = oCondition.Orders.Count > 0

        Select Case oCondition.VirtualType
            Case ITradeCondition.enuVirtualType.enuNone
                bVirtual = False
            Case ITradeCondition.enuVirtualType.enuStop
                ' A stop virtual counts if the condition has a stop object or its stop info still
                ' carries a name.
                bVirtual = oCondition.Stop IsNot Nothing OrElse Not String.IsNullOrEmpty(oCondition.StopInfo.sName)
            Case Else
                ' Every other virtual type counts as present without further checks.
                bVirtual = True
        End Select

        If bVirtual AndAlso bOrders Then
            oCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth
        ElseIf bVirtual Then
            oCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual
        ElseIf bOrders Then
            oCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder
        Else
            ' A condition with neither a virtual nor an order becomes undefined.
            oCondition.ConditionType = ITradeCondition.enuConditionType.enuUndefined
        End If
    End Sub

#End Region

#Region " Orders "

    ''' <summary>
    ''' Adds a default order to the selected condition and shows the condition's orders.
    ''' </summary>
    Private Sub AddOrder()
        Dim nStep As Int32
        Dim nCondition As Int32
        Dim bLocked As Boolean
        Dim oCondition As ITradeCondition

        GetCurrentSelections(nStep, nCondition, bLocked)
        ' With no condition selected nothing happens. A locked condition gets a message instead of
        ' an order.
        If nStep < 0 OrElse nCondition < 0 Then Exit Sub
        If bLocked Then
            MsgBox(TL("The current condition cannot be edited due to an order in it being submitted or filled."), MsgBoxStyle.Information, TL("Condition Locked"))
            Exit Sub
        End If

        oCondition = moTradePlan.Steps(nStep).Conditions(nCondition)
        AddOrderToCondition(oCondition, nStep)
        ' The controls are rebuilt so the new order gets its own control, then the condition is
        ' committed with summaries refreshed.
        DisplayOrders(nStep, oCondition, bLocked)
        ConditionDataChanged(True)
    End Sub

    ''' <summary>
    ''' Adds the plan's default order to the condition: a day market order for the whole initial
    ''' quantity on the underlyer's leg, of the class the plan takes, entering in step 0 and
    ''' exiting after it.
    ''' </summary>
    Private Sub AddOrderToCondition(ByVal oCondition As ITradeCondition, ByVal nStep As Int32)
        Dim oOrder As ITradePlanOrder = New CTradePlanOrder()

        ' A negative underlyer leg ID is clamped to 0, e.g. -1 becomes leg 0.
        oOrder.LegID = Math.Max(moTradePlan.UnderlyerLegID(), 0)
        oOrder.OrderClass = mnAllowedClass
        oOrder.OrderType = IOrder.enuOrderType.enuMarket
        oOrder.OrderTIF = IOrder.enuTimeInForce.enuDay
        oOrder.OrderRoute = moOrderSupport.DefaultRoute
        ' The order is sized as 100 percent of the plan's quantity.
        oOrder.QuantityPercent = 100.0!
        SetOrderAction(oOrder, nStep)

        oCondition.Orders.Add(oOrder)
        ' Adding an order can change the condition from undefined or virtual to order or both.
        EnsureConditionType(oCondition)
    End Sub

    ''' <summary>
    ''' Step 0 enters the plan's side (buy long, sell short); later steps leave it (sell, cover).
    ''' </summary>
    Private Sub SetOrderAction(ByVal oOrder As ITradePlanOrder, ByVal nStep As Int32)
        If nStep = 0 Then
            oOrder.OrderAction = If(moTradePlan.LongSide, IOrder.enuOrderAction.enuBuy, IOrder.enuOrderAction.enuSellShort)
        Else
            oOrder.OrderAction = If(moTradePlan.LongSide, IOrder.enuOrderAction.enuSell, IOrder.enuOrderAction.enuCover)
        End If
    End Sub

    ''' <summary>
    ''' One order control for each of the condition's orders, in the order of oCondition.Orders.
    ''' </summary>
    Private Sub DisplayOrders(ByVal nStep As Int32, ByVal oCondition As ITradeCondition, ByVal bLocked As Boolean)
        Dim oOrder As ITradePlanOrder
        Dim ctlNew As ctlOrder

        ' Handlers are detached and controls disposed before the list is emptied, so discarded
        ' controls can no longer call into the editor.
        For Each ctlNew In mlistOrderContols
            RemoveHandler ctlNew.OnOrderChanged, AddressOf ctlOrder_OnOrderChanged
            RemoveHandler ctlNew.OnRemoveOrder, AddressOf ctlOrder_OnRemoveOrder
            ctlNew.Dispose()
        Next
        flpOrders.Controls.Clear()
        mlistOrderContols.Clear()

        For Each oOrder In oCondition.Orders
            ctlNew = New ctlOrder()
            ' Each control is locked when the condition is locked or editing is locked. It gets
            ' the leg labels from the most recent SetupTabs, since AddOrder and order removal call
            ' this without rebuilding them.
            ctlNew.Initialize(moOrderSupport, moDP, moTradePlan.TemplateTarget, moTradePlan.InitialQuantity, mdCurrentClose, mcolOrderLegs, bLocked OrElse mbLockEditing)
            ctlNew.SetValues(nStep, oOrder)
            AddHandler ctlNew.OnOrderChanged, AddressOf ctlOrder_OnOrderChanged
            AddHandler ctlNew.OnRemoveOrder, AddressOf ctlOrder_OnRemoveOrder
            mlistOrderContols.Add(ctlNew)
            flpOrders.Controls.Add(ctlNew)
        Next

        ' With no orders, the notice replaces the empty list.
        ShowHideOrders(mlistOrderContols.Count > 0)
    End Sub

    ''' <summary>
    ''' The orders list, or the notice that there are none.
    ''' </summary>
    Private Sub ShowHideOrders(ByVal bShow As Boolean)
        flpOrders.Visible = bShow
        lblNoOrders.Visible = Not bShow
    End Sub

    ''' <summary>
    ''' Any change made in an order control commits the selected condition and rewrites its grid
    ''' row.
    ''' </summary>
    Private Sub ctlOrder_OnOrderChanged(ByVal oSender As ctlOrder)
        Dim sNativeStack As String = String.Empty
        Try
            ConditionDataChanged(True)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStack, True)
        End Try
    End Sub

    Private Sub ctlOrder_OnRemoveOrder(ByVal oSender As ctlOrder)
        Dim sNativeStack As String = String.Empty
        Dim nStep As Int32
        Dim nCondition As Int32
        Dim bLocked As Boolean
        Dim oCondition As ITradeCondition
        Try
            GetCurrentSelections(nStep, nCondition, bLocked)
            ' Removal is refused for a locked condition or with no condition selected.
            If nStep < 0 OrElse nCondition < 0 OrElse bLocked Then Exit Sub

            oCondition = moTradePlan.Steps(nStep).Conditions(nCondition)
            ' The order is found by the control's Order object, not by position.
            oCondition.Orders.Remove(oSender.Order)
            EnsureConditionType(oCondition)
            ' The controls are rebuilt so the list again matches the condition's Orders, which
            ' UpdateOrder's shared index depends on.
            DisplayOrders(nStep, oCondition, bLocked)
            ConditionDataChanged(True)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStack, True)
        End Try
    End Sub

#End Region

#Region " Script editor "

    ''' <summary>
    ''' The OmniScript editor, in the place the designer keeps for it (lblVBAEditor).
    ''' </summary>
    Private Sub CreateScriptEditor()
        moTextEditorControl = New Editor.TextEditorControl()
        ' The editor takes the label's bounds, anchor and tab position, so it fills the place laid
        ' out for it and resizes the same way.
        moTextEditorControl.Bounds = lblVBAEditor.Bounds
        moTextEditorControl.Anchor = lblVBAEditor.Anchor
        moTextEditorControl.TabIndex = lblVBAEditor.TabIndex
        fraVBAEditor.Controls.Add(moTextEditorControl)
    End Sub

#End Region

End Class
