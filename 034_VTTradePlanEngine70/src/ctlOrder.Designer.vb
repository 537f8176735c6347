<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlOrder
    Inherits VTBase70.ctlBase

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblLeg = New System.Windows.Forms.Label()
        Me.lblSummary = New System.Windows.Forms.Label()
        Me.cmdEdit = New System.Windows.Forms.Button()
        Me.cmdRemove = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblLeg
        '
        Me.lblLeg.Location = New System.Drawing.Point(4, 8)
        Me.lblLeg.Name = "lblLeg"
        Me.lblLeg.Size = New System.Drawing.Size(48, 16)
        Me.lblLeg.TabIndex = 0
        Me.lblLeg.Text = "Leg A"
        '
        'lblSummary
        '
        Me.lblSummary.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSummary.AutoEllipsis = True
        Me.lblSummary.Location = New System.Drawing.Point(56, 8)
        Me.lblSummary.Name = "lblSummary"
        Me.lblSummary.Size = New System.Drawing.Size(360, 16)
        Me.lblSummary.TabIndex = 1
        '
        'cmdEdit
        '
        Me.cmdEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdEdit.Location = New System.Drawing.Point(420, 4)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(72, 24)
        Me.cmdEdit.TabIndex = 2
        Me.cmdEdit.Text = "&Edit..."
        '
        'cmdRemove
        '
        Me.cmdRemove.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRemove.Location = New System.Drawing.Point(496, 4)
        Me.cmdRemove.Name = "cmdRemove"
        Me.cmdRemove.Size = New System.Drawing.Size(72, 24)
        Me.cmdRemove.TabIndex = 3
        Me.cmdRemove.Text = "&Remove"
        '
        'ctlOrder
        '
        Me.Controls.Add(Me.lblLeg)
        Me.Controls.Add(Me.lblSummary)
        Me.Controls.Add(Me.cmdEdit)
        Me.Controls.Add(Me.cmdRemove)
        Me.Name = "ctlOrder"
        Me.Size = New System.Drawing.Size(572, 32)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblLeg As System.Windows.Forms.Label
    Friend WithEvents lblSummary As System.Windows.Forms.Label
    Friend WithEvents cmdEdit As System.Windows.Forms.Button
    Friend WithEvents cmdRemove As System.Windows.Forms.Button

End Class
