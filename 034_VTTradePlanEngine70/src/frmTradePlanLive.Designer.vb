Partial Class frmTradePlanLive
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
	Friend WithEvents ctlPlanEditor As ctlTradePlanEditor
	Friend WithEvents cmdEditPlan As System.Windows.Forms.Button
	Friend WithEvents cmdCancel As System.Windows.Forms.Button
	Friend WithEvents cmdSubmit As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Me.lblTemplate = New System.Windows.Forms.Label()
        Me.cmbTemplates = New System.Windows.Forms.ComboBox()
        Me.ctlPlanEditor = New ctlTradePlanEditor()
        Me.cmdEditPlan = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdSubmit = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblTemplate
        '
        Me.lblTemplate.Location = New System.Drawing.Point(8, 12)
        Me.lblTemplate.Name = "lblTemplate"
        Me.lblTemplate.Size = New System.Drawing.Size(64, 16)
        Me.lblTemplate.TabIndex = 0
        Me.lblTemplate.Text = "Plan:"
        '
        'cmbTemplates
        '
        Me.cmbTemplates.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTemplates.Location = New System.Drawing.Point(76, 8)
        Me.cmbTemplates.Name = "cmbTemplates"
        Me.cmbTemplates.Size = New System.Drawing.Size(200, 21)
        Me.cmbTemplates.TabIndex = 1
        '
        'ctlPlanEditor
        '
        Me.ctlPlanEditor.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlPlanEditor.Location = New System.Drawing.Point(4, 38)
        Me.ctlPlanEditor.Name = "ctlPlanEditor"
        Me.ctlPlanEditor.Size = New System.Drawing.Size(512, 384)
        Me.ctlPlanEditor.TabIndex = 2
        '
        'cmdEditPlan
        '
        Me.cmdEditPlan.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdEditPlan.Location = New System.Drawing.Point(4, 430)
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
        'frmTradePlanLive
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(520, 458)
        Me.Controls.Add(Me.lblTemplate)
        Me.Controls.Add(Me.cmbTemplates)
        Me.Controls.Add(Me.ctlPlanEditor)
        Me.Controls.Add(Me.cmdEditPlan)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdSubmit)
        Me.MinimumSize = New System.Drawing.Size(536, 400)
        Me.Name = "frmTradePlanLive"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Edit Trade Plan"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
