Partial Class frmTradePlanSetup
#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Friend WithEvents fraOrderSetup As System.Windows.Forms.GroupBox
	Friend WithEvents lblTemplate As System.Windows.Forms.Label
	Friend WithEvents cmbTemplates As System.Windows.Forms.ComboBox
	Friend WithEvents optLong As System.Windows.Forms.RadioButton
	Friend WithEvents optShort As System.Windows.Forms.RadioButton
	Friend WithEvents lblAccount As System.Windows.Forms.Label
	Friend WithEvents cmbAccounts As System.Windows.Forms.ComboBox
	Friend WithEvents chkApplyToPosition As System.Windows.Forms.CheckBox
	Friend WithEvents lblQuantity As System.Windows.Forms.Label
	Friend WithEvents txtQuantity As System.Windows.Forms.TextBox
	Friend WithEvents lblEntryPrice As System.Windows.Forms.Label
	Friend WithEvents txtEntryPrice As System.Windows.Forms.TextBox
	Friend WithEvents ctlPlanEditor As ctlTradePlanEditor
	Friend WithEvents cmdOptionFinder As System.Windows.Forms.Button
	Friend WithEvents cmdEditPlan As System.Windows.Forms.Button
	Friend WithEvents cmdCancel As System.Windows.Forms.Button
	Friend WithEvents cmdSubmit As System.Windows.Forms.Button
	Friend WithEvents epValidator As System.Windows.Forms.ErrorProvider
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.fraOrderSetup = New System.Windows.Forms.GroupBox()
        Me.lblTemplate = New System.Windows.Forms.Label()
        Me.cmbTemplates = New System.Windows.Forms.ComboBox()
        Me.optLong = New System.Windows.Forms.RadioButton()
        Me.optShort = New System.Windows.Forms.RadioButton()
        Me.lblAccount = New System.Windows.Forms.Label()
        Me.cmbAccounts = New System.Windows.Forms.ComboBox()
        Me.chkApplyToPosition = New System.Windows.Forms.CheckBox()
        Me.lblQuantity = New System.Windows.Forms.Label()
        Me.txtQuantity = New System.Windows.Forms.TextBox()
        Me.lblEntryPrice = New System.Windows.Forms.Label()
        Me.txtEntryPrice = New System.Windows.Forms.TextBox()
        Me.ctlPlanEditor = New ctlTradePlanEditor()
        Me.cmdOptionFinder = New System.Windows.Forms.Button()
        Me.cmdEditPlan = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdSubmit = New System.Windows.Forms.Button()
        Me.epValidator = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.fraOrderSetup.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraOrderSetup
        '
        Me.fraOrderSetup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraOrderSetup.Controls.Add(Me.lblTemplate)
        Me.fraOrderSetup.Controls.Add(Me.cmbTemplates)
        Me.fraOrderSetup.Controls.Add(Me.optLong)
        Me.fraOrderSetup.Controls.Add(Me.optShort)
        Me.fraOrderSetup.Controls.Add(Me.lblAccount)
        Me.fraOrderSetup.Controls.Add(Me.cmbAccounts)
        Me.fraOrderSetup.Controls.Add(Me.chkApplyToPosition)
        Me.fraOrderSetup.Controls.Add(Me.lblQuantity)
        Me.fraOrderSetup.Controls.Add(Me.txtQuantity)
        Me.fraOrderSetup.Controls.Add(Me.lblEntryPrice)
        Me.fraOrderSetup.Controls.Add(Me.txtEntryPrice)
        Me.fraOrderSetup.Location = New System.Drawing.Point(4, 4)
        Me.fraOrderSetup.Name = "fraOrderSetup"
        Me.fraOrderSetup.Size = New System.Drawing.Size(512, 96)
        Me.fraOrderSetup.TabIndex = 0
        Me.fraOrderSetup.TabStop = False
        Me.fraOrderSetup.Text = "Initial Order Settings"
        '
        'lblTemplate
        '
        Me.lblTemplate.Location = New System.Drawing.Point(8, 20)
        Me.lblTemplate.Name = "lblTemplate"
        Me.lblTemplate.Size = New System.Drawing.Size(70, 16)
        Me.lblTemplate.TabIndex = 0
        Me.lblTemplate.Text = "Plan:"
        '
        'cmbTemplates
        '
        Me.cmbTemplates.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTemplates.Location = New System.Drawing.Point(80, 16)
        Me.cmbTemplates.Name = "cmbTemplates"
        Me.cmbTemplates.Size = New System.Drawing.Size(170, 21)
        Me.cmbTemplates.TabIndex = 1
        '
        'optLong
        '
        Me.optLong.Location = New System.Drawing.Point(270, 17)
        Me.optLong.Name = "optLong"
        Me.optLong.Size = New System.Drawing.Size(64, 20)
        Me.optLong.TabIndex = 2
        Me.optLong.Text = "Long"
        '
        'optShort
        '
        Me.optShort.Location = New System.Drawing.Point(340, 17)
        Me.optShort.Name = "optShort"
        Me.optShort.Size = New System.Drawing.Size(64, 20)
        Me.optShort.TabIndex = 3
        Me.optShort.Text = "Short"
        '
        'lblAccount
        '
        Me.lblAccount.Location = New System.Drawing.Point(8, 46)
        Me.lblAccount.Name = "lblAccount"
        Me.lblAccount.Size = New System.Drawing.Size(70, 16)
        Me.lblAccount.TabIndex = 4
        Me.lblAccount.Text = "Account:"
        '
        'cmbAccounts
        '
        Me.cmbAccounts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAccounts.Location = New System.Drawing.Point(80, 42)
        Me.cmbAccounts.Name = "cmbAccounts"
        Me.cmbAccounts.Size = New System.Drawing.Size(170, 21)
        Me.cmbAccounts.TabIndex = 5
        '
        'chkApplyToPosition
        '
        Me.chkApplyToPosition.Location = New System.Drawing.Point(270, 43)
        Me.chkApplyToPosition.Name = "chkApplyToPosition"
        Me.chkApplyToPosition.Size = New System.Drawing.Size(200, 20)
        Me.chkApplyToPosition.TabIndex = 6
        Me.chkApplyToPosition.Text = "Apply to open position"
        '
        'lblQuantity
        '
        Me.lblQuantity.Location = New System.Drawing.Point(8, 72)
        Me.lblQuantity.Name = "lblQuantity"
        Me.lblQuantity.Size = New System.Drawing.Size(70, 16)
        Me.lblQuantity.TabIndex = 7
        Me.lblQuantity.Text = "Quantity:"
        '
        'txtQuantity
        '
        Me.txtQuantity.Location = New System.Drawing.Point(80, 68)
        Me.txtQuantity.Name = "txtQuantity"
        Me.txtQuantity.Size = New System.Drawing.Size(80, 20)
        Me.txtQuantity.TabIndex = 8
        Me.txtQuantity.Text = "0"
        '
        'lblEntryPrice
        '
        Me.lblEntryPrice.Location = New System.Drawing.Point(180, 72)
        Me.lblEntryPrice.Name = "lblEntryPrice"
        Me.lblEntryPrice.Size = New System.Drawing.Size(76, 16)
        Me.lblEntryPrice.TabIndex = 9
        Me.lblEntryPrice.Text = "Entry Price:"
        '
        'txtEntryPrice
        '
        Me.txtEntryPrice.Location = New System.Drawing.Point(260, 68)
        Me.txtEntryPrice.Name = "txtEntryPrice"
        Me.txtEntryPrice.Size = New System.Drawing.Size(90, 20)
        Me.txtEntryPrice.TabIndex = 10
        Me.txtEntryPrice.Text = "0"
        '
        'ctlPlanEditor
        '
        Me.ctlPlanEditor.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlPlanEditor.Location = New System.Drawing.Point(4, 106)
        Me.ctlPlanEditor.Name = "ctlPlanEditor"
        Me.ctlPlanEditor.Size = New System.Drawing.Size(512, 316)
        Me.ctlPlanEditor.TabIndex = 1
        '
        'cmdOptionFinder
        '
        Me.cmdOptionFinder.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdOptionFinder.Location = New System.Drawing.Point(4, 430)
        Me.cmdOptionFinder.Name = "cmdOptionFinder"
        Me.cmdOptionFinder.Size = New System.Drawing.Size(110, 24)
        Me.cmdOptionFinder.TabIndex = 2
        Me.cmdOptionFinder.Text = "Option Finder..."
        '
        'cmdEditPlan
        '
        Me.cmdEditPlan.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdEditPlan.Location = New System.Drawing.Point(120, 430)
        Me.cmdEditPlan.Name = "cmdEditPlan"
        Me.cmdEditPlan.Size = New System.Drawing.Size(90, 24)
        Me.cmdEditPlan.TabIndex = 5
        Me.cmdEditPlan.Text = "Edit Plan..."
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(382, 430)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Cancel"
        '
        'cmdSubmit
        '
        Me.cmdSubmit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSubmit.Location = New System.Drawing.Point(452, 430)
        Me.cmdSubmit.Name = "cmdSubmit"
        Me.cmdSubmit.Size = New System.Drawing.Size(64, 24)
        Me.cmdSubmit.TabIndex = 4
        Me.cmdSubmit.Text = "Submit"
        '
        'epValidator
        '
        Me.epValidator.ContainerControl = Me
        '
        'frmTradePlanSetup
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(520, 458)
        Me.Controls.Add(Me.fraOrderSetup)
        Me.Controls.Add(Me.ctlPlanEditor)
        Me.Controls.Add(Me.cmdOptionFinder)
        Me.Controls.Add(Me.cmdEditPlan)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdSubmit)
        Me.MinimumSize = New System.Drawing.Size(536, 400)
        Me.Name = "frmTradePlanSetup"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Trade Plan Setup"
        Me.fraOrderSetup.ResumeLayout(False)
        Me.fraOrderSetup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
