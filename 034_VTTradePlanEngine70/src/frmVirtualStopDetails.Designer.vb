Partial Class frmVirtualStopDetails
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
	Friend WithEvents lblStopName As System.Windows.Forms.Label
	Friend WithEvents lblStopPrice As System.Windows.Forms.Label
	Friend WithEvents txtStopPrice As System.Windows.Forms.TextBox
	Friend WithEvents lblStopValue As System.Windows.Forms.Label
	Friend WithEvents txtStopValue As System.Windows.Forms.TextBox
	Friend WithEvents lblStopLevel As System.Windows.Forms.Label
	Friend WithEvents txtStopLevel As System.Windows.Forms.TextBox
	Friend WithEvents cmdClose As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Me.lblStopName = New System.Windows.Forms.Label()
        Me.lblStopPrice = New System.Windows.Forms.Label()
        Me.txtStopPrice = New System.Windows.Forms.TextBox()
        Me.lblStopValue = New System.Windows.Forms.Label()
        Me.txtStopValue = New System.Windows.Forms.TextBox()
        Me.lblStopLevel = New System.Windows.Forms.Label()
        Me.txtStopLevel = New System.Windows.Forms.TextBox()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblStopName
        '
        Me.lblStopName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblStopName.Location = New System.Drawing.Point(8, 8)
        Me.lblStopName.Name = "lblStopName"
        Me.lblStopName.Size = New System.Drawing.Size(200, 16)
        Me.lblStopName.TabIndex = 0
        '
        'lblStopPrice
        '
        Me.lblStopPrice.Location = New System.Drawing.Point(8, 34)
        Me.lblStopPrice.Name = "lblStopPrice"
        Me.lblStopPrice.Size = New System.Drawing.Size(80, 16)
        Me.lblStopPrice.TabIndex = 1
        Me.lblStopPrice.Text = "Stop price:"
        '
        'txtStopPrice
        '
        Me.txtStopPrice.Location = New System.Drawing.Point(92, 30)
        Me.txtStopPrice.Name = "txtStopPrice"
        Me.txtStopPrice.ReadOnly = True
        Me.txtStopPrice.Size = New System.Drawing.Size(116, 20)
        Me.txtStopPrice.TabIndex = 2
        '
        'lblStopValue
        '
        Me.lblStopValue.Location = New System.Drawing.Point(8, 60)
        Me.lblStopValue.Name = "lblStopValue"
        Me.lblStopValue.Size = New System.Drawing.Size(80, 16)
        Me.lblStopValue.TabIndex = 3
        Me.lblStopValue.Text = "Stop value:"
        '
        'txtStopValue
        '
        Me.txtStopValue.Location = New System.Drawing.Point(92, 56)
        Me.txtStopValue.Name = "txtStopValue"
        Me.txtStopValue.ReadOnly = True
        Me.txtStopValue.Size = New System.Drawing.Size(116, 20)
        Me.txtStopValue.TabIndex = 4
        '
        'lblStopLevel
        '
        Me.lblStopLevel.Location = New System.Drawing.Point(8, 86)
        Me.lblStopLevel.Name = "lblStopLevel"
        Me.lblStopLevel.Size = New System.Drawing.Size(80, 16)
        Me.lblStopLevel.TabIndex = 5
        Me.lblStopLevel.Text = "Stop level:"
        '
        'txtStopLevel
        '
        Me.txtStopLevel.Location = New System.Drawing.Point(92, 82)
        Me.txtStopLevel.Name = "txtStopLevel"
        Me.txtStopLevel.ReadOnly = True
        Me.txtStopLevel.Size = New System.Drawing.Size(116, 20)
        Me.txtStopLevel.TabIndex = 6
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(144, 112)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(64, 24)
        Me.cmdClose.TabIndex = 7
        Me.cmdClose.Text = "Close"
        '
        'frmVirtualStopDetails
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(216, 144)
        Me.Controls.Add(Me.lblStopName)
        Me.Controls.Add(Me.lblStopPrice)
        Me.Controls.Add(Me.txtStopPrice)
        Me.Controls.Add(Me.lblStopValue)
        Me.Controls.Add(Me.txtStopValue)
        Me.Controls.Add(Me.lblStopLevel)
        Me.Controls.Add(Me.txtStopLevel)
        Me.Controls.Add(Me.cmdClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmVirtualStopDetails"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Virtual Stop Details"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
