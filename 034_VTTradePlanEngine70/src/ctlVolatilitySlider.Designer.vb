<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlVolatilitySlider
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.lblSymbol = New System.Windows.Forms.Label
        Me.trkIV = New System.Windows.Forms.TrackBar
        Me.lblValue = New System.Windows.Forms.Label
        CType(Me.trkIV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblSymbol
        '
        Me.lblSymbol.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSymbol.Location = New System.Drawing.Point(4, 4)
        Me.lblSymbol.Name = "lblSymbol"
        Me.lblSymbol.Size = New System.Drawing.Size(300, 20)
        Me.lblSymbol.TabIndex = 0
        Me.lblSymbol.Text = "Implied volatility"
        Me.lblSymbol.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'trkIV
        '
        Me.trkIV.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.trkIV.LargeChange = 10
        Me.trkIV.Location = New System.Drawing.Point(4, 28)
        Me.trkIV.Maximum = 100
        Me.trkIV.Minimum = -50
        Me.trkIV.Name = "trkIV"
        Me.trkIV.Size = New System.Drawing.Size(340, 45)
        Me.trkIV.SmallChange = 5
        Me.trkIV.TabIndex = 1
        Me.trkIV.TickFrequency = 10
        '
        'lblValue
        '
        Me.lblValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblValue.Location = New System.Drawing.Point(348, 28)
        Me.lblValue.Name = "lblValue"
        Me.lblValue.Size = New System.Drawing.Size(52, 20)
        Me.lblValue.TabIndex = 2
        Me.lblValue.Text = "0%"
        Me.lblValue.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ctlVolatilitySlider
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblValue)
        Me.Controls.Add(Me.trkIV)
        Me.Controls.Add(Me.lblSymbol)
        Me.Name = "ctlVolatilitySlider"
        Me.Size = New System.Drawing.Size(409, 145)
        CType(Me.trkIV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblSymbol As System.Windows.Forms.Label
    Friend WithEvents trkIV As System.Windows.Forms.TrackBar
    Friend WithEvents lblValue As System.Windows.Forms.Label

End Class
