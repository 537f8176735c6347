<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptionFinderFilters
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
        Me.components = New System.ComponentModel.Container
        Me.fraSearchFilters = New System.Windows.Forms.GroupBox
        Me.lblMarginMax = New System.Windows.Forms.Label
        Me.txtMarginMax = New System.Windows.Forms.TextBox
        Me.txtMarginMin = New System.Windows.Forms.TextBox
        Me.lblMargin = New System.Windows.Forms.Label
        Me.lblMarginMin = New System.Windows.Forms.Label
        Me.lblBASpreadMax = New System.Windows.Forms.Label
        Me.lblIVMax = New System.Windows.Forms.Label
        Me.txtIVMax = New System.Windows.Forms.TextBox
        Me.txtIVMin = New System.Windows.Forms.TextBox
        Me.lblIVMin = New System.Windows.Forms.Label
        Me.txtBASpreadMax = New System.Windows.Forms.TextBox
        Me.txtBASpreadMin = New System.Windows.Forms.TextBox
        Me.lblBASpreadMin = New System.Windows.Forms.Label
        Me.lblVolumeMax = New System.Windows.Forms.Label
        Me.txtVolumeMax = New System.Windows.Forms.TextBox
        Me.txtVolumeMin = New System.Windows.Forms.TextBox
        Me.lblVolumeMin = New System.Windows.Forms.Label
        Me.lblPriceMax = New System.Windows.Forms.Label
        Me.txtPriceMax = New System.Windows.Forms.TextBox
        Me.lblIV = New System.Windows.Forms.Label
        Me.lblBASpread = New System.Windows.Forms.Label
        Me.lblVolume = New System.Windows.Forms.Label
        Me.txtPriceMin = New System.Windows.Forms.TextBox
        Me.lblPrice = New System.Windows.Forms.Label
        Me.lblPriceMin = New System.Windows.Forms.Label
        Me.cmdSave = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.fraSearchFilters.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraSearchFilters
        '
        Me.fraSearchFilters.Controls.Add(Me.lblMarginMax)
        Me.fraSearchFilters.Controls.Add(Me.txtMarginMax)
        Me.fraSearchFilters.Controls.Add(Me.txtMarginMin)
        Me.fraSearchFilters.Controls.Add(Me.lblMargin)
        Me.fraSearchFilters.Controls.Add(Me.lblMarginMin)
        Me.fraSearchFilters.Controls.Add(Me.lblBASpreadMax)
        Me.fraSearchFilters.Controls.Add(Me.lblIVMax)
        Me.fraSearchFilters.Controls.Add(Me.txtIVMax)
        Me.fraSearchFilters.Controls.Add(Me.txtIVMin)
        Me.fraSearchFilters.Controls.Add(Me.lblIVMin)
        Me.fraSearchFilters.Controls.Add(Me.txtBASpreadMax)
        Me.fraSearchFilters.Controls.Add(Me.txtBASpreadMin)
        Me.fraSearchFilters.Controls.Add(Me.lblBASpreadMin)
        Me.fraSearchFilters.Controls.Add(Me.lblVolumeMax)
        Me.fraSearchFilters.Controls.Add(Me.txtVolumeMax)
        Me.fraSearchFilters.Controls.Add(Me.txtVolumeMin)
        Me.fraSearchFilters.Controls.Add(Me.lblVolumeMin)
        Me.fraSearchFilters.Controls.Add(Me.lblPriceMax)
        Me.fraSearchFilters.Controls.Add(Me.txtPriceMax)
        Me.fraSearchFilters.Controls.Add(Me.lblIV)
        Me.fraSearchFilters.Controls.Add(Me.lblBASpread)
        Me.fraSearchFilters.Controls.Add(Me.lblVolume)
        Me.fraSearchFilters.Controls.Add(Me.txtPriceMin)
        Me.fraSearchFilters.Controls.Add(Me.lblPrice)
        Me.fraSearchFilters.Controls.Add(Me.lblPriceMin)
        Me.fraSearchFilters.Location = New System.Drawing.Point(4, 4)
        Me.fraSearchFilters.Name = "fraSearchFilters"
        Me.fraSearchFilters.Size = New System.Drawing.Size(402, 142)
        Me.fraSearchFilters.TabIndex = 3
        Me.fraSearchFilters.TabStop = False
        Me.fraSearchFilters.Text = "Search Filters"
        '
        'lblMarginMax
        '
        Me.lblMarginMax.Location = New System.Drawing.Point(252, 20)
        Me.lblMarginMax.Name = "lblMarginMax"
        Me.lblMarginMax.Size = New System.Drawing.Size(56, 20)
        Me.lblMarginMax.TabIndex = 65
        Me.lblMarginMax.Text = "Maximum:"
        Me.lblMarginMax.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMarginMax
        '
        Me.txtMarginMax.Location = New System.Drawing.Point(312, 20)
        Me.txtMarginMax.Name = "txtMarginMax"
        Me.txtMarginMax.Size = New System.Drawing.Size(82, 20)
        Me.txtMarginMax.TabIndex = 1
        '
        'txtMarginMin
        '
        Me.txtMarginMin.Location = New System.Drawing.Point(164, 20)
        Me.txtMarginMin.Name = "txtMarginMin"
        Me.txtMarginMin.Size = New System.Drawing.Size(82, 20)
        Me.txtMarginMin.TabIndex = 0
        '
        'lblMargin
        '
        Me.lblMargin.Location = New System.Drawing.Point(8, 20)
        Me.lblMargin.Name = "lblMargin"
        Me.lblMargin.Size = New System.Drawing.Size(92, 20)
        Me.lblMargin.TabIndex = 63
        Me.lblMargin.Text = "Margin"
        Me.lblMargin.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblMarginMin
        '
        Me.lblMarginMin.Location = New System.Drawing.Point(104, 20)
        Me.lblMarginMin.Name = "lblMarginMin"
        Me.lblMarginMin.Size = New System.Drawing.Size(54, 20)
        Me.lblMarginMin.TabIndex = 61
        Me.lblMarginMin.Text = "Minimum:"
        Me.lblMarginMin.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblBASpreadMax
        '
        Me.lblBASpreadMax.Location = New System.Drawing.Point(252, 92)
        Me.lblBASpreadMax.Name = "lblBASpreadMax"
        Me.lblBASpreadMax.Size = New System.Drawing.Size(56, 20)
        Me.lblBASpreadMax.TabIndex = 29
        Me.lblBASpreadMax.Text = "Maximum:"
        Me.lblBASpreadMax.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblIVMax
        '
        Me.lblIVMax.Location = New System.Drawing.Point(252, 116)
        Me.lblIVMax.Name = "lblIVMax"
        Me.lblIVMax.Size = New System.Drawing.Size(56, 20)
        Me.lblIVMax.TabIndex = 23
        Me.lblIVMax.Text = "Maximum:"
        Me.lblIVMax.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtIVMax
        '
        Me.txtIVMax.Location = New System.Drawing.Point(312, 116)
        Me.txtIVMax.Name = "txtIVMax"
        Me.txtIVMax.Size = New System.Drawing.Size(82, 20)
        Me.txtIVMax.TabIndex = 9
        '
        'txtIVMin
        '
        Me.txtIVMin.Location = New System.Drawing.Point(164, 116)
        Me.txtIVMin.Name = "txtIVMin"
        Me.txtIVMin.Size = New System.Drawing.Size(82, 20)
        Me.txtIVMin.TabIndex = 8
        '
        'lblIVMin
        '
        Me.lblIVMin.Location = New System.Drawing.Point(104, 116)
        Me.lblIVMin.Name = "lblIVMin"
        Me.lblIVMin.Size = New System.Drawing.Size(54, 20)
        Me.lblIVMin.TabIndex = 20
        Me.lblIVMin.Text = "Minimum:"
        Me.lblIVMin.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtBASpreadMax
        '
        Me.txtBASpreadMax.Location = New System.Drawing.Point(312, 92)
        Me.txtBASpreadMax.Name = "txtBASpreadMax"
        Me.txtBASpreadMax.Size = New System.Drawing.Size(82, 20)
        Me.txtBASpreadMax.TabIndex = 7
        '
        'txtBASpreadMin
        '
        Me.txtBASpreadMin.Location = New System.Drawing.Point(164, 92)
        Me.txtBASpreadMin.Name = "txtBASpreadMin"
        Me.txtBASpreadMin.Size = New System.Drawing.Size(82, 20)
        Me.txtBASpreadMin.TabIndex = 6
        '
        'lblBASpreadMin
        '
        Me.lblBASpreadMin.Location = New System.Drawing.Point(104, 92)
        Me.lblBASpreadMin.Name = "lblBASpreadMin"
        Me.lblBASpreadMin.Size = New System.Drawing.Size(54, 20)
        Me.lblBASpreadMin.TabIndex = 16
        Me.lblBASpreadMin.Text = "Minimum:"
        Me.lblBASpreadMin.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblVolumeMax
        '
        Me.lblVolumeMax.Location = New System.Drawing.Point(252, 68)
        Me.lblVolumeMax.Name = "lblVolumeMax"
        Me.lblVolumeMax.Size = New System.Drawing.Size(56, 20)
        Me.lblVolumeMax.TabIndex = 15
        Me.lblVolumeMax.Text = "Maximum:"
        Me.lblVolumeMax.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtVolumeMax
        '
        Me.txtVolumeMax.Location = New System.Drawing.Point(312, 68)
        Me.txtVolumeMax.Name = "txtVolumeMax"
        Me.txtVolumeMax.Size = New System.Drawing.Size(82, 20)
        Me.txtVolumeMax.TabIndex = 5
        '
        'txtVolumeMin
        '
        Me.txtVolumeMin.Location = New System.Drawing.Point(164, 68)
        Me.txtVolumeMin.Name = "txtVolumeMin"
        Me.txtVolumeMin.Size = New System.Drawing.Size(82, 20)
        Me.txtVolumeMin.TabIndex = 4
        '
        'lblVolumeMin
        '
        Me.lblVolumeMin.Location = New System.Drawing.Point(104, 68)
        Me.lblVolumeMin.Name = "lblVolumeMin"
        Me.lblVolumeMin.Size = New System.Drawing.Size(54, 20)
        Me.lblVolumeMin.TabIndex = 12
        Me.lblVolumeMin.Text = "Minimum:"
        Me.lblVolumeMin.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPriceMax
        '
        Me.lblPriceMax.Location = New System.Drawing.Point(252, 44)
        Me.lblPriceMax.Name = "lblPriceMax"
        Me.lblPriceMax.Size = New System.Drawing.Size(56, 20)
        Me.lblPriceMax.TabIndex = 11
        Me.lblPriceMax.Text = "Maximum:"
        Me.lblPriceMax.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPriceMax
        '
        Me.txtPriceMax.Location = New System.Drawing.Point(312, 44)
        Me.txtPriceMax.Name = "txtPriceMax"
        Me.txtPriceMax.Size = New System.Drawing.Size(82, 20)
        Me.txtPriceMax.TabIndex = 3
        '
        'lblIV
        '
        Me.lblIV.Location = New System.Drawing.Point(8, 116)
        Me.lblIV.Name = "lblIV"
        Me.lblIV.Size = New System.Drawing.Size(92, 20)
        Me.lblIV.TabIndex = 5
        Me.lblIV.Text = "Implied Volatility"
        Me.lblIV.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblBASpread
        '
        Me.lblBASpread.Location = New System.Drawing.Point(8, 92)
        Me.lblBASpread.Name = "lblBASpread"
        Me.lblBASpread.Size = New System.Drawing.Size(92, 20)
        Me.lblBASpread.TabIndex = 4
        Me.lblBASpread.Text = "Bid\Ask Spread"
        Me.lblBASpread.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblVolume
        '
        Me.lblVolume.Location = New System.Drawing.Point(8, 68)
        Me.lblVolume.Name = "lblVolume"
        Me.lblVolume.Size = New System.Drawing.Size(92, 20)
        Me.lblVolume.TabIndex = 3
        Me.lblVolume.Text = "Daily Volume"
        Me.lblVolume.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPriceMin
        '
        Me.txtPriceMin.Location = New System.Drawing.Point(164, 44)
        Me.txtPriceMin.Name = "txtPriceMin"
        Me.txtPriceMin.Size = New System.Drawing.Size(82, 20)
        Me.txtPriceMin.TabIndex = 2
        '
        'lblPrice
        '
        Me.lblPrice.Location = New System.Drawing.Point(8, 44)
        Me.lblPrice.Name = "lblPrice"
        Me.lblPrice.Size = New System.Drawing.Size(92, 20)
        Me.lblPrice.TabIndex = 1
        Me.lblPrice.Text = "Option Price"
        Me.lblPrice.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPriceMin
        '
        Me.lblPriceMin.Location = New System.Drawing.Point(104, 44)
        Me.lblPriceMin.Name = "lblPriceMin"
        Me.lblPriceMin.Size = New System.Drawing.Size(54, 20)
        Me.lblPriceMin.TabIndex = 0
        Me.lblPriceMin.Text = "Minimum:"
        Me.lblPriceMin.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdSave
        '
        Me.cmdSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSave.Location = New System.Drawing.Point(342, 151)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(64, 24)
        Me.cmdSave.TabIndex = 11
        Me.cmdSave.Text = "&Save"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(272, 151)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.TabIndex = 10
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'frmOptionFinderFilters
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(410, 179)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.fraSearchFilters)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmOptionFinderFilters"
        Me.Text = "Option Finder Filters"
        Me.fraSearchFilters.ResumeLayout(False)
        Me.fraSearchFilters.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents fraSearchFilters As System.Windows.Forms.GroupBox
    Friend WithEvents lblMarginMax As System.Windows.Forms.Label
    Friend WithEvents txtMarginMax As System.Windows.Forms.TextBox
    Friend WithEvents txtMarginMin As System.Windows.Forms.TextBox
    Friend WithEvents lblMargin As System.Windows.Forms.Label
    Friend WithEvents lblMarginMin As System.Windows.Forms.Label
    Friend WithEvents lblBASpreadMax As System.Windows.Forms.Label
    Friend WithEvents lblIVMax As System.Windows.Forms.Label
    Friend WithEvents txtIVMax As System.Windows.Forms.TextBox
    Friend WithEvents txtIVMin As System.Windows.Forms.TextBox
    Friend WithEvents lblIVMin As System.Windows.Forms.Label
    Friend WithEvents txtBASpreadMax As System.Windows.Forms.TextBox
    Friend WithEvents txtBASpreadMin As System.Windows.Forms.TextBox
    Friend WithEvents lblBASpreadMin As System.Windows.Forms.Label
    Friend WithEvents lblVolumeMax As System.Windows.Forms.Label
    Friend WithEvents txtVolumeMax As System.Windows.Forms.TextBox
    Friend WithEvents txtVolumeMin As System.Windows.Forms.TextBox
    Friend WithEvents lblVolumeMin As System.Windows.Forms.Label
    Friend WithEvents lblPriceMax As System.Windows.Forms.Label
    Friend WithEvents txtPriceMax As System.Windows.Forms.TextBox
    Friend WithEvents lblIV As System.Windows.Forms.Label
    Friend WithEvents lblBASpread As System.Windows.Forms.Label
    Friend WithEvents lblVolume As System.Windows.Forms.Label
    Friend WithEvents txtPriceMin As System.Windows.Forms.TextBox
    Friend WithEvents lblPrice As System.Windows.Forms.Label
    Friend WithEvents lblPriceMin As System.Windows.Forms.Label
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents ttMain As System.Windows.Forms.ToolTip
End Class
