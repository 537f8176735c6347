Partial Friend Class ctlHistPositions
    Inherits VTBase70.ctlBase

    Private components As System.ComponentModel.IContainer

    Friend WithEvents tdbHistPositions As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents tdbHPTransactions As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents mnuPositions As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuPositionsAdd As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPositionsEdit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPositionsRemove As System.Windows.Forms.MenuItem
    Friend WithEvents cmdDeletePosition As System.Windows.Forms.Button
    Friend WithEvents cmdEditPosition As System.Windows.Forms.Button
    Friend WithEvents cmdInsertPosition As System.Windows.Forms.Button
    Friend WithEvents ttMain As System.Windows.Forms.ToolTip

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlHistPositions))
        Me.tdbHistPositions = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.tdbHPTransactions = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.mnuPositions = New System.Windows.Forms.ContextMenu()
        Me.mnuPositionsAdd = New System.Windows.Forms.MenuItem()
        Me.mnuPositionsEdit = New System.Windows.Forms.MenuItem()
        Me.mnuPositionsRemove = New System.Windows.Forms.MenuItem()
        Me.cmdDeletePosition = New System.Windows.Forms.Button()
        Me.cmdEditPosition = New System.Windows.Forms.Button()
        Me.cmdInsertPosition = New System.Windows.Forms.Button()
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.tdbHistPositions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tdbHPTransactions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tdbHistPositions
        '
        Me.tdbHistPositions.AllowColMove = False
        Me.tdbHistPositions.AllowColSelect = False
        Me.tdbHistPositions.AllowFilter = False
        Me.tdbHistPositions.AllowRowSelect = False
        Me.tdbHistPositions.AllowSort = False
        Me.tdbHistPositions.AllowUpdate = False
        Me.tdbHistPositions.AllowUpdateOnBlur = False
        Me.tdbHistPositions.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right)
        Me.tdbHistPositions.ExtendRightColumn = True
        Me.tdbHistPositions.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbHistPositions.Location = New System.Drawing.Point(0, 0)
        Me.tdbHistPositions.Name = "tdbHistPositions"
        Me.tdbHistPositions.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbHistPositions.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbHistPositions.PreviewInfo.ZoomFactor = 75
        Me.tdbHistPositions.RecordSelectors = False
        Me.tdbHistPositions.Size = New System.Drawing.Size(716, 288)
        Me.tdbHistPositions.TabIndex = 4
        Me.tdbHistPositions.Text = "Pending Alerts"
        '
        'tdbHPTransactions
        '
        Me.tdbHPTransactions.AllowArrows = False
        Me.tdbHPTransactions.AllowColMove = False
        Me.tdbHPTransactions.AllowColSelect = False
        Me.tdbHPTransactions.AllowFilter = False
        Me.tdbHPTransactions.AllowRowSelect = False
        Me.tdbHPTransactions.AllowSort = False
        Me.tdbHPTransactions.AllowUpdate = False
        Me.tdbHPTransactions.AllowUpdateOnBlur = False
        Me.tdbHPTransactions.ExtendRightColumn = True
        Me.tdbHPTransactions.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbHPTransactions.Location = New System.Drawing.Point(12, 100)
        Me.tdbHPTransactions.Name = "tdbHPTransactions"
        Me.tdbHPTransactions.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbHPTransactions.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbHPTransactions.PreviewInfo.ZoomFactor = 75
        Me.tdbHPTransactions.RecordSelectors = False
        Me.tdbHPTransactions.Size = New System.Drawing.Size(600, 68)
        Me.tdbHPTransactions.TabIndex = 6
        '
        'mnuPositions
        '
        Me.mnuPositions.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuPositionsAdd, Me.mnuPositionsEdit, Me.mnuPositionsRemove})
        '
        'mnuPositionsAdd
        '
        Me.mnuPositionsAdd.Index = 0
        Me.mnuPositionsAdd.Text = "Insert Position"
        '
        'mnuPositionsEdit
        '
        Me.mnuPositionsEdit.Index = 1
        Me.mnuPositionsEdit.Text = "Edit Position"
        '
        'mnuPositionsRemove
        '
        Me.mnuPositionsRemove.Index = 2
        Me.mnuPositionsRemove.Text = "Delete Position"
        '
        'cmdDeletePosition
        '
        Me.cmdDeletePosition.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDeletePosition.Location = New System.Drawing.Point(720, 72)
        Me.cmdDeletePosition.Name = "cmdDeletePosition"
        Me.cmdDeletePosition.Size = New System.Drawing.Size(96, 24)
        Me.cmdDeletePosition.TabIndex = 12
        Me.cmdDeletePosition.Text = "&Delete Position"
        '
        'cmdEditPosition
        '
        Me.cmdEditPosition.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdEditPosition.Location = New System.Drawing.Point(720, 40)
        Me.cmdEditPosition.Name = "cmdEditPosition"
        Me.cmdEditPosition.Size = New System.Drawing.Size(96, 24)
        Me.cmdEditPosition.TabIndex = 11
        Me.cmdEditPosition.Text = "&Edit Position"
        '
        'cmdInsertPosition
        '
        Me.cmdInsertPosition.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdInsertPosition.Location = New System.Drawing.Point(720, 8)
        Me.cmdInsertPosition.Name = "cmdInsertPosition"
        Me.cmdInsertPosition.Size = New System.Drawing.Size(96, 24)
        Me.cmdInsertPosition.TabIndex = 10
        Me.cmdInsertPosition.Text = "&Insert Position"
        '
        'ctlHistPositions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.Controls.Add(Me.tdbHPTransactions)
        Me.Controls.Add(Me.cmdDeletePosition)
        Me.Controls.Add(Me.cmdEditPosition)
        Me.Controls.Add(Me.cmdInsertPosition)
        Me.Controls.Add(Me.tdbHistPositions)
        Me.Name = "ctlHistPositions"
        Me.Size = New System.Drawing.Size(820, 288)
        CType(Me.tdbHistPositions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tdbHPTransactions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
