<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProfitCurves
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
        Me.ctlProfitCurves = New VTTradePlanEngine70.ctlProfitCurves
        Me.SuspendLayout()
        '
        'ctlProfitCurves
        '
        Me.ctlProfitCurves.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ctlProfitCurves.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlProfitCurves.Location = New System.Drawing.Point(0, 0)
        Me.ctlProfitCurves.Name = "ctlProfitCurves"
        Me.ctlProfitCurves.Size = New System.Drawing.Size(600, 400)
        Me.ctlProfitCurves.TabIndex = 0
        '
        'frmProfitCurves
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(600, 400)
        Me.Controls.Add(Me.ctlProfitCurves)
        Me.MinimumSize = New System.Drawing.Size(300, 200)
        Me.Name = "frmProfitCurves"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Profit Curves"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ctlProfitCurves As VTTradePlanEngine70.ctlProfitCurves

End Class
