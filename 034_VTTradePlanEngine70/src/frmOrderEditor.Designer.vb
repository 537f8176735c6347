<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOrderEditor
    Inherits VTBase70.frmBase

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
        Me.fraDetails = New System.Windows.Forms.GroupBox()
        Me.lblSymbol = New System.Windows.Forms.Label()
        Me.cmbOrderActions = New System.Windows.Forms.ComboBox()
        Me.cmdOptionChain = New System.Windows.Forms.Button()
        Me.lblSecurity = New System.Windows.Forms.Label()
        Me.lblOrder = New System.Windows.Forms.Label()
        Me.cmbOrderTypes = New System.Windows.Forms.ComboBox()
        Me.lblType = New System.Windows.Forms.Label()
        Me.txtLimitPrice = New System.Windows.Forms.TextBox()
        Me.lblStop = New System.Windows.Forms.Label()
        Me.lblLimitPrice = New System.Windows.Forms.Label()
        Me.txtStopPrice = New System.Windows.Forms.TextBox()
        Me.cmbOrderTIFs = New System.Windows.Forms.ComboBox()
        Me.lblTIF = New System.Windows.Forms.Label()
        Me.lblQuantity = New System.Windows.Forms.Label()
        Me.txtQuantity = New System.Windows.Forms.TextBox()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmbOrderClasses = New System.Windows.Forms.ComboBox()
        Me.lblSymbolLabel = New System.Windows.Forms.Label()
        Me.fraDetails.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraDetails
        '
        Me.fraDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.fraDetails.Controls.Add(Me.lblSymbolLabel)
        Me.fraDetails.Controls.Add(Me.cmbOrderClasses)
        Me.fraDetails.Controls.Add(Me.lblSymbol)
        Me.fraDetails.Controls.Add(Me.cmbOrderActions)
        Me.fraDetails.Controls.Add(Me.cmdOptionChain)
        Me.fraDetails.Controls.Add(Me.lblSecurity)
        Me.fraDetails.Controls.Add(Me.lblOrder)
        Me.fraDetails.Controls.Add(Me.cmbOrderTypes)
        Me.fraDetails.Controls.Add(Me.lblType)
        Me.fraDetails.Controls.Add(Me.txtLimitPrice)
        Me.fraDetails.Controls.Add(Me.lblStop)
        Me.fraDetails.Controls.Add(Me.lblLimitPrice)
        Me.fraDetails.Controls.Add(Me.txtStopPrice)
        Me.fraDetails.Controls.Add(Me.cmbOrderTIFs)
        Me.fraDetails.Controls.Add(Me.lblTIF)
        Me.fraDetails.Controls.Add(Me.lblQuantity)
        Me.fraDetails.Controls.Add(Me.txtQuantity)
        Me.fraDetails.Location = New System.Drawing.Point(4, 4)
        Me.fraDetails.Name = "fraDetails"
        Me.fraDetails.Size = New System.Drawing.Size(222, 213)
        Me.fraDetails.TabIndex = 0
        Me.fraDetails.TabStop = False
        Me.fraDetails.Text = "Order Details"
        '
        'lblSymbol
        '
        Me.lblSymbol.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSymbol.Location = New System.Drawing.Point(88, 68)
        Me.lblSymbol.Name = "lblSymbol"
        Me.lblSymbol.Size = New System.Drawing.Size(128, 16)
        Me.lblSymbol.TabIndex = 15
        '
        'cmbOrderActions
        '
        Me.cmbOrderActions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbOrderActions.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOrderActions.Location = New System.Drawing.Point(88, 88)
        Me.cmbOrderActions.Name = "cmbOrderActions"
        Me.cmbOrderActions.Size = New System.Drawing.Size(128, 21)
        Me.cmbOrderActions.TabIndex = 7
        '
        'cmdOptionChain
        '
        Me.cmdOptionChain.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOptionChain.Location = New System.Drawing.Point(158, 39)
        Me.cmdOptionChain.Name = "cmdOptionChain"
        Me.cmdOptionChain.Size = New System.Drawing.Size(56, 22)
        Me.cmdOptionChain.TabIndex = 2
        Me.cmdOptionChain.Text = "Chain"
        '
        'lblSecurity
        '
        Me.lblSecurity.Location = New System.Drawing.Point(8, 44)
        Me.lblSecurity.Name = "lblSecurity"
        Me.lblSecurity.Size = New System.Drawing.Size(76, 16)
        Me.lblSecurity.TabIndex = 0
        Me.lblSecurity.Text = "Security:"
        '
        'lblOrder
        '
        Me.lblOrder.Location = New System.Drawing.Point(8, 92)
        Me.lblOrder.Name = "lblOrder"
        Me.lblOrder.Size = New System.Drawing.Size(76, 16)
        Me.lblOrder.TabIndex = 4
        Me.lblOrder.Text = "Order Action:"
        '
        'cmbOrderTypes
        '
        Me.cmbOrderTypes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbOrderTypes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOrderTypes.Location = New System.Drawing.Point(88, 113)
        Me.cmbOrderTypes.Name = "cmbOrderTypes"
        Me.cmbOrderTypes.Size = New System.Drawing.Size(128, 21)
        Me.cmbOrderTypes.TabIndex = 8
        '
        'lblType
        '
        Me.lblType.Location = New System.Drawing.Point(8, 116)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(76, 16)
        Me.lblType.TabIndex = 6
        Me.lblType.Text = "Order Type:"
        '
        'txtLimitPrice
        '
        Me.txtLimitPrice.Location = New System.Drawing.Point(88, 162)
        Me.txtLimitPrice.MaxLength = 10
        Me.txtLimitPrice.Name = "txtLimitPrice"
        Me.txtLimitPrice.Size = New System.Drawing.Size(64, 20)
        Me.txtLimitPrice.TabIndex = 10
        '
        'lblStop
        '
        Me.lblStop.Location = New System.Drawing.Point(8, 140)
        Me.lblStop.Name = "lblStop"
        Me.lblStop.Size = New System.Drawing.Size(76, 16)
        Me.lblStop.TabIndex = 8
        Me.lblStop.Text = "Stop Price:"
        '
        'lblLimitPrice
        '
        Me.lblLimitPrice.Location = New System.Drawing.Point(8, 164)
        Me.lblLimitPrice.Name = "lblLimitPrice"
        Me.lblLimitPrice.Size = New System.Drawing.Size(76, 16)
        Me.lblLimitPrice.TabIndex = 10
        Me.lblLimitPrice.Text = "Limit Price:"
        '
        'txtStopPrice
        '
        Me.txtStopPrice.Location = New System.Drawing.Point(88, 138)
        Me.txtStopPrice.MaxLength = 10
        Me.txtStopPrice.Name = "txtStopPrice"
        Me.txtStopPrice.Size = New System.Drawing.Size(64, 20)
        Me.txtStopPrice.TabIndex = 9
        '
        'cmbOrderTIFs
        '
        Me.cmbOrderTIFs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbOrderTIFs.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOrderTIFs.Location = New System.Drawing.Point(88, 186)
        Me.cmbOrderTIFs.Name = "cmbOrderTIFs"
        Me.cmbOrderTIFs.Size = New System.Drawing.Size(128, 21)
        Me.cmbOrderTIFs.TabIndex = 11
        '
        'lblTIF
        '
        Me.lblTIF.Location = New System.Drawing.Point(8, 188)
        Me.lblTIF.Name = "lblTIF"
        Me.lblTIF.Size = New System.Drawing.Size(76, 16)
        Me.lblTIF.TabIndex = 12
        Me.lblTIF.Text = "Time in Force:"
        '
        'lblQuantity
        '
        Me.lblQuantity.Location = New System.Drawing.Point(8, 20)
        Me.lblQuantity.Name = "lblQuantity"
        Me.lblQuantity.Size = New System.Drawing.Size(76, 16)
        Me.lblQuantity.TabIndex = 14
        Me.lblQuantity.Text = "Quantity:"
        '
        'txtQuantity
        '
        Me.txtQuantity.Location = New System.Drawing.Point(88, 18)
        Me.txtQuantity.MaxLength = 10
        Me.txtQuantity.Name = "txtQuantity"
        Me.txtQuantity.Size = New System.Drawing.Size(64, 20)
        Me.txtQuantity.TabIndex = 0
        '
        'cmdSave
        '
        Me.cmdSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSave.Location = New System.Drawing.Point(161, 222)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(64, 24)
        Me.cmdSave.TabIndex = 13
        Me.cmdSave.Text = "&Save"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(91, 222)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.TabIndex = 12
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmbOrderClasses
        '
        Me.cmbOrderClasses.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbOrderClasses.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOrderClasses.Location = New System.Drawing.Point(88, 40)
        Me.cmbOrderClasses.Name = "cmbOrderClasses"
        Me.cmbOrderClasses.Size = New System.Drawing.Size(65, 21)
        Me.cmbOrderClasses.TabIndex = 16
        '
        'lblSymbolLabel
        '
        Me.lblSymbolLabel.Location = New System.Drawing.Point(8, 68)
        Me.lblSymbolLabel.Name = "lblSymbolLabel"
        Me.lblSymbolLabel.Size = New System.Drawing.Size(76, 16)
        Me.lblSymbolLabel.TabIndex = 17
        Me.lblSymbolLabel.Text = "Symbol:"
        '
        'frmOrderEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.ClientSize = New System.Drawing.Size(229, 249)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.fraDetails)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "frmOrderEditor"
        Me.Text = "Order Setup"
        Me.fraDetails.ResumeLayout(False)
        Me.fraDetails.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents cmbOrderActions As System.Windows.Forms.ComboBox
    Friend WithEvents lblOrder As System.Windows.Forms.Label
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents cmbOrderTypes As System.Windows.Forms.ComboBox
    Friend WithEvents lblTIF As System.Windows.Forms.Label
    Friend WithEvents cmbOrderTIFs As System.Windows.Forms.ComboBox
    Friend WithEvents txtLimitPrice As System.Windows.Forms.TextBox
    Friend WithEvents lblLimitPrice As System.Windows.Forms.Label
    Friend WithEvents txtStopPrice As System.Windows.Forms.TextBox
    Friend WithEvents lblStop As System.Windows.Forms.Label
    Friend WithEvents txtQuantity As System.Windows.Forms.TextBox
    Friend WithEvents lblQuantity As System.Windows.Forms.Label
    Friend WithEvents fraDetails As System.Windows.Forms.GroupBox
    Friend WithEvents lblSecurity As System.Windows.Forms.Label
    Friend WithEvents cmdOptionChain As System.Windows.Forms.Button
    Friend WithEvents lblSymbol As System.Windows.Forms.Label
    Friend WithEvents cmbOrderClasses As System.Windows.Forms.ComboBox
    Friend WithEvents lblSymbolLabel As System.Windows.Forms.Label
End Class
