<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTimeframesAdd
    Inherits VTBase70.frmBase

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents optMinutes As System.Windows.Forms.RadioButton
    Friend WithEvents optDaily As System.Windows.Forms.RadioButton
    Friend WithEvents optWeekly As System.Windows.Forms.RadioButton
    Friend WithEvents txtMinCompression As System.Windows.Forms.TextBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents lblBarsLoaded As System.Windows.Forms.Label
    Friend WithEvents txtBarsLoaded As System.Windows.Forms.TextBox
    Friend WithEvents lblCompression As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTimeframesAdd))
        Me.optMinutes = New System.Windows.Forms.RadioButton
        Me.optDaily = New System.Windows.Forms.RadioButton
        Me.optWeekly = New System.Windows.Forms.RadioButton
        Me.txtMinCompression = New System.Windows.Forms.TextBox
        Me.lblCompression = New System.Windows.Forms.Label
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblBarsLoaded = New System.Windows.Forms.Label
        Me.txtBarsLoaded = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'optMinutes
        '
        Me.optMinutes.Location = New System.Drawing.Point(8, 56)
        Me.optMinutes.Name = "optMinutes"
        Me.optMinutes.Size = New System.Drawing.Size(144, 16)
        Me.optMinutes.TabIndex = 2
        Me.optMinutes.Text = "Minutes"
        '
        'optDaily
        '
        Me.optDaily.Location = New System.Drawing.Point(8, 8)
        Me.optDaily.Name = "optDaily"
        Me.optDaily.Size = New System.Drawing.Size(144, 16)
        Me.optDaily.TabIndex = 0
        Me.optDaily.Text = "Daily"
        '
        'optWeekly
        '
        Me.optWeekly.Location = New System.Drawing.Point(8, 32)
        Me.optWeekly.Name = "optWeekly"
        Me.optWeekly.Size = New System.Drawing.Size(144, 16)
        Me.optWeekly.TabIndex = 1
        Me.optWeekly.Text = "Weekly"
        '
        'txtMinCompression
        '
        Me.txtMinCompression.Enabled = False
        Me.txtMinCompression.Location = New System.Drawing.Point(200, 80)
        Me.txtMinCompression.MaxLength = 3
        Me.txtMinCompression.Name = "txtMinCompression"
        Me.txtMinCompression.Size = New System.Drawing.Size(72, 20)
        Me.txtMinCompression.TabIndex = 3
        '
        'lblCompression
        '
        Me.lblCompression.Location = New System.Drawing.Point(26, 80)
        Me.lblCompression.Name = "lblCompression"
        Me.lblCompression.Size = New System.Drawing.Size(88, 16)
        Me.lblCompression.TabIndex = 4
        Me.lblCompression.Text = "Compression:"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(200, 133)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(72, 24)
        Me.cmdOK.TabIndex = 6
        Me.cmdOK.Text = "&OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(122, 133)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(72, 24)
        Me.cmdCancel.TabIndex = 7
        Me.cmdCancel.Text = "&Cancel"
        '
        'lblBarsLoaded
        '
        Me.lblBarsLoaded.Location = New System.Drawing.Point(26, 103)
        Me.lblBarsLoaded.Name = "lblBarsLoaded"
        Me.lblBarsLoaded.Size = New System.Drawing.Size(168, 19)
        Me.lblBarsLoaded.TabIndex = 9
        Me.lblBarsLoaded.Text = "Number of Bars To be Loaded:"
        '
        'txtBarsLoaded
        '
        Me.txtBarsLoaded.Location = New System.Drawing.Point(200, 102)
        Me.txtBarsLoaded.MaxLength = 4
        Me.txtBarsLoaded.Name = "txtBarsLoaded"
        Me.txtBarsLoaded.Size = New System.Drawing.Size(72, 20)
        Me.txtBarsLoaded.TabIndex = 8
        Me.txtBarsLoaded.Text = "500"
        '
        'frmTimeframesAdd
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(274, 159)
        Me.Controls.Add(Me.lblBarsLoaded)
        Me.Controls.Add(Me.txtBarsLoaded)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lblCompression)
        Me.Controls.Add(Me.txtMinCompression)
        Me.Controls.Add(Me.optWeekly)
        Me.Controls.Add(Me.optDaily)
        Me.Controls.Add(Me.optMinutes)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTimeframesAdd"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Add Timeframe"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
