<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAlert
    Inherits VTBase70.frmBase

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents fraAlertMessage As System.Windows.Forms.GroupBox
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents picLong As System.Windows.Forms.PictureBox
    Friend WithEvents picShort As System.Windows.Forms.PictureBox
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents tmrFlash As System.Windows.Forms.Timer
    Friend WithEvents ttMain As System.Windows.Forms.ToolTip
    Public WithEvents lblElapsed As System.Windows.Forms.Label
    Friend WithEvents tmrElapsed As System.Windows.Forms.Timer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmAlert))
        Me.fraAlertMessage = New System.Windows.Forms.GroupBox
        Me.lblMessage = New System.Windows.Forms.Label
        Me.picLong = New System.Windows.Forms.PictureBox
        Me.picShort = New System.Windows.Forms.PictureBox
        Me.cmdClose = New System.Windows.Forms.Button
        Me.tmrFlash = New System.Windows.Forms.Timer(Me.components)
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.tmrElapsed = New System.Windows.Forms.Timer(Me.components)
        Me.lblElapsed = New System.Windows.Forms.Label
        Me.fraAlertMessage.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraAlertMessage
        '
        Me.fraAlertMessage.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraAlertMessage.Controls.Add(Me.lblMessage)
        Me.fraAlertMessage.Controls.Add(Me.picLong)
        Me.fraAlertMessage.Controls.Add(Me.picShort)
        Me.fraAlertMessage.Location = New System.Drawing.Point(4, 4)
        Me.fraAlertMessage.Name = "fraAlertMessage"
        Me.fraAlertMessage.Size = New System.Drawing.Size(276, 86)
        Me.fraAlertMessage.TabIndex = 0
        Me.fraAlertMessage.TabStop = False
        Me.fraAlertMessage.Text = "Alert Details"
        '
        'lblMessage
        '
        Me.lblMessage.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMessage.Location = New System.Drawing.Point(8, 20)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(224, 60)
        Me.lblMessage.TabIndex = 0
        '
        'picLong
        '
        Me.picLong.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picLong.Image = New System.Drawing.Bitmap(36, 32)
        Me.picLong.Location = New System.Drawing.Point(236, 20)
        Me.picLong.Name = "picLong"
        Me.picLong.Size = New System.Drawing.Size(36, 32)
        Me.picLong.TabIndex = 2
        Me.picLong.TabStop = False
        Me.picLong.Visible = False
        '
        'picShort
        '
        Me.picShort.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picShort.Image = New System.Drawing.Bitmap(36, 32)
        Me.picShort.Location = New System.Drawing.Point(236, 20)
        Me.picShort.Name = "picShort"
        Me.picShort.Size = New System.Drawing.Size(36, 32)
        Me.picShort.TabIndex = 3
        Me.picShort.TabStop = False
        Me.picShort.Visible = False
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.Location = New System.Drawing.Point(216, 94)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(64, 24)
        Me.cmdClose.TabIndex = 1
        Me.cmdClose.Text = "Close"
        '
        'tmrFlash
        '
        Me.tmrFlash.Enabled = True
        Me.tmrFlash.Interval = 400
        '
        'lblElapsed
        '
        Me.lblElapsed.BackColor = System.Drawing.SystemColors.Control
        Me.lblElapsed.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblElapsed.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblElapsed.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblElapsed.Location = New System.Drawing.Point(8, 94)
        Me.lblElapsed.Name = "lblElapsed"
        Me.lblElapsed.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblElapsed.Size = New System.Drawing.Size(17, 16)
        Me.lblElapsed.TabIndex = 3
        Me.lblElapsed.Text = "0"
        Me.lblElapsed.Visible = False
        '
        'frmAlert
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(284, 122)
        Me.Controls.Add(Me.lblElapsed)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.fraAlertMessage)
        Me.MaximizeBox = False
        Me.Name = "frmAlert"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Alert Triggered!"
        Me.fraAlertMessage.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
