Partial Public Class ctlTradePlanEditor
    Inherits VTBase70.ctlBase

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlTradePlanEditor))
        Me.fraTradePlanView = New System.Windows.Forms.GroupBox()
        Me.tdbTPView = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.fraVirtuals = New System.Windows.Forms.GroupBox()
        Me.tdbVirtuals = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.lblLinkVirtualsInfo = New System.Windows.Forms.LinkLabel()
        Me.lblVirtualMsg = New System.Windows.Forms.Label()
        Me.fraStopParams = New System.Windows.Forms.GroupBox()
        Me.fraTestStop = New System.Windows.Forms.GroupBox()
        Me.optTestBar = New System.Windows.Forms.RadioButton()
        Me.optTestTick = New System.Windows.Forms.RadioButton()
        Me.chkVirtualBrokerStop = New System.Windows.Forms.CheckBox()
        Me.fraAdjustEntryStop = New System.Windows.Forms.GroupBox()
        Me.lblVirtualUnits = New System.Windows.Forms.Label()
        Me.lblCurrentBar = New System.Windows.Forms.Label()
        Me.lblPriorBar = New System.Windows.Forms.Label()
        Me.optEntryHighLow = New System.Windows.Forms.RadioButton()
        Me.optEntryClose = New System.Windows.Forms.RadioButton()
        Me.cmbVirtualUnits = New System.Windows.Forms.ComboBox()
        Me.optEntryEntry = New System.Windows.Forms.RadioButton()
        Me.optEntryOpen = New System.Windows.Forms.RadioButton()
        Me.fraThresholdStop = New System.Windows.Forms.GroupBox()
        Me.optUseThreshold = New System.Windows.Forms.RadioButton()
        Me.optIgnoreThreshold = New System.Windows.Forms.RadioButton()
        Me.cmdVirtualDefaults = New System.Windows.Forms.Button()
        Me.tdbStopParams = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.fraAdjustStop = New System.Windows.Forms.GroupBox()
        Me.optClosePrice = New System.Windows.Forms.RadioButton()
        Me.optHighLowPrice = New System.Windows.Forms.RadioButton()
        Me.fraVBAEditor = New System.Windows.Forms.GroupBox()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.lblVBAEditor = New System.Windows.Forms.Label()
        Me.cmdFormulaBuilder = New System.Windows.Forms.Button()
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.mnuTradePlan = New System.Windows.Forms.ContextMenu()
        Me.mnuInsertStep = New System.Windows.Forms.MenuItem()
        Me.mnuDeleteStep = New System.Windows.Forms.MenuItem()
        Me.mnuStartStep = New System.Windows.Forms.MenuItem()
        Me.mnuAddCondition = New System.Windows.Forms.MenuItem()
        Me.mnuRemoveCondition = New System.Windows.Forms.MenuItem()
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.tabCondition = New System.Windows.Forms.TabControl()
        Me.tpVirtual = New System.Windows.Forms.TabPage()
        Me.tpOrders = New System.Windows.Forms.TabPage()
        Me.fraOrders = New System.Windows.Forms.GroupBox()
        Me.flpOrders = New System.Windows.Forms.FlowLayoutPanel()
        Me.lblNoOrders = New System.Windows.Forms.Label()
        Me.cmdOrderAdd = New System.Windows.Forms.Button()
        Me.SplitterMiddle = New System.Windows.Forms.Splitter()
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.mnuStopParams = New System.Windows.Forms.ContextMenu()
        Me.mnuStopParamsExpandedView = New System.Windows.Forms.MenuItem()
        Me.fraTradePlanView.SuspendLayout()
        CType(Me.tdbTPView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraVirtuals.SuspendLayout()
        CType(Me.tdbVirtuals, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraStopParams.SuspendLayout()
        Me.fraTestStop.SuspendLayout()
        Me.fraAdjustEntryStop.SuspendLayout()
        Me.fraThresholdStop.SuspendLayout()
        CType(Me.tdbStopParams, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraAdjustStop.SuspendLayout()
        Me.fraVBAEditor.SuspendLayout()
        Me.pnlBottom.SuspendLayout()
        Me.tabCondition.SuspendLayout()
        Me.tpVirtual.SuspendLayout()
        Me.tpOrders.SuspendLayout()
        Me.fraOrders.SuspendLayout()
        Me.pnlTop.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraTradePlanView
        '
        Me.fraTradePlanView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.fraTradePlanView.Controls.Add(Me.tdbTPView)
        Me.fraTradePlanView.Location = New System.Drawing.Point(0, 0)
        Me.fraTradePlanView.Name = "fraTradePlanView"
        Me.fraTradePlanView.Size = New System.Drawing.Size(610, 207)
        Me.fraTradePlanView.TabIndex = 21
        Me.fraTradePlanView.TabStop = False
        Me.fraTradePlanView.Text = "Trade Plan View"
        '
        'tdbTPView
        '
        Me.tdbTPView.AllowArrows = False
        Me.tdbTPView.AllowColSelect = False
        Me.tdbTPView.AllowDrag = True
        Me.tdbTPView.AllowFilter = False
        Me.tdbTPView.AllowRowSelect = False
        Me.tdbTPView.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.tdbTPView.AllowSort = False
        Me.tdbTPView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tdbTPView.ExtendRightColumn = True
        Me.tdbTPView.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbTPView.Location = New System.Drawing.Point(4, 16)
        Me.tdbTPView.Name = "tdbTPView"
        Me.tdbTPView.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbTPView.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbTPView.PreviewInfo.ZoomFactor = 75
        Me.tdbTPView.RecordSelectors = False
        Me.tdbTPView.Size = New System.Drawing.Size(602, 187)
        Me.tdbTPView.TabIndex = 0
        '
        'fraVirtuals
        '
        Me.fraVirtuals.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.fraVirtuals.Controls.Add(Me.tdbVirtuals)
        Me.fraVirtuals.Location = New System.Drawing.Point(4, 24)
        Me.fraVirtuals.Name = "fraVirtuals"
        Me.fraVirtuals.Size = New System.Drawing.Size(307, 377)
        Me.fraVirtuals.TabIndex = 22
        Me.fraVirtuals.TabStop = False
        Me.fraVirtuals.Text = "Virtual Conditions"
        '
        'tdbVirtuals
        '
        Me.tdbVirtuals.AllowArrows = False
        Me.tdbVirtuals.AllowColMove = False
        Me.tdbVirtuals.AllowColSelect = False
        Me.tdbVirtuals.AllowFilter = False
        Me.tdbVirtuals.AllowRowSelect = False
        Me.tdbVirtuals.AllowSort = False
        Me.tdbVirtuals.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tdbVirtuals.ExtendRightColumn = True
        Me.tdbVirtuals.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbVirtuals.Location = New System.Drawing.Point(4, 16)
        Me.tdbVirtuals.Name = "tdbVirtuals"
        Me.tdbVirtuals.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbVirtuals.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbVirtuals.PreviewInfo.ZoomFactor = 75
        Me.tdbVirtuals.RecordSelectors = False
        Me.tdbVirtuals.Size = New System.Drawing.Size(298, 356)
        Me.tdbVirtuals.TabIndex = 2
        Me.tdbVirtuals.Text = "C1TrueDBGrid1"
        '
        'lblLinkVirtualsInfo
        '
        Me.lblLinkVirtualsInfo.Location = New System.Drawing.Point(444, 4)
        Me.lblLinkVirtualsInfo.Name = "lblLinkVirtualsInfo"
        Me.lblLinkVirtualsInfo.Size = New System.Drawing.Size(64, 15)
        Me.lblLinkVirtualsInfo.TabIndex = 30
        Me.lblLinkVirtualsInfo.TabStop = True
        Me.lblLinkVirtualsInfo.Text = "More Info.."
        '
        'lblVirtualMsg
        '
        Me.lblVirtualMsg.Location = New System.Drawing.Point(4, 4)
        Me.lblVirtualMsg.Name = "lblVirtualMsg"
        Me.lblVirtualMsg.Size = New System.Drawing.Size(452, 16)
        Me.lblVirtualMsg.TabIndex = 29
        Me.lblVirtualMsg.Text = "IMPORTANT: OmniTrader must have current data for any virtual condition to be check" & _
            "ed."
        '
        'fraStopParams
        '
        Me.fraStopParams.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraStopParams.Controls.Add(Me.fraTestStop)
        Me.fraStopParams.Controls.Add(Me.chkVirtualBrokerStop)
        Me.fraStopParams.Controls.Add(Me.fraAdjustEntryStop)
        Me.fraStopParams.Controls.Add(Me.fraThresholdStop)
        Me.fraStopParams.Controls.Add(Me.cmdVirtualDefaults)
        Me.fraStopParams.Controls.Add(Me.tdbStopParams)
        Me.fraStopParams.Controls.Add(Me.fraAdjustStop)
        Me.fraStopParams.Location = New System.Drawing.Point(315, 24)
        Me.fraStopParams.Name = "fraStopParams"
        Me.fraStopParams.Size = New System.Drawing.Size(282, 377)
        Me.fraStopParams.TabIndex = 27
        Me.fraStopParams.TabStop = False
        Me.fraStopParams.Text = "Parameters"
        '
        'fraTestStop
        '
        Me.fraTestStop.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraTestStop.Controls.Add(Me.optTestBar)
        Me.fraTestStop.Controls.Add(Me.optTestTick)
        Me.fraTestStop.Location = New System.Drawing.Point(4, 298)
        Me.fraTestStop.Name = "fraTestStop"
        Me.fraTestStop.Size = New System.Drawing.Size(274, 44)
        Me.fraTestStop.TabIndex = 34
        Me.fraTestStop.TabStop = False
        Me.fraTestStop.Text = "Test stop against:"
        '
        'optTestBar
        '
        Me.optTestBar.Location = New System.Drawing.Point(116, 20)
        Me.optTestBar.Name = "optTestBar"
        Me.optTestBar.Size = New System.Drawing.Size(108, 20)
        Me.optTestBar.TabIndex = 10
        Me.optTestBar.Text = "Entire Bar"
        '
        'optTestTick
        '
        Me.optTestTick.Location = New System.Drawing.Point(8, 20)
        Me.optTestTick.Name = "optTestTick"
        Me.optTestTick.Size = New System.Drawing.Size(112, 20)
        Me.optTestTick.TabIndex = 9
        Me.optTestTick.Text = "Last Price"
        '
        'chkVirtualBrokerStop
        '
        Me.chkVirtualBrokerStop.Location = New System.Drawing.Point(12, 348)
        Me.chkVirtualBrokerStop.Name = "chkVirtualBrokerStop"
        Me.chkVirtualBrokerStop.Size = New System.Drawing.Size(198, 22)
        Me.chkVirtualBrokerStop.TabIndex = 33
        Me.chkVirtualBrokerStop.Text = "Use enabled stop as a broker stop."
        Me.chkVirtualBrokerStop.UseVisualStyleBackColor = True
        '
        'fraAdjustEntryStop
        '
        Me.fraAdjustEntryStop.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraAdjustEntryStop.Controls.Add(Me.lblVirtualUnits)
        Me.fraAdjustEntryStop.Controls.Add(Me.lblCurrentBar)
        Me.fraAdjustEntryStop.Controls.Add(Me.lblPriorBar)
        Me.fraAdjustEntryStop.Controls.Add(Me.optEntryHighLow)
        Me.fraAdjustEntryStop.Controls.Add(Me.optEntryClose)
        Me.fraAdjustEntryStop.Controls.Add(Me.cmbVirtualUnits)
        Me.fraAdjustEntryStop.Controls.Add(Me.optEntryEntry)
        Me.fraAdjustEntryStop.Controls.Add(Me.optEntryOpen)
        Me.fraAdjustEntryStop.Location = New System.Drawing.Point(4, 110)
        Me.fraAdjustEntryStop.Name = "fraAdjustEntryStop"
        Me.fraAdjustEntryStop.Size = New System.Drawing.Size(274, 88)
        Me.fraAdjustEntryStop.TabIndex = 32
        Me.fraAdjustEntryStop.TabStop = False
        Me.fraAdjustEntryStop.Text = "Adjust entry stop level based on:"
        '
        'lblVirtualUnits
        '
        Me.lblVirtualUnits.Location = New System.Drawing.Point(8, 66)
        Me.lblVirtualUnits.Name = "lblVirtualUnits"
        Me.lblVirtualUnits.Size = New System.Drawing.Size(68, 16)
        Me.lblVirtualUnits.TabIndex = 33
        Me.lblVirtualUnits.Text = "Units:"
        '
        'lblCurrentBar
        '
        Me.lblCurrentBar.Location = New System.Drawing.Point(8, 42)
        Me.lblCurrentBar.Name = "lblCurrentBar"
        Me.lblCurrentBar.Size = New System.Drawing.Size(68, 16)
        Me.lblCurrentBar.TabIndex = 9
        Me.lblCurrentBar.Text = "Current Bar:"
        '
        'lblPriorBar
        '
        Me.lblPriorBar.Location = New System.Drawing.Point(8, 20)
        Me.lblPriorBar.Name = "lblPriorBar"
        Me.lblPriorBar.Size = New System.Drawing.Size(68, 16)
        Me.lblPriorBar.TabIndex = 8
        Me.lblPriorBar.Text = "Prior Bar:"
        '
        'optEntryHighLow
        '
        Me.optEntryHighLow.Location = New System.Drawing.Point(80, 18)
        Me.optEntryHighLow.Name = "optEntryHighLow"
        Me.optEntryHighLow.Size = New System.Drawing.Size(100, 20)
        Me.optEntryHighLow.TabIndex = 4
        Me.optEntryHighLow.Text = "High\Low Price"
        '
        'optEntryClose
        '
        Me.optEntryClose.Location = New System.Drawing.Point(184, 18)
        Me.optEntryClose.Name = "optEntryClose"
        Me.optEntryClose.Size = New System.Drawing.Size(80, 20)
        Me.optEntryClose.TabIndex = 5
        Me.optEntryClose.Text = "Close Price"
        '
        'cmbVirtualUnits
        '
        Me.cmbVirtualUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbVirtualUnits.Location = New System.Drawing.Point(80, 62)
        Me.cmbVirtualUnits.Name = "cmbVirtualUnits"
        Me.cmbVirtualUnits.Size = New System.Drawing.Size(102, 21)
        Me.cmbVirtualUnits.TabIndex = 8
        '
        'optEntryEntry
        '
        Me.optEntryEntry.Location = New System.Drawing.Point(80, 40)
        Me.optEntryEntry.Name = "optEntryEntry"
        Me.optEntryEntry.Size = New System.Drawing.Size(100, 20)
        Me.optEntryEntry.TabIndex = 6
        Me.optEntryEntry.Text = "Entry Price"
        '
        'optEntryOpen
        '
        Me.optEntryOpen.Location = New System.Drawing.Point(184, 40)
        Me.optEntryOpen.Name = "optEntryOpen"
        Me.optEntryOpen.Size = New System.Drawing.Size(80, 20)
        Me.optEntryOpen.TabIndex = 7
        Me.optEntryOpen.Text = "Open Price"
        '
        'fraThresholdStop
        '
        Me.fraThresholdStop.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraThresholdStop.Controls.Add(Me.optUseThreshold)
        Me.fraThresholdStop.Controls.Add(Me.optIgnoreThreshold)
        Me.fraThresholdStop.Location = New System.Drawing.Point(4, 250)
        Me.fraThresholdStop.Name = "fraThresholdStop"
        Me.fraThresholdStop.Size = New System.Drawing.Size(274, 44)
        Me.fraThresholdStop.TabIndex = 31
        Me.fraThresholdStop.TabStop = False
        Me.fraThresholdStop.Text = "Threshold setting:"
        '
        'optUseThreshold
        '
        Me.optUseThreshold.Location = New System.Drawing.Point(8, 20)
        Me.optUseThreshold.Name = "optUseThreshold"
        Me.optUseThreshold.Size = New System.Drawing.Size(108, 20)
        Me.optUseThreshold.TabIndex = 11
        Me.optUseThreshold.Text = "Use Threshold"
        '
        'optIgnoreThreshold
        '
        Me.optIgnoreThreshold.Location = New System.Drawing.Point(116, 20)
        Me.optIgnoreThreshold.Name = "optIgnoreThreshold"
        Me.optIgnoreThreshold.Size = New System.Drawing.Size(108, 20)
        Me.optIgnoreThreshold.TabIndex = 12
        Me.optIgnoreThreshold.Text = "Ignore Threshold"
        '
        'cmdVirtualDefaults
        '
        Me.cmdVirtualDefaults.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdVirtualDefaults.Location = New System.Drawing.Point(212, 347)
        Me.cmdVirtualDefaults.Name = "cmdVirtualDefaults"
        Me.cmdVirtualDefaults.Size = New System.Drawing.Size(64, 24)
        Me.cmdVirtualDefaults.TabIndex = 13
        Me.cmdVirtualDefaults.Text = "Defaults"
        '
        'tdbStopParams
        '
        Me.tdbStopParams.AllowArrows = False
        Me.tdbStopParams.AllowColMove = False
        Me.tdbStopParams.AllowColSelect = False
        Me.tdbStopParams.AllowFilter = False
        Me.tdbStopParams.AllowRowSelect = False
        Me.tdbStopParams.AllowSort = False
        Me.tdbStopParams.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbStopParams.ExtendRightColumn = True
        Me.tdbStopParams.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbStopParams.Location = New System.Drawing.Point(4, 16)
        Me.tdbStopParams.Name = "tdbStopParams"
        Me.tdbStopParams.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbStopParams.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbStopParams.PreviewInfo.ZoomFactor = 75
        Me.tdbStopParams.RecordSelectors = False
        Me.tdbStopParams.Size = New System.Drawing.Size(274, 90)
        Me.tdbStopParams.TabIndex = 3
        '
        'fraAdjustStop
        '
        Me.fraAdjustStop.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraAdjustStop.Controls.Add(Me.optClosePrice)
        Me.fraAdjustStop.Controls.Add(Me.optHighLowPrice)
        Me.fraAdjustStop.Location = New System.Drawing.Point(4, 202)
        Me.fraAdjustStop.Name = "fraAdjustStop"
        Me.fraAdjustStop.Size = New System.Drawing.Size(274, 44)
        Me.fraAdjustStop.TabIndex = 28
        Me.fraAdjustStop.TabStop = False
        Me.fraAdjustStop.Text = "Adjust stop after entry  based on:"
        '
        'optClosePrice
        '
        Me.optClosePrice.Location = New System.Drawing.Point(116, 20)
        Me.optClosePrice.Name = "optClosePrice"
        Me.optClosePrice.Size = New System.Drawing.Size(108, 20)
        Me.optClosePrice.TabIndex = 10
        Me.optClosePrice.Text = "Close Prices"
        '
        'optHighLowPrice
        '
        Me.optHighLowPrice.Location = New System.Drawing.Point(8, 20)
        Me.optHighLowPrice.Name = "optHighLowPrice"
        Me.optHighLowPrice.Size = New System.Drawing.Size(112, 20)
        Me.optHighLowPrice.TabIndex = 9
        Me.optHighLowPrice.Text = "High\Low Prices"
        '
        'fraVBAEditor
        '
        Me.fraVBAEditor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraVBAEditor.Controls.Add(Me.cmdApply)
        Me.fraVBAEditor.Controls.Add(Me.lblVBAEditor)
        Me.fraVBAEditor.Controls.Add(Me.cmdFormulaBuilder)
        Me.fraVBAEditor.Location = New System.Drawing.Point(315, 24)
        Me.fraVBAEditor.Name = "fraVBAEditor"
        Me.fraVBAEditor.Size = New System.Drawing.Size(282, 377)
        Me.fraVBAEditor.TabIndex = 28
        Me.fraVBAEditor.TabStop = False
        Me.fraVBAEditor.Text = "OmniScript Editor"
        '
        'cmdApply
        '
        Me.cmdApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdApply.Location = New System.Drawing.Point(213, 348)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(64, 24)
        Me.cmdApply.TabIndex = 14
        Me.cmdApply.Text = "Apply"
        '
        'lblVBAEditor
        '
        Me.lblVBAEditor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lblVBAEditor.Location = New System.Drawing.Point(8, 20)
        Me.lblVBAEditor.Name = "lblVBAEditor"
        Me.lblVBAEditor.Size = New System.Drawing.Size(270, 324)
        Me.lblVBAEditor.TabIndex = 6
        Me.lblVBAEditor.Text = "VBA Editor"
        Me.lblVBAEditor.Visible = False
        '
        'cmdFormulaBuilder
        '
        Me.cmdFormulaBuilder.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdFormulaBuilder.Location = New System.Drawing.Point(106, 348)
        Me.cmdFormulaBuilder.Name = "cmdFormulaBuilder"
        Me.cmdFormulaBuilder.Size = New System.Drawing.Size(100, 24)
        Me.cmdFormulaBuilder.TabIndex = 13
        Me.cmdFormulaBuilder.Text = "Formula Builder"
        '
        'mnuTradePlan
        '
        Me.mnuTradePlan.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuInsertStep, Me.mnuDeleteStep, Me.mnuStartStep, Me.mnuAddCondition, Me.mnuRemoveCondition})
        '
        'mnuInsertStep
        '
        Me.mnuInsertStep.Index = 0
        Me.mnuInsertStep.Text = "Insert Step"
        '
        'mnuDeleteStep
        '
        Me.mnuDeleteStep.Index = 1
        Me.mnuDeleteStep.Text = "Delete Step"
        '
        'mnuStartStep
        '
        Me.mnuStartStep.Index = 2
        Me.mnuStartStep.Text = "Start Step"
        '
        'mnuAddCondition
        '
        Me.mnuAddCondition.Index = 3
        Me.mnuAddCondition.Text = "Add Condition"
        '
        'mnuRemoveCondition
        '
        Me.mnuRemoveCondition.Index = 4
        Me.mnuRemoveCondition.Text = "Remove Condition"
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.tabCondition)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 215)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(610, 434)
        Me.pnlBottom.TabIndex = 25
        '
        'tabCondition
        '
        Me.tabCondition.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tabCondition.Controls.Add(Me.tpVirtual)
        Me.tabCondition.Controls.Add(Me.tpOrders)
        Me.tabCondition.ItemSize = New System.Drawing.Size(80, 18)
        Me.tabCondition.Location = New System.Drawing.Point(0, 4)
        Me.tabCondition.Name = "tabCondition"
        Me.tabCondition.SelectedIndex = 0
        Me.tabCondition.Size = New System.Drawing.Size(609, 429)
        Me.tabCondition.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.tabCondition.TabIndex = 1
        '
        'tpVirtual
        '
        Me.tpVirtual.Controls.Add(Me.lblLinkVirtualsInfo)
        Me.tpVirtual.Controls.Add(Me.lblVirtualMsg)
        Me.tpVirtual.Controls.Add(Me.fraVirtuals)
        Me.tpVirtual.Controls.Add(Me.fraStopParams)
        Me.tpVirtual.Controls.Add(Me.fraVBAEditor)
        Me.tpVirtual.Location = New System.Drawing.Point(4, 22)
        Me.tpVirtual.Name = "tpVirtual"
        Me.tpVirtual.Padding = New System.Windows.Forms.Padding(3)
        Me.tpVirtual.Size = New System.Drawing.Size(601, 403)
        Me.tpVirtual.TabIndex = 0
        Me.tpVirtual.Text = "Condition"
        Me.tpVirtual.UseVisualStyleBackColor = True
        '
        'tpOrders
        '
        Me.tpOrders.Controls.Add(Me.fraOrders)
        Me.tpOrders.Controls.Add(Me.cmdOrderAdd)
        Me.tpOrders.Location = New System.Drawing.Point(4, 22)
        Me.tpOrders.Name = "tpOrders"
        Me.tpOrders.Padding = New System.Windows.Forms.Padding(3)
        Me.tpOrders.Size = New System.Drawing.Size(601, 403)
        Me.tpOrders.TabIndex = 1
        Me.tpOrders.Text = "Orders"
        Me.tpOrders.UseVisualStyleBackColor = True
        '
        'fraOrders
        '
        Me.fraOrders.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.fraOrders.Controls.Add(Me.flpOrders)
        Me.fraOrders.Controls.Add(Me.lblNoOrders)
        Me.fraOrders.Location = New System.Drawing.Point(4, 4)
        Me.fraOrders.Name = "fraOrders"
        Me.fraOrders.Size = New System.Drawing.Size(593, 297)
        Me.fraOrders.TabIndex = 16
        Me.fraOrders.TabStop = False
        Me.fraOrders.Text = "Orders"
        '
        'flpOrders
        '
        Me.flpOrders.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.flpOrders.AutoScroll = True
        Me.flpOrders.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.flpOrders.Location = New System.Drawing.Point(4, 16)
        Me.flpOrders.Name = "flpOrders"
        Me.flpOrders.Size = New System.Drawing.Size(584, 276)
        Me.flpOrders.TabIndex = 14
        Me.flpOrders.WrapContents = False
        '
        'lblNoOrders
        '
        Me.lblNoOrders.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lblNoOrders.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblNoOrders.Location = New System.Drawing.Point(4, 16)
        Me.lblNoOrders.Name = "lblNoOrders"
        Me.lblNoOrders.Size = New System.Drawing.Size(584, 276)
        Me.lblNoOrders.TabIndex = 15
        Me.lblNoOrders.Text = "There are no orders to display for the selected condition."
        Me.lblNoOrders.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdOrderAdd
        '
        Me.cmdOrderAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdOrderAdd.Location = New System.Drawing.Point(4, 306)
        Me.cmdOrderAdd.Name = "cmdOrderAdd"
        Me.cmdOrderAdd.Size = New System.Drawing.Size(80, 24)
        Me.cmdOrderAdd.TabIndex = 15
        Me.cmdOrderAdd.Text = "Add Order"
        '
        'SplitterMiddle
        '
        Me.SplitterMiddle.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SplitterMiddle.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SplitterMiddle.Location = New System.Drawing.Point(0, 207)
        Me.SplitterMiddle.Name = "SplitterMiddle"
        Me.SplitterMiddle.Size = New System.Drawing.Size(610, 8)
        Me.SplitterMiddle.TabIndex = 26
        Me.SplitterMiddle.TabStop = False
        '
        'pnlTop
        '
        Me.pnlTop.Controls.Add(Me.fraTradePlanView)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(610, 207)
        Me.pnlTop.TabIndex = 27
        '
        'mnuStopParams
        '
        Me.mnuStopParams.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuStopParamsExpandedView})
        '
        'mnuStopParamsExpandedView
        '
        Me.mnuStopParamsExpandedView.Index = 0
        Me.mnuStopParamsExpandedView.Text = "Show Expanded View"
        '
        'ctlTradePlanEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.Controls.Add(Me.pnlTop)
        Me.Controls.Add(Me.SplitterMiddle)
        Me.Controls.Add(Me.pnlBottom)
        Me.Name = "ctlTradePlanEditor"
        Me.Size = New System.Drawing.Size(610, 649)
        Me.fraTradePlanView.ResumeLayout(False)
        CType(Me.tdbTPView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraVirtuals.ResumeLayout(False)
        CType(Me.tdbVirtuals, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraStopParams.ResumeLayout(False)
        Me.fraTestStop.ResumeLayout(False)
        Me.fraAdjustEntryStop.ResumeLayout(False)
        Me.fraThresholdStop.ResumeLayout(False)
        CType(Me.tdbStopParams, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraAdjustStop.ResumeLayout(False)
        Me.fraVBAEditor.ResumeLayout(False)
        Me.pnlBottom.ResumeLayout(False)
        Me.tabCondition.ResumeLayout(False)
        Me.tpVirtual.ResumeLayout(False)
        Me.tpOrders.ResumeLayout(False)
        Me.fraOrders.ResumeLayout(False)
        Me.pnlTop.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
