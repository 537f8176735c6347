<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptionFinderSettings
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
        Me.lblExpPlusExps = New System.Windows.Forms.Label
        Me.lblExpMinusExps = New System.Windows.Forms.Label
        Me.txtExpMaxOffset = New System.Windows.Forms.TextBox
        Me.lblExpPlus = New System.Windows.Forms.Label
        Me.txtExpMinOffset = New System.Windows.Forms.TextBox
        Me.lblExpMinus = New System.Windows.Forms.Label
        Me.lblStrikesPlus = New System.Windows.Forms.Label
        Me.txtStrikeMaxOffset = New System.Windows.Forms.TextBox
        Me.lblStrikePlus = New System.Windows.Forms.Label
        Me.lblStrikeMinus = New System.Windows.Forms.Label
        Me.lblStrikesMinus = New System.Windows.Forms.Label
        Me.txtStrikeMinOffset = New System.Windows.Forms.TextBox
        Me.lblExpRange = New System.Windows.Forms.Label
        Me.lblStrikeRange = New System.Windows.Forms.Label
        Me.cmbLossUnits = New System.Windows.Forms.ComboBox
        Me.lblLossUnit = New System.Windows.Forms.Label
        Me.txtLossAmount = New System.Windows.Forms.TextBox
        Me.lblLossAmount = New System.Windows.Forms.Label
        Me.lblLoss = New System.Windows.Forms.Label
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdSave = New System.Windows.Forms.Button
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.fraSearchSettings = New System.Windows.Forms.GroupBox
        Me.chkAllowExpiration = New System.Windows.Forms.CheckBox
        Me.optSearchAll = New System.Windows.Forms.RadioButton
        Me.lblSearchMethods = New System.Windows.Forms.Label
        Me.chkAllowCrossATM = New System.Windows.Forms.CheckBox
        Me.optSearchAuto = New System.Windows.Forms.RadioButton
        Me.fraTradeSettings = New System.Windows.Forms.GroupBox
        Me.optRiskPosition = New System.Windows.Forms.RadioButton
        Me.lblLossBaseOn = New System.Windows.Forms.Label
        Me.optRiskFixedLoss = New System.Windows.Forms.RadioButton
        Me.lblCommissionsContract = New System.Windows.Forms.Label
        Me.txtCommissions = New System.Windows.Forms.TextBox
        Me.lblCommissionsDollar = New System.Windows.Forms.Label
        Me.lblCommisions = New System.Windows.Forms.Label
        Me.fraSearchSettings.SuspendLayout()
        Me.fraTradeSettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblExpPlusExps
        '
        Me.lblExpPlusExps.Location = New System.Drawing.Point(340, 64)
        Me.lblExpPlusExps.Name = "lblExpPlusExps"
        Me.lblExpPlusExps.Size = New System.Drawing.Size(56, 20)
        Me.lblExpPlusExps.TabIndex = 38
        Me.lblExpPlusExps.Text = "Months"
        Me.lblExpPlusExps.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblExpMinusExps
        '
        Me.lblExpMinusExps.Location = New System.Drawing.Point(192, 64)
        Me.lblExpMinusExps.Name = "lblExpMinusExps"
        Me.lblExpMinusExps.Size = New System.Drawing.Size(56, 20)
        Me.lblExpMinusExps.TabIndex = 37
        Me.lblExpMinusExps.Text = "Months"
        Me.lblExpMinusExps.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtExpMaxOffset
        '
        Me.txtExpMaxOffset.Location = New System.Drawing.Point(312, 64)
        Me.txtExpMaxOffset.MaxLength = 3
        Me.txtExpMaxOffset.Name = "txtExpMaxOffset"
        Me.txtExpMaxOffset.Size = New System.Drawing.Size(24, 20)
        Me.txtExpMaxOffset.TabIndex = 4
        '
        'lblExpPlus
        '
        Me.lblExpPlus.Location = New System.Drawing.Point(252, 64)
        Me.lblExpPlus.Name = "lblExpPlus"
        Me.lblExpPlus.Size = New System.Drawing.Size(56, 20)
        Me.lblExpPlus.TabIndex = 35
        Me.lblExpPlus.Text = "Plus:"
        Me.lblExpPlus.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtExpMinOffset
        '
        Me.txtExpMinOffset.Location = New System.Drawing.Point(164, 64)
        Me.txtExpMinOffset.MaxLength = 3
        Me.txtExpMinOffset.Name = "txtExpMinOffset"
        Me.txtExpMinOffset.Size = New System.Drawing.Size(24, 20)
        Me.txtExpMinOffset.TabIndex = 3
        '
        'lblExpMinus
        '
        Me.lblExpMinus.Location = New System.Drawing.Point(104, 64)
        Me.lblExpMinus.Name = "lblExpMinus"
        Me.lblExpMinus.Size = New System.Drawing.Size(54, 20)
        Me.lblExpMinus.TabIndex = 33
        Me.lblExpMinus.Text = "Minus:"
        Me.lblExpMinus.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblStrikesPlus
        '
        Me.lblStrikesPlus.Location = New System.Drawing.Point(340, 18)
        Me.lblStrikesPlus.Name = "lblStrikesPlus"
        Me.lblStrikesPlus.Size = New System.Drawing.Size(56, 20)
        Me.lblStrikesPlus.TabIndex = 32
        Me.lblStrikesPlus.Text = "Strikes"
        Me.lblStrikesPlus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtStrikeMaxOffset
        '
        Me.txtStrikeMaxOffset.Location = New System.Drawing.Point(312, 18)
        Me.txtStrikeMaxOffset.MaxLength = 3
        Me.txtStrikeMaxOffset.Name = "txtStrikeMaxOffset"
        Me.txtStrikeMaxOffset.Size = New System.Drawing.Size(24, 20)
        Me.txtStrikeMaxOffset.TabIndex = 1
        '
        'lblStrikePlus
        '
        Me.lblStrikePlus.Location = New System.Drawing.Point(252, 18)
        Me.lblStrikePlus.Name = "lblStrikePlus"
        Me.lblStrikePlus.Size = New System.Drawing.Size(54, 20)
        Me.lblStrikePlus.TabIndex = 30
        Me.lblStrikePlus.Text = "Plus:"
        Me.lblStrikePlus.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblStrikeMinus
        '
        Me.lblStrikeMinus.Location = New System.Drawing.Point(104, 18)
        Me.lblStrikeMinus.Name = "lblStrikeMinus"
        Me.lblStrikeMinus.Size = New System.Drawing.Size(54, 20)
        Me.lblStrikeMinus.TabIndex = 28
        Me.lblStrikeMinus.Text = "Minus:"
        Me.lblStrikeMinus.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblStrikesMinus
        '
        Me.lblStrikesMinus.Location = New System.Drawing.Point(192, 18)
        Me.lblStrikesMinus.Name = "lblStrikesMinus"
        Me.lblStrikesMinus.Size = New System.Drawing.Size(56, 20)
        Me.lblStrikesMinus.TabIndex = 27
        Me.lblStrikesMinus.Text = "Strikes"
        Me.lblStrikesMinus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtStrikeMinOffset
        '
        Me.txtStrikeMinOffset.Location = New System.Drawing.Point(164, 18)
        Me.txtStrikeMinOffset.MaxLength = 3
        Me.txtStrikeMinOffset.Name = "txtStrikeMinOffset"
        Me.txtStrikeMinOffset.Size = New System.Drawing.Size(24, 20)
        Me.txtStrikeMinOffset.TabIndex = 0
        '
        'lblExpRange
        '
        Me.lblExpRange.Location = New System.Drawing.Point(8, 64)
        Me.lblExpRange.Name = "lblExpRange"
        Me.lblExpRange.Size = New System.Drawing.Size(92, 20)
        Me.lblExpRange.TabIndex = 8
        Me.lblExpRange.Text = "Expiration"
        Me.lblExpRange.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblStrikeRange
        '
        Me.lblStrikeRange.Location = New System.Drawing.Point(8, 18)
        Me.lblStrikeRange.Name = "lblStrikeRange"
        Me.lblStrikeRange.Size = New System.Drawing.Size(92, 20)
        Me.lblStrikeRange.TabIndex = 6
        Me.lblStrikeRange.Text = "Strike Range"
        Me.lblStrikeRange.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbLossUnits
        '
        Me.cmbLossUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLossUnits.FormattingEnabled = True
        Me.cmbLossUnits.Location = New System.Drawing.Point(312, 44)
        Me.cmbLossUnits.Name = "cmbLossUnits"
        Me.cmbLossUnits.Size = New System.Drawing.Size(84, 21)
        Me.cmbLossUnits.TabIndex = 10
        '
        'lblLossUnit
        '
        Me.lblLossUnit.Location = New System.Drawing.Point(252, 44)
        Me.lblLossUnit.Name = "lblLossUnit"
        Me.lblLossUnit.Size = New System.Drawing.Size(54, 20)
        Me.lblLossUnit.TabIndex = 46
        Me.lblLossUnit.Text = "Unit:"
        Me.lblLossUnit.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtLossAmount
        '
        Me.txtLossAmount.Location = New System.Drawing.Point(164, 44)
        Me.txtLossAmount.Name = "txtLossAmount"
        Me.txtLossAmount.Size = New System.Drawing.Size(82, 20)
        Me.txtLossAmount.TabIndex = 9
        '
        'lblLossAmount
        '
        Me.lblLossAmount.Location = New System.Drawing.Point(104, 44)
        Me.lblLossAmount.Name = "lblLossAmount"
        Me.lblLossAmount.Size = New System.Drawing.Size(54, 20)
        Me.lblLossAmount.TabIndex = 42
        Me.lblLossAmount.Text = "Amount:"
        Me.lblLossAmount.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblLoss
        '
        Me.lblLoss.Location = New System.Drawing.Point(8, 44)
        Me.lblLoss.Name = "lblLoss"
        Me.lblLoss.Size = New System.Drawing.Size(96, 20)
        Me.lblLoss.TabIndex = 40
        Me.lblLoss.Text = "Initial Loss Target"
        Me.lblLoss.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(272, 287)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.TabIndex = 13
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdSave
        '
        Me.cmdSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSave.Location = New System.Drawing.Point(342, 287)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(64, 24)
        Me.cmdSave.TabIndex = 14
        Me.cmdSave.Text = "&Save"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'fraSearchSettings
        '
        Me.fraSearchSettings.Controls.Add(Me.chkAllowExpiration)
        Me.fraSearchSettings.Controls.Add(Me.optSearchAll)
        Me.fraSearchSettings.Controls.Add(Me.lblSearchMethods)
        Me.fraSearchSettings.Controls.Add(Me.chkAllowCrossATM)
        Me.fraSearchSettings.Controls.Add(Me.lblExpPlusExps)
        Me.fraSearchSettings.Controls.Add(Me.lblExpMinusExps)
        Me.fraSearchSettings.Controls.Add(Me.txtExpMaxOffset)
        Me.fraSearchSettings.Controls.Add(Me.lblExpPlus)
        Me.fraSearchSettings.Controls.Add(Me.txtExpMinOffset)
        Me.fraSearchSettings.Controls.Add(Me.lblExpMinus)
        Me.fraSearchSettings.Controls.Add(Me.lblStrikesPlus)
        Me.fraSearchSettings.Controls.Add(Me.txtStrikeMaxOffset)
        Me.fraSearchSettings.Controls.Add(Me.lblStrikePlus)
        Me.fraSearchSettings.Controls.Add(Me.lblStrikeMinus)
        Me.fraSearchSettings.Controls.Add(Me.lblStrikesMinus)
        Me.fraSearchSettings.Controls.Add(Me.txtStrikeMinOffset)
        Me.fraSearchSettings.Controls.Add(Me.lblStrikeRange)
        Me.fraSearchSettings.Controls.Add(Me.lblExpRange)
        Me.fraSearchSettings.Controls.Add(Me.optSearchAuto)
        Me.fraSearchSettings.Location = New System.Drawing.Point(4, 4)
        Me.fraSearchSettings.Name = "fraSearchSettings"
        Me.fraSearchSettings.Size = New System.Drawing.Size(402, 158)
        Me.fraSearchSettings.TabIndex = 28
        Me.fraSearchSettings.TabStop = False
        Me.fraSearchSettings.Text = "Search Settings"
        '
        'chkAllowExpiration
        '
        Me.chkAllowExpiration.Location = New System.Drawing.Point(164, 88)
        Me.chkAllowExpiration.Name = "chkAllowExpiration"
        Me.chkAllowExpiration.Size = New System.Drawing.Size(208, 17)
        Me.chkAllowExpiration.TabIndex = 5
        Me.chkAllowExpiration.Text = "Allow Expiration within Target Range"
        Me.chkAllowExpiration.UseVisualStyleBackColor = True
        '
        'optSearchAll
        '
        Me.optSearchAll.Location = New System.Drawing.Point(164, 134)
        Me.optSearchAll.Name = "optSearchAll"
        Me.optSearchAll.Size = New System.Drawing.Size(208, 20)
        Me.optSearchAll.TabIndex = 7
        Me.optSearchAll.TabStop = True
        Me.optSearchAll.Text = "Always search all methods"
        Me.optSearchAll.UseVisualStyleBackColor = True
        '
        'lblSearchMethods
        '
        Me.lblSearchMethods.Location = New System.Drawing.Point(4, 108)
        Me.lblSearchMethods.Name = "lblSearchMethods"
        Me.lblSearchMethods.Size = New System.Drawing.Size(156, 20)
        Me.lblSearchMethods.TabIndex = 64
        Me.lblSearchMethods.Text = "When searching the methods:"
        Me.lblSearchMethods.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkAllowCrossATM
        '
        Me.chkAllowCrossATM.Location = New System.Drawing.Point(164, 42)
        Me.chkAllowCrossATM.Name = "chkAllowCrossATM"
        Me.chkAllowCrossATM.Size = New System.Drawing.Size(164, 17)
        Me.chkAllowCrossATM.TabIndex = 2
        Me.chkAllowCrossATM.Text = "Allow Strikes to Cross ATM"
        Me.chkAllowCrossATM.UseVisualStyleBackColor = True
        '
        'optSearchAuto
        '
        Me.optSearchAuto.Location = New System.Drawing.Point(164, 110)
        Me.optSearchAuto.Name = "optSearchAuto"
        Me.optSearchAuto.Size = New System.Drawing.Size(208, 20)
        Me.optSearchAuto.TabIndex = 6
        Me.optSearchAuto.TabStop = True
        Me.optSearchAuto.Text = "Auto select Bullish, Bearish, Neutral"
        Me.optSearchAuto.UseVisualStyleBackColor = True
        '
        'fraTradeSettings
        '
        Me.fraTradeSettings.Controls.Add(Me.optRiskPosition)
        Me.fraTradeSettings.Controls.Add(Me.lblLossBaseOn)
        Me.fraTradeSettings.Controls.Add(Me.optRiskFixedLoss)
        Me.fraTradeSettings.Controls.Add(Me.lblCommissionsContract)
        Me.fraTradeSettings.Controls.Add(Me.txtCommissions)
        Me.fraTradeSettings.Controls.Add(Me.lblCommissionsDollar)
        Me.fraTradeSettings.Controls.Add(Me.lblCommisions)
        Me.fraTradeSettings.Controls.Add(Me.txtLossAmount)
        Me.fraTradeSettings.Controls.Add(Me.cmbLossUnits)
        Me.fraTradeSettings.Controls.Add(Me.lblLoss)
        Me.fraTradeSettings.Controls.Add(Me.lblLossUnit)
        Me.fraTradeSettings.Controls.Add(Me.lblLossAmount)
        Me.fraTradeSettings.Location = New System.Drawing.Point(4, 166)
        Me.fraTradeSettings.Name = "fraTradeSettings"
        Me.fraTradeSettings.Size = New System.Drawing.Size(402, 116)
        Me.fraTradeSettings.TabIndex = 29
        Me.fraTradeSettings.TabStop = False
        Me.fraTradeSettings.Text = "Search Trade Settings"
        '
        'optRiskPosition
        '
        Me.optRiskPosition.Location = New System.Drawing.Point(164, 92)
        Me.optRiskPosition.Name = "optRiskPosition"
        Me.optRiskPosition.Size = New System.Drawing.Size(208, 20)
        Me.optRiskPosition.TabIndex = 12
        Me.optRiskPosition.TabStop = True
        Me.optRiskPosition.Text = "Position Fixed Loss Stop"
        Me.optRiskPosition.UseVisualStyleBackColor = True
        '
        'lblLossBaseOn
        '
        Me.lblLossBaseOn.Location = New System.Drawing.Point(8, 68)
        Me.lblLossBaseOn.Name = "lblLossBaseOn"
        Me.lblLossBaseOn.Size = New System.Drawing.Size(152, 20)
        Me.lblLossBaseOn.TabIndex = 70
        Me.lblLossBaseOn.Text = "Base ""Risk"" Calculation on:"
        Me.lblLossBaseOn.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'optRiskFixedLoss
        '
        Me.optRiskFixedLoss.Location = New System.Drawing.Point(164, 68)
        Me.optRiskFixedLoss.Name = "optRiskFixedLoss"
        Me.optRiskFixedLoss.Size = New System.Drawing.Size(208, 20)
        Me.optRiskFixedLoss.TabIndex = 11
        Me.optRiskFixedLoss.TabStop = True
        Me.optRiskFixedLoss.Text = "Fixed Loss Stop (underlying)"
        Me.optRiskFixedLoss.UseVisualStyleBackColor = True
        '
        'lblCommissionsContract
        '
        Me.lblCommissionsContract.Location = New System.Drawing.Point(252, 20)
        Me.lblCommissionsContract.Name = "lblCommissionsContract"
        Me.lblCommissionsContract.Size = New System.Drawing.Size(58, 20)
        Me.lblCommissionsContract.TabIndex = 68
        Me.lblCommissionsContract.Text = "/ Contract"
        Me.lblCommissionsContract.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCommissions
        '
        Me.txtCommissions.Location = New System.Drawing.Point(164, 20)
        Me.txtCommissions.Name = "txtCommissions"
        Me.txtCommissions.Size = New System.Drawing.Size(82, 20)
        Me.txtCommissions.TabIndex = 8
        '
        'lblCommissionsDollar
        '
        Me.lblCommissionsDollar.Location = New System.Drawing.Point(104, 20)
        Me.lblCommissionsDollar.Name = "lblCommissionsDollar"
        Me.lblCommissionsDollar.Size = New System.Drawing.Size(54, 20)
        Me.lblCommissionsDollar.TabIndex = 66
        Me.lblCommissionsDollar.Text = "$:"
        Me.lblCommissionsDollar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCommisions
        '
        Me.lblCommisions.Location = New System.Drawing.Point(8, 20)
        Me.lblCommisions.Name = "lblCommisions"
        Me.lblCommisions.Size = New System.Drawing.Size(92, 20)
        Me.lblCommisions.TabIndex = 65
        Me.lblCommisions.Text = "Commissions"
        Me.lblCommisions.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmOptionFinderSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(410, 315)
        Me.Controls.Add(Me.fraSearchSettings)
        Me.Controls.Add(Me.fraTradeSettings)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmOptionFinderSettings"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Option Finder Settings"
        Me.fraSearchSettings.ResumeLayout(False)
        Me.fraSearchSettings.PerformLayout()
        Me.fraTradeSettings.ResumeLayout(False)
        Me.fraTradeSettings.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents lblExpRange As System.Windows.Forms.Label
    Friend WithEvents lblStrikeRange As System.Windows.Forms.Label
    Friend WithEvents lblStrikeMinus As System.Windows.Forms.Label
    Friend WithEvents lblStrikesMinus As System.Windows.Forms.Label
    Friend WithEvents txtStrikeMinOffset As System.Windows.Forms.TextBox
    Friend WithEvents lblExpMinusExps As System.Windows.Forms.Label
    Friend WithEvents txtExpMinOffset As System.Windows.Forms.TextBox
    Friend WithEvents lblExpMinus As System.Windows.Forms.Label
    Friend WithEvents lblLossUnit As System.Windows.Forms.Label
    Friend WithEvents txtLossAmount As System.Windows.Forms.TextBox
    Friend WithEvents lblLossAmount As System.Windows.Forms.Label
    Friend WithEvents lblLoss As System.Windows.Forms.Label
    Friend WithEvents cmbLossUnits As System.Windows.Forms.ComboBox
    Friend WithEvents lblExpPlusExps As System.Windows.Forms.Label
    Friend WithEvents txtExpMaxOffset As System.Windows.Forms.TextBox
    Friend WithEvents lblExpPlus As System.Windows.Forms.Label
    Friend WithEvents lblStrikesPlus As System.Windows.Forms.Label
    Friend WithEvents txtStrikeMaxOffset As System.Windows.Forms.TextBox
    Friend WithEvents lblStrikePlus As System.Windows.Forms.Label
    Friend WithEvents ttMain As System.Windows.Forms.ToolTip
    Friend WithEvents fraSearchSettings As System.Windows.Forms.GroupBox
    Friend WithEvents fraTradeSettings As System.Windows.Forms.GroupBox
    Friend WithEvents chkAllowCrossATM As System.Windows.Forms.CheckBox
    Friend WithEvents lblCommissionsContract As System.Windows.Forms.Label
    Friend WithEvents txtCommissions As System.Windows.Forms.TextBox
    Friend WithEvents lblCommissionsDollar As System.Windows.Forms.Label
    Friend WithEvents lblCommisions As System.Windows.Forms.Label
    Friend WithEvents optSearchAll As System.Windows.Forms.RadioButton
    Friend WithEvents lblSearchMethods As System.Windows.Forms.Label
    Friend WithEvents optSearchAuto As System.Windows.Forms.RadioButton
    Friend WithEvents chkAllowExpiration As System.Windows.Forms.CheckBox
    Friend WithEvents optRiskPosition As System.Windows.Forms.RadioButton
    Friend WithEvents lblLossBaseOn As System.Windows.Forms.Label
    Friend WithEvents optRiskFixedLoss As System.Windows.Forms.RadioButton

End Class
