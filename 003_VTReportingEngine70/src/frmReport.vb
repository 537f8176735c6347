' Shows a Crystal Reports document in a viewer form, lets the user re-sort it from two list boxes,
' and keeps the window state and position for each report type in an INI store. Initialize
' supplies the report, title, sort fields and report type. The report type forms part of the key
' that Load reads and Closing writes. Picking a sort field or direction calls DoSort, which
' changes the report's first sort field, refreshes it and re-applies its parameters.
Imports VTBase70
Imports VTUtility70
Imports VTDataStoreAPI70
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Friend Class frmReport
	Inherits VTBase70.frmBase
	
	Private INI_DB As String = "OT.otd" 'ODBC file name
	Private INI_TABLE As String = "INI" 'ODBC table name
	Private INI_ITEM_WINDOW_STATE As String = "WindowState" 'stores form state
	Private SORT_ASCENDING As Integer = 0
	Private SORT_DESCENDING As Integer = 1
	
	''' <summary>
	''' Built from AppPath when the instance is created.
	''' </summary>
	Private msINI_PATH As String = AppPath & "\" & INI_DB
	
	''' <summary>
	''' Set by Initialize; it is the suffix of the INI key and decides whether drill-down is
	''' allowed.
	''' </summary>
	Private mnReportType As enuReportTypes
	''' <summary>
	''' Keys are database field names and values are display text. The list box is filled from
	''' Values in SortedList order, so a list index is also the index for GetKey in DoSort.
	''' </summary>
	Private mcolSortFields As SortedList
	
	Public Sub New()
		MyBase.New()
		
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		
		'Add any initialization after the InitializeComponent() call
		Me.Icon = New System.Drawing.Icon(AppPath & "\Bitmaps\VisualTrader.ico")
	End Sub
			
	Private Sub frmReport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim sMsg As String
		Dim sKey As String
		Dim ws As FormWindowState
		
		sMsg = ""
		Try
			With New CIni(msINI_PATH, INI_TABLE)
				' For a form named frmReport showing enuSymbolPerformanceSummary, the key is
				' "frmReport_SymbolPerformanceSummary".
				sKey = Me.Name & "_" & TranslateReportType(mnReportType)
				' Defaults to Maximized when nothing has been saved under this key.
				ws = CType(.LoadData(sKey, "WindowState", CInt(System.Windows.Forms.FormWindowState.Maximized)), System.Windows.Forms.FormWindowState)
				' Only a saved Normal state restores the saved location and size; every other
				' value opens the form maximized.
				If ws = FormWindowState.Normal Then
					.RestoreFormPosition(Me, sKey, Me.Location, Me.Size)
					.Dispose()
					Me.WindowState = ws
				Else
					Me.WindowState = FormWindowState.Maximized
				End If
				.Dispose()
			End With
			
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sMsg)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, True)
		End Try
	End Sub
	
	Private Sub frmReport_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
		Dim sMsg As String = ""
		Dim sKey As String
		
		Try
			With New CIni(msINI_PATH, INI_TABLE)
				sKey = Me.Name & "_" & TranslateReportType(mnReportType)
				' A minimized form saves nothing, so the values from the last non-minimized close
				' stay in the store.
				If Me.WindowState <> FormWindowState.Minimized Then
					.SaveData(sKey, INI_ITEM_WINDOW_STATE, CInt(Me.WindowState))
					.SaveFormPosition(Me, sKey)
				End If
				.Dispose()
			End With
			
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sMsg)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, True)
		End Try
	End Sub
	
	''' <summary>
	''' Attached in Initialize rather than with Handles, so it fires only after the lists hold their
	''' first selection.
	''' </summary>
	Private Sub lstSortFields_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Dim sMsg As String = ""
		
		Try
			Call DoSort()
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sMsg)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, True)
		End Try
	End Sub
	
	Private Sub lstDirection_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Dim sMsg As String = ""
		
		Try
			Call DoSort()
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sMsg)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, True)
		End Try
	End Sub
	
	Public Sub Initialize(ByVal nReportType As enuReportTypes, ByVal oReport As ReportDocument, ByVal sReportTitle As String, ByVal colSortFields As SortedList)
		Dim sSF As String
		
		Me.Text = TL("Viewing ") & sReportTitle
		
		'set the sort by's
		mcolSortFields = colSortFields
		' With no sort fields, the viewer is docked to fill the form.
		If Not mcolSortFields Is Nothing Then
			If mcolSortFields.Count > 0 Then
				' populate the sort fields list
				For Each sSF In mcolSortFields.Values
					lstSortFields.Items.Add(sSF)
				Next sSF
				' select the first sort field and direction
				lstSortFields.SelectedIndex = 0
				' Index 0 of the direction list matches SORT_ASCENDING.
				lstDirection.SelectedIndex = 0
				' The handlers are added only after the initial selections are set. DoSort reads
				' crvReport.ReportSource, which is assigned further down in this method, so an
				' earlier call would find no report.
				AddHandler lstSortFields.SelectedIndexChanged, AddressOf lstSortFields_SelectedIndexChanged
				AddHandler lstDirection.SelectedIndexChanged, AddressOf lstDirection_SelectedIndexChanged
			Else
				crvReport.Dock = DockStyle.Fill
			End If
		Else
			crvReport.Dock = DockStyle.Fill
		End If
		
		'store the report type
		mnReportType = nReportType
		
		'set the report to be displayed
		crvReport.ReportSource = oReport
		' Drill-down is turned off only for the strategy performance summary and the strategy
		' portfolio simulation.
		crvReport.EnableDrillDown = (mnReportType <> enuReportTypes.enuStrategyPerformanceSummary And mnReportType <> enuReportTypes.enuStrategyPortfolioSimulation)
		
	End Sub
	
	''' <summary>
	''' Returns the text used as the INI key suffix. Both closed-positions types map to the same
	''' text, so they share one saved window state. Unmatched values give "UnknownReport".
	''' </summary>
	Private Shared Function TranslateReportType(ByVal nReportType As enuReportTypes) As String
		
		Select Case nReportType
			Case enuReportTypes.enuGARuleSummary : TranslateReportType = "GARuleSummary"
			Case enuReportTypes.enuStrategyPerformanceSummary : TranslateReportType = "StrategyPerformanceSummary"
			Case enuReportTypes.enuStrategyPerformanceDetail : TranslateReportType = "StrategyPerformanceDetail"
			Case enuReportTypes.enuStrategyPortfolioSimulation : TranslateReportType = "StrategyPortfolioSimulation"
			Case enuReportTypes.enuSymbolPerformanceSummary : TranslateReportType = "SymbolPerformanceSummary"
			Case enuReportTypes.enuSymbolPerformanceDetail : TranslateReportType = "SymbolPerformanceDetail"
			Case enuReportTypes.enuSymbolPortfolioSimulation : TranslateReportType = "SymbolPortfolioSimulation"
			Case enuReportTypes.enuSystemsPerformance : TranslateReportType = "SystemsPerformance"
			Case enuReportTypes.enuSystemsSummary : TranslateReportType = "SystemsSummary"
			Case enuReportTypes.enuVoteLineReport : TranslateReportType = "VoteLineReport"
			Case enuReportTypes.enuVoteLineSummary : TranslateReportType = "VoteLineSummary"
			Case enuReportTypes.enuPortfolioAccountSummary : TranslateReportType = "PortfolioAccountSummary"
			Case enuReportTypes.enuPortfolioOrdersPending : TranslateReportType = "PortfolioOrdersPending"
			Case enuReportTypes.enuPortfolioOpenPositions : TranslateReportType = "PortfolioOpenPositions"
			Case enuReportTypes.enuPortfolioClosedPositions : TranslateReportType = "PortfolioClosedPositions"
			Case enuReportTypes.enuPortfolioClosedPositionsDetail : TranslateReportType = "PortfolioClosedPositions"
			Case enuReportTypes.enuPortfolioScheduleD : TranslateReportType = "PortfolioScheduleD"
			Case enuReportTypes.enuTradeReport : TranslateReportType = "Equity Trade Report"
			Case enuReportTypes.enuTradesStatsReport : TranslateReportType = "Equity Trades Statistics Report"
			Case enuReportTypes.enuConsensusReport : TranslateReportType = "Consensus Report"
			Case Else : TranslateReportType = "UnknownReport"
		End Select
		
	End Function
	Private Sub DoSort()
		Dim colParameters As ParameterFields
		Dim nIndex As Integer
		Dim prmField As ParameterField
		Dim oRD As ReportDocument
		Dim sSortField As String

		If lstSortFields.SelectedIndex >= 0 Then
			' Maps the selected list position back to the field name through the SortedList key.
			sSortField = mcolSortFields.GetKey(lstSortFields.SelectedIndex)
			nIndex = lstDirection.SelectedIndex

			oRD = CType(crvReport.ReportSource, ReportDocument)
			' For the trade report, an EntryDate sort is carried out on TradeID instead.
			If mnReportType = enuReportTypes.enuTradeReport AndAlso sSortField = "EntryDate" Then
				sSortField = "TradeID"
			End If
			' Only the report's first sort field is changed. The report must already define one,
			' and table 0 must contain the named field.
			oRD.DataDefinition.SortFields.Item(0).Field = oRD.Database.Tables(0).Fields.Item(sSortField)

			' Index 0 sorts ascending; any other index sorts descending, including -1 when nothing
			' is selected.
			If nIndex = SORT_ASCENDING Then
				oRD.DataDefinition.SortFields.Item(0).SortDirection = CrystalDecisions.Shared.SortDirection.AscendingOrder
			Else
				oRD.DataDefinition.SortFields.Item(0).SortDirection = CrystalDecisions.Shared.SortDirection.DescendingOrder
			End If

			' The parameter collection is read before Refresh so that each parameter's current
			' values can be set again by name afterwards.
			colParameters = oRD.ParameterFields
			oRD.Refresh()
			For Each prmField In colParameters
				oRD.SetParameterValue(prmField.Name, prmField.CurrentValues)
			Next prmField
			' Assigning the document back to the viewer makes it show the new order.
			crvReport.ReportSource = oRD
		End If
		
	End Sub

	''' <summary>
	''' Runs each caption and the tooltip through TL for translation.
	''' </summary>
	Protected Overrides Sub TranslateForm()
		Me.Text = TL(Me.Text)

		ToolTip1.SetToolTip(crvReport, TL("Report document."))

	End Sub
End Class
