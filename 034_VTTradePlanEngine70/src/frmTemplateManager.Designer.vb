Partial Class frmTemplateManager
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
	Friend WithEvents lvwTemplates As System.Windows.Forms.ListView
	Friend WithEvents colName As System.Windows.Forms.ColumnHeader
	Friend WithEvents colTarget As System.Windows.Forms.ColumnHeader
	Friend WithEvents cmdNew As System.Windows.Forms.Button
	Friend WithEvents cmdEdit As System.Windows.Forms.Button
	Friend WithEvents cmdRemove As System.Windows.Forms.Button
	Friend WithEvents cmdDefault As System.Windows.Forms.Button
	Friend WithEvents cmdClose As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Me.lvwTemplates = New System.Windows.Forms.ListView()
        Me.colName = New System.Windows.Forms.ColumnHeader()
        Me.colTarget = New System.Windows.Forms.ColumnHeader()
        Me.cmdNew = New System.Windows.Forms.Button()
        Me.cmdEdit = New System.Windows.Forms.Button()
        Me.cmdRemove = New System.Windows.Forms.Button()
        Me.cmdDefault = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lvwTemplates
        '
        Me.lvwTemplates.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwTemplates.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colName, Me.colTarget})
        Me.lvwTemplates.FullRowSelect = True
        Me.lvwTemplates.HideSelection = False
        Me.lvwTemplates.Location = New System.Drawing.Point(8, 8)
        Me.lvwTemplates.MultiSelect = False
        Me.lvwTemplates.Name = "lvwTemplates"
        Me.lvwTemplates.Size = New System.Drawing.Size(320, 232)
        Me.lvwTemplates.TabIndex = 0
        Me.lvwTemplates.View = System.Windows.Forms.View.Details
        '
        'colName
        '
        Me.colName.Text = "Template"
        Me.colName.Width = 200
        '
        'colTarget
        '
        Me.colTarget.Text = "Target"
        Me.colTarget.Width = 110
        '
        'cmdNew
        '
        Me.cmdNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdNew.Location = New System.Drawing.Point(336, 8)
        Me.cmdNew.Name = "cmdNew"
        Me.cmdNew.Size = New System.Drawing.Size(88, 24)
        Me.cmdNew.TabIndex = 1
        Me.cmdNew.Text = "New..."
        '
        'cmdEdit
        '
        Me.cmdEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdEdit.Location = New System.Drawing.Point(336, 38)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(88, 24)
        Me.cmdEdit.TabIndex = 2
        Me.cmdEdit.Text = "Edit..."
        '
        'cmdRemove
        '
        Me.cmdRemove.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRemove.Location = New System.Drawing.Point(336, 68)
        Me.cmdRemove.Name = "cmdRemove"
        Me.cmdRemove.Size = New System.Drawing.Size(88, 24)
        Me.cmdRemove.TabIndex = 3
        Me.cmdRemove.Text = "Remove"
        '
        'cmdDefault
        '
        Me.cmdDefault.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDefault.Location = New System.Drawing.Point(336, 98)
        Me.cmdDefault.Name = "cmdDefault"
        Me.cmdDefault.Size = New System.Drawing.Size(88, 24)
        Me.cmdDefault.TabIndex = 4
        Me.cmdDefault.Text = "Set Default"
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.Location = New System.Drawing.Point(336, 216)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(88, 24)
        Me.cmdClose.TabIndex = 5
        Me.cmdClose.Text = "Close"
        '
        'frmTemplateManager
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(432, 248)
        Me.Controls.Add(Me.lvwTemplates)
        Me.Controls.Add(Me.cmdNew)
        Me.Controls.Add(Me.cmdEdit)
        Me.Controls.Add(Me.cmdRemove)
        Me.Controls.Add(Me.cmdDefault)
        Me.Controls.Add(Me.cmdClose)
        Me.MinimizeBox = False
        Me.Name = "frmTemplateManager"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Trade Plan Templates"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
