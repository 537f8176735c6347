<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOrderSetup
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblSymbol = New System.Windows.Forms.Label
        Me.txtSymbol = New System.Windows.Forms.TextBox
        Me.lblAction = New System.Windows.Forms.Label
        Me.cboAction = New System.Windows.Forms.ComboBox
        Me.lblType = New System.Windows.Forms.Label
        Me.cboType = New System.Windows.Forms.ComboBox
        Me.lblTIF = New System.Windows.Forms.Label
        Me.cboTIF = New System.Windows.Forms.ComboBox
        Me.lblQuantity = New System.Windows.Forms.Label
        Me.txtQuantity = New System.Windows.Forms.TextBox
        Me.lblLimitPrice = New System.Windows.Forms.Label
        Me.txtLimitPrice = New System.Windows.Forms.TextBox
        Me.lblStopPrice = New System.Windows.Forms.Label
        Me.txtStopPrice = New System.Windows.Forms.TextBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblSymbol
        '
        Me.lblSymbol.Location = New System.Drawing.Point(8, 12)
        Me.lblSymbol.Size = New System.Drawing.Size(84, 16)
        Me.lblSymbol.Text = "Symbol:"
        '
        'txtSymbol
        '
        Me.txtSymbol.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtSymbol.Location = New System.Drawing.Point(96, 8)
        Me.txtSymbol.Name = "txtSymbol"
        Me.txtSymbol.Size = New System.Drawing.Size(140, 20)
        Me.txtSymbol.TabIndex = 0
        '
        'lblAction
        '
        Me.lblAction.Location = New System.Drawing.Point(8, 40)
        Me.lblAction.Size = New System.Drawing.Size(84, 16)
        Me.lblAction.Text = "Action:"
        '
        'cboAction
        '
        Me.cboAction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAction.Location = New System.Drawing.Point(96, 36)
        Me.cboAction.Name = "cboAction"
        Me.cboAction.Size = New System.Drawing.Size(140, 21)
        Me.cboAction.TabIndex = 1
        '
        'lblType
        '
        Me.lblType.Location = New System.Drawing.Point(8, 68)
        Me.lblType.Size = New System.Drawing.Size(84, 16)
        Me.lblType.Text = "Order Type:"
        '
        'cboType
        '
        Me.cboType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboType.Location = New System.Drawing.Point(96, 64)
        Me.cboType.Name = "cboType"
        Me.cboType.Size = New System.Drawing.Size(140, 21)
        Me.cboType.TabIndex = 2
        '
        'lblTIF
        '
        Me.lblTIF.Location = New System.Drawing.Point(8, 96)
        Me.lblTIF.Size = New System.Drawing.Size(84, 16)
        Me.lblTIF.Text = "Time in Force:"
        '
        'cboTIF
        '
        Me.cboTIF.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTIF.Location = New System.Drawing.Point(96, 92)
        Me.cboTIF.Name = "cboTIF"
        Me.cboTIF.Size = New System.Drawing.Size(140, 21)
        Me.cboTIF.TabIndex = 3
        '
        'lblQuantity
        '
        Me.lblQuantity.Location = New System.Drawing.Point(8, 124)
        Me.lblQuantity.Size = New System.Drawing.Size(84, 16)
        Me.lblQuantity.Text = "Quantity:"
        '
        'txtQuantity
        '
        Me.txtQuantity.Location = New System.Drawing.Point(96, 120)
        Me.txtQuantity.Name = "txtQuantity"
        Me.txtQuantity.Size = New System.Drawing.Size(140, 20)
        Me.txtQuantity.TabIndex = 4
        '
        'lblLimitPrice
        '
        Me.lblLimitPrice.Location = New System.Drawing.Point(8, 152)
        Me.lblLimitPrice.Size = New System.Drawing.Size(84, 16)
        Me.lblLimitPrice.Text = "Limit Price:"
        '
        'txtLimitPrice
        '
        Me.txtLimitPrice.Location = New System.Drawing.Point(96, 148)
        Me.txtLimitPrice.Name = "txtLimitPrice"
        Me.txtLimitPrice.Size = New System.Drawing.Size(140, 20)
        Me.txtLimitPrice.TabIndex = 5
        '
        'lblStopPrice
        '
        Me.lblStopPrice.Location = New System.Drawing.Point(8, 180)
        Me.lblStopPrice.Size = New System.Drawing.Size(84, 16)
        Me.lblStopPrice.Text = "Stop Price:"
        '
        'txtStopPrice
        '
        Me.txtStopPrice.Location = New System.Drawing.Point(96, 176)
        Me.txtStopPrice.Name = "txtStopPrice"
        Me.txtStopPrice.Size = New System.Drawing.Size(140, 20)
        Me.txtStopPrice.TabIndex = 6
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(80, 208)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(76, 24)
        Me.cmdOK.TabIndex = 7
        Me.cmdOK.Text = "&OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(160, 208)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(76, 24)
        Me.cmdCancel.TabIndex = 8
        Me.cmdCancel.Text = "&Cancel"
        '
        'frmOrderSetup
        '
        Me.AcceptButton = Me.cmdOK
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(248, 242)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblSymbol, Me.txtSymbol, Me.lblAction, Me.cboAction, Me.lblType, Me.cboType, Me.lblTIF, Me.cboTIF, Me.lblQuantity, Me.txtQuantity, Me.lblLimitPrice, Me.txtLimitPrice, Me.lblStopPrice, Me.txtStopPrice, Me.cmdOK, Me.cmdCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOrderSetup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Place Order"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblSymbol As System.Windows.Forms.Label
    Friend WithEvents txtSymbol As System.Windows.Forms.TextBox
    Friend WithEvents lblAction As System.Windows.Forms.Label
    Friend WithEvents cboAction As System.Windows.Forms.ComboBox
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents cboType As System.Windows.Forms.ComboBox
    Friend WithEvents lblTIF As System.Windows.Forms.Label
    Friend WithEvents cboTIF As System.Windows.Forms.ComboBox
    Friend WithEvents lblQuantity As System.Windows.Forms.Label
    Friend WithEvents txtQuantity As System.Windows.Forms.TextBox
    Friend WithEvents lblLimitPrice As System.Windows.Forms.Label
    Friend WithEvents txtLimitPrice As System.Windows.Forms.TextBox
    Friend WithEvents lblStopPrice As System.Windows.Forms.Label
    Friend WithEvents txtStopPrice As System.Windows.Forms.TextBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button

End Class
