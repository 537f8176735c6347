Imports System.ComponentModel
Imports VTUtility70

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptionFinder
    Inherits VTBase70.frmBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOptionFinder))
        Me.fraOptionPlans = New System.Windows.Forms.GroupBox
        Me.chkAutoSelect = New System.Windows.Forms.CheckBox
        Me.chkPlansShow = New System.Windows.Forms.CheckBox
        Me.cmbRankBy = New System.Windows.Forms.ComboBox
        Me.tdbPlans = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.lblRankBy = New System.Windows.Forms.Label
        Me.fraPositions = New System.Windows.Forms.GroupBox
        Me.tdbPositions = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.cmdSettings = New System.Windows.Forms.Button
        Me.cmdTrade = New System.Windows.Forms.Button
        Me.cmdClose = New System.Windows.Forms.Button
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkApplyFilters = New System.Windows.Forms.CheckBox
        Me.tabMain = New System.Windows.Forms.TabControl
        Me.tabCurves = New System.Windows.Forms.TabPage
        Me.ctlVolatilitySlider = New VTTradePlanEngine70.ctlVolatilitySlider
        Me.ctlProfitCurves = New VTTradePlanEngine70.ctlProfitCurves
        Me.tabPrices = New System.Windows.Forms.TabPage
        Me.tdbPrices = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.cmdFilters = New System.Windows.Forms.Button
        Me.fraOptionPlans.SuspendLayout()
        CType(Me.tdbPlans, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraPositions.SuspendLayout()
        CType(Me.tdbPositions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabMain.SuspendLayout()
        Me.tabCurves.SuspendLayout()
        Me.tabPrices.SuspendLayout()
        CType(Me.tdbPrices, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'fraOptionPlans
        '
        Me.fraOptionPlans.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraOptionPlans.Controls.Add(Me.chkAutoSelect)
        Me.fraOptionPlans.Controls.Add(Me.chkPlansShow)
        Me.fraOptionPlans.Controls.Add(Me.cmbRankBy)
        Me.fraOptionPlans.Controls.Add(Me.tdbPlans)
        Me.fraOptionPlans.Controls.Add(Me.lblRankBy)
        Me.fraOptionPlans.Location = New System.Drawing.Point(4, 4)
        Me.fraOptionPlans.Name = "fraOptionPlans"
        Me.fraOptionPlans.Size = New System.Drawing.Size(686, 274)
        Me.fraOptionPlans.TabIndex = 0
        Me.fraOptionPlans.TabStop = False
        Me.fraOptionPlans.Text = "Option Methods"
        '
        'chkAutoSelect
        '
        Me.chkAutoSelect.AutoSize = True
        Me.chkAutoSelect.Checked = True
        Me.chkAutoSelect.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAutoSelect.Location = New System.Drawing.Point(114, 21)
        Me.chkAutoSelect.Name = "chkAutoSelect"
        Me.chkAutoSelect.Size = New System.Drawing.Size(81, 17)
        Me.chkAutoSelect.TabIndex = 1
        Me.chkAutoSelect.Text = "Auto Select"
        Me.chkAutoSelect.UseVisualStyleBackColor = True
        '
        'chkPlansShow
        '
        Me.chkPlansShow.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkPlansShow.Location = New System.Drawing.Point(8, 18)
        Me.chkPlansShow.Name = "chkPlansShow"
        Me.chkPlansShow.Size = New System.Drawing.Size(92, 20)
        Me.chkPlansShow.TabIndex = 0
        Me.chkPlansShow.Text = "Show Selected"
        Me.chkPlansShow.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbRankBy
        '
        Me.cmbRankBy.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbRankBy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRankBy.FormattingEnabled = True
        Me.cmbRankBy.Location = New System.Drawing.Point(592, 18)
        Me.cmbRankBy.Name = "cmbRankBy"
        Me.cmbRankBy.Size = New System.Drawing.Size(88, 21)
        Me.cmbRankBy.TabIndex = 3
        '
        'tdbPlans
        '
        Me.tdbPlans.AllowColMove = False
        Me.tdbPlans.AllowColSelect = False
        Me.tdbPlans.AllowFilter = False
        Me.tdbPlans.AllowRowSelect = False
        Me.tdbPlans.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.tdbPlans.AllowSort = False
        Me.tdbPlans.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbPlans.ExtendRightColumn = True
        Me.tdbPlans.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbPlans.Location = New System.Drawing.Point(6, 44)
        Me.tdbPlans.Name = "tdbPlans"
        Me.tdbPlans.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbPlans.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbPlans.PreviewInfo.ZoomFactor = 75
        Me.tdbPlans.RecordSelectors = False
        Me.tdbPlans.Size = New System.Drawing.Size(674, 224)
        Me.tdbPlans.TabIndex = 4
        '
        'lblRankBy
        '
        Me.lblRankBy.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblRankBy.Location = New System.Drawing.Point(488, 18)
        Me.lblRankBy.Name = "lblRankBy"
        Me.lblRankBy.Size = New System.Drawing.Size(100, 20)
        Me.lblRankBy.TabIndex = 2
        Me.lblRankBy.Text = "Rank Positions by:"
        Me.lblRankBy.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'fraPositions
        '
        Me.fraPositions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraPositions.Controls.Add(Me.tdbPositions)
        Me.fraPositions.Location = New System.Drawing.Point(4, 282)
        Me.fraPositions.Name = "fraPositions"
        Me.fraPositions.Size = New System.Drawing.Size(686, 250)
        Me.fraPositions.TabIndex = 1
        Me.fraPositions.TabStop = False
        Me.fraPositions.Text = "Position Performance"
        '
        'tdbPositions
        '
        Me.tdbPositions.AllowColMove = False
        Me.tdbPositions.AllowColSelect = False
        Me.tdbPositions.AllowFilter = False
        Me.tdbPositions.AllowRowSelect = False
        Me.tdbPositions.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.tdbPositions.AllowUpdate = False
        Me.tdbPositions.AllowUpdateOnBlur = False
        Me.tdbPositions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbPositions.ExtendRightColumn = True
        Me.tdbPositions.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbPositions.Location = New System.Drawing.Point(6, 16)
        Me.tdbPositions.Name = "tdbPositions"
        Me.tdbPositions.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbPositions.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbPositions.PreviewInfo.ZoomFactor = 75
        Me.tdbPositions.RecordSelectors = False
        Me.tdbPositions.Size = New System.Drawing.Size(674, 228)
        Me.tdbPositions.TabIndex = 0
        '
        'cmdSettings
        '
        Me.cmdSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdSettings.Location = New System.Drawing.Point(4, 715)
        Me.cmdSettings.Name = "cmdSettings"
        Me.cmdSettings.Size = New System.Drawing.Size(64, 24)
        Me.cmdSettings.TabIndex = 4
        Me.cmdSettings.Text = "&Settings"
        Me.cmdSettings.UseVisualStyleBackColor = True
        '
        'cmdTrade
        '
        Me.cmdTrade.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdTrade.Location = New System.Drawing.Point(556, 715)
        Me.cmdTrade.Name = "cmdTrade"
        Me.cmdTrade.Size = New System.Drawing.Size(64, 24)
        Me.cmdTrade.TabIndex = 7
        Me.cmdTrade.Text = "&Trade"
        Me.cmdTrade.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.Location = New System.Drawing.Point(626, 715)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(64, 24)
        Me.cmdClose.TabIndex = 0
        Me.cmdClose.Text = "&Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'chkApplyFilters
        '
        Me.chkApplyFilters.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkApplyFilters.AutoSize = True
        Me.chkApplyFilters.Location = New System.Drawing.Point(144, 720)
        Me.chkApplyFilters.Name = "chkApplyFilters"
        Me.chkApplyFilters.Size = New System.Drawing.Size(119, 17)
        Me.chkApplyFilters.TabIndex = 6
        Me.chkApplyFilters.Text = "Apply Search Filters"
        Me.chkApplyFilters.UseVisualStyleBackColor = True
        '
        'tabMain
        '
        Me.tabMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabMain.Controls.Add(Me.tabCurves)
        Me.tabMain.Controls.Add(Me.tabPrices)
        Me.tabMain.Location = New System.Drawing.Point(4, 538)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(686, 171)
        Me.tabMain.TabIndex = 3
        '
        'tabCurves
        '
        Me.tabCurves.Controls.Add(Me.ctlVolatilitySlider)
        Me.tabCurves.Controls.Add(Me.ctlProfitCurves)
        Me.tabCurves.Location = New System.Drawing.Point(4, 22)
        Me.tabCurves.Name = "tabCurves"
        Me.tabCurves.Padding = New System.Windows.Forms.Padding(3)
        Me.tabCurves.Size = New System.Drawing.Size(678, 145)
        Me.tabCurves.TabIndex = 0
        Me.tabCurves.Text = "Curves"
        Me.tabCurves.UseVisualStyleBackColor = True
        '
        'ctlVolatilitySlider
        '
        Me.ctlVolatilitySlider.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlVolatilitySlider.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ctlVolatilitySlider.Location = New System.Drawing.Point(0, 0)
        Me.ctlVolatilitySlider.Name = "ctlVolatilitySlider"
        Me.ctlVolatilitySlider.Size = New System.Drawing.Size(409, 145)
        Me.ctlVolatilitySlider.TabIndex = 25
        '
        'ctlProfitCurves
        '
        Me.ctlProfitCurves.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlProfitCurves.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ctlProfitCurves.Location = New System.Drawing.Point(415, 0)
        Me.ctlProfitCurves.Name = "ctlProfitCurves"
        Me.ctlProfitCurves.Size = New System.Drawing.Size(263, 145)
        Me.ctlProfitCurves.TabIndex = 24
        '
        'tabPrices
        '
        Me.tabPrices.Controls.Add(Me.tdbPrices)
        Me.tabPrices.Location = New System.Drawing.Point(4, 22)
        Me.tabPrices.Name = "tabPrices"
        Me.tabPrices.Padding = New System.Windows.Forms.Padding(3)
        Me.tabPrices.Size = New System.Drawing.Size(678, 145)
        Me.tabPrices.TabIndex = 1
        Me.tabPrices.Text = "Prices"
        Me.tabPrices.UseVisualStyleBackColor = True
        '
        'tdbPrices
        '
        Me.tdbPrices.AllowColMove = False
        Me.tdbPrices.AllowColSelect = False
        Me.tdbPrices.AllowFilter = False
        Me.tdbPrices.AllowRowSelect = False
        Me.tdbPrices.AllowSort = False
        Me.tdbPrices.AllowUpdate = False
        Me.tdbPrices.AllowUpdateOnBlur = False
        Me.tdbPrices.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbPrices.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbPrices.Location = New System.Drawing.Point(0, 0)
        Me.tdbPrices.Name = "tdbPrices"
        Me.tdbPrices.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbPrices.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbPrices.PreviewInfo.ZoomFactor = 75
        Me.tdbPrices.Size = New System.Drawing.Size(678, 142)
        Me.tdbPrices.TabIndex = 0
        Me.tdbPrices.Text = "C1TrueDBGrid1"
        '
        'cmdFilters
        '
        Me.cmdFilters.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdFilters.Location = New System.Drawing.Point(74, 715)
        Me.cmdFilters.Name = "cmdFilters"
        Me.cmdFilters.Size = New System.Drawing.Size(64, 24)
        Me.cmdFilters.TabIndex = 5
        Me.cmdFilters.Text = "&Filters"
        Me.cmdFilters.UseVisualStyleBackColor = True
        '
        'frmOptionFinder
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(694, 742)
        Me.Controls.Add(Me.cmdFilters)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.chkApplyFilters)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdTrade)
        Me.Controls.Add(Me.cmdSettings)
        Me.Controls.Add(Me.fraPositions)
        Me.Controls.Add(Me.fraOptionPlans)
        Me.MinimumSize = New System.Drawing.Size(521, 580)
        Me.Name = "frmOptionFinder"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Option Finder"
        Me.fraOptionPlans.ResumeLayout(False)
        Me.fraOptionPlans.PerformLayout()
        CType(Me.tdbPlans, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraPositions.ResumeLayout(False)
        CType(Me.tdbPositions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabMain.ResumeLayout(False)
        Me.tabCurves.ResumeLayout(False)
        Me.tabPrices.ResumeLayout(False)
        CType(Me.tdbPrices, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents fraOptionPlans As System.Windows.Forms.GroupBox
    Friend WithEvents tdbPlans As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents fraPositions As System.Windows.Forms.GroupBox
    Friend WithEvents tdbPositions As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents cmdSettings As System.Windows.Forms.Button
    Friend WithEvents cmdTrade As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents lblRankBy As System.Windows.Forms.Label
    Friend WithEvents cmbRankBy As System.Windows.Forms.ComboBox
    Friend WithEvents chkPlansShow As System.Windows.Forms.CheckBox
    Friend WithEvents ctlProfitCurves As VTTradePlanEngine70.ctlProfitCurves
    Friend WithEvents ctlVolatilitySlider As VTTradePlanEngine70.ctlVolatilitySlider
    Friend WithEvents ttMain As System.Windows.Forms.ToolTip
    Friend WithEvents chkApplyFilters As System.Windows.Forms.CheckBox
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tabCurves As System.Windows.Forms.TabPage
    Friend WithEvents tabPrices As System.Windows.Forms.TabPage
    Friend WithEvents tdbPrices As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents chkAutoSelect As System.Windows.Forms.CheckBox
    Friend WithEvents cmdFilters As System.Windows.Forms.Button

End Class
