<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBrokerageSettings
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
        Me.grdBrokers = New System.Windows.Forms.DataGridView
        Me.chkConvertToStopMarket = New System.Windows.Forms.CheckBox
        Me.chkAutoEnter = New System.Windows.Forms.CheckBox
        Me.chkAutoConnect = New System.Windows.Forms.CheckBox
        Me.chkIgnorePaperBrokerWarnings = New System.Windows.Forms.CheckBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        CType(Me.grdBrokers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grdBrokers
        '
        Me.grdBrokers.AllowUserToAddRows = False
        Me.grdBrokers.AllowUserToDeleteRows = False
        Me.grdBrokers.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdBrokers.Location = New System.Drawing.Point(8, 8)
        Me.grdBrokers.Name = "grdBrokers"
        Me.grdBrokers.Size = New System.Drawing.Size(476, 160)
        Me.grdBrokers.TabIndex = 0
        '
        'chkConvertToStopMarket
        '
        Me.chkConvertToStopMarket.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkConvertToStopMarket.Location = New System.Drawing.Point(8, 176)
        Me.chkConvertToStopMarket.Name = "chkConvertToStopMarket"
        Me.chkConvertToStopMarket.Size = New System.Drawing.Size(300, 20)
        Me.chkConvertToStopMarket.TabIndex = 1
        Me.chkConvertToStopMarket.Text = "Convert stop orders to stop market orders"
        '
        'chkAutoEnter
        '
        Me.chkAutoEnter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkAutoEnter.Location = New System.Drawing.Point(8, 198)
        Me.chkAutoEnter.Name = "chkAutoEnter"
        Me.chkAutoEnter.Size = New System.Drawing.Size(300, 20)
        Me.chkAutoEnter.TabIndex = 2
        Me.chkAutoEnter.Text = "Enter trades automatically"
        '
        'chkAutoConnect
        '
        Me.chkAutoConnect.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkAutoConnect.Location = New System.Drawing.Point(8, 220)
        Me.chkAutoConnect.Name = "chkAutoConnect"
        Me.chkAutoConnect.Size = New System.Drawing.Size(300, 20)
        Me.chkAutoConnect.TabIndex = 3
        Me.chkAutoConnect.Text = "Connect on startup"
        '
        'chkIgnorePaperBrokerWarnings
        '
        Me.chkIgnorePaperBrokerWarnings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkIgnorePaperBrokerWarnings.Location = New System.Drawing.Point(8, 242)
        Me.chkIgnorePaperBrokerWarnings.Name = "chkIgnorePaperBrokerWarnings"
        Me.chkIgnorePaperBrokerWarnings.Size = New System.Drawing.Size(300, 20)
        Me.chkIgnorePaperBrokerWarnings.TabIndex = 4
        Me.chkIgnorePaperBrokerWarnings.Text = "Ignore paper broker warnings"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(328, 240)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(76, 24)
        Me.cmdOK.TabIndex = 5
        Me.cmdOK.Text = "&OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(408, 240)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(76, 24)
        Me.cmdCancel.TabIndex = 6
        Me.cmdCancel.Text = "&Cancel"
        '
        'frmBrokerageSettings
        '
        Me.AcceptButton = Me.cmdOK
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(492, 272)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.grdBrokers, Me.chkConvertToStopMarket, Me.chkAutoEnter, Me.chkAutoConnect, Me.chkIgnorePaperBrokerWarnings, Me.cmdOK, Me.cmdCancel})
        Me.MinimizeBox = False
        Me.Name = "frmBrokerageSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Brokerage Settings"
        CType(Me.grdBrokers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents grdBrokers As System.Windows.Forms.DataGridView
    Friend WithEvents chkConvertToStopMarket As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoEnter As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoConnect As System.Windows.Forms.CheckBox
    Friend WithEvents chkIgnorePaperBrokerWarnings As System.Windows.Forms.CheckBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button

End Class
