Partial Class frmTemplateEditor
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
	Friend WithEvents lblTemplate As System.Windows.Forms.Label
	Friend WithEvents cmbTemplates As System.Windows.Forms.ComboBox
	Friend WithEvents lblTarget As System.Windows.Forms.Label
	Friend WithEvents cmbTarget As System.Windows.Forms.ComboBox
	Friend WithEvents optLong As System.Windows.Forms.RadioButton
	Friend WithEvents optShort As System.Windows.Forms.RadioButton
	Friend WithEvents chkCopyLong As System.Windows.Forms.CheckBox
	Friend WithEvents ctlPlanEditor As ctlTradePlanEditor
	Friend WithEvents cmdManage As System.Windows.Forms.Button
	Friend WithEvents cmdSaveAs As System.Windows.Forms.Button
	Friend WithEvents cmdSave As System.Windows.Forms.Button
	Friend WithEvents cmdClose As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Me.lblTemplate = New System.Windows.Forms.Label()
        Me.cmbTemplates = New System.Windows.Forms.ComboBox()
        Me.lblTarget = New System.Windows.Forms.Label()
        Me.cmbTarget = New System.Windows.Forms.ComboBox()
        Me.optLong = New System.Windows.Forms.RadioButton()
        Me.optShort = New System.Windows.Forms.RadioButton()
        Me.chkCopyLong = New System.Windows.Forms.CheckBox()
        Me.ctlPlanEditor = New ctlTradePlanEditor()
        Me.cmdManage = New System.Windows.Forms.Button()
        Me.cmdSaveAs = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblTemplate
        '
        Me.lblTemplate.Location = New System.Drawing.Point(8, 12)
        Me.lblTemplate.Name = "lblTemplate"
        Me.lblTemplate.Size = New System.Drawing.Size(64, 16)
        Me.lblTemplate.TabIndex = 0
        Me.lblTemplate.Text = "Template:"
        '
        'cmbTemplates
        '
        Me.cmbTemplates.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTemplates.Location = New System.Drawing.Point(76, 8)
        Me.cmbTemplates.Name = "cmbTemplates"
        Me.cmbTemplates.Size = New System.Drawing.Size(200, 21)
        Me.cmbTemplates.TabIndex = 1
        '
        'lblTarget
        '
        Me.lblTarget.Location = New System.Drawing.Point(292, 12)
        Me.lblTarget.Name = "lblTarget"
        Me.lblTarget.Size = New System.Drawing.Size(48, 16)
        Me.lblTarget.TabIndex = 2
        Me.lblTarget.Text = "Target:"
        '
        'cmbTarget
        '
        Me.cmbTarget.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTarget.Location = New System.Drawing.Point(344, 8)
        Me.cmbTarget.Name = "cmbTarget"
        Me.cmbTarget.Size = New System.Drawing.Size(172, 21)
        Me.cmbTarget.TabIndex = 3
        '
        'optLong
        '
        Me.optLong.Location = New System.Drawing.Point(8, 38)
        Me.optLong.Name = "optLong"
        Me.optLong.Size = New System.Drawing.Size(90, 20)
        Me.optLong.TabIndex = 4
        Me.optLong.Text = "Long plan"
        '
        'optShort
        '
        Me.optShort.Location = New System.Drawing.Point(104, 38)
        Me.optShort.Name = "optShort"
        Me.optShort.Size = New System.Drawing.Size(90, 20)
        Me.optShort.TabIndex = 5
        Me.optShort.Text = "Short plan"
        '
        'chkCopyLong
        '
        Me.chkCopyLong.Location = New System.Drawing.Point(216, 38)
        Me.chkCopyLong.Name = "chkCopyLong"
        Me.chkCopyLong.Size = New System.Drawing.Size(260, 20)
        Me.chkCopyLong.TabIndex = 6
        Me.chkCopyLong.Text = "Short plan copies the long plan"
        '
        'ctlPlanEditor
        '
        Me.ctlPlanEditor.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlPlanEditor.Location = New System.Drawing.Point(4, 64)
        Me.ctlPlanEditor.Name = "ctlPlanEditor"
        Me.ctlPlanEditor.Size = New System.Drawing.Size(512, 358)
        Me.ctlPlanEditor.TabIndex = 7
        '
        'cmdManage
        '
        Me.cmdManage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdManage.Location = New System.Drawing.Point(4, 430)
        Me.cmdManage.Name = "cmdManage"
        Me.cmdManage.Size = New System.Drawing.Size(88, 24)
        Me.cmdManage.TabIndex = 8
        Me.cmdManage.Text = "Manage..."
        '
        'cmdSaveAs
        '
        Me.cmdSaveAs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSaveAs.Location = New System.Drawing.Point(292, 430)
        Me.cmdSaveAs.Name = "cmdSaveAs"
        Me.cmdSaveAs.Size = New System.Drawing.Size(80, 24)
        Me.cmdSaveAs.TabIndex = 9
        Me.cmdSaveAs.Text = "Save As..."
        '
        'cmdSave
        '
        Me.cmdSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSave.Location = New System.Drawing.Point(378, 430)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(64, 24)
        Me.cmdSave.TabIndex = 10
        Me.cmdSave.Text = "Save"
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.Location = New System.Drawing.Point(452, 430)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(64, 24)
        Me.cmdClose.TabIndex = 11
        Me.cmdClose.Text = "Close"
        '
        'frmTemplateEditor
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(520, 458)
        Me.Controls.Add(Me.lblTemplate)
        Me.Controls.Add(Me.cmbTemplates)
        Me.Controls.Add(Me.lblTarget)
        Me.Controls.Add(Me.cmbTarget)
        Me.Controls.Add(Me.optLong)
        Me.Controls.Add(Me.optShort)
        Me.Controls.Add(Me.chkCopyLong)
        Me.Controls.Add(Me.ctlPlanEditor)
        Me.Controls.Add(Me.cmdManage)
        Me.Controls.Add(Me.cmdSaveAs)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.cmdClose)
        Me.MinimumSize = New System.Drawing.Size(536, 400)
        Me.Name = "frmTemplateEditor"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Trade Plan Template Editor"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
