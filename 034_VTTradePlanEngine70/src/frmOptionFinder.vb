' Lets the user search option trade-plan templates for positions that fit the price targets of a
' chart graph, rank what it finds and send the chosen position off as a trade plan. Initialize has
' to run before the form is shown, because it builds the plan, position and price tables and their
' grids, loads the settings and templates, and creates or adopts the target graph that Load and
' later calls depend on. RunFinder runs COptionFinder over the templates marked Test and fills
' mlistResults. Each result becomes one row in the positions table, and RankResults copies the
' best row of each template up into the plans table. Selection then flows from plan grid to
' position grid to the profit curve, price grid and chart. Trade clones the template's plan, fills
' in the option legs, raises OnTrade and closes, and closing saves the UI state and raises
' OnSessionClosed.
Imports C1.Win.C1TrueDBGrid
Imports VTBase70.modLocalize
Imports VTBase70.modOTError
Imports VTBrokerageUtility70
Imports VTBrokerageUtility70.CDBUtils
Imports VTBrokerageUtility70.CFormUtils
Imports VTBrokerageUtility70.COrderUtils
Imports VTUtility70
Imports VTUtility70.CGrid
Imports VTProcess70.CDataServer
Imports VTProcess70.CRTData
Imports VTUtility70.CTradeStats
Imports VTUtility70.modDBUtils
Imports VTUtility70.modOptionsUtils
Imports VTUtility70.modUtility
Imports VTUtility70.modUtilityMain
Imports VTBase70.modMain
Imports VTProcess70.modMain

Friend Class frmOptionFinder

    ''' <summary>
    ''' Keys for the INI section holding this form's UI state. Each template's Test flag is stored
    ''' under ShowToTestOnly followed by the template name, and the same key on its own holds the
    ''' Show Selected checkbox.
    ''' </summary>
    Private Const INI_SECTION_UI As String = "OptionFinderUI"
    Private Const INI_ITEM_TEST As String = "Test_"
    Private Const INI_ITEM_RANKBY As String = "RankBy"
    Private Const INI_ITEM_SHOW_TEST As String = "ShowToTestOnly"
    Private Const INI_ITEM_AUTO_SELECT As String = "AutoSelect"
    Private Const INI_ITEM_DIRECTION As String = "Direction"

    ''' <summary>
    ''' Raised only by cmdTrade_Click, just before the form closes. It passes the plan from GetPlan
    ''' (bCopyLong is always False there), the form's data provider, the selected result's profit
    ''' level and the loss level worked out by GetProfitLossStats.
    ''' </summary>
    Friend Event OnTrade(ByVal oTradePlan As VTBase70.ITradePlan, ByVal oDP As VTBase70.CNSDPBase, ByVal bCopyLong As Boolean, ByVal fProfitLevel As Single, ByVal fLossLevel As Single)
    ''' <summary>
    ''' Raised as the last step of FormClosing, after the UI settings and form position are saved
    ''' and the owner window is shown again.
    ''' </summary>
    Friend Event OnSessionClosed()

    ''' <summary>
    ''' Grid helpers whose SelectionChanged events drive the chain: a plan selection filters the
    ''' positions, and a position selection redraws the profit curve, the price grid and the chart.
    ''' </summary>
    Private WithEvents moGridPlans As CGrid
    Private WithEvents moGridPositions As CGrid
    ''' <summary>
    ''' One row per options template, holding its Test flag and the figures of its best result.
    ''' tdbPlans is bound to mdvPlans, so the indexes in tdbPlans.SelectedRows are positions in this
    ''' view, under its current Sort and RowFilter.
    ''' </summary>
    Private mdtPlans As DataTable
    ''' <summary>
    ''' One row per finder result. ResultsIndex holds the result's index in mlistResults, which is
    ''' how GetSelectedResult and UpdatePositions link a row back to its result.
    ''' </summary>
    Private mdtPositions As DataTable
    Private mdvPlans As DataView
    Private mdvPositions As DataView
    ''' <summary>
    ''' Per-leg quotes and greeks plus a net row. It is cleared and refilled by every DisplayPrices
    ''' call and bound directly to tdbPrices, without a view.
    ''' </summary>
    Private mdtPrices As DataTable
    ''' <summary>
    ''' Header-click sort helpers for the two result grids. UpdateSorts and the HeadClick handlers
    ''' keep them in step with the views' Sort strings, and FormClosing disposes them.
    ''' </summary>
    Private moPlansSort As CCustomSort
    Private moPositionsSort As CCustomSort
    Private moTradePlanManager As VTBase70.ITradePlanManager
    Private moOTUtility As VTBase70.IOTUtility
    Private mlistTemplates As List(Of VTBase70.ITradePlanTemplate)
    Private moGraph As VTBase70.IOTGraph
    ''' <summary>
    ''' Data for the charted symbol. It supplies the symbol identity, the bars (the last record from
    ''' GetLastRec), the daily data through GetDP and the option chains.
    ''' </summary>
    Private moDP As VTBase70.COTDPBase
    ''' <summary>
    ''' Quantity handed to COptionFinder.Find and written into the traded plan. Initialize raises it
    ''' to at least 100.
    ''' </summary>
    Private mfInitialQuantity As Single
    ''' <summary>
    ''' These two flags are only stored and returned through the UpdatingGraph and UpdatingLossLevel
    ''' properties. Nothing else in this form reads them.
    ''' </summary>
    Private mbUpdatingGraph As Boolean
    Private mbUpdatingLossLevel As Boolean
    ''' <summary>
    ''' Finder settings, loaded in Initialize. Whenever Dirty is set, handlers save them before
    ''' rerunning the finder, and RunFinder and RecalcRisk also save them first.
    ''' </summary>
    Private moSettings As COptionFinderSettings
    ''' <summary>
    ''' The last slider value.
    ''' </summary>
    Private mfIVMultiplier As Single
    ''' <summary>
    ''' Results of the last COptionFinder.Find. The ResultsIndex column points into this list, and
    ''' RecalcRisk passes the list on and then copies its risk figures back into the grid rows.
    ''' </summary>
    Private mlistResults As List(Of COptionFinderResult)

    ''' <summary>
    ''' When the form has no owner it is parented to the active chart window, which needs
    ''' moOTUtility from Initialize. The saved position is restored next. If there is an owner, the
    ''' owner is hidden while this form shows in the taskbar, and FormClosing makes the owner
    ''' visible again.
    ''' </summary>
    Private Sub frmOptionFinder_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim sPath As String = String.Empty
        Try
            Dim oIni As CIni = New CIni(BrokerageDBPath, INITableName)

            If Me.Owner Is Nothing Then
                CFormUtils.SetParentWindow(Me.moOTUtility.ActiveChartHandle, Me.Handle.ToInt32)
            End If

            oIni.RestoreFormPosition(Me, Me.Location, Me.Size)
            oIni.Dispose()

            If Not Me.Owner Is Nothing Then
                Me.Owner.Visible = False
            End If
            Me.ShowInTaskbar = True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, _
                Err.Number, _
                Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPath, _
                True)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the Test flags, checkbox states, rank choice and grid layouts before the form
    ''' position. It then restores the owner, disposes the sort helpers and raises OnSessionClosed
    ''' last, so listeners see the form after its state is stored.
    ''' </summary>
    Private Sub frmOptionFinder_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim sPath As String = String.Empty
        Try
            Dim oIni As CIni = New CIni(BrokerageDBPath, INITableName)
            SaveUISettings(oIni)
            oIni.SaveFormPosition(Me)
            oIni.Dispose()

            If Not Me.Owner Is Nothing Then
                Me.Owner.Visible = True
            End If

            If Not moPlansSort Is Nothing Then
                moPlansSort.Dispose()
            End If

            If Not moPositionsSort Is Nothing Then
                moPositionsSort.Dispose()
            End If

            RaiseEvent OnSessionClosed()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, _
                Err.Number, _
                Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPath, _
                True)
        End Try
    End Sub

    Private Sub chkPlansShow_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPlansShow.CheckedChanged
        Dim sPath As String = String.Empty
        Try
            ' When checked, the button offers the opposite mode ("Show All"), and the view keeps
            ' only rows whose Test flag is True.
            Me.chkPlansShow.Text = TIIf(Me.chkPlansShow.Checked, TL("Show All"), TL("Show Selected"))
            Me.mdvPlans.RowFilter = TIIf(Me.chkPlansShow.Checked, "[Test] = 'True'", "")

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, _
                Err.Number, _
                Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPath, _
                True)
        End Try
    End Sub

    ''' <summary>
    ''' Reranking resorts the plan view, which moves the selected template to a new view index. So
    ''' with Auto Select off, the template name is read first and then found again by name. With
    ''' Auto Select on, the top row (the best template under the new ranking) is selected instead.
    ''' </summary>
    Private Sub cmbRankBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbRankBy.SelectedIndexChanged
        Dim sPath As String = String.Empty
        Try
            Dim sTemplate As String

            If Me.chkAutoSelect.Checked = False Then
                sTemplate = Me.GetSelectedTemplate
            End If

            Me.RankResults()

            If Me.chkAutoSelect.Checked = False Then
                Me.SelectTemplate(sTemplate, True)
            Else
                Me.tdbPlans.SelectedRows.Clear()
                moGridPlans.SelectRow(0)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, _
                Err.Number, _
                Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPath, _
                True)
        End Try
    End Sub

    Private Sub chkApplyFilters_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkApplyFilters.CheckedChanged
        Dim sPath As String = String.Empty
        Try
            ' The finder is saved and rerun only when assigning the checkbox value made the
            ' settings Dirty.
            moSettings.ApplyFilters = Me.chkApplyFilters.Checked
            If moSettings.Dirty Then
                moSettings.Save()
                Me.RunFinder()
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, _
                Err.Number, _
                Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPath, _
                True)
        End Try
    End Sub

    ''' <summary>
    ''' Shared by both result grids. Margin gets the culture's currency symbol in front (1500
    ''' becomes "$1500" under a US culture), and every other column that raises FormatText gets the
    ''' percent symbol after it, for example 12.5 becomes "12.5%".
    ''' </summary>
    Private Sub Grids_FormatText(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.FormatTextEventArgs) Handles tdbPositions.FormatText, tdbPlans.FormatText
        Dim sPath As String = String.Empty
        Try
            Select Case StrComp(e.Column.DataField, "Margin", CompareMethod.Text) = 0
                Case True
                    e.Value = Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol & e.Value

                Case False
                    e.Value = e.Value & Globalization.CultureInfo.CurrentCulture.NumberFormat.PercentSymbol

            End Select

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, _
                Err.Number, _
                Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPath, _
                True)
        End Try
    End Sub

    ''' <summary>
    ''' Commits the edited cell to the bound view at once, so values such as Test are already in
    ''' mdtPlans when RunFinder or the Show Selected filter reads them.
    ''' </summary>
    Private Sub tdbPlans_AfterColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbPlans.AfterColUpdate
        Dim sPath As String = String.Empty
        Try
            Me.tdbPlans.UpdateData()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, _
                Err.Number, _
                Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPath, _
                True)
        End Try
    End Sub

    Private Sub tdbPlans_HeadClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbPlans.HeadClick
        Dim sPath As String = String.Empty
        Try
            Dim nSelRow As Integer
            Dim sTemplate As String = GetSelectedTemplate()

            ' GetSort returns the new sort string for the clicked column. SetSort is then given
            ' every display column along with that string, so the helper's state matches
            ' mdvPlans.Sort.
            Me.mdvPlans.Sort = moPlansSort.GetSort(tdbPlans.Splits(0).DisplayColumns(e.ColIndex))
            moPlansSort.SetSort(tdbPlans.Splits(0).DisplayColumns, Me.mdvPlans.Sort)

            ' SelectedRows holds view positions, so the template selected before the resort is
            ' reselected at its new position, once the old one has been checked against the view
            ' count.
            If Me.tdbPlans.SelectedRows.Count > 0 Then
                nSelRow = Me.tdbPlans.SelectedRows.Item(0)
            Else
                nSelRow = -1
            End If

            Me.tdbPlans.SelectedRows.Clear()

            If ((nSelRow >= 0) AndAlso (nSelRow < Me.mdvPlans.Count)) Then
                Call SelectTemplate(sTemplate, False)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, _
                Err.Number, _
                Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPath, _
                True)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the plans grid, this one reselects the same view index rather than the same result.
    ''' After a resort, the highlighted row is whatever result now sits at that index.
    ''' </summary>
    Private Sub tdbPositions_HeadClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbPositions.HeadClick
        Dim sPath As String = String.Empty
        Try
            Dim nSelRow As Integer

            Me.mdvPositions.Sort = moPositionsSort.GetSort(tdbPositions.Splits(0).DisplayColumns(e.ColIndex))
            moPositionsSort.SetSort(tdbPositions.Splits(0).DisplayColumns, Me.mdvPositions.Sort)

            If Me.tdbPositions.SelectedRows.Count > 0 Then
                nSelRow = Me.tdbPositions.SelectedRows.Item(0)
            Else
                nSelRow = -1
            End If

            Me.tdbPositions.SelectedRows.Clear()

            If ((nSelRow >= 0) AndAlso (nSelRow < Me.mdvPositions.Count)) Then
                Me.moGridPositions.SelectRow(nSelRow)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, _
                Err.Number, _
                Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPath, _
                True)
        End Try
    End Sub

    ''' <summary>
    ''' Columns named in the view's Sort string (matched as a case-insensitive substring, for
    ''' example GainDollar in "[GainDollar] Desc") get a beige background. On the selected row their
    ''' text is forced to black so it stays readable on the beige.
    ''' </summary>
    Private Sub tdbPlans_FetchCellStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs) Handles tdbPlans.FetchCellStyle
        Dim sPath As String = String.Empty
        Try
            Dim nSelRow As Integer

            If Me.tdbPlans.SelectedRows.Count > 0 Then
                nSelRow = Me.tdbPlans.SelectedRows.Item(0)
            Else
                nSelRow = -1
            End If

            If InStr(Me.mdvPlans.Sort, e.Column.DataColumn.DataField, CompareMethod.Text) > 0 Then
                e.CellStyle.BackColor = Color.Beige
                If (e.Row = nSelRow) Then
                    e.CellStyle.ForeColor = Color.Black
                End If
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, _
                Err.Number, _
                Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPath, _
                True)
        End Try
    End Sub

    Private Sub tdbPositions_FetchCellStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs) Handles tdbPositions.FetchCellStyle
        Dim sPath As String = String.Empty
        Try
            Dim nSelRow As Integer

            If Me.tdbPositions.SelectedRows.Count > 0 Then
                nSelRow = Me.tdbPositions.SelectedRows.Item(0)
            Else
                nSelRow = -1
            End If

            If InStr(Me.mdvPositions.Sort, e.Column.DataColumn.DataField, CompareMethod.Text) > 0 Then
                e.CellStyle.BackColor = Color.Beige
                If (e.Row = nSelRow) Then
                    e.CellStyle.ForeColor = Color.Black
                End If
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, _
                Err.Number, _
                Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPath, _
                True)
        End Try
    End Sub

    ''' <summary>
    ''' Double-clicking a position runs the same path as the Trade button.
    ''' </summary>
    Private Sub tdbPositions_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tdbPositions.DoubleClick
        Dim sPath As String = String.Empty
        Try
            Me.cmdTrade_Click(sender, e)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, _
                Err.Number, _
                Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPath, _
                True)
        End Try
    End Sub

    ''' <summary>
    ''' The dialog is modal. Only OK copies its values back into moSettings, and the finder reruns
    ''' only if that changed something (Dirty).
    ''' </summary>
    Private Sub cmdSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSettings.Click
        Dim sPath As String = String.Empty
        Try
            Dim frmFinderSettings As frmOptionFinderSettings
            Dim eResult As DialogResult

            frmFinderSettings = New frmOptionFinderSettings()
            frmFinderSettings.Initialize()
            frmFinderSettings.SetValues(moSettings)
            eResult = frmFinderSettings.ShowDialog(Me)

            If (eResult = Windows.Forms.DialogResult.OK) Then
                frmFinderSettings.GetValues(moSettings)
                If moSettings.Dirty Then
                    moSettings.Save()
                    Me.RunFinder()
                End If
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, _
                Err.Number, _
                Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPath, _
                True)
        End Try
    End Sub

    Private Sub cmdFilters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFilters.Click
        Dim sPath As String = String.Empty
        Try
            Dim oForm As frmOptionFinderFilters
            Dim eResult As DialogResult

            oForm = New frmOptionFinderFilters()
            oForm.SetValues(moSettings)
            eResult = oForm.ShowDialog(Me)

            If (eResult = Windows.Forms.DialogResult.OK) Then
                oForm.GetValues(moSettings)
                ' Filter edits trigger a save and rerun only while filters are applied. Otherwise
                ' the settings stay Dirty until the next RunFinder or RecalcRisk saves them.
                If moSettings.Dirty AndAlso moSettings.ApplyFilters Then
                    moSettings.Save()
                    Me.RunFinder()
                End If
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, _
                Err.Number, _
                Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPath, _
                True)
        End Try
    End Sub

    Private Sub cmdTrade_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTrade.Click
        Dim sPath As String = String.Empty
        Try
            Dim bCopyLong As Boolean
            Dim fProfitLevel As Single
            Dim fLossLevel As Single
            Dim fCommissions As Single
            Dim aoPositions() As VTBase70.CPositionInfo = Nothing
            Dim oPlan As VTBase70.ITradePlan

            oPlan = Me.GetPlan(bCopyLong)

            ' Both steps must succeed: a plan needs bars and a selected result, and so do the
            ' stats. If either fails, nothing is raised and the form stays open.
            If Not (oPlan Is Nothing) Then
                If Me.GetProfitLossStats(fProfitLevel, fLossLevel, fCommissions, aoPositions) Then
                    RaiseEvent OnTrade(oPlan, moDP, bCopyLong, fProfitLevel, fLossLevel)
                    Me.Close()
                End If
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, _
                Err.Number, _
                Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPath, _
                True)
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Dim sPath As String = String.Empty
        Try
            Me.Close()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, _
                Err.Number, _
                Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPath, _
                True)
        End Try
    End Sub

    Private Sub ctlVolatilitySlider_IVPercentChanged(ByVal fIVPercent As Single, ByVal bFinal As Boolean) Handles ctlVolatilitySlider.IVPercentChanged
        Dim sPath As String = String.Empty
        Try
            ' The slider value goes into both the field and the settings. While dragging (bFinal
            ' False), only the chart, profit curve and price grid are redrawn through the
            ' position-selection handler. On release, the whole finder reruns with the new
            ' multiplier.
            mfIVMultiplier = fIVPercent
            moSettings.IVMultiplier = mfIVMultiplier
            If bFinal Then
                Me.RunFinder()
            Else
                moOTUtility.RefreshChart(moDP.Symbol, moDP.Country, moDP.Exchange, moDP.SymbolType)
                Me.moGridPositions_SelectionChanged()
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, _
                Err.Number, _
                Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPath, _
                True)
        End Try
    End Sub

    Private Sub ctlProfitCurves_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ctlProfitCurves.MouseDoubleClick
        Dim sPath As String = String.Empty
        Try
            Dim aoPositions() As VTBase70.CPositionInfo
            Dim frmCurves As frmProfitCurves
            Dim oORelatedDP As VTBase70.COTDPBase
            Dim oResult As COptionFinderResult

            frmCurves = New frmProfitCurves
            oResult = Me.GetSelectedResult
            If oResult Is Nothing Then
                Exit Sub
            End If
            ' ReDim to Count - 1 gives an array of exactly Count elements, so a result with no
            ' legs gives an empty array.
            ReDim aoPositions(oResult.Positions.Count - 1)
            oResult.Positions.CopyTo(aoPositions)
            ' The curves always use a daily series with compression 1, whatever the chart's own
            ' periodicity is. The same series is used by moGridPositions_SelectionChanged for the
            ' embedded curve control.
            oORelatedDP = moDP.GetDP(VTBase70.enuDPConfirmation.enuDPConfirmationTimeFrame, VTBase70.enuPeriodicity.enuPeriodDaily, 1)
            frmCurves.Initialize(oORelatedDP, oResult.DailyRecord, aoPositions, moSettings.Commissions, mfIVMultiplier, oResult.LossLevel, oResult.ProfitLevel)
            ' Opens a modeless window with the same inputs as the embedded ctlProfitCurves, so the
            ' user gets a larger copy of the selected position's curve.
            frmCurves.Show(Me)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, _
                Err.Number, _
                Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPath, _
                True)
        End Try
    End Sub

    Private Sub moGridPlans_SelectionChanged() Handles moGridPlans.SelectionChanged
        Dim sPath As String = String.Empty
        Try
            Dim oResult As COptionFinderResult
            Dim oPos As VTBase70.CPositionInfo
            Dim sTemplate As String
            Dim oListPos As List(Of VTBase70.CPositionInfo)
            Dim nSelRowsIndex As Integer
            Dim nRow As Integer
            Dim nRowsIndex As Integer
            Dim bMatch As Boolean

            If Not Me.tdbPlans.SelectedRows.Count > 0 Then
                Exit Sub
            Else
                nSelRowsIndex = Me.tdbPlans.SelectedRows.Item(0)
            End If
            ' SelectedRows can hold an index that falls outside the view after a filter or reload,
            ' so it is range-checked before use.
            If (nSelRowsIndex < 0) OrElse (nSelRowsIndex >= Me.mdvPlans.Count) Then
                Exit Sub
            End If

            sTemplate = CType(Me.mdvPlans.Item(nSelRowsIndex).Item("Template"), String)
            ' The positions grid is narrowed to the results of the selected template. SQLFixup is
            ' applied to the name before it goes inside the quoted filter literal.
            Me.mdvPositions.RowFilter = "[Template] = '" & SQLFixup(sTemplate) & "'"

            If Me.mdvPositions.Count > 0 Then
                UpdatePositionGridRowSize()

                ' The current position selection is kept only when Auto Select is off, the plan
                ' grid's bookmark is on the selected row, and a position is already selected. Tag
                ' holds the legs of the position shown last (set by
                ' moGridPositions_SelectionChanged).
                If Not (Me.chkAutoSelect.Checked) AndAlso (Me.tdbPlans.Bookmark = nSelRowsIndex) AndAlso Me.tdbPositions.SelectedRows.Count > 0 Then
                    If Not (Me.tdbPositions.Tag Is Nothing) Then
                        oListPos = CType(Me.tdbPositions.Tag, Generic.List(Of VTBase70.CPositionInfo))
                        nRowsIndex = Me.tdbPositions.SelectedRows.Item(0)
                        oResult = Me.GetSelectedResult

                        ' Every leg must match in order. Symbol types must be equal, and then the
                        ' option contract symbols (for options) or the plain symbols (otherwise)
                        ' must be equal, compared case-insensitively. If the leg counts differ, or
                        ' the first mismatch is found, bMatch stays False and row 0 is selected
                        ' below.
                        If ((Not (oResult) Is Nothing) AndAlso (oListPos.Count = oResult.Positions.Count)) Then
                            For nRow = 0 To (oResult.Positions.Count - 1)
                                oPos = oResult.Positions.Item(nRow)
                                bMatch = (oPos.SymbolType.CompareTo(oListPos.Item(nRow).SymbolType) = 0)

                                If bMatch Then
                                    If (oPos.SymbolType = VTBase70.enuSymbolType.enuSymbolTypeOption) Then
                                        bMatch = (StrComp(oPos.Contract.Symbol, oListPos.Item(nRow).Contract.Symbol, CompareMethod.Text) = 0)

                                    Else
                                        bMatch = (StrComp(oPos.Symbol, oListPos.Item(nRow).Symbol, CompareMethod.Text) = 0)

                                    End If
                                End If

                                If Not (bMatch) Then
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If

                Me.tdbPositions.SelectedRows.Clear()
                If (bMatch) Then
                    Me.moGridPositions.SelectRow(nRowsIndex)
                Else
                    Me.moGridPositions.SelectRow(0)
                End If

                Me.KeepSelectedRowsInView()

            Else
                moOTUtility.RefreshChart(moDP.Symbol, moDP.Country, moDP.Exchange, moDP.SymbolType)

            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, _
                Err.Number, _
                Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPath, _
                True)
        End Try
    End Sub

    Private Sub moGridPositions_SelectionChanged() Handles moGridPositions.SelectionChanged
        Dim sPath As String = String.Empty
        Try
            Dim oResult As COptionFinderResult

            ' Nothing happens without a selected result. Otherwise its legs are copied into an
            ' array that both the curve control and DisplayPrices take.
            oResult = Me.GetSelectedResult
            If oResult Is Nothing Then
                Exit Sub
            End If
            Dim aoPositions(oResult.Positions.Count - 1) As VTBase70.CPositionInfo
            oResult.Positions.CopyTo(aoPositions)
            Dim oORelatedDP As VTBase70.COTDPBase = moDP.GetDP(VTBase70.enuDPConfirmation.enuDPConfirmationTimeFrame, VTBase70.enuPeriodicity.enuPeriodDaily, 1)
            Me.ctlProfitCurves.Initialize(oORelatedDP, oResult.DailyRecord, aoPositions, False, moSettings.Commissions, mfIVMultiplier, oResult.LossLevel, oResult.ProfitLevel)
            Me.DisplayPrices(moDP, aoPositions)
            moOTUtility.RefreshChart(moDP.Symbol, moDP.Country, moDP.Exchange, moDP.SymbolType)

            ' These legs are stored so that the next plan-selection change can check whether the
            ' same position is still on offer.
            Me.tdbPositions.Tag = oResult.Positions

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, _
                Err.Number, _
                Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPath, _
                True)
        End Try
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Option Finder")
        Me.fraOptionPlans.Text = TL("Option Methods")
        Me.fraPositions.Text = TL("Position Performance")
        Me.lblRankBy.Text = TL("Rank Positions by:")
        Me.chkAutoSelect.Text = TL("Auto Select")
        Me.chkApplyFilters.Text = TL("Apply Filters")
        Me.cmdSettings.Text = TL("&Settings")
        Me.cmdFilters.Text = TL("&Filters")
        Me.cmdClose.Text = TL("&Close")
        Me.cmdTrade.Text = TL("&Trade")

        Me.ttMain.SetToolTip(Me.chkApplyFilters, TL("Check this to apply search filter settings."))
        Me.ttMain.SetToolTip(Me.cmdSettings, TL("Edit the Option Finder settings."))
        Me.ttMain.SetToolTip(Me.cmdClose, TL("Close the Option Finder."))
        Me.ttMain.SetToolTip(Me.cmdTrade, TL("Trade the currently selected positions."))
    End Sub

    ''' <summary>
    ''' The order of steps matters. The tables are built before the grids that bind to them. The
    ''' rank list is filled and the sort helpers exist before LoadUISettings sets the rank index,
    ''' whose change handler runs RankResults and UpdateSorts. The template rows exist before their
    ''' Test flags are loaded. The graph is set up before SetInitialLossLevel reads its target
    ''' points. The finder itself is not run here.
    ''' </summary>
    Friend Sub Initialize(ByVal oTradePlanManager As VTBase70.ITradePlanManager, ByVal oOTUtility As VTBase70.IOTUtility, ByVal oDP As VTBase70.CNSDPBase, ByVal oGraph As VTBase70.IOTGraph, ByVal sSelectedPlan As String, ByVal fInitialQuantity As Single)
        Dim oIni As CIni
        Dim eRankBy As COptionFinder.enuRankBy

        oIni = New CIni(BrokerageDBPath, INITableName)
        Me.InitPlanData()
        Me.InitPositionsData()
        Me.InitPricesData()
        Me.InitPlanGrid(oIni)
        Me.InitPositionsGrid(oIni)
        Me.InitPriceGrid(oIni)

        ' UpdateSorts casts SelectedIndex straight to enuRankBy, so the items must be added in
        ' enum order from enuMargin to enuRewardRisk, which this loop does.
        For eRankBy = COptionFinder.enuRankBy.enuMargin To COptionFinder.enuRankBy.enuRewardRisk
            Me.cmbRankBy.Items.Add(COptionFinder.RankByToShortString(eRankBy))
        Next

        moTradePlanManager = oTradePlanManager
        moOTUtility = oOTUtility
        moDP = oDP
        mfInitialQuantity = fInitialQuantity
        mlistTemplates = moTradePlanManager.Templates(VTBase70.ITradePlanTemplate.enuTemplateTarget.enuOptions)
        moSettings = New COptionFinderSettings
        moPlansSort = New CCustomSort
        moPositionsSort = New CCustomSort

        ' Quantities under 100 are raised to 100, for example 50 becomes 100. A larger value such
        ' as 300 is kept.
        If (mfInitialQuantity < 100) Then
            mfInitialQuantity = 100
        End If

        moSettings.Load()
        Me.LoadTemplates(mlistTemplates)
        Me.LoadUISettings(oIni)
        oIni.Dispose()

        ' Setting the checkbox from the loaded value raises CheckedChanged. The finder reruns
        ' there only if that assignment makes the settings Dirty.
        Me.chkApplyFilters.Checked = moSettings.ApplyFilters
        Me.SelectTemplate(sSelectedPlan, False)
        Me.InitGraph(oGraph)
        Me.ctlVolatilitySlider.Initialize(moDP, moOTUtility)
        Me.SetInitialLossLevel()
    End Sub

    Friend Sub RunFinder()
        Dim oFinder As COptionFinder
        Dim aoTargets() As System.Drawing.PointF
        Dim listTemplates As List(Of VTBase70.ITradePlanTemplate)
        Dim oTemplate As VTBase70.ITradePlanTemplate
        Dim oDV As DataView
        Dim eDirection As COptionFinder.enuDirection
        Dim sTemplate As String

        oFinder = New COptionFinder(moTradePlanManager, moDP)
        listTemplates = New List(Of VTBase70.ITradePlanTemplate)
        oDV = New DataView(mdtPlans)

        goMouse.Busy()
        Try
            ' Settings changed since the last save are written before the search uses them.
            If moSettings.Dirty Then
                moSettings.Save()
            End If
            If (Me.chkAutoSelect.Checked = False) Then
                sTemplate = Me.GetSelectedTemplate
            End If

            ' A separate view over mdtPlans is used, so the Show Selected filter and the current
            ' sort of mdvPlans do not affect which templates are searched. A template is searched
            ' only if its row exists and Test is True.
            For Each oTemplate In mlistTemplates
                oDV.RowFilter = "[Template] = '" & modDBUtils.SQLFixup(oTemplate.TemplateName) & "'"
                If ((oDV.Count > 0) AndAlso (CType(oDV.Item(0).Item("Test"), Boolean))) Then
                    listTemplates.Add(oTemplate)
                End If
            Next

            ' aoTargets stays Nothing when there is no graph, and both Find and the direction
            ' logic then work from the settings alone.
            If Not (moGraph Is Nothing) Then
                aoTargets = CType(moGraph.GetProperties(VTBase70.enuGraphProp.enuGraphPoints), System.Drawing.PointF())
            End If

            eDirection = Me.GetDirection

            ' The new list replaces mlistResults. LoadPositions rebuilds every positions row from
            ' it, so ResultsIndex values match the new list.
            mlistResults = oFinder.Find(listTemplates, moSettings, aoTargets, eDirection, mfInitialQuantity, Me.Handle)

            Me.LoadPositions(mlistResults)
            Me.RankResults()

            If Me.chkAutoSelect.Checked = False Then
                Me.SelectTemplate(sTemplate, True)
            Else
                Me.tdbPlans.SelectedRows.Clear()
                moGridPlans.SelectRow(0)
            End If

            ' The row height follows the first visible position's leg count, so multi-leg
            ' descriptions are not clipped.
            Me.UpdatePositionGridRowSize()

        Finally
            ' The busy cursor is cleared even if the search throws.
            goMouse.Done()

        End Try
    End Sub

    ''' <summary>
    ''' Works on the existing results without searching again: the template list and direction are
    ''' not rebuilt. Only the risk columns and reward/risk are refreshed, and then the ranking and
    ''' selection are redone as in RunFinder.
    ''' </summary>
    Friend Sub RecalcRisk()
        Dim oFinder As COptionFinder
        Dim aoTargets() As System.Drawing.PointF
        Dim listTemplates As List(Of VTBase70.ITradePlanTemplate)
        Dim oDV As DataView
        Dim sTemplate As String

        oFinder = New COptionFinder(moTradePlanManager, moDP)
        listTemplates = New List(Of VTBase70.ITradePlanTemplate)
        oDV = New DataView(mdtPlans)

        goMouse.Busy()
        Try
            If moSettings.Dirty Then
                moSettings.Save()
            End If

            If (Me.chkAutoSelect.Checked = False) Then
                sTemplate = Me.GetSelectedTemplate
            End If

            If Not (moGraph Is Nothing) Then
                aoTargets = CType(moGraph.GetProperties(VTBase70.enuGraphProp.enuGraphPoints), System.Drawing.PointF())
            End If

            ' COptionFinder.RecalcRisk gets the current targets and settings along with
            ' mlistResults. UpdatePositions then copies the list's risk figures into the rows by
            ' ResultsIndex.
            oFinder.RecalcRisk(moSettings, aoTargets, mlistResults)
            Me.UpdatePositions(mlistResults)
            Me.RankResults()

            If Me.chkAutoSelect.Checked = False Then
                Me.SelectTemplate(sTemplate, True)
            Else
                Me.tdbPlans.SelectedRows.Clear()
                moGridPlans.SelectRow(0)
            End If

            Me.UpdatePositionGridRowSize()

        Finally
            goMouse.Done()

        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when the data has no bars or no position is selected. Otherwise the long or
    ''' short plan of the result's template is cloned, so editing the copy leaves the template
    ''' unchanged.
    ''' </summary>
    Friend Function GetPlan(ByRef bCopyLong As Boolean) As VTBase70.ITradePlan
        Dim nRecord As Integer
        Dim bITM As Boolean
        Dim nOffset As Integer
        Dim nExpiration As Integer
        Dim oPos As VTBase70.CPositionInfo
        Dim oResult As COptionFinderResult
        Dim oOrder As VTBase70.ITradePlanOrder
        Dim oPlan As VTBase70.ITradePlan

        nRecord = CTradePlanUtils.GetLastRec(Me.moDP)
        If nRecord < 0 Then Return Nothing
        oResult = Me.GetSelectedResult
        If oResult Is Nothing Then Exit Function

        If oResult.LongPlan Then
            oPlan = Me.moTradePlanManager.CloneTradePlan(oResult.Template.LongPlan)
        Else
            oPlan = Me.moTradePlanManager.CloneTradePlan(oResult.Template.ShortPlan)
        End If

        ' Only option legs are changed. For each option leg, the first order of that leg gets the
        ' exact contract. It also gets the generic ITM, expiration and offset settings, with roll
        ' 0, whenever GetGenericTradePlanSettings can derive them from the contract and the last
        ' record.
        For Each oPos In oResult.Positions
            If (oPos.SymbolType = VTBase70.enuSymbolType.enuSymbolTypeOption) Then
                oOrder = oPlan.FirstOrder(oPos.LegID, 0, 0, 0)
                If GetGenericTradePlanSettings(oPos.Contract, Me.moDP, nRecord, bITM, nExpiration, nOffset) Then
                    oOrder.OptionITM = bITM
                    oOrder.OptionRoll = 0
                    oOrder.OptionExpiration = nExpiration
                    oOrder.OptionOffsetAmount = nOffset
                End If
                oOrder.OptionContract = oPos.Contract
                oPlan.CopyLegInfo(oOrder)
            End If
        Next

        ' The plan is pointed at the form's symbol and bar settings, and it takes the finder's
        ' starting quantity.
        oPlan.Symbol = Me.moDP.Symbol
        oPlan.Country = Me.moDP.Country
        oPlan.Exchange = Me.moDP.Exchange
        oPlan.SymbolType = Me.moDP.SymbolType
        oPlan.Periodicity = Me.moDP.Periodicity
        oPlan.Compression = Me.moDP.Compression
        oPlan.InitialQuantity = mfInitialQuantity

        bCopyLong = False
        Return oPlan
    End Function

    ''' <summary>
    ''' Returns False, leaving the outputs unset, when there are no bars or no selected result.
    ''' Otherwise all four outputs are filled from the current settings and selection.
    ''' </summary>
    Friend Function GetProfitLossStats(ByRef fProfitLevel As Single, ByRef fLossLevel As Single, ByRef fCommissions As Single, ByRef aoPositions() As VTBase70.CPositionInfo) As Boolean
        Dim nRecord As Integer
        Dim oResult As COptionFinderResult

        nRecord = CTradePlanUtils.GetLastRec(Me.moDP)
        If nRecord < 0 Then Return False
        oResult = Me.GetSelectedResult
        If oResult Is Nothing Then Return False

        ' The loss level is the adjusted loss offset applied to the last bar's open, in the settings'
        ' unit and direction. The profit level comes from the selected result.
        fLossLevel = GetPriceFromOffset(moDP, nRecord, DefaultATRPeriods, moSettings.AdjustedLossAmount, moSettings.LossDirection, moSettings.LossUnit, moDP.Close(nRecord), True)
        fCommissions = moSettings.Commissions
        fProfitLevel = oResult.ProfitLevel
        aoPositions = oResult.Positions.ToArray()
        Return True
    End Function

    ''' <summary>
    ''' Picks the loss side from the target points. If their average price is above the last close
    ''' the view is bullish and the loss goes below the open; otherwise, including when there are no
    ''' targets or the average equals the close, it goes above. For example, with a close of 50 and
    ''' targets at 52 and 56, the average is 54, so the loss is placed below the open.
    ''' </summary>
    Private Sub SetInitialLossLevel()
        Dim nRecord As Integer
        Dim aoTargets() As System.Drawing.PointF
        Dim aoPoints() As System.Drawing.PointF
        Dim fCurrent As Single
        Dim fAverage As Single
        Dim oPoint As System.Drawing.PointF
        Dim fTotal As Single
        Dim bBullish As Boolean
        Dim nOffset As Double
        Dim fLossLevel As Single

        nRecord = CTradePlanUtils.GetLastRec(Me.moDP)
        If nRecord < 0 Then Exit Sub

        If Not moGraph Is Nothing Then
            aoTargets = CType(moGraph.GetProperties(VTBase70.enuGraphProp.enuGraphPoints), System.Drawing.PointF())
        End If

        aoPoints = COptionFinder.GetTargetPoints(True, Me.moDP, moSettings, aoTargets, nRecord)

        If Not aoPoints Is Nothing AndAlso aoPoints.Length > 0 Then
            fCurrent = moDP.Close(nRecord)

            For Each oPoint In aoPoints
                fTotal = fTotal + oPoint.Y

            Next

            fAverage = (fTotal / aoPoints.Length)
            bBullish = (fAverage > fCurrent)
        End If

        If bBullish Then
            moSettings.LossDirection = VTBase70.IOrder.enuOffsetDirection.enuBelowOpen
        Else
            moSettings.LossDirection = VTBase70.IOrder.enuOffsetDirection.enuAboveOpen
        End If

        ' The loss price comes first, from the configured amount measured from the last bar's open. The
        ' cases below turn that price back into an offset from the bar's open, with ATR taken from
        ' the previous bar.
        fLossLevel = GetPriceFromOffset(moDP, nRecord, DefaultATRPeriods, moSettings.LossAmount, moSettings.LossDirection, moSettings.LossUnit, moDP.Close(nRecord), True)

        If bBullish Then
            Select Case moSettings.LossUnit
                Case VTBase70.IOrder.enuOffsetUnit.enuOffsetUnitATR
                    ' The ATR comes from the bar before the last one, over DefaultATRPeriods, and
                    ' the offset is measured from the last bar's open.
                    nOffset = CalculateATROffset(VTBase70.IOrder.enuOffsetDirection.enuBelowOpen, moDP.ATREx(nRecord - 1, DefaultATRPeriods), fLossLevel, moDP.Open(nRecord))
                Case VTBase70.IOrder.enuOffsetUnit.enuOffsetVirtualLevel
                    ' For virtual levels the offset is the price itself, so no conversion is
                    ' needed.
                    nOffset = fLossLevel
                Case VTBase70.IOrder.enuOffsetUnit.enuOffsetUnitPercent
                    nOffset = CalculatePercentOffset(VTBase70.IOrder.enuOffsetDirection.enuBelowOpen, fLossLevel, moDP.Open(nRecord))
                Case VTBase70.IOrder.enuOffsetUnit.enuOffsetUnitPoints
                    nOffset = CalculatePointsOffset(VTBase70.IOrder.enuOffsetDirection.enuBelowOpen, fLossLevel, moDP.Open(nRecord))
            End Select
        Else
            Select Case moSettings.LossUnit
                Case VTBase70.IOrder.enuOffsetUnit.enuOffsetUnitATR
                    nOffset = CalculateATROffset(VTBase70.IOrder.enuOffsetDirection.enuAboveOpen, moDP.ATREx(nRecord - 1, DefaultATRPeriods), fLossLevel, moDP.Open(nRecord))
                Case VTBase70.IOrder.enuOffsetUnit.enuOffsetVirtualLevel
                    nOffset = fLossLevel
                Case VTBase70.IOrder.enuOffsetUnit.enuOffsetUnitPercent
                    nOffset = CalculatePercentOffset(VTBase70.IOrder.enuOffsetDirection.enuAboveOpen, fLossLevel, moDP.Open(nRecord))
                Case VTBase70.IOrder.enuOffsetUnit.enuOffsetUnitPoints
                    nOffset = CalculatePointsOffset(VTBase70.IOrder.enuOffsetDirection.enuAboveOpen, fLossLevel, moDP.Open(nRecord))
            End Select
        End If

        ' AdjustedLossAmount is what GetProfitLossStats later turns back into a price for the
        ' trade.
        moSettings.AdjustedLossAmount = nOffset
    End Sub

    ''' <summary>
    ''' Re-expresses a new loss price as an offset in the current loss unit and direction, and
    ''' stores it as AdjustedLossAmount. A level of zero or below is replaced by the tick size.
    ''' Nothing is stored unless the settings exist and a position is selected.
    ''' </summary>
    Friend Sub AdjustLossLevel(ByVal fLossLevel As Single)
        Dim nRecord As Integer
        Dim nOffset As Double

        nRecord = CTradePlanUtils.GetLastRec(Me.moDP)
        If nRecord < 0 Then Exit Sub
        If fLossLevel <= 0 Then
            fLossLevel = moDP.TickSize
        End If
        If Not moSettings Is Nothing Then
            If Not Me.GetSelectedResult Is Nothing Then
                Select Case moSettings.LossUnit
                    Case VTBase70.IOrder.enuOffsetUnit.enuOffsetUnitATR
                        nOffset = CalculateATROffset(moSettings.LossDirection, moDP.ATREx(nRecord - 1, DefaultATRPeriods), fLossLevel, moDP.Open(nRecord))
                    Case VTBase70.IOrder.enuOffsetUnit.enuOffsetVirtualLevel
                        nOffset = fLossLevel
                    Case VTBase70.IOrder.enuOffsetUnit.enuOffsetUnitPercent
                        nOffset = CalculatePercentOffset(moSettings.LossDirection, fLossLevel, moDP.Open(nRecord))
                    Case VTBase70.IOrder.enuOffsetUnit.enuOffsetUnitPoints
                        nOffset = CalculatePointsOffset(moSettings.LossDirection, fLossLevel, moDP.Open(nRecord))
                End Select
                moSettings.AdjustedLossAmount = nOffset
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the data's identity and bar settings through the ByRef parameters.
    ''' </summary>
    Friend Sub GetSymbolPC(ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String, ByRef nSymbolType As VTBase70.enuSymbolType, ByRef nPeriodicity As VTBase70.enuPeriodicity, ByRef nCompression As Short)
        With Me.moDP
            sSymbol = .Symbol
            sCountry = .Country
            sExchange = .Exchange
            nSymbolType = .SymbolType
            nPeriodicity = .Periodicity
            nCompression = .Compression
        End With
    End Sub

    ''' <summary>
    ''' Each field is compared with CompareTo, so the match is case-sensitive, and all four parts
    ''' must be equal.
    ''' </summary>
    Friend Function SymbolMatch(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType) As Boolean
        Dim bMatch As Boolean

        With Me.moDP
            bMatch = (.Symbol.CompareTo(sSymbol) = 0)
            bMatch = bMatch And (.Country.CompareTo(sCountry) = 0)
            bMatch = bMatch And (.Exchange.CompareTo(sExchange) = 0)
            bMatch = bMatch And (.SymbolType.CompareTo(nSymbolType) = 0)
        End With

        Return bMatch
    End Function

    ''' <summary>
    ''' Adds periodicity and compression to SymbolMatch, so this is True only for the same symbol on
    ''' the same bar settings.
    ''' </summary>
    Friend Function SymbolPCMatch(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType, ByVal nPeriodicity As VTBase70.enuPeriodicity, ByVal nCompression As Short) As Boolean
        Dim bMatch As Boolean

        bMatch = SymbolMatch(sSymbol, sCountry, sExchange, nSymbolType)
        bMatch = bMatch AndAlso (Me.moDP.Periodicity.CompareTo(nPeriodicity) = 0)
        bMatch = bMatch AndAlso (Me.moDP.Compression.CompareTo(nCompression) = 0)

        Return bMatch
    End Function

    Friend ReadOnly Property Symbol() As String
        Get
            Return Me.moDP.Symbol
        End Get
    End Property

    Friend ReadOnly Property Country() As String
        Get
            Return Me.moDP.Country
        End Get
    End Property

    Friend ReadOnly Property Exchange() As String
        Get
            Return Me.moDP.Exchange
        End Get
    End Property

    Friend ReadOnly Property SymbolType() As VTBase70.enuSymbolType
        Get
            Return Me.moDP.SymbolType
        End Get
    End Property

    ''' <summary>
    ''' Index of the data's last record from GetLastRec. The rest of this form treats a value below
    ''' 0 as "no bars".
    ''' </summary>
    Friend ReadOnly Property CurrentRecord() As Integer
        Get
            Return CTradePlanUtils.GetLastRec(Me.moDP)
        End Get
    End Property

    Friend Property UpdatingGraph() As Boolean
        Get
            Return Me.mbUpdatingGraph
        End Get
        Set(ByVal bValue As Boolean)
            Me.mbUpdatingGraph = bValue
        End Set
    End Property

    Friend Property UpdatingLossLevel() As Boolean
        Get
            Return Me.mbUpdatingLossLevel
        End Get
        Set(ByVal bValue As Boolean)
            Me.mbUpdatingLossLevel = bValue
        End Set
    End Property

    Friend Property Graph() As VTBase70.IOTGraph
        Get
            Return moGraph
        End Get

        Set(ByVal Value As VTBase70.IOTGraph)
            ' Assigning a graph reruns the finder at once with that graph's target points, and
            ' then selects the graph on the chart.
            moGraph = Value

            Me.RunFinder()

            With Me.moDP
                moOTUtility.SelectGraph(.Symbol, .Country, .Exchange, .SymbolType, .Periodicity, .Compression, moGraph)
            End With
        End Set
    End Property

    Private Sub LoadUISettings(ByVal oIni As CIni)
        Dim oRow As DataRow
        Dim bShowSelected As Boolean

        ' The template rows must already exist (LoadTemplates). A template with no saved flag
        ' defaults to Test True.
        For Each oRow In Me.mdtPlans.Rows
            oRow("Test") = oIni.LoadData(INI_SECTION_UI, INI_ITEM_SHOW_TEST & CType(oRow("Template"), String), True)
        Next

        ' Default values are: Show Selected off, Auto Select on, and rank index 0 (enuMargin, the
        ' first item added). Setting the checkbox and combo raises their change handlers, which
        ' apply the filter and rank the results.
        bShowSelected = oIni.LoadData(INI_SECTION_UI, INI_ITEM_SHOW_TEST, False)
        Me.chkPlansShow.Checked = bShowSelected

        Me.chkAutoSelect.Checked = oIni.LoadData(INI_SECTION_UI, INI_ITEM_AUTO_SELECT, True)
        Me.cmbRankBy.SelectedIndex = oIni.LoadData(INI_SECTION_UI, INI_ITEM_RANKBY, 0)
    End Sub

    Private Sub SaveUISettings(ByVal oIni As CIni)
        Dim oRow As DataRow

        For Each oRow In Me.mdtPlans.Rows
            ' Mirrors LoadUISettings key for key, and also saves the column layouts of all three
            ' grids.
            oIni.SaveData(INI_SECTION_UI, INI_ITEM_SHOW_TEST & CType(oRow("Template"), String), CBool(oRow("Test")))
        Next

        oIni.SaveData(INI_SECTION_UI, INI_ITEM_SHOW_TEST, Me.chkPlansShow.Checked)

        oIni.SaveData(INI_SECTION_UI, INI_ITEM_AUTO_SELECT, Me.chkAutoSelect.Checked)

        oIni.SaveData(INI_SECTION_UI, INI_ITEM_RANKBY, Me.cmbRankBy.SelectedIndex)

        SaveGrid(oIni, Me.tdbPlans)
        SaveGrid(oIni, Me.tdbPositions)
        SaveGrid(oIni, Me.tdbPrices)
    End Sub

    Private Sub InitPlanData()
        Me.mdtPlans = New DataTable("Plans")
        Me.mdtPlans.Columns.Add("Test", GetType(Boolean))
        Me.mdtPlans.Columns.Add("Template", GetType(String))
        Me.mdtPlans.Columns.Add("Margin", GetType(Double))
        Me.mdtPlans.Columns.Add("GainDollar", GetType(Double))
        Me.mdtPlans.Columns.Add("GainPercent", GetType(Double))
        Me.mdtPlans.Columns.Add("RiskDollar", GetType(Double))
        Me.mdtPlans.Columns.Add("RiskPercent", GetType(Double))
        Me.mdtPlans.Columns.Add("RewardRisk", GetType(Double))

        ' Both result tables get a DataView. Sorting, filtering and row indexes all go through the
        ' view rather than the table.
        Me.mdvPlans = New DataView(mdtPlans)
    End Sub

    Private Sub InitPositionsData()
        Me.mdtPositions = New DataTable("PositionData")
        Me.mdtPositions.Columns.Add("ResultsIndex", GetType(Integer))
        Me.mdtPositions.Columns.Add("Template", GetType(String))
        Me.mdtPositions.Columns.Add("Position", GetType(String))
        Me.mdtPositions.Columns.Add("Margin", GetType(Double))
        Me.mdtPositions.Columns.Add("GainDollar", GetType(Double))
        Me.mdtPositions.Columns.Add("GainPercent", GetType(Double))
        Me.mdtPositions.Columns.Add("RiskDollar", GetType(Double))
        Me.mdtPositions.Columns.Add("RiskPercent", GetType(Double))
        Me.mdtPositions.Columns.Add("RewardRisk", GetType(Double))

        Me.mdvPositions = New DataView(mdtPositions)
    End Sub

    Private Sub InitPlanGrid(ByVal oIni As CIni)
        ' One width per column of the plans table, in column order.
        Dim nWidths() As Integer = New Integer() {48, 150, 72, 72, 72, 72, 72, 60}

        InitGrid(Me.tdbPlans)
        LoadGrid(oIni, Me.tdbPlans, nWidths)

        ' The CGrid wrapper is created after the saved layout is loaded and before binding. Its
        ' SelectionChanged event feeds moGridPlans_SelectionChanged.
        Me.moGridPlans = New CGrid(Me.tdbPlans, CGrid.enuMultiSelect.enuSimple, True)
        Me.tdbPlans.MarqueeStyle = MarqueeEnum.NoMarquee

        Me.tdbPlans.SetDataBinding(Me.mdvPlans, "", True)
    End Sub

    Private Sub InitPositionsGrid(ByVal oIni As CIni)
        Dim nWidths() As Integer = New Integer() {156, 82, 82, 82, 82, 82, 60}

        InitGrid(Me.tdbPositions)
        LoadGrid(oIni, Me.tdbPositions, nWidths)

        Me.moGridPositions = New CGrid(Me.tdbPositions, CGrid.enuMultiSelect.enuSimple, True)
        Me.tdbPositions.MarqueeStyle = MarqueeEnum.NoMarquee

        Me.tdbPositions.SetDataBinding(Me.mdvPositions, "", True)
    End Sub

    ''' <summary>
    ''' Clears the table and adds only templates whose target is options, with Test off and zeroed
    ''' figures. LoadUISettings then sets the real Test flags.
    ''' </summary>
    Private Sub LoadTemplates(ByVal listTemplates As List(Of VTBase70.ITradePlanTemplate))
        Dim oTemplate As VTBase70.ITradePlanTemplate
        Dim oRow As DataRow

        Me.mdtPlans.Clear()

        For Each oTemplate In listTemplates
            If (oTemplate.Target = VTBase70.ITradePlanTemplate.enuTemplateTarget.enuOptions) Then
                oRow = Me.mdtPlans.NewRow()
                oRow("Test") = False
                oRow("Template") = oTemplate.TemplateName
                oRow("Margin") = 0
                oRow("GainDollar") = 0
                oRow("GainPercent") = 0
                oRow("RiskDollar") = 0
                oRow("RiskPercent") = 0
                oRow("RewardRisk") = 0
                Me.mdtPlans.Rows.Add(oRow)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds every positions row in list order, with ResultsIndex equal to the list index.
    ''' UpdatePositions relies on this to find rows later.
    ''' </summary>
    Private Sub LoadPositions(ByVal listResults As List(Of COptionFinderResult))
        Dim nResult As Integer
        Dim oResult As COptionFinderResult
        Dim oRow As DataRow

        Me.mdtPositions.Clear()
        For nResult = 0 To (listResults.Count - 1)
            oResult = listResults.Item(nResult)
            oRow = Me.mdtPositions.NewRow()
            oRow("ResultsIndex") = nResult
            oRow("Template") = oResult.Template.TemplateName
            oRow("Position") = BuildPositionString(oResult.Positions)
            oRow("Margin") = oResult.Margin
            oRow("GainDollar") = oResult.GainDollar
            oRow("GainPercent") = oResult.GainPercent
            oRow("RiskDollar") = oResult.RiskDollar
            oRow("RiskPercent") = oResult.RiskPercent
            oRow("RewardRisk") = oResult.RewardRisk
            Me.mdtPositions.Rows.Add(oRow)
        Next
    End Sub

    Private Sub UpdatePositions(ByVal listResults As List(Of COptionFinderResult))
        Dim nResult As Integer
        Dim oResult As COptionFinderResult
        Dim oDV As DataView
        Dim oRowView As DataRowView

        ' Nothing to update with no results. Sorting a private view by ResultsIndex makes view
        ' position n the row for result n, which holds because LoadPositions wrote indexes 0 to
        ' Count - 1.
        If (listResults Is Nothing) OrElse (listResults.Count <= 0) Then Exit Sub
        oDV = New DataView(Me.mdtPositions)
        oDV.Sort = "[ResultsIndex] Asc"

        For nResult = 0 To (listResults.Count - 1)
            oResult = listResults.Item(nResult)
            oRowView = oDV.Item(nResult)
            oRowView.Item("RiskDollar") = oResult.RiskDollar
            oRowView.Item("RiskPercent") = oResult.RiskPercent
            oRowView.Item("RewardRisk") = oResult.RewardRisk
        Next

        ' The updated risk values are committed to the table.
        Me.mdtPositions.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Copies each template's best result into its plan row. The position view and a filtered
    ''' temporary view share the ranking sort, so the first row per template is its best. For
    ''' example, ranking by GainDollar with results of 300 and 500 gives the template 500 and the
    ''' other figures of that same result. Templates with no results get zeros.
    ''' </summary>
    Private Sub RankResults()
        Dim oTempDV As DataView
        Dim oRowView As DataRowView
        Dim oBestPositionView As DataRowView

        Me.UpdateSorts()
        oTempDV = New DataView(Me.mdtPositions)
        oTempDV.Sort = Me.mdvPositions.Sort

        For Each oRowView In Me.mdvPlans
            oTempDV.RowFilter = "[Template] = '" & SQLFixup(CType(oRowView.Item("Template"), String)) & "'"
            If oTempDV.Count > 0 Then
                oBestPositionView = oTempDV(0)
                oRowView.Item("Margin") = oBestPositionView.Item("Margin")
                oRowView.Item("GainDollar") = oBestPositionView.Item("GainDollar")
                oRowView.Item("GainPercent") = oBestPositionView.Item("GainPercent")
                oRowView.Item("RiskDollar") = oBestPositionView.Item("RiskDollar")
                oRowView.Item("RiskPercent") = oBestPositionView.Item("RiskPercent")
                oRowView.Item("RewardRisk") = oBestPositionView.Item("RewardRisk")
            Else
                oRowView.Item("Margin") = 0
                oRowView.Item("GainDollar") = 0
                oRowView.Item("GainPercent") = 0
                oRowView.Item("RiskDollar") = 0
                oRowView.Item("RiskPercent") = 0
                oRowView.Item("RewardRisk") = 0
            End If
        Next

        Me.mdtPlans.AcceptChanges()
    End Sub

    Private Sub UpdateSorts()
        Dim eRankBy As COptionFinder.enuRankBy
        Dim sSort As String

        ' With no rank selected, the existing sorts are left alone.
        If (Me.cmbRankBy.SelectedIndex < 0) Then Exit Sub
        eRankBy = CType(Me.cmbRankBy.SelectedIndex, COptionFinder.enuRankBy)

        ' Every ranking sorts descending, so the largest value, including the largest risk, comes
        ' first in both views.
        Select Case eRankBy
            Case COptionFinder.enuRankBy.enuGainDollar
                sSort = "[GainDollar] Desc"

            Case COptionFinder.enuRankBy.enuGainPercent
                sSort = "[GainPercent] Desc"

            Case COptionFinder.enuRankBy.enuMargin
                sSort = "[Margin] Desc"

            Case COptionFinder.enuRankBy.enuRiskDollar
                sSort = "[RiskDollar] Desc"

            Case COptionFinder.enuRankBy.enuRiskPercent
                sSort = "[RiskPercent] Desc"

            Case COptionFinder.enuRankBy.enuRewardRisk
                sSort = "[RewardRisk] Desc"

            Case Else
                Exit Sub

        End Select

        Me.mdvPlans.Sort = sSort
        Me.mdvPositions.Sort = sSort
        ' The sort helpers get the new sort strings so header clicks and the beige column
        ' highlight follow the ranking.
        moPlansSort.SetSort(tdbPlans.Splits(0).DisplayColumns(), Me.mdvPlans.Sort)
        moPositionsSort.SetSort(tdbPositions.Splits(0).DisplayColumns(), Me.mdvPositions.Sort)
    End Sub

    ''' <summary>
    ''' Joins the leg descriptions with CRLF and then drops the final two characters, the trailing
    ''' CRLF. For example, two legs give "Long 1 …" CRLF "Short 2 …".
    ''' </summary>
    Private Function BuildPositionString(ByVal listPositions As List(Of VTBase70.CPositionInfo)) As String
        Dim nPos As Integer
        Dim oPos As VTBase70.CPositionInfo
        Dim sValue As String

        sValue = ""
        For nPos = 0 To (listPositions.Count - 1)
            oPos = listPositions.Item(nPos)
            sValue = sValue & BuildPositionString(oPos)
            sValue = sValue & vbCrLf
        Next
        sValue = sValue.Remove((sValue.Length - 2), 2)

        Return sValue
    End Function

    Private Function BuildPositionString(ByVal oPositionInfo As VTBase70.CPositionInfo) As String
        Dim fQuantity As Single
        Dim sValue As String

        ' A positive quantity reads as Long; zero and negative quantities read as Short. The
        ' absolute quantity is shown.
        If oPositionInfo.Quantity > 0 Then
            sValue = sValue & TL("Long ")
        Else
            sValue = sValue & TL("Short ")
        End If

        fQuantity = Math.Abs(oPositionInfo.Quantity)
        If oPositionInfo.SymbolType <> VTBase70.enuSymbolType.enuSymbolTypeOption Then
            If oPositionInfo.SymbolType = VTBase70.enuSymbolType.enuSymbolTypeStock Then
                sValue = sValue & TL("%1 shares ", fQuantity)
            Else
                sValue = sValue & TL("%1 contracts ", fQuantity)
            End If
        Else
            ' Option quantities are divided by the contract unit, so -200 with a unit of 100 shows
            ' as "Short 2 " before the contract description. Stocks show shares, and other
            ' non-option types show contracts.
            sValue = sValue & TL("%1 ", fQuantity / oPositionInfo.Contract.Unit)
        End If

        If (oPositionInfo.SymbolType <> VTBase70.enuSymbolType.enuSymbolTypeOption) Then
            ' In demo mode, non-option symbols are shown as "SYM".
            sValue = sValue & TIIf(Not (goGlobals.Mode = VTBase70.enuMode.DEMO_MODE), oPositionInfo.Symbol, "SYM")
        Else
            sValue = sValue & OptionContractDescriptionShort(oPositionInfo.Symbol, False)
        End If

        Return sValue
    End Function

    ''' <summary>
    ''' Classifies the target points against the last close. All targets above the close is Bullish;
    ''' all below is Bearish; a mix is Neutral, refined by the average. For example, with a close of
    ''' 50 and targets at 48 and 56, the set is mixed and the average is 52, so the result is
    ''' NeutralBullish. With no bars the result is Bullish; with no points, eDirection keeps the
    ''' enum's default value.
    ''' </summary>
    Private Function GetDirection() As COptionFinder.enuDirection
        Dim nRecord As Integer
        Dim aoTargets() As System.Drawing.PointF
        Dim aoPoints() As System.Drawing.PointF
        Dim bBullish As Boolean = True
        Dim bBearish As Boolean = True
        Dim fCurrent As Single
        Dim fAverage As Single
        Dim i As Integer
        Dim oPt As System.Drawing.PointF
        Dim eDirection As COptionFinder.enuDirection
        Dim fTotal As Single

        nRecord = CTradePlanUtils.GetLastRec(Me.moDP)
        If nRecord < 0 Then Return COptionFinder.enuDirection.enuBullish

        If Not moGraph Is Nothing Then
            aoTargets = CType(moGraph.GetProperties(VTBase70.enuGraphProp.enuGraphPoints), System.Drawing.PointF())
        End If

        aoPoints = COptionFinder.GetTargetPoints(True, Me.moDP, moSettings, aoTargets, nRecord)
        If Not (aoPoints Is Nothing) AndAlso (aoPoints.Length > 0) Then
            fCurrent = moDP.Close(nRecord)

            For i = 0 To (aoPoints.Length - 1)
                oPt = aoPoints(i)
                bBullish = bBullish AndAlso (oPt.Y > fCurrent)
                bBearish = bBearish AndAlso (oPt.Y < fCurrent)
                fTotal = fTotal + oPt.Y
            Next

            fAverage = (fTotal / aoPoints.Length)

            Select Case True
                Case bBullish
                    eDirection = COptionFinder.enuDirection.enuBullish
                Case bBearish
                    eDirection = COptionFinder.enuDirection.enuBearish
                Case Else
                    eDirection = COptionFinder.enuDirection.enuNeutral
            End Select

            If eDirection = COptionFinder.enuDirection.enuNeutral Then
                If fAverage > fCurrent Then
                    eDirection = COptionFinder.enuDirection.enuNeutralBullish
                ElseIf fAverage < fCurrent Then
                    eDirection = COptionFinder.enuDirection.enuNeutralBearish
                End If
            End If
        End If

        Return eDirection
    End Function

    Private Sub UpdatePositionGridRowSize()
        Dim g As System.Drawing.Graphics
        Dim s As String

        If mdvPositions.Count > 0 Then
            s = CType(mdvPositions.Item(0).Item("Position"), String)
            g = Me.tdbPositions.CreateGraphics()
            ' Every row takes the height of the first visible position string plus one pixel, so
            ' multi-line leg lists fit. The graphics object is released after measuring.
            Me.tdbPositions.RowHeight = CInt(g.MeasureString(s, Me.tdbPositions.Font).Height) + 1
            g.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Returns "" when nothing valid is selected. SelectTemplate treats "" as nothing to look for.
    ''' </summary>
    Private Function GetSelectedTemplate() As String
        Dim nRowsIndex As Integer

        If Me.tdbPlans.SelectedRows.Count > 0 Then
            nRowsIndex = Me.tdbPlans.SelectedRows.Item(0)
            If (nRowsIndex >= 0) AndAlso (nRowsIndex < Me.mdvPlans.Count) Then
                Return CType(Me.mdvPlans.Item(nRowsIndex).Item("Template"), String)
            End If
        End If

        Return ""
    End Function

    Private Function GetSelectedResult() As COptionFinderResult
        Dim nRowsIndex As Integer
        Dim nResultsIndex As Integer

        ' A result counts as selected only if both grids have a selection. The position's view
        ' index is mapped through ResultsIndex to mlistResults, and any out-of-range index gives
        ' Nothing.
        If Me.tdbPlans.SelectedRows.Count <= 0 Then Return Nothing
        If Me.tdbPositions.SelectedRows.Count <= 0 Then Return Nothing
        nRowsIndex = Me.tdbPositions.SelectedRows.Item(0)
        If (nRowsIndex < 0) OrElse (nRowsIndex >= Me.mdvPositions.Count) Then Return Nothing

        nResultsIndex = CType(Me.mdvPositions.Item(nRowsIndex).Item("ResultsIndex"), Integer)
        If (nResultsIndex >= 0) AndAlso (nResultsIndex < mlistResults.Count) Then
            Return mlistResults.Item(nResultsIndex)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Clears the plan selection and selects the first row whose name matches case-insensitively.
    ''' If there is no match, row 0 is selected only when bForceSelection is set; otherwise nothing
    ''' stays selected.
    ''' </summary>
    Private Sub SelectTemplate(ByVal sTemplate As String, ByVal bForceSelection As Boolean)
        Dim nRowsIndex As Integer
        Dim oRowView As DataRowView

        Me.tdbPlans.SelectedRows.Clear()
        If (Not sTemplate Is Nothing) AndAlso (sTemplate.Length > 0) Then
            For nRowsIndex = 0 To (Me.mdvPlans.Count - 1)
                oRowView = Me.mdvPlans.Item(nRowsIndex)
                If (StrComp(CType(oRowView.Item("Template"), String), sTemplate, CompareMethod.Text) = 0) Then
                    Me.moGridPlans.SelectRow(nRowsIndex)
                    Exit Sub
                End If
            Next
        End If
        If (bForceSelection) Then
            Me.moGridPlans.SelectRow(0)
        End If
    End Sub

    Private Sub KeepSelectedRowsInView()
        Dim nSelRowsIndex As Integer

        If Me.tdbPlans.SelectedRows.Count > 0 Then
            nSelRowsIndex = Me.tdbPlans.SelectedRows.Item(0)
            If (nSelRowsIndex >= 0) AndAlso (nSelRowsIndex < Me.mdvPlans.Count) Then
                ' When the selected row is the top visible row, the grid scrolls back one row so
                ' the row above it is also visible.
                If Me.tdbPlans.FirstRow = nSelRowsIndex Then
                    Me.tdbPlans.ScrollGrid(0, -1)
                End If
            End If
        End If

        If Me.tdbPositions.SelectedRows.Count > 0 Then
            nSelRowsIndex = Me.tdbPositions.SelectedRows.Item(0)
            If (nSelRowsIndex >= 0) AndAlso (nSelRowsIndex < Me.mdvPositions.Count) Then
                If Me.tdbPositions.FirstRow = nSelRowsIndex Then
                    Me.tdbPositions.ScrollGrid(0, -1)
                End If
            End If
        End If
    End Sub

    Private Sub InitGraph(ByVal oGraph As VTBase70.IOTGraph)
        Dim nRecord As Integer
        Dim aoPoints() As System.Drawing.PointF

        ' Without a supplied graph, a target drawing is created from the settings' target points
        ' (no existing targets), added to the chart's price zone and anchored at the first point.
        ' That point's bar offset is converted to a date.
        If (oGraph Is Nothing) Then
            nRecord = CTradePlanUtils.GetLastRec(Me.moDP)
            If (nRecord < 0) Then Exit Sub
            aoPoints = COptionFinder.GetTargetPoints(True, Me.moDP, Me.moSettings, Nothing, nRecord)
            Me.moGraph = New VTGraphs70.CDrawTarget()
            Me.moGraph.GraphScale = 1%
            moOTUtility.AddGraph(moDP.Symbol, moDP.Country, moDP.Exchange, moDP.SymbolType, moDP.Periodicity, moDP.Compression, Me.moGraph)
            Me.moGraph.SetProperties(VTBase70.enuGraphProp.enuGraphPropChartZone, VTBase70.enuPCDChartZone.enuChartZonePricePlot)
            Me.moGraph.SetProperties(VTBase70.enuTrendlineProp.enuLinePropStyle, VTBase70.enuLineStyle.enuLineStyleSolid)
            Me.moGraph.SetProperties(VTBase70.enuTrendlineProp.enuLinePropDate1, Me.moDP.ConvertTBOToDate(aoPoints(0).X, Me.moDP.Periodicity, Me.moDP.Compression))
            Me.moGraph.SetProperties(VTBase70.enuTrendlineProp.enuLinePropPrice1, aoPoints(0).Y)
            Me.moGraph.SetProperties(VTBase70.enuGraphProp.enuGraphPropUpdateModel, True)
        Else
            Me.moGraph = oGraph
        End If
    End Sub

    Private Sub InitPricesData()
        Me.mdtPrices = New DataTable("Prices")
        Me.mdtPrices.Columns.Add("Symbol", GetType(String))
        ' Column order here must match the value order in DisplayPrices' Rows.Add calls and the 13
        ' widths in InitPriceGrid.
        Me.mdtPrices.Columns.Add("Last", GetType(Single))
        Me.mdtPrices.Columns.Add("Bid", GetType(Single))
        Me.mdtPrices.Columns.Add("Ask", GetType(Single))
        Me.mdtPrices.Columns.Add("Theo Last", GetType(Single))
        Me.mdtPrices.Columns.Add("Vol", GetType(Single))
        Me.mdtPrices.Columns.Add("PrevVol", GetType(Single))
        Me.mdtPrices.Columns.Add("OpenInt", GetType(Single))
        Me.mdtPrices.Columns.Add("Delta", GetType(Single))
        Me.mdtPrices.Columns.Add("Theta", GetType(Single))
        Me.mdtPrices.Columns.Add("Gamma", GetType(Single))
        Me.mdtPrices.Columns.Add("Vega", GetType(Single))
        Me.mdtPrices.Columns.Add("IV", GetType(Single))

    End Sub

    Private Sub InitPriceGrid(ByVal oIni As CIni)
        Dim nWidths() As Integer = New Integer() {150, 60, 60, 60, 60, 60, 60, 60, 60, 60, 60, 60, 60}

        ' The table is bound before the grid is set up, so the named columns exist for the
        ' NumberFormat assignments below.
        Me.tdbPrices.SetDataBinding(Me.mdtPrices, "", False)

        InitGrid(Me.tdbPrices)
        LoadGrid(oIni, Me.tdbPrices, nWidths)

        Me.tdbPrices.MarqueeStyle = MarqueeEnum.NoMarquee
        ' Setting NumberFormat to "FormatText Event" sends these columns' display text through
        ' tdbPrices_FormatText.
        Me.tdbPrices.Columns("Bid").NumberFormat = "FormatText Event"
        Me.tdbPrices.Columns("Ask").NumberFormat = "FormatText Event"
        Me.tdbPrices.Columns("Last").NumberFormat = "FormatText Event"
        Me.tdbPrices.Columns("Theo Last").NumberFormat = "FormatText Event"
        Me.tdbPrices.Columns("Delta").NumberFormat = "FormatText Event"
        Me.tdbPrices.Columns("Theta").NumberFormat = "FormatText Event"
        Me.tdbPrices.Columns("Gamma").NumberFormat = "FormatText Event"
        Me.tdbPrices.Columns("Vega").NumberFormat = "FormatText Event"
        Me.tdbPrices.Columns("IV").NumberFormat = "FormatText Event"

        tdbPrices.AllowSort = False

    End Sub

    Private Sub DisplayPrices(ByVal oDP As VTBase70.CNSDPBase, ByVal aoPositions() As VTBase70.CPositionInfo)
        Dim oDPInter As VTBase70.CNSDPBase
        Dim bEOD As Boolean
        Dim fCurDay As Single
        Dim fCurDay2 As Single
        Dim fCurNight As Single
        Dim fCurNight2 As Single
        Dim fCurTheo As Single
        Dim fCurTheo2 As Single
        Dim fCurDelta As Single
        Dim fCurDelta2 As Single
        Dim fCurGamma As Single
        Dim fCurGamma2 As Single
        Dim fCurTheta As Single
        Dim fCurTheta2 As Single
        Dim fCurVega As Single
        Dim fCurVega2 As Single
        Dim nLatestRecord As Integer
        Dim nInterRecord As Integer
        Dim nSign As Integer
        Dim nPos As Integer
        Dim sListing As String
        Dim aoChain() As VTBase70.IOptionContract
        Dim aoChainsByExpiration As SortedList(Of Date, VTBase70.IOptionContract())
        Dim aoChainsByExpiration_Put As SortedList(Of Date, VTBase70.IOptionContract())
        Dim oContract As VTBase70.IOptionContract
        Dim oPos As VTBase70.CPositionInfo
        Dim oRT As VTProcess70.CRTData

        ' Theoretical closes, rates, IVs and the net position value are all read from the daily
        ' series.
        oDPInter = oDP.GetDP(VTBase70.enuDPConfirmation.enuDPConfirmationTimeFrame, VTBase70.enuPeriodicity.enuPeriodDaily, 1)
        Me.mdtPrices.Rows.Clear()
        Call Me.tdbPrices.SetDataBinding(Me.mdtPrices, "", True)
        ' Chains are grouped by expiration, with the calls in one list and the puts in the other,
        ' so a leg is looked up by its own type and expiration.
        aoChainsByExpiration = oDP.OptionData.GetSortedChainGroupedByDate(True)
        aoChainsByExpiration_Put = oDP.OptionData.GetSortedChainGroupedByDate(False)

        ' In replay and demo modes, records are found at the simulated current time, and live-only
        ' fields (bid, ask, volume, open interest) are shown as 0. Otherwise the last records are
        ' used.
        bEOD = (goGlobals.Mode = VTBase70.enuMode.REPLAY_MODE) Or (goGlobals.Mode = VTBase70.enuMode.DEMO_MODE)
        If bEOD Then
            nLatestRecord = oDP.FindRecordByDate(goGlobals.OT_Now())
            nInterRecord = oDPInter.FindRecordByDate(goGlobals.OT_Now())
        Else
            nLatestRecord = oDP.NumRec - 1
            nInterRecord = oDPInter.NumRec - 1
        End If

        For nPos = 0 To aoPositions.Length - 1
            oPos = aoPositions(nPos)
            sListing = BuildPositionString(aoPositions(nPos))

            If oPos.SymbolType = VTBase70.enuSymbolType.enuSymbolTypeOption Then
                aoChain = Nothing
                oContract = Nothing

                If oPos.Contract.Call Then
                    If aoChainsByExpiration.ContainsKey(oPos.Contract.ExpirationDate) Then
                        aoChain = aoChainsByExpiration(oPos.Contract.ExpirationDate)
                    End If
                Else
                    If aoChainsByExpiration_Put.ContainsKey(oPos.Contract.ExpirationDate) Then
                        aoChain = aoChainsByExpiration_Put(oPos.Contract.ExpirationDate)
                    End If
                End If

                If Not (aoChain Is Nothing) Then
                    Dim nChainPos As Integer
                    ' The chain is searched by strike. If more than one contract has the same
                    ' strike, the last one found is used.
                    For nChainPos = 0 To (aoChain.Length - 1)
                        If (aoChain(nChainPos).Contract.StrikePrice = oPos.Contract.StrikePrice) Then
                            oContract = aoChain(nChainPos)
                        End If
                    Next
                End If

                If Not (oContract Is Nothing) Then
                    ' Greeks are signed by the quantity's sign, so a short leg shows negative
                    ' delta. The theo column uses the contract's historical close on the daily
                    ' record.
                    nSign = VTUtility70.modUtility.TIIf(oPos.Quantity < 0, -1, 1)
                    Me.mdtPrices.Rows.Add(sListing, oContract.Last, VTUtility70.modUtility.TIIf(bEOD, 0, oContract.Bid), VTUtility70.modUtility.TIIf(bEOD, 0, oContract.Ask), oContract.HistClose(oDPInter, nInterRecord), VTUtility70.modUtility.TIIf(bEOD, 0, oContract.Volume), VTUtility70.modUtility.TIIf(bEOD, 0, oContract.PrevVolume), VTUtility70.modUtility.TIIf(bEOD, 0, oContract.OpenInterest), oContract.Delta * nSign, oContract.Theta * nSign, oContract.Gamma * nSign, oContract.Vega * nSign, oContract.IV)
                    fCurTheo = oContract.Last
                    fCurNight = oContract.Bid
                    fCurDay = oContract.Ask
                    fCurDelta = oContract.Delta
                    fCurTheta = oContract.Theta
                    fCurGamma = oContract.Gamma
                    fCurVega = oContract.Vega
                Else
                    ' When the contract is not in the chain, its value, delta/gamma/theta and vega
                    ' are modelled from the latest close, the strike, and the leg's rate and IV on
                    ' the daily record. OptionCalculateVega takes expiration before date, which is
                    ' why the argument order differs here.
                    Call CalculateOptionValue(oPos.Contract.Call, oDP.Close(nLatestRecord), oPos.Contract.StrikePrice, oPos.Interest(nInterRecord), oPos.IV(nInterRecord), oDP.Date(nLatestRecord), oPos.Contract.ExpirationDate, fCurTheo)
                    Call OptionCalculateDeltaGammaTheta(oPos.Contract.Call, oDP.Close(nLatestRecord), oPos.Contract.StrikePrice, oPos.Interest(nInterRecord), oPos.IV(nInterRecord), oDP.Date(nLatestRecord), oPos.Contract.ExpirationDate, fCurDelta, fCurGamma, fCurTheta)
                    Call OptionCalculateVega(oPos.Contract.Call, oDP.Close(nLatestRecord), oPos.Contract.StrikePrice, oPos.Interest(nInterRecord), oPos.IV(nInterRecord), oPos.Contract.ExpirationDate, oDP.Date(nLatestRecord), fCurVega)
                    Me.mdtPrices.Rows.Add(sListing, Math.Round(fCurTheo, 2), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, fCurDelta, fCurTheta, fCurGamma, fCurVega, oPos.IV(nInterRecord))
                    fCurNight = fCurTheo
                    fCurDay = fCurTheo
                End If

            Else
                fCurTheo = oDP.Close(nLatestRecord)

                ' For the underlying, the close is used for both sides in end-of-day conditions.
                ' Otherwise the live bid and ask come from a data-server reference, which is
                ' released after it is read.
                If bEOD OrElse goDataServer.EOD Then
                    fCurNight = fCurTheo
                    fCurDay = fCurTheo
                    Me.mdtPrices.Rows.Add(sListing, oDP.Close(nLatestRecord), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                Else
                    oRT = goDataServer.GetReference(oPos.Symbol, oPos.Country, oPos.Exchange, oPos.SymbolType, Nothing)
                    fCurNight = oRT.GetRTFieldDouble(VTBase70.enuField.enuFieldBid)
                    fCurDay = oRT.GetRTFieldDouble(VTBase70.enuField.enuFieldAsk)
                    Me.mdtPrices.Rows.Add(sListing, oDP.Close(nLatestRecord), fCurNight, fCurDay, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                    goDataServer.FreeReference(oRT, Nothing)
                End If

                ' One unit of the underlying counts as delta 1 with no theta, gamma or vega. Long
                ' 100 shares add 100 * 1 / 100 = 1 to the net delta, short 100 add -1.
                fCurDelta = 1
                fCurTheta = 0
                fCurGamma = 0
                fCurVega = 0
            End If

            ' Each leg adds quantity × value / 100 to the net row. Long legs add their bid to the
            ' Bid total and their ask to the Ask total, and short legs swap them. For example,
            ' long 200 at a bid of 1.50 adds 3.00, and short 100 at an ask of 2.00 adds -2.00, so
            ' the net Bid total is 1.00.
            fCurTheo2 = fCurTheo2 + (oPos.Quantity * fCurTheo / 100)
            fCurNight2 = fCurNight2 + (oPos.Quantity * VTUtility70.modUtility.TIIf(oPos.Quantity > 0, fCurNight, fCurDay) / 100)
            fCurDay2 = fCurDay2 + (oPos.Quantity * VTUtility70.modUtility.TIIf(oPos.Quantity > 0, fCurDay, fCurNight) / 100)
            fCurTheta2 = fCurTheta2 + (oPos.Quantity * fCurTheta / 100)
            fCurDelta2 = fCurDelta2 + (oPos.Quantity * fCurDelta / 100)
            fCurGamma2 = fCurGamma2 + (oPos.Quantity * fCurGamma / 100)
            fCurVega2 = fCurVega2 + (oPos.Quantity * fCurVega / 100)
        Next

        ' The net row shows 0 for bid and ask in replay and demo modes. Its theo column is
        ' CTradeStats.PositionValue rounded and divided by 100, the same scale as the per-leg
        ' sums.
        Me.mdtPrices.Rows.Add("Net Position", Math.Round(fCurTheo2, 2), VTUtility70.modUtility.TIIf(bEOD, 0, Math.Round(fCurNight2, 2)), VTUtility70.modUtility.TIIf(bEOD, 0, Math.Round(fCurDay2, 2)), Math.Round(VTUtility70.CTradeStats.PositionValue(aoPositions, oDPInter, nInterRecord), 2) / 100, Nothing, Nothing, Nothing, fCurDelta2, fCurTheta2, fCurGamma2, fCurVega2, Nothing)
    End Sub

    Private Sub tdbPrices_FormatText(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FormatTextEventArgs) Handles tdbPrices.FormatText
        Dim sPath As String = String.Empty
        Try
            ' Empty cells are left as they are.
            If e.Value = "" Or e.Value Is Nothing Then
                Exit Sub
            End If

            Select Case True
                Case StrComp(e.Column.DataField, "Bid", CompareMethod.Text) = 0 Or StrComp(e.Column.DataField, "Ask", CompareMethod.Text) = 0 Or StrComp(e.Column.DataField, "Last", CompareMethod.Text) = 0 Or StrComp(e.Column.DataField, "Theo Last", CompareMethod.Text) = 0
                    ' Price columns show the currency symbol with two decimals, so 1.5 becomes
                    ' "$1.50" under a US culture. A zero or non-numeric price is blanked.
                    If IsNumeric(e.Value) AndAlso CType(e.Value, Single) <> 0 Then
                        e.Value = Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol & Format(CType(e.Value, Single), "0.00")
                    Else
                        e.Value = ""
                    End If
                Case StrComp(e.Column.DataField, "Delta", CompareMethod.Text) = 0 OrElse StrComp(e.Column.DataField, "Theta", CompareMethod.Text) = 0 OrElse StrComp(e.Column.DataField, "Gamma", CompareMethod.Text) = 0 OrElse StrComp(e.Column.DataField, "Vega", CompareMethod.Text) = 0 OrElse StrComp(e.Column.DataField, "IV", CompareMethod.Text) = 0
                    ' Greeks and IV are shown with three decimals, for example 0.4567 becomes
                    ' "0.457".
                    If IsNumeric(e.Value) Then
                        e.Value = Format(CType(e.Value, Single), "0.000")
                    End If
            End Select

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPath)
            LogError(ex, _
                Err.Number, _
                Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPath, _
                True)
        End Try
    End Sub

    ''' <summary>
    ''' Vega of an option on dDate: the change of its model value (modOptionsUtils.CalculateOptionValue)
    ''' for one point of volatility (0.01), taken over a point either side of fVolatility. Left as
    ''' it was when the option has no value there.
    ''' </summary>
    Friend Shared Sub OptionCalculateVega(ByVal bCall As Boolean, ByVal fStockPrice As Single, ByVal fStrike As Single, ByVal fInterestRate As Single, ByVal fVolatility As Single, ByVal dExpiration As Date, ByVal dDate As Date, ByRef fVega As Single)
        Const VOLATILITY_POINT As Single = 0.01!
        Dim fValueUp As Single
        Dim fValueDown As Single

        ' At a volatility of 0.01 or less the lower step would not be positive, so fVega keeps its
        ' incoming value. For example, at IV 0.30 the model values at 0.31 and 0.29, say 2.10 and
        ' 1.90, give a vega of 0.10.
        If fVolatility <= VOLATILITY_POINT Then Exit Sub
        If Not CalculateOptionValue(bCall, fStockPrice, fStrike, fInterestRate, fVolatility + VOLATILITY_POINT, dDate, dExpiration, fValueUp) Then Exit Sub
        If Not CalculateOptionValue(bCall, fStockPrice, fStrike, fInterestRate, fVolatility - VOLATILITY_POINT, dDate, dExpiration, fValueDown) Then Exit Sub
        fVega = (fValueUp - fValueDown) / 2
    End Sub

    ''' <summary>
    ''' -1 for the offset directions that go below their base price, 1 for the others (as
    ''' COrderUtils.GetPriceFromOffset applies them).
    ''' </summary>
    Private Shared Function OffsetSign(ByVal nDirection As VTBase70.IOrder.enuOffsetDirection) As Integer
        Select Case nDirection
            Case VTBase70.IOrder.enuOffsetDirection.enuBelowClose, VTBase70.IOrder.enuOffsetDirection.enuBelowLow, VTBase70.IOrder.enuOffsetDirection.enuBelowPriorFill, _
                 VTBase70.IOrder.enuOffsetDirection.enuBelowClosePrior, VTBase70.IOrder.enuOffsetDirection.enuBelowLowPrior, VTBase70.IOrder.enuOffsetDirection.enuBelowOpen
                Return -1
            Case Else
                Return 1
        End Select
    End Function

    ''' <summary>
    ''' The offset, in average true ranges of fATR, that puts fPrice on the nDirection side of fBase.
    ''' </summary>
    Private Shared Function CalculateATROffset(ByVal nDirection As VTBase70.IOrder.enuOffsetDirection, ByVal fATR As Double, ByVal fPrice As Double, ByVal fBase As Double) As Double
        ' A non-positive ATR gives 0. For example, with the open at 50, a loss price of 47, an ATR
        ' of 2 and a below-open direction, the result is -1 × (47 - 50) / 2 = 1.5.
        If fATR <= 0 Then Return 0
        Return OffsetSign(nDirection) * (fPrice - fBase) / fATR
    End Function

    ''' <summary>
    ''' The offset, in percent of fBase, that puts fPrice on the nDirection side of fBase.
    ''' </summary>
    Private Shared Function CalculatePercentOffset(ByVal nDirection As VTBase70.IOrder.enuOffsetDirection, ByVal fPrice As Double, ByVal fBase As Double) As Double
        ' A zero base gives 0. For example, with a base of 50 and a price of 47 below the open,
        ' the result is -1 × (-3) × 100 / 50 = 6 percent.
        If fBase = 0 Then Return 0
        Return OffsetSign(nDirection) * (fPrice - fBase) * 100 / fBase
    End Function

    ''' <summary>
    ''' The offset, in points, that puts fPrice on the nDirection side of fBase.
    ''' </summary>
    Private Shared Function CalculatePointsOffset(ByVal nDirection As VTBase70.IOrder.enuOffsetDirection, ByVal fPrice As Double, ByVal fBase As Double) As Double
        ' For example, with a base of 50 and a price of 53 above the open, the result is 1 × 3 = 3
        ' points; the same price with a below direction gives -3.
        Return OffsetSign(nDirection) * (fPrice - fBase)
    End Function

End Class
