<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditMapProperties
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
        Me.components = New System.ComponentModel.Container()
        Me.fraTransformColors = New System.Windows.Forms.GroupBox()
        Me.hscRoofColorMultiplier = New System.Windows.Forms.HScrollBar()
        Me.hscBodyColorMultiplier = New System.Windows.Forms.HScrollBar()
        Me.lblRoofSaturation = New System.Windows.Forms.Label()
        Me.lblBodySaturation = New System.Windows.Forms.Label()
        Me.cmdHighlightColor = New System.Windows.Forms.Button()
        Me.lblHighLightColor = New System.Windows.Forms.Label()
        Me.lblHighlight = New System.Windows.Forms.Label()
        Me.cmdDownColor = New System.Windows.Forms.Button()
        Me.lblDownColor = New System.Windows.Forms.Label()
        Me.lblMedian = New System.Windows.Forms.Label()
        Me.cmdMedianColor = New System.Windows.Forms.Button()
        Me.lblMedianColor = New System.Windows.Forms.Label()
        Me.lblDown = New System.Windows.Forms.Label()
        Me.cmdUpColor = New System.Windows.Forms.Button()
        Me.lblUpColor = New System.Windows.Forms.Label()
        Me.lblUp = New System.Windows.Forms.Label()
        Me.fraColorSettings = New System.Windows.Forms.GroupBox()
        Me.cmdFloorColor = New System.Windows.Forms.Button()
        Me.lblFloorColor = New System.Windows.Forms.Label()
        Me.hscAmbientLight = New System.Windows.Forms.HScrollBar()
        Me.hscGroupOpaqueness = New System.Windows.Forms.HScrollBar()
        Me.hscFloorOpaqueness = New System.Windows.Forms.HScrollBar()
        Me.hscControlOpaqueness = New System.Windows.Forms.HScrollBar()
        Me.lblText = New System.Windows.Forms.Label()
        Me.lblFloor = New System.Windows.Forms.Label()
        Me.lblAmbientLight = New System.Windows.Forms.Label()
        Me.lblGroupOpaqueness = New System.Windows.Forms.Label()
        Me.lblFloorOpaqueness = New System.Windows.Forms.Label()
        Me.cmdTextColor = New System.Windows.Forms.Button()
        Me.lblTextColor = New System.Windows.Forms.Label()
        Me.lblControlOpaqueness = New System.Windows.Forms.Label()
        Me.fraDisplayOptions = New System.Windows.Forms.GroupBox()
        Me.chkDisplayTooltips = New System.Windows.Forms.CheckBox()
        Me.chkAutoSortPlateCylinders = New System.Windows.Forms.CheckBox()
        Me.chkDisplaySymbolInfo = New System.Windows.Forms.CheckBox()
        Me.chkGroupNames = New System.Windows.Forms.CheckBox()
        Me.chkShowGrid = New System.Windows.Forms.CheckBox()
        Me.fraSignalOptions = New System.Windows.Forms.GroupBox()
        Me.txtNumBlinkSeconds = New System.Windows.Forms.TextBox()
        Me.lblNumBlinkSeconds = New System.Windows.Forms.Label()
        Me.chkDisplayExitSignals = New System.Windows.Forms.CheckBox()
        Me.chkDisplayInTradeSignals = New System.Windows.Forms.CheckBox()
        Me.chkDisplayReinforcedSignals = New System.Windows.Forms.CheckBox()
        Me.chkDisplayNewSignals = New System.Windows.Forms.CheckBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdReset = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.fraTransformColors.SuspendLayout()
        Me.fraColorSettings.SuspendLayout()
        Me.fraDisplayOptions.SuspendLayout()
        Me.fraSignalOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraTransformColors
        '
        Me.fraTransformColors.Controls.Add(Me.hscRoofColorMultiplier)
        Me.fraTransformColors.Controls.Add(Me.hscBodyColorMultiplier)
        Me.fraTransformColors.Controls.Add(Me.lblRoofSaturation)
        Me.fraTransformColors.Controls.Add(Me.lblBodySaturation)
        Me.fraTransformColors.Controls.Add(Me.cmdHighlightColor)
        Me.fraTransformColors.Controls.Add(Me.lblHighLightColor)
        Me.fraTransformColors.Controls.Add(Me.lblHighlight)
        Me.fraTransformColors.Controls.Add(Me.cmdDownColor)
        Me.fraTransformColors.Controls.Add(Me.lblDownColor)
        Me.fraTransformColors.Controls.Add(Me.lblMedian)
        Me.fraTransformColors.Controls.Add(Me.cmdMedianColor)
        Me.fraTransformColors.Controls.Add(Me.lblMedianColor)
        Me.fraTransformColors.Controls.Add(Me.lblDown)
        Me.fraTransformColors.Controls.Add(Me.cmdUpColor)
        Me.fraTransformColors.Controls.Add(Me.lblUpColor)
        Me.fraTransformColors.Controls.Add(Me.lblUp)
        Me.fraTransformColors.Location = New System.Drawing.Point(8, 6)
        Me.fraTransformColors.Name = "fraTransformColors"
        Me.fraTransformColors.Size = New System.Drawing.Size(300, 167)
        Me.fraTransformColors.TabIndex = 0
        Me.fraTransformColors.TabStop = False
        Me.fraTransformColors.Text = "Transformation Colors"
        '
        'hscRoofColorMultiplier
        '
        Me.hscRoofColorMultiplier.LargeChange = 100
        Me.hscRoofColorMultiplier.Location = New System.Drawing.Point(150, 142)
        Me.hscRoofColorMultiplier.Maximum = 1009
        Me.hscRoofColorMultiplier.Minimum = 10
        Me.hscRoofColorMultiplier.Name = "hscRoofColorMultiplier"
        Me.hscRoofColorMultiplier.Size = New System.Drawing.Size(144, 16)
        Me.hscRoofColorMultiplier.SmallChange = 10
        Me.hscRoofColorMultiplier.TabIndex = 15
        Me.hscRoofColorMultiplier.Value = 100
        '
        'hscBodyColorMultiplier
        '
        Me.hscBodyColorMultiplier.LargeChange = 100
        Me.hscBodyColorMultiplier.Location = New System.Drawing.Point(150, 115)
        Me.hscBodyColorMultiplier.Maximum = 1009
        Me.hscBodyColorMultiplier.Minimum = 10
        Me.hscBodyColorMultiplier.Name = "hscBodyColorMultiplier"
        Me.hscBodyColorMultiplier.Size = New System.Drawing.Size(144, 16)
        Me.hscBodyColorMultiplier.SmallChange = 10
        Me.hscBodyColorMultiplier.TabIndex = 13
        Me.hscBodyColorMultiplier.Value = 100
        '
        'lblRoofSaturation
        '
        Me.lblRoofSaturation.AutoSize = True
        Me.lblRoofSaturation.Location = New System.Drawing.Point(6, 142)
        Me.lblRoofSaturation.Name = "lblRoofSaturation"
        Me.lblRoofSaturation.Size = New System.Drawing.Size(81, 13)
        Me.lblRoofSaturation.TabIndex = 14
        Me.lblRoofSaturation.Text = "Roof Saturation"
        '
        'lblBodySaturation
        '
        Me.lblBodySaturation.AutoSize = True
        Me.lblBodySaturation.Location = New System.Drawing.Point(6, 118)
        Me.lblBodySaturation.Name = "lblBodySaturation"
        Me.lblBodySaturation.Size = New System.Drawing.Size(82, 13)
        Me.lblBodySaturation.TabIndex = 12
        Me.lblBodySaturation.Text = "Body Saturation"
        '
        'cmdHighlightColor
        '
        Me.cmdHighlightColor.Location = New System.Drawing.Point(270, 87)
        Me.cmdHighlightColor.Name = "cmdHighlightColor"
        Me.cmdHighlightColor.Size = New System.Drawing.Size(24, 24)
        Me.cmdHighlightColor.TabIndex = 11
        Me.cmdHighlightColor.Text = "..."
        Me.cmdHighlightColor.UseVisualStyleBackColor = True
        '
        'lblHighLightColor
        '
        Me.lblHighLightColor.Location = New System.Drawing.Point(147, 93)
        Me.lblHighLightColor.Name = "lblHighLightColor"
        Me.lblHighLightColor.Size = New System.Drawing.Size(120, 13)
        Me.lblHighLightColor.TabIndex = 10
        Me.lblHighLightColor.Text = "lblHighLightColor"
        '
        'lblHighlight
        '
        Me.lblHighlight.AutoSize = True
        Me.lblHighlight.Location = New System.Drawing.Point(6, 93)
        Me.lblHighlight.Name = "lblHighlight"
        Me.lblHighlight.Size = New System.Drawing.Size(79, 13)
        Me.lblHighlight.TabIndex = 9
        Me.lblHighlight.Text = "HighLight Color"
        '
        'cmdDownColor
        '
        Me.cmdDownColor.Location = New System.Drawing.Point(270, 62)
        Me.cmdDownColor.Name = "cmdDownColor"
        Me.cmdDownColor.Size = New System.Drawing.Size(24, 24)
        Me.cmdDownColor.TabIndex = 8
        Me.cmdDownColor.Text = "..."
        Me.cmdDownColor.UseVisualStyleBackColor = True
        '
        'lblDownColor
        '
        Me.lblDownColor.Location = New System.Drawing.Point(147, 68)
        Me.lblDownColor.Name = "lblDownColor"
        Me.lblDownColor.Size = New System.Drawing.Size(120, 13)
        Me.lblDownColor.TabIndex = 7
        Me.lblDownColor.Text = "lblDownColor"
        '
        'lblMedian
        '
        Me.lblMedian.AutoSize = True
        Me.lblMedian.Location = New System.Drawing.Point(6, 43)
        Me.lblMedian.Name = "lblMedian"
        Me.lblMedian.Size = New System.Drawing.Size(69, 13)
        Me.lblMedian.TabIndex = 6
        Me.lblMedian.Text = "Median Color"
        '
        'cmdMedianColor
        '
        Me.cmdMedianColor.Location = New System.Drawing.Point(270, 37)
        Me.cmdMedianColor.Name = "cmdMedianColor"
        Me.cmdMedianColor.Size = New System.Drawing.Size(24, 24)
        Me.cmdMedianColor.TabIndex = 5
        Me.cmdMedianColor.Text = "..."
        Me.cmdMedianColor.UseVisualStyleBackColor = True
        '
        'lblMedianColor
        '
        Me.lblMedianColor.Location = New System.Drawing.Point(147, 43)
        Me.lblMedianColor.Name = "lblMedianColor"
        Me.lblMedianColor.Size = New System.Drawing.Size(120, 13)
        Me.lblMedianColor.TabIndex = 4
        Me.lblMedianColor.Text = "lblMedianColor"
        '
        'lblDown
        '
        Me.lblDown.AutoSize = True
        Me.lblDown.Location = New System.Drawing.Point(6, 68)
        Me.lblDown.Name = "lblDown"
        Me.lblDown.Size = New System.Drawing.Size(62, 13)
        Me.lblDown.TabIndex = 3
        Me.lblDown.Text = "Down Color"
        '
        'cmdUpColor
        '
        Me.cmdUpColor.Location = New System.Drawing.Point(270, 13)
        Me.cmdUpColor.Name = "cmdUpColor"
        Me.cmdUpColor.Size = New System.Drawing.Size(24, 24)
        Me.cmdUpColor.TabIndex = 2
        Me.cmdUpColor.Text = "..."
        Me.cmdUpColor.UseVisualStyleBackColor = True
        '
        'lblUpColor
        '
        Me.lblUpColor.Location = New System.Drawing.Point(147, 19)
        Me.lblUpColor.Name = "lblUpColor"
        Me.lblUpColor.Size = New System.Drawing.Size(120, 13)
        Me.lblUpColor.TabIndex = 1
        Me.lblUpColor.Text = "lblUpColor"
        '
        'lblUp
        '
        Me.lblUp.AutoSize = True
        Me.lblUp.Location = New System.Drawing.Point(6, 19)
        Me.lblUp.Name = "lblUp"
        Me.lblUp.Size = New System.Drawing.Size(48, 13)
        Me.lblUp.TabIndex = 0
        Me.lblUp.Text = "Up Color"
        '
        'fraColorSettings
        '
        Me.fraColorSettings.Controls.Add(Me.cmdFloorColor)
        Me.fraColorSettings.Controls.Add(Me.lblFloorColor)
        Me.fraColorSettings.Controls.Add(Me.hscAmbientLight)
        Me.fraColorSettings.Controls.Add(Me.hscGroupOpaqueness)
        Me.fraColorSettings.Controls.Add(Me.hscFloorOpaqueness)
        Me.fraColorSettings.Controls.Add(Me.hscControlOpaqueness)
        Me.fraColorSettings.Controls.Add(Me.lblText)
        Me.fraColorSettings.Controls.Add(Me.lblFloor)
        Me.fraColorSettings.Controls.Add(Me.lblAmbientLight)
        Me.fraColorSettings.Controls.Add(Me.lblGroupOpaqueness)
        Me.fraColorSettings.Controls.Add(Me.lblFloorOpaqueness)
        Me.fraColorSettings.Controls.Add(Me.cmdTextColor)
        Me.fraColorSettings.Controls.Add(Me.lblTextColor)
        Me.fraColorSettings.Controls.Add(Me.lblControlOpaqueness)
        Me.fraColorSettings.Location = New System.Drawing.Point(8, 179)
        Me.fraColorSettings.Name = "fraColorSettings"
        Me.fraColorSettings.Size = New System.Drawing.Size(300, 174)
        Me.fraColorSettings.TabIndex = 1
        Me.fraColorSettings.TabStop = False
        Me.fraColorSettings.Text = "Color Settings"
        '
        'cmdFloorColor
        '
        Me.cmdFloorColor.Location = New System.Drawing.Point(270, 120)
        Me.cmdFloorColor.Name = "cmdFloorColor"
        Me.cmdFloorColor.Size = New System.Drawing.Size(24, 24)
        Me.cmdFloorColor.TabIndex = 10
        Me.cmdFloorColor.Text = "..."
        Me.cmdFloorColor.UseVisualStyleBackColor = True
        '
        'lblFloorColor
        '
        Me.lblFloorColor.Location = New System.Drawing.Point(147, 126)
        Me.lblFloorColor.Name = "lblFloorColor"
        Me.lblFloorColor.Size = New System.Drawing.Size(120, 13)
        Me.lblFloorColor.TabIndex = 9
        Me.lblFloorColor.Text = "lblFloorColor"
        '
        'hscAmbientLight
        '
        Me.hscAmbientLight.Location = New System.Drawing.Point(150, 101)
        Me.hscAmbientLight.Maximum = 264
        Me.hscAmbientLight.Name = "hscAmbientLight"
        Me.hscAmbientLight.Size = New System.Drawing.Size(144, 16)
        Me.hscAmbientLight.TabIndex = 7
        Me.hscAmbientLight.Value = 100
        '
        'hscGroupOpaqueness
        '
        Me.hscGroupOpaqueness.Location = New System.Drawing.Point(150, 76)
        Me.hscGroupOpaqueness.Maximum = 109
        Me.hscGroupOpaqueness.Name = "hscGroupOpaqueness"
        Me.hscGroupOpaqueness.Size = New System.Drawing.Size(144, 16)
        Me.hscGroupOpaqueness.TabIndex = 5
        Me.hscGroupOpaqueness.Value = 100
        '
        'hscFloorOpaqueness
        '
        Me.hscFloorOpaqueness.Location = New System.Drawing.Point(150, 51)
        Me.hscFloorOpaqueness.Maximum = 109
        Me.hscFloorOpaqueness.Name = "hscFloorOpaqueness"
        Me.hscFloorOpaqueness.Size = New System.Drawing.Size(144, 16)
        Me.hscFloorOpaqueness.TabIndex = 3
        Me.hscFloorOpaqueness.Value = 100
        '
        'hscControlOpaqueness
        '
        Me.hscControlOpaqueness.Location = New System.Drawing.Point(150, 27)
        Me.hscControlOpaqueness.Maximum = 109
        Me.hscControlOpaqueness.Name = "hscControlOpaqueness"
        Me.hscControlOpaqueness.Size = New System.Drawing.Size(144, 16)
        Me.hscControlOpaqueness.TabIndex = 1
        Me.hscControlOpaqueness.Value = 100
        '
        'lblText
        '
        Me.lblText.AutoSize = True
        Me.lblText.Location = New System.Drawing.Point(6, 150)
        Me.lblText.Name = "lblText"
        Me.lblText.Size = New System.Drawing.Size(55, 13)
        Me.lblText.TabIndex = 11
        Me.lblText.Text = "Text Color"
        '
        'lblFloor
        '
        Me.lblFloor.AutoSize = True
        Me.lblFloor.Location = New System.Drawing.Point(6, 126)
        Me.lblFloor.Name = "lblFloor"
        Me.lblFloor.Size = New System.Drawing.Size(57, 13)
        Me.lblFloor.TabIndex = 8
        Me.lblFloor.Text = "Floor Color"
        '
        'lblAmbientLight
        '
        Me.lblAmbientLight.AutoSize = True
        Me.lblAmbientLight.Location = New System.Drawing.Point(6, 101)
        Me.lblAmbientLight.Name = "lblAmbientLight"
        Me.lblAmbientLight.Size = New System.Drawing.Size(71, 13)
        Me.lblAmbientLight.TabIndex = 6
        Me.lblAmbientLight.Text = "Ambient Light"
        '
        'lblGroupOpaqueness
        '
        Me.lblGroupOpaqueness.AutoSize = True
        Me.lblGroupOpaqueness.Location = New System.Drawing.Point(6, 76)
        Me.lblGroupOpaqueness.Name = "lblGroupOpaqueness"
        Me.lblGroupOpaqueness.Size = New System.Drawing.Size(99, 13)
        Me.lblGroupOpaqueness.TabIndex = 4
        Me.lblGroupOpaqueness.Text = "Group Opaqueness"
        '
        'lblFloorOpaqueness
        '
        Me.lblFloorOpaqueness.AutoSize = True
        Me.lblFloorOpaqueness.Location = New System.Drawing.Point(6, 51)
        Me.lblFloorOpaqueness.Name = "lblFloorOpaqueness"
        Me.lblFloorOpaqueness.Size = New System.Drawing.Size(93, 13)
        Me.lblFloorOpaqueness.TabIndex = 2
        Me.lblFloorOpaqueness.Text = "Floor Opaqueness"
        '
        'cmdTextColor
        '
        Me.cmdTextColor.Location = New System.Drawing.Point(270, 144)
        Me.cmdTextColor.Name = "cmdTextColor"
        Me.cmdTextColor.Size = New System.Drawing.Size(24, 24)
        Me.cmdTextColor.TabIndex = 13
        Me.cmdTextColor.Text = "..."
        Me.cmdTextColor.UseVisualStyleBackColor = True
        '
        'lblTextColor
        '
        Me.lblTextColor.Location = New System.Drawing.Point(147, 150)
        Me.lblTextColor.Name = "lblTextColor"
        Me.lblTextColor.Size = New System.Drawing.Size(120, 13)
        Me.lblTextColor.TabIndex = 12
        Me.lblTextColor.Text = "lblTextColor"
        '
        'lblControlOpaqueness
        '
        Me.lblControlOpaqueness.AutoSize = True
        Me.lblControlOpaqueness.Location = New System.Drawing.Point(6, 27)
        Me.lblControlOpaqueness.Name = "lblControlOpaqueness"
        Me.lblControlOpaqueness.Size = New System.Drawing.Size(103, 13)
        Me.lblControlOpaqueness.TabIndex = 0
        Me.lblControlOpaqueness.Text = "Control Opaqueness"
        '
        'fraDisplayOptions
        '
        Me.fraDisplayOptions.Controls.Add(Me.chkDisplayTooltips)
        Me.fraDisplayOptions.Controls.Add(Me.chkAutoSortPlateCylinders)
        Me.fraDisplayOptions.Controls.Add(Me.chkDisplaySymbolInfo)
        Me.fraDisplayOptions.Controls.Add(Me.chkGroupNames)
        Me.fraDisplayOptions.Controls.Add(Me.chkShowGrid)
        Me.fraDisplayOptions.Location = New System.Drawing.Point(8, 359)
        Me.fraDisplayOptions.Name = "fraDisplayOptions"
        Me.fraDisplayOptions.Size = New System.Drawing.Size(300, 118)
        Me.fraDisplayOptions.TabIndex = 2
        Me.fraDisplayOptions.TabStop = False
        Me.fraDisplayOptions.Text = "Display Options"
        '
        'chkDisplayTooltips
        '
        Me.chkDisplayTooltips.AutoSize = True
        Me.chkDisplayTooltips.Location = New System.Drawing.Point(9, 97)
        Me.chkDisplayTooltips.Name = "chkDisplayTooltips"
        Me.chkDisplayTooltips.Size = New System.Drawing.Size(100, 17)
        Me.chkDisplayTooltips.TabIndex = 4
        Me.chkDisplayTooltips.Text = "Display &Tooltips"
        Me.chkDisplayTooltips.UseVisualStyleBackColor = True
        '
        'chkAutoSortPlateCylinders
        '
        Me.chkAutoSortPlateCylinders.AutoSize = True
        Me.chkAutoSortPlateCylinders.Location = New System.Drawing.Point(9, 78)
        Me.chkAutoSortPlateCylinders.Name = "chkAutoSortPlateCylinders"
        Me.chkAutoSortPlateCylinders.Size = New System.Drawing.Size(191, 17)
        Me.chkAutoSortPlateCylinders.TabIndex = 3
        Me.chkAutoSortPlateCylinders.Text = "Disable &Auto-sort of plate cylinders."
        Me.chkAutoSortPlateCylinders.UseVisualStyleBackColor = True
        '
        'chkDisplaySymbolInfo
        '
        Me.chkDisplaySymbolInfo.AutoSize = True
        Me.chkDisplaySymbolInfo.Location = New System.Drawing.Point(9, 59)
        Me.chkDisplaySymbolInfo.Name = "chkDisplaySymbolInfo"
        Me.chkDisplaySymbolInfo.Size = New System.Drawing.Size(227, 17)
        Me.chkDisplaySymbolInfo.TabIndex = 2
        Me.chkDisplaySymbolInfo.Text = "Display &Symbol informaiton on mouse over."
        Me.chkDisplaySymbolInfo.UseVisualStyleBackColor = True
        '
        'chkGroupNames
        '
        Me.chkGroupNames.AutoSize = True
        Me.chkGroupNames.Location = New System.Drawing.Point(9, 40)
        Me.chkGroupNames.Name = "chkGroupNames"
        Me.chkGroupNames.Size = New System.Drawing.Size(188, 17)
        Me.chkGroupNames.TabIndex = 1
        Me.chkGroupNames.Text = "Display Group &Names in the world."
        Me.chkGroupNames.UseVisualStyleBackColor = True
        '
        'chkShowGrid
        '
        Me.chkShowGrid.AutoSize = True
        Me.chkShowGrid.Location = New System.Drawing.Point(9, 21)
        Me.chkShowGrid.Name = "chkShowGrid"
        Me.chkShowGrid.Size = New System.Drawing.Size(113, 17)
        Me.chkShowGrid.TabIndex = 0
        Me.chkShowGrid.Text = "Display World &Grid"
        Me.chkShowGrid.UseVisualStyleBackColor = True
        '
        'fraSignalOptions
        '
        Me.fraSignalOptions.Controls.Add(Me.txtNumBlinkSeconds)
        Me.fraSignalOptions.Controls.Add(Me.lblNumBlinkSeconds)
        Me.fraSignalOptions.Controls.Add(Me.chkDisplayExitSignals)
        Me.fraSignalOptions.Controls.Add(Me.chkDisplayInTradeSignals)
        Me.fraSignalOptions.Controls.Add(Me.chkDisplayReinforcedSignals)
        Me.fraSignalOptions.Controls.Add(Me.chkDisplayNewSignals)
        Me.fraSignalOptions.Location = New System.Drawing.Point(8, 484)
        Me.fraSignalOptions.Name = "fraSignalOptions"
        Me.fraSignalOptions.Size = New System.Drawing.Size(300, 119)
        Me.fraSignalOptions.TabIndex = 3
        Me.fraSignalOptions.TabStop = False
        Me.fraSignalOptions.Text = "Signal Options"
        '
        'txtNumBlinkSeconds
        '
        Me.txtNumBlinkSeconds.Location = New System.Drawing.Point(225, 33)
        Me.txtNumBlinkSeconds.Name = "txtNumBlinkSeconds"
        Me.txtNumBlinkSeconds.Size = New System.Drawing.Size(69, 20)
        Me.txtNumBlinkSeconds.TabIndex = 2
        Me.txtNumBlinkSeconds.Text = "0"
        '
        'lblNumBlinkSeconds
        '
        Me.lblNumBlinkSeconds.AutoSize = True
        Me.lblNumBlinkSeconds.Location = New System.Drawing.Point(29, 36)
        Me.lblNumBlinkSeconds.Name = "lblNumBlinkSeconds"
        Me.lblNumBlinkSeconds.Size = New System.Drawing.Size(139, 13)
        Me.lblNumBlinkSeconds.TabIndex = 1
        Me.lblNumBlinkSeconds.Text = "Number of seconds to blink:"
        '
        'chkDisplayExitSignals
        '
        Me.chkDisplayExitSignals.AutoSize = True
        Me.chkDisplayExitSignals.Location = New System.Drawing.Point(9, 95)
        Me.chkDisplayExitSignals.Name = "chkDisplayExitSignals"
        Me.chkDisplayExitSignals.Size = New System.Drawing.Size(118, 17)
        Me.chkDisplayExitSignals.TabIndex = 5
        Me.chkDisplayExitSignals.Text = "Display &Exit signals."
        Me.chkDisplayExitSignals.UseVisualStyleBackColor = True
        '
        'chkDisplayInTradeSignals
        '
        Me.chkDisplayInTradeSignals.AutoSize = True
        Me.chkDisplayInTradeSignals.Location = New System.Drawing.Point(9, 75)
        Me.chkDisplayInTradeSignals.Name = "chkDisplayInTradeSignals"
        Me.chkDisplayInTradeSignals.Size = New System.Drawing.Size(138, 17)
        Me.chkDisplayInTradeSignals.TabIndex = 4
        Me.chkDisplayInTradeSignals.Text = "Display &InTrade signals."
        Me.chkDisplayInTradeSignals.UseVisualStyleBackColor = True
        '
        'chkDisplayReinforcedSignals
        '
        Me.chkDisplayReinforcedSignals.AutoSize = True
        Me.chkDisplayReinforcedSignals.Location = New System.Drawing.Point(9, 55)
        Me.chkDisplayReinforcedSignals.Name = "chkDisplayReinforcedSignals"
        Me.chkDisplayReinforcedSignals.Size = New System.Drawing.Size(153, 17)
        Me.chkDisplayReinforcedSignals.TabIndex = 3
        Me.chkDisplayReinforcedSignals.Text = "Display Rein&forced signals."
        Me.chkDisplayReinforcedSignals.UseVisualStyleBackColor = True
        '
        'chkDisplayNewSignals
        '
        Me.chkDisplayNewSignals.AutoSize = True
        Me.chkDisplayNewSignals.Location = New System.Drawing.Point(9, 19)
        Me.chkDisplayNewSignals.Name = "chkDisplayNewSignals"
        Me.chkDisplayNewSignals.Size = New System.Drawing.Size(180, 17)
        Me.chkDisplayNewSignals.TabIndex = 0
        Me.chkDisplayNewSignals.Text = "Display New &Long/Short signals."
        Me.chkDisplayNewSignals.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(233, 606)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 30)
        Me.cmdOK.TabIndex = 6
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(152, 606)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 30)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdReset
        '
        Me.cmdReset.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdReset.Location = New System.Drawing.Point(8, 606)
        Me.cmdReset.Name = "cmdReset"
        Me.cmdReset.Size = New System.Drawing.Size(75, 30)
        Me.cmdReset.TabIndex = 4
        Me.cmdReset.Text = "&Reset"
        Me.cmdReset.UseVisualStyleBackColor = True
        '
        'frmEditMapProperties
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(315, 639)
        Me.Controls.Add(Me.cmdReset)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.fraSignalOptions)
        Me.Controls.Add(Me.fraDisplayOptions)
        Me.Controls.Add(Me.fraColorSettings)
        Me.Controls.Add(Me.fraTransformColors)
        Me.Name = "frmEditMapProperties"
        Me.Text = "Edit Map Properties"
        Me.fraTransformColors.ResumeLayout(False)
        Me.fraTransformColors.PerformLayout()
        Me.fraColorSettings.ResumeLayout(False)
        Me.fraColorSettings.PerformLayout()
        Me.fraDisplayOptions.ResumeLayout(False)
        Me.fraDisplayOptions.PerformLayout()
        Me.fraSignalOptions.ResumeLayout(False)
        Me.fraSignalOptions.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents fraTransformColors As System.Windows.Forms.GroupBox
    Friend WithEvents cmdUpColor As System.Windows.Forms.Button
    Friend WithEvents lblUpColor As System.Windows.Forms.Label
    Friend WithEvents lblUp As System.Windows.Forms.Label
    Friend WithEvents fraColorSettings As System.Windows.Forms.GroupBox
    Friend WithEvents fraDisplayOptions As System.Windows.Forms.GroupBox
    Friend WithEvents fraSignalOptions As System.Windows.Forms.GroupBox
    Friend WithEvents hscRoofColorMultiplier As System.Windows.Forms.HScrollBar
    Friend WithEvents hscBodyColorMultiplier As System.Windows.Forms.HScrollBar
    Friend WithEvents lblRoofSaturation As System.Windows.Forms.Label
    Friend WithEvents lblBodySaturation As System.Windows.Forms.Label
    Friend WithEvents cmdHighlightColor As System.Windows.Forms.Button
    Friend WithEvents lblHighLightColor As System.Windows.Forms.Label
    Friend WithEvents lblHighlight As System.Windows.Forms.Label
    Friend WithEvents cmdDownColor As System.Windows.Forms.Button
    Friend WithEvents lblDownColor As System.Windows.Forms.Label
    Friend WithEvents lblMedian As System.Windows.Forms.Label
    Friend WithEvents cmdMedianColor As System.Windows.Forms.Button
    Friend WithEvents lblMedianColor As System.Windows.Forms.Label
    Friend WithEvents lblDown As System.Windows.Forms.Label
    Friend WithEvents cmdFloorColor As System.Windows.Forms.Button
    Friend WithEvents lblFloorColor As System.Windows.Forms.Label
    Friend WithEvents hscAmbientLight As System.Windows.Forms.HScrollBar
    Friend WithEvents hscGroupOpaqueness As System.Windows.Forms.HScrollBar
    Friend WithEvents hscFloorOpaqueness As System.Windows.Forms.HScrollBar
    Friend WithEvents hscControlOpaqueness As System.Windows.Forms.HScrollBar
    Friend WithEvents lblText As System.Windows.Forms.Label
    Friend WithEvents lblFloor As System.Windows.Forms.Label
    Friend WithEvents lblAmbientLight As System.Windows.Forms.Label
    Friend WithEvents lblGroupOpaqueness As System.Windows.Forms.Label
    Friend WithEvents lblFloorOpaqueness As System.Windows.Forms.Label
    Friend WithEvents cmdTextColor As System.Windows.Forms.Button
    Friend WithEvents lblTextColor As System.Windows.Forms.Label
    Friend WithEvents lblControlOpaqueness As System.Windows.Forms.Label
    Friend WithEvents chkShowGrid As System.Windows.Forms.CheckBox
    Friend WithEvents chkDisplayTooltips As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoSortPlateCylinders As System.Windows.Forms.CheckBox
    Friend WithEvents chkDisplaySymbolInfo As System.Windows.Forms.CheckBox
    Friend WithEvents chkGroupNames As System.Windows.Forms.CheckBox
    Friend WithEvents txtNumBlinkSeconds As System.Windows.Forms.TextBox
    Friend WithEvents lblNumBlinkSeconds As System.Windows.Forms.Label
    Friend WithEvents chkDisplayExitSignals As System.Windows.Forms.CheckBox
    Friend WithEvents chkDisplayInTradeSignals As System.Windows.Forms.CheckBox
    Friend WithEvents chkDisplayReinforcedSignals As System.Windows.Forms.CheckBox
    Friend WithEvents chkDisplayNewSignals As System.Windows.Forms.CheckBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdReset As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog

End Class
