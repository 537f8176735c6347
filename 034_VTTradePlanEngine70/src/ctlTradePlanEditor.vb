' Implements the event handling of a Windows Forms control for editing a trade plan. The control
' has three grids: a plan view where step header rows (ConditionNumber below zero) alternate with
' their condition rows, a grid of virtual conditions, and a stop-parameters grid. Selecting a plan
' row or changing tabs calls SetupTabs. Edits to the Next column are turned from the 1-based
' numbers on screen into 0-based step indexes before they are committed, and then the plan is
' redisplayed. In the virtuals grid only one row may be enabled at a time, and once the row is
' committed that virtual is written into the selected condition's Stop and VirtualType. The
' handlers share the mbInit re-entry guard, moRenderVirtuals, and rows of mdtTradePlan that are
' looked up by the grid bookmark.
#Region "Imports"

Imports System.ComponentModel

Imports VTBase70
Imports VTUtility70
Imports VTCore70.modCoreUtils
Imports VTBrokerageUI70
Imports VTBrokerageUtility70  'for CDBUtils
Imports VTIndicators70

Imports VTProcess70

Imports VTEditor70
Imports C1.Win.C1TrueDBGrid

#End Region

Partial Public Class ctlTradePlanEditor
	Inherits VTBase70.ctlBase

#Region "Constants"
	''' <summary>
	''' Overrides the base control's TranslateForm. It puts a localized caption on every frame,
	''' label, option and button, and a localized tooltip on the grids and unit combo, using
	''' modLocalize.TL with the English text as the key.
	''' </summary>
	Protected Overloads Overrides Sub TranslateForm()

		fraTradePlanView.Text = modLocalize.TL("Trade Plan View")
		fraVirtuals.Text = modLocalize.TL("Virtual Conditions")
		fraStopParams.Text = modLocalize.TL("Stop Parameters")
		fraAdjustEntryStop.Text = modLocalize.TL("Adjust entry stop level based on:")
		lblPriorBar.Text = modLocalize.TL("Prior Bar:")
		lblCurrentBar.Text = modLocalize.TL("Current Bar:")
		fraAdjustStop.Text = modLocalize.TL("Adjust stop after entry  based on:")
		optHighLowPrice.Text = modLocalize.TL("High\Low Prices")
		optClosePrice.Text = modLocalize.TL("Close Prices")
		optEntryHighLow.Text = modLocalize.TL("High\Low Price")
		optEntryClose.Text = modLocalize.TL("Close Price")
		optEntryEntry.Text = modLocalize.TL("Entry Price")
		optEntryOpen.Text = modLocalize.TL("Open Price")
		fraThresholdStop.Text = modLocalize.TL("Threshold setting:")
		optUseThreshold.Text = modLocalize.TL("Use Threshold")
		optIgnoreThreshold.Text = modLocalize.TL("Ignore Threshold")
		fraTestStop.Text = modLocalize.TL("Test stop against:")
		optTestBar.Text = modLocalize.TL("Entire Bar")
		optTestTick.Text = modLocalize.TL("Last Price")
		lblVirtualUnits.Text = modLocalize.TL("Units:")
		chkVirtualBrokerStop.Text = modLocalize.TL("Use enabled stop as a broker stop.")
		cmdOrderAdd.Text = modLocalize.TL("Add Order")
		lblNoOrders.Text = modLocalize.TL("There are no orders to display for the current selection.")

		ttMain.SetToolTip(tdbTPView, modLocalize.TL("Trade Plan display of steps and their conditions."))
		ttMain.SetToolTip(tdbVirtuals, modLocalize.TL("All available virtual conditions to add to trade plan."))
		ttMain.SetToolTip(tdbStopParams, modLocalize.TL("Parameters for the selected virtual condition above."))
		ttMain.SetToolTip(optHighLowPrice, modLocalize.TL("Use high\low prices to adjust stop level."))
		ttMain.SetToolTip(optClosePrice, modLocalize.TL("Use close prices to adjust stop level."))
		ttMain.SetToolTip(cmbVirtualUnits, modLocalize.TL("Available units that level can be calculated from."))
	End Sub
#End Region

#Region "Private constants"
	''' <summary>
	''' DataField of the plan view's orders column. FetchCellStyle compares it case-insensitively to
	''' decide which cell turns INVALIDCOLOR when validation reports an order error.
	''' </summary>
	Private Const STR_ORDERSSUMMARY As String = "ORDERSSUMMARY"
	''' <summary>
	''' The notice on virtual conditions under the program's folder, opened by the "More Info.." link.
	''' </summary>
	Private Const VIRTUAL_NOTICE_FILE As String = "\Help\VirtualConditions.htm"

	''' <summary>
	''' Back colours of the plan view's rows: locked (orders submitted or step passed), step
	''' headers, and cells that fail validation; locked also greys the disabled grids.
	''' </summary>
	Private Shared ReadOnly LOCKED_COLOR As Color = Color.LightGray
	Private Shared ReadOnly STEPCOLOR As Color = Color.LightSteelBlue
	Private Shared ReadOnly INVALIDCOLOR As Color = Color.LightCoral

	''' <summary>
	''' True once the grids' column widths and the panel height have been loaded.
	''' </summary>
	Private mbSizeInfoSet As Boolean
	''' <summary>
	''' The locked condition whose virtuals are shown for reading only; Nothing while they can be
	''' edited.
	''' </summary>
	Private moRenderVirtuals As ITradeCondition

#End Region

	''' <summary>
	''' On the first time the control becomes visible, loads the saved column widths of the three
	''' grids and the bottom panel height from the brokerage INI table. Each grid's integer array is
	''' passed to CGrid.LoadGrid alongside it, and mbSizeInfoSet stops the load from running again.
	''' </summary>
	Private Sub ctlTradePlanEditor_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged

		Dim sBugInfo As String = String.Empty

		Try
			Dim insColumnPosts As Integer() = {31, 136, 419, 29, 0, 0, 0, 0, 0}
			Dim insColumnPostsCondition As Integer() = {50, 162, 34}
			Dim iColumnWidthsStopParams As Integer() = {140, 70}
			Dim iColumnWidths As Integer() = {45, 70, 48, 386, 24}
			Dim oIni As CIni

			If Me.Visible() Then
				If Not mbSizeInfoSet Then
					oIni = New CIni(CDBUtils.BrokerageDBPath, _
								  CDBUtils.INITableName)
					Call CGrid.LoadGrid(oIni, tdbTPView, insColumnPosts)
					Call CGrid.LoadGrid(oIni, tdbVirtuals, insColumnPostsCondition)
					Call CGrid.LoadGrid(oIni, tdbStopParams, iColumnWidthsStopParams)

					' The current designer height goes in as the last argument of LoadData, and
					' the returned value becomes the panel height.
					pnlBottom.Height = oIni.LoadData(INI_SECTION_EDITOR, INI_ITEM_PANEL_HEIGHT, pnlBottom.Height)

					' Any throw before the flag is set leaves mbSizeInfoSet False, so the whole
					' load runs again the next time the control becomes visible.
					oIni.Dispose()
					oIni = Nothing

					mbSizeInfoSet = True
				End If
			End If

		Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sBugInfo)
			VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sBugInfo, True)
		End Try

	End Sub


	''' <summary>
	''' A tab change rebuilds the tab contents in the same way as a new selection in the plan grid.
	''' </summary>
	Private Sub tabCondition_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabCondition.SelectedIndexChanged

		Dim sBugInfo As String = String.Empty

		Try
			SetupTabs()

		Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sBugInfo)
			VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sBugInfo, True)
		End Try

	End Sub

	''' <summary>
	''' Stretches the first control in the orders panel to the panel's width. With no horizontal
	''' scrollbar, the vertical scrollbar width is added: a display width of 400 and a scrollbar
	''' width of 17 give 417.
	''' </summary>
	Private Sub flpOrders_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles flpOrders.Layout

		Dim sBugInfo As String = String.Empty

		Try
			If flpOrders.Controls.Count > 0 Then
				If flpOrders.HorizontalScroll.Visible Then
					flpOrders.Controls.Item(0).Width = flpOrders.DisplayRectangle.Width
				Else
					flpOrders.Controls.Item(0).Width = flpOrders.DisplayRectangle.Width + SystemInformation.VerticalScrollBarWidth
				End If
			End If

		Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sBugInfo)
			VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sBugInfo, True)
		End Try
	End Sub

	''' <summary>
	''' Keeps the condition tabs in step with the plan row the user has selected.
	''' </summary>
	Private Sub moGridTradePlan_SelectionChanged() Handles moGridTradePlan.SelectionChanged

		Dim sBugInfo As String = String.Empty

		Try
			SetupTabs()

		Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sBugInfo)
			VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sBugInfo, True)
		End Try

	End Sub

#Region "TRADE PLAN GRID EVENT HANDLERS"
	''' <summary>
	''' Formats the Step and Next texts. A header row shows its 0-based StepNumber plus one, so step
	''' 2 reads "3". A condition row shows Next plus one, or "End" when Next is 0 or less. Next 3
	''' therefore reads "4", and index 0 can never be shown as a target.
	''' </summary>
	Private Sub tdbTPView_FormatText(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.FormatTextEventArgs) Handles tdbTPView.FormatText

		Dim sBugInfo As String = String.Empty

		Dim iStep As Integer
		Dim iCondition As Integer
		Dim iNext As Integer
		'this proc formats the text values for all the cells in the grid
		'when the text is to be refreshed.

		Try
			' A negative row has no data row to read the step and condition numbers from.
			If e.Row < 0 Then Exit Sub

			iStep = CInt(tdbTPView.Columns("StepNumber").CellValue(e.Row))
			iCondition = CInt(tdbTPView.Columns("ConditionNumber").CellValue(e.Row))

			If iCondition >= 0 Then
				' Next is read only on condition rows, because header rows show it blank.
				iNext = CInt(tdbTPView.Columns("Next").CellValue(e.Row))
			End If

			Select Case e.Column.DataField.ToUpper()
				Case "STEP"
					If iCondition >= 0 Then
						e.Value = ""
					Else
						e.Value = (iStep + 1).ToString()
					End If
				Case "NEXT"
					If iCondition < 0 Then
						e.Value = ""
					Else
						If iNext > 0 Then
							e.Value = (iNext + 1).ToString()
						Else
							e.Value = modLocalize.TL("End")
						End If
					End If
			End Select

		Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sBugInfo)
			VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sBugInfo, True)
		End Try

	End Sub


	''' <summary>
	''' The locked colour is checked first and ends the handler, so a locked step header stays grey
	''' instead of taking STEPCOLOR.
	''' </summary>
	Private Sub tdbTPView_FetchRowStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs) Handles tdbTPView.FetchRowStyle

		Dim sBugInfo As String = String.Empty

		Try
			If CBool(tdbTPView.Columns("Locked").CellValue(e.Row)) Then
				e.CellStyle.BackColor = LOCKED_COLOR
				Exit Sub
			End If

			If CInt(tdbTPView.Columns("ConditionNumber").CellValue(e.Row)) < 0 Then
				e.CellStyle.BackColor = STEPCOLOR
			End If

		Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sBugInfo)
			VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sBugInfo, True)
		End Try

	End Sub
	''' <summary>
	''' Calls ValidateCondition for each condition-row cell that is fetched. Only the orders column
	''' turns red, on enuOrderError, and only the Next column turns red, on enuNextStepError. A
	''' next-step error therefore colours Next and leaves the orders cell alone.
	''' </summary>
	Private Sub tdbTPView_FetchCellStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs) Handles tdbTPView.FetchCellStyle

		Dim sBugInfo As String = String.Empty

		Dim iStep As Integer
		Dim iCondition As Integer
		Dim bIsOrderColumn As Boolean
		Dim bIsNextColumn As Boolean
		Dim eValidError As ITradePlan.enuValidationError

		Try
			iStep = CInt(tdbTPView.Columns("StepNumber").CellValue(e.Row))
			iCondition = CInt(tdbTPView.Columns("ConditionNumber").CellValue(e.Row))
			bIsOrderColumn = (StrComp(e.Column.DataColumn.DataField, STR_ORDERSSUMMARY, CompareMethod.Text) = 0)
			bIsNextColumn = (StrComp(e.Column.DataColumn.DataField, "NEXT", CompareMethod.Text) = 0)

			If iCondition >= 0 Then
				' eValidError is read after the call as the result of the validation; the message
				' argument is an empty string.
				moTradePlan.ValidateCondition(moTradePlan.SymbolType, iStep, iCondition, moOrderSupport, eValidError, "")
				If (bIsOrderColumn And eValidError = ITradePlan.enuValidationError.enuOrderError) Or (bIsNextColumn And eValidError = ITradePlan.enuValidationError.enuNextStepError) Then
					e.CellStyle.BackColor = INVALIDCOLOR
				End If
			End If

		Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sBugInfo)
			VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sBugInfo, True)
		End Try

	End Sub

	''' <summary>
	''' On a right click, decides which context-menu items to show from the selection. Delete Step
	''' appears only on a step header row (condition -1). Remove Condition appears only on a
	''' condition row with no submitted orders. Neither appears when the third flag from
	''' GetCurrentSelections is set. The menu itself opens only when that flag is clear and
	''' mdelAddParam is Nothing.
	''' </summary>
	Private Sub tdbTPView_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tdbTPView.MouseUp

		Dim sBugInfo As String = String.Empty

		Dim iStep As Integer
		Dim iCondition As Integer
		Dim bPriorBarLocked As Boolean

		Try
			If e.Button = Windows.Forms.MouseButtons.Right Then
				'get the selected row from the grid
				'determine where the user clicked on the grid, 
				'and determine contextmenu items to show
				Call GetCurrentSelections(iStep, iCondition, bPriorBarLocked)
				mnuDeleteStep.Visible = ((iStep > -1) AndAlso (iCondition = -1) AndAlso (Not bPriorBarLocked))
				If iStep >= 0 And iCondition >= 0 Then
					mnuRemoveCondition.Visible = (Not bPriorBarLocked) AndAlso (moTradePlan.Steps(iStep).Conditions(iCondition).SubmittedOrders.Count <= 0)
				Else
					mnuRemoveCondition.Visible = False
				End If
				If Not bPriorBarLocked AndAlso mdelAddParam Is Nothing Then
					mnuTradePlan.Show(tdbTPView, New Point(e.X, e.Y))
				End If
			End If

		Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sBugInfo)
			VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sBugInfo, True)
		End Try

	End Sub

	''' <summary>
	''' The row comes from mdtTradePlan by using the grid Bookmark as the table row index, so the
	''' grid and the table must keep the same row order.
	''' </summary>
	Private Sub tdbTPView_BeforeColUpdate(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles tdbTPView.BeforeColUpdate

		Dim sBugInfo As String = String.Empty

		Try
			Dim iStep As Integer
			Dim iCondition As Integer
			Dim bLocked As Boolean

			iStep = mdtTradePlan.Rows(tdbTPView.Bookmark).Item("StepNumber")
			iCondition = mdtTradePlan.Rows(tdbTPView.Bookmark).Item("ConditionNumber")
			bLocked = mdtTradePlan.Rows(tdbTPView.Bookmark).Item("Locked")

			'if the column being changed is "Next", then decrement by
			'1 to account for the index being different from what is displayed
			'in the grid.
			If iCondition >= 0 Then
				' Next edits are stored 0-based. Text that isn't a number, and any value of 1 or
				' less, becomes 0 (End); anything else is reduced by one. Typing 3 stores 2, which
				' FormatText shows as 3 again, while typing 1 stores 0 and shows "End".
				If StrComp(e.Column.DataColumn.DataField, "NEXT", CompareMethod.Text) = 0 Then
					' A locked condition row refuses the Next edit with a message and cancels it,
					' leaving the old value.
					If bLocked Then
						MsgBox(modLocalize.TL("This condition cannot be edited due to an order being submitted for it."), _
							   MsgBoxStyle.Information, modLocalize.TL("Condition Locked"))
						e.Cancel = True
						Exit Sub
					End If
					If Not IsNumeric(e.Column.DataColumn.Value) Then
						e.Column.DataColumn.Value = 0
					ElseIf CInt(e.Column.DataColumn.Value) <= 1 Then
						'this handles the (End)
						e.Column.DataColumn.Value = 0
					Else
						e.Column.DataColumn.Value = CInt(e.Column.DataColumn.Value) - 1
					End If
					Exit Sub
				End If
			Else
				' On a step header row, whatever was typed into any column is replaced with 0
				' before it is committed.
				e.Column.DataColumn.Value = 0
			End If

		Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sBugInfo)
			VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sBugInfo, True)
		End Try
	End Sub

	''' <summary>
	''' After a plan-view cell is committed, NextStepUpdated is called for the edited step and
	''' condition. The plan is then rebuilt at the current selection. The Bookmark guard skips this
	''' when no row is current.
	''' </summary>
	Private Sub tdbTPView_AfterColUpdate(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbTPView.AfterColUpdate

		Dim sBugInfo As String = String.Empty

		Dim bPriorBarLocked As Boolean

		Try
			If tdbTPView.Bookmark >= 0 Then
				Dim iStep As Integer
				Dim iCondition As Integer

				iStep = mdtTradePlan.Rows(tdbTPView.Bookmark).Item("StepNumber")
				iCondition = mdtTradePlan.Rows(tdbTPView.Bookmark).Item("ConditionNumber")

				'then we should default the next fields of the proper conditions
				NextStepUpdated(iStep, iCondition, True)

				'make sure the user is viewing the condition
				Call GetCurrentSelections(iStep, iCondition, bPriorBarLocked)
				' Redisplays the plan at the step and condition just read, so the user stays on
				' the row they edited.
				Call DisplayTradePlan(moTradePlan, moOrderSupport.DefaultRoute, iStep, iCondition)
			End If

		Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sBugInfo)
			VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sBugInfo, True)
		End Try

	End Sub
#End Region

#Region "VIRTUALS GRID EVENT HANDLERS"
	''' <summary>
	''' Opens the virtual-conditions help page, found under the application path, through
	''' CUtility.ShellExecute.
	''' </summary>
	Private Sub lblLinkVirtualsInfo_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblLinkVirtualsInfo.LinkClicked

		Dim sBugInfo As String = String.Empty

		Try
			Dim sNoticeFile As String
			sNoticeFile = modAppUtils.AppPath & VIRTUAL_NOTICE_FILE
			CUtility.ShellExecute(0, Nothing, sNoticeFile, Nothing, Nothing, 1)

		Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sBugInfo)
			VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sBugInfo, True)
		End Try

	End Sub

	''' <summary>
	''' A disabled virtuals grid is painted LOCKED_COLOR and an enabled one white, so a locked
	''' condition reads as not editable.
	''' </summary>
	Private Sub tdbVirtuals_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tdbVirtuals.EnabledChanged

		Dim sBugInfo As String = String.Empty

		Try
			If tdbVirtuals.Enabled Then
				tdbVirtuals.Splits(0).Style.BackColor = Color.White
			Else
				tdbVirtuals.Splits(0).Style.BackColor = LOCKED_COLOR
			End If

		Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sBugInfo)
			VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sBugInfo, True)
		End Try
	End Sub

	''' <summary>
	''' Applies the same colour swap to the stop-parameters grid when its Enabled state changes.
	''' </summary>
	Private Sub tdbStopParams_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tdbStopParams.EnabledChanged

		Dim sBugInfo As String = String.Empty

		Try
			If tdbStopParams.Enabled Then
				tdbStopParams.Splits(0).Style.BackColor = Color.White
			Else
				tdbStopParams.Splits(0).Style.BackColor = LOCKED_COLOR
			End If

		Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sBugInfo)
			VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sBugInfo, True)
		End Try

	End Sub
	''' <summary>
	''' Fills the stop-parameters grid for the virtual row just selected. If that virtual is the one
	''' enabled, ShowVirtualData shows the condition's current settings; otherwise
	''' ShowVirtualParameters shows the parameters for the named virtual.
	''' </summary>
	Private Sub moGridVirtuals_SelectionChanged() Handles moGridVirtuals.SelectionChanged

		Dim sBugInfo As String = String.Empty

		Dim bIsEnabled As Boolean
		Dim bUserRequested As Boolean
		Dim iStep As Integer
		Dim iCondition As Integer
		Dim iRow As Integer
		Dim loCondition As ITradeCondition
		Dim sVirtualName As String

		Try
			' mbInit doubles as a re-entry guard. If it is already set, the event is ignored and
			' the flag is left as it was.
			If mbInit Then Exit Sub
			mbInit = True

			Try

				If tdbVirtuals.SelectedRows.Count > 0 Then
					'get the condition object for the selected step and condition.
					'then get the current setting for the current virtual.  If 
					'the current virtual is the one enabled, then populate with
					'its current settings.  If not, then provide defaults.
					Call GetCurrentSelections(iStep, iCondition, bUserRequested)
					If iStep < 0 Or iCondition < 0 Then
						' Leaving here still runs the Finally block, so mbInit is reset even when
						' there is no condition selected.
						Exit Sub
					End If

					iRow = tdbVirtuals.SelectedRows(0)

					' Checks that the selected grid row exists in mdvVirtuals before reading it.
					If iRow >= 0 And mdvVirtuals.Count > iRow Then
						loCondition = moTradePlan.Steps(iStep).Conditions(iCondition)
						bIsEnabled = mdvVirtuals.Item(iRow)("Enabled")
						sVirtualName = mdvVirtuals.Item(iRow)("Condition")

						'fill the stop parameters grid
						If bIsEnabled = True Then
							ShowVirtualData(loCondition, iStep, bUserRequested)
						Else
							ShowVirtualParameters(loCondition, sVirtualName)
						End If
					End If


				End If

			Finally
				mbInit = False
			End Try

		Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sBugInfo)
			VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sBugInfo, True)
		End Try

	End Sub

	''' <summary>
	''' While a locked condition's virtuals are shown (moRenderVirtuals set), every edit is
	''' cancelled. Otherwise, an edit to Enabled first clears every enabled row, so after the new
	''' value is applied at most one row is enabled. Ticking a second virtual unticks the first.
	''' Unticking the only enabled row leaves none enabled.
	''' </summary>
	Private Sub tdbVirtuals_BeforeColUpdate(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles tdbVirtuals.BeforeColUpdate

		Dim sBugInfo As String = String.Empty

		Dim dvEnumerate As System.Data.DataView
		Dim drvEnumerate As System.Data.DataRowView

		Try
			If moRenderVirtuals Is Nothing Then
				If StrComp("ENABLED", e.Column.DataColumn.DataField, CompareMethod.Text) = 0 Then


					dvEnumerate = New DataView(mdtVirtuals)
					dvEnumerate.RowFilter = "[Enabled] = True"
					If dvEnumerate.Count > 0 Then
						For Each drvEnumerate In dvEnumerate
							drvEnumerate.Item("Enabled") = False
						Next drvEnumerate
					End If


				End If

			Else
				e.Cancel = True
			End If

		Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sBugInfo)
			VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sBugInfo, True)
		End Try
	End Sub

	''' <summary>
	''' Commits the row as soon as Enabled or Show changes, instead of waiting for the user to leave
	''' the row.
	''' </summary>
	Private Sub tdbVirtuals_AfterColUpdate(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbVirtuals.AfterColUpdate

		Dim sBugInfo As String = String.Empty

		Try
			If (StrComp("ENABLED", e.Column.DataColumn.DataField, CompareMethod.Text) = 0) Or (StrComp("SHOW", e.Column.DataColumn.DataField, CompareMethod.Text) = 0) Then
				tdbVirtuals.UpdateData()
			End If

		Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sBugInfo)
			VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sBugInfo, True)
		End Try
	End Sub

	''' <summary>
	''' Writes the enabled virtual into the selected plan condition. "No Condition", or no enabled
	''' row, clears Stop and sets VirtualType to -1. "OmniScript" clears Stop and sets enuVBA. Any
	''' other name raises OnCreateStop with the condition's Stop and the name, calls
	''' GetVirtualParameters on the condition, and sets enuStop. ConditionDataChanged(True) is
	''' called at the end.
	''' </summary>
	Private Sub tdbVirtuals_AfterUpdate(ByVal sender As Object, ByVal e As System.EventArgs) Handles tdbVirtuals.AfterUpdate

		Dim sBugInfo As String = String.Empty

		Dim dvEnumerate As System.Data.DataView
		Dim bUserRequested As Boolean
		Dim iStep As Integer
		Dim iCondition As Integer
		Dim loCondition As ITradeCondition
		Dim sVirtualName As String

		Try
			dvEnumerate = New DataView(mdtVirtuals)

			Call GetCurrentSelections(iStep, iCondition, bUserRequested)
			' With no condition row selected there is nothing to write the virtual into, so the
			' handler returns.
			If iStep < 0 Or iCondition < 0 Then
				Exit Sub
			End If

			loCondition = moTradePlan.Steps(iStep).Conditions(iCondition)


			dvEnumerate.RowFilter = "[Enabled] = True"
			If dvEnumerate.Count > 0 Then

				' Only the first enabled row is used; BeforeColUpdate keeps at most one enabled.
				sVirtualName = dvEnumerate.Item(0)("Condition")
				' Names are compared case-insensitively, so "no condition" is matched as well.
				If StrComp(sVirtualName, "No Condition", CompareMethod.Text) = 0 Then
					loCondition.Stop = Nothing
					loCondition.VirtualType = -1
				ElseIf StrComp(sVirtualName, "OmniScript", CompareMethod.Text) = 0 Then
					loCondition.Stop = Nothing
					loCondition.VirtualType = ITradeCondition.enuVirtualType.enuVBA
				Else
					RaiseEvent OnCreateStop(loCondition.Stop, sVirtualName)
					Call GetVirtualParameters(loCondition)
					loCondition.VirtualType = ITradeCondition.enuVirtualType.enuStop
				End If
			Else
				loCondition.Stop = Nothing
				loCondition.VirtualType = -1
			End If

			dvEnumerate.Dispose()

			Call ConditionDataChanged(True)

		Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sBugInfo)
			VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sBugInfo, True)
		End Try

	End Sub
#End Region

End Class
