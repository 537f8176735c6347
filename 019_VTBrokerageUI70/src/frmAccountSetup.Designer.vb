<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAccountSetup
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
        Me.lblAccountName = New System.Windows.Forms.Label
        Me.txtAccountName = New System.Windows.Forms.TextBox
        Me.lblAccountNumber = New System.Windows.Forms.Label
        Me.txtAccountNumber = New System.Windows.Forms.TextBox
        Me.lblCash = New System.Windows.Forms.Label
        Me.txtCash = New System.Windows.Forms.TextBox
        Me.lblMargin = New System.Windows.Forms.Label
        Me.txtMargin = New System.Windows.Forms.TextBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblAccountName
        '
        Me.lblAccountName.Location = New System.Drawing.Point(8, 12)
        Me.lblAccountName.Size = New System.Drawing.Size(100, 16)
        Me.lblAccountName.Text = "Account Name:"
        '
        'txtAccountName
        '
        Me.txtAccountName.Location = New System.Drawing.Point(112, 8)
        Me.txtAccountName.Name = "txtAccountName"
        Me.txtAccountName.Size = New System.Drawing.Size(160, 20)
        Me.txtAccountName.TabIndex = 0
        '
        'lblAccountNumber
        '
        Me.lblAccountNumber.Location = New System.Drawing.Point(8, 40)
        Me.lblAccountNumber.Size = New System.Drawing.Size(100, 16)
        Me.lblAccountNumber.Text = "Account Number:"
        '
        'txtAccountNumber
        '
        Me.txtAccountNumber.Location = New System.Drawing.Point(112, 36)
        Me.txtAccountNumber.Name = "txtAccountNumber"
        Me.txtAccountNumber.Size = New System.Drawing.Size(160, 20)
        Me.txtAccountNumber.TabIndex = 1
        '
        'lblCash
        '
        Me.lblCash.Location = New System.Drawing.Point(8, 68)
        Me.lblCash.Size = New System.Drawing.Size(100, 16)
        Me.lblCash.Text = "Starting Cash:"
        '
        'txtCash
        '
        Me.txtCash.Location = New System.Drawing.Point(112, 64)
        Me.txtCash.Name = "txtCash"
        Me.txtCash.Size = New System.Drawing.Size(160, 20)
        Me.txtCash.TabIndex = 2
        Me.txtCash.Text = "0"
        '
        'lblMargin
        '
        Me.lblMargin.Location = New System.Drawing.Point(8, 96)
        Me.lblMargin.Size = New System.Drawing.Size(100, 16)
        Me.lblMargin.Text = "Margin:"
        '
        'txtMargin
        '
        Me.txtMargin.Location = New System.Drawing.Point(112, 92)
        Me.txtMargin.Name = "txtMargin"
        Me.txtMargin.Size = New System.Drawing.Size(160, 20)
        Me.txtMargin.TabIndex = 3
        Me.txtMargin.Text = "0"
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(112, 124)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(76, 24)
        Me.cmdOK.TabIndex = 4
        Me.cmdOK.Text = "&OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(196, 124)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(76, 24)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "&Cancel"
        '
        'frmAccountSetup
        '
        Me.AcceptButton = Me.cmdOK
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(284, 158)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblAccountName, Me.txtAccountName, Me.lblAccountNumber, Me.txtAccountNumber, Me.lblCash, Me.txtCash, Me.lblMargin, Me.txtMargin, Me.cmdOK, Me.cmdCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAccountSetup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Account Setup"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblAccountName As System.Windows.Forms.Label
    Friend WithEvents txtAccountName As System.Windows.Forms.TextBox
    Friend WithEvents lblAccountNumber As System.Windows.Forms.Label
    Friend WithEvents txtAccountNumber As System.Windows.Forms.TextBox
    Friend WithEvents lblCash As System.Windows.Forms.Label
    Friend WithEvents txtCash As System.Windows.Forms.TextBox
    Friend WithEvents lblMargin As System.Windows.Forms.Label
    Friend WithEvents txtMargin As System.Windows.Forms.TextBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button

End Class
