<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBrokerManager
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
        Me.tabMain = New System.Windows.Forms.TabControl
        Me.tabAccounts = New System.Windows.Forms.TabPage
        Me.tabPositions = New System.Windows.Forms.TabPage
        Me.lblAccount = New System.Windows.Forms.Label
        Me.cboAccounts = New System.Windows.Forms.ComboBox
        Me.lblAccountInfo = New System.Windows.Forms.Label
        Me.cmdAddAccount = New System.Windows.Forms.Button
        Me.cmdRemoveAccount = New System.Windows.Forms.Button
        Me.ctlOrders = New ctlOpenOrders
        Me.ctlPositions = New ctlOpenPositions
        Me.ctlHistory = New ctlHistPositions
        Me.tabMain.SuspendLayout()
        Me.tabAccounts.SuspendLayout()
        Me.tabPositions.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tabAccounts)
        Me.tabMain.Controls.Add(Me.tabPositions)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.Name = "tabMain"
        Me.tabMain.TabIndex = 0
        '
        'tabAccounts
        '
        Me.tabAccounts.Controls.Add(Me.lblAccount)
        Me.tabAccounts.Controls.Add(Me.cboAccounts)
        Me.tabAccounts.Controls.Add(Me.lblAccountInfo)
        Me.tabAccounts.Controls.Add(Me.cmdAddAccount)
        Me.tabAccounts.Controls.Add(Me.cmdRemoveAccount)
        Me.tabAccounts.Controls.Add(Me.ctlOrders)
        Me.tabAccounts.Name = "tabAccounts"
        Me.tabAccounts.Text = "Accounts / Orders"
        '
        'lblAccount
        '
        Me.lblAccount.Location = New System.Drawing.Point(8, 12)
        Me.lblAccount.Name = "lblAccount"
        Me.lblAccount.Size = New System.Drawing.Size(56, 16)
        Me.lblAccount.Text = "Account:"
        '
        'cboAccounts
        '
        Me.cboAccounts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAccounts.Location = New System.Drawing.Point(68, 8)
        Me.cboAccounts.Name = "cboAccounts"
        Me.cboAccounts.Size = New System.Drawing.Size(180, 21)
        Me.cboAccounts.TabIndex = 0
        '
        'lblAccountInfo
        '
        Me.lblAccountInfo.Location = New System.Drawing.Point(256, 12)
        Me.lblAccountInfo.Name = "lblAccountInfo"
        Me.lblAccountInfo.Size = New System.Drawing.Size(216, 16)
        '
        'cmdAddAccount
        '
        Me.cmdAddAccount.Location = New System.Drawing.Point(480, 6)
        Me.cmdAddAccount.Name = "cmdAddAccount"
        Me.cmdAddAccount.Size = New System.Drawing.Size(96, 24)
        Me.cmdAddAccount.TabIndex = 1
        Me.cmdAddAccount.Text = "&Add Account"
        '
        'cmdRemoveAccount
        '
        Me.cmdRemoveAccount.Location = New System.Drawing.Point(580, 6)
        Me.cmdRemoveAccount.Name = "cmdRemoveAccount"
        Me.cmdRemoveAccount.Size = New System.Drawing.Size(96, 24)
        Me.cmdRemoveAccount.TabIndex = 2
        Me.cmdRemoveAccount.Text = "&Remove Account"
        '
        'ctlOrders
        '
        Me.ctlOrders.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlOrders.Location = New System.Drawing.Point(4, 36)
        Me.ctlOrders.Name = "ctlOrders"
        Me.ctlOrders.Size = New System.Drawing.Size(676, 288)
        Me.ctlOrders.TabIndex = 3
        '
        'tabPositions
        '
        Me.tabPositions.Controls.Add(Me.ctlPositions)
        Me.tabPositions.Controls.Add(Me.ctlHistory)
        Me.tabPositions.Name = "tabPositions"
        Me.tabPositions.Text = "Positions"
        '
        'ctlPositions
        '
        Me.ctlPositions.Dock = System.Windows.Forms.DockStyle.Top
        Me.ctlPositions.Name = "ctlPositions"
        Me.ctlPositions.Size = New System.Drawing.Size(676, 160)
        Me.ctlPositions.TabIndex = 0
        '
        'ctlHistory
        '
        Me.ctlHistory.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlHistory.Name = "ctlHistory"
        Me.ctlHistory.TabIndex = 1
        '
        'frmBrokerManager
        '
        Me.ClientSize = New System.Drawing.Size(692, 360)
        Me.Controls.Add(Me.tabMain)
        Me.Name = "frmBrokerManager"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Broker Manager"
        Me.tabMain.ResumeLayout(False)
        Me.tabAccounts.ResumeLayout(False)
        Me.tabPositions.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tabAccounts As System.Windows.Forms.TabPage
    Friend WithEvents tabPositions As System.Windows.Forms.TabPage
    Friend WithEvents lblAccount As System.Windows.Forms.Label
    Friend WithEvents cboAccounts As System.Windows.Forms.ComboBox
    Friend WithEvents lblAccountInfo As System.Windows.Forms.Label
    Friend WithEvents cmdAddAccount As System.Windows.Forms.Button
    Friend WithEvents cmdRemoveAccount As System.Windows.Forms.Button
    Friend WithEvents ctlOrders As ctlOpenOrders
    Friend WithEvents ctlPositions As ctlOpenPositions
    Friend WithEvents ctlHistory As ctlHistPositions

End Class
