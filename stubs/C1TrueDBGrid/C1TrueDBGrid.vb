' A stand-in for the ComponentOne TrueDBGrid (C1.Win.C1TrueDBGrid), which cannot be had here, over
' a Windows Forms DataGridView. It holds only what the program's grids use: binding to a table or
' view, columns by name (their settings are kept by name until the bound column arrives, as the
' callers set them before they bind), one split, the selected rows as row indices, the current row,
' a child grid dropped below the current row, and the grid's events raised from the DataGridView's:
' CellFormatting raises FetchRowStyle, FetchCellStyle and FormatText; ColumnHeaderMouseClick
' raises HeadClick; CellValidating raises BeforeColUpdate, CellEndEdit AfterColUpdate and
' RowValidated AfterUpdate. The designers' print, preview, image and layout (PropBag) settings are
' kept and not used.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms

Public Class C1TrueDBGrid
    Inherits DataGridView

    ''' <summary>
    ''' NumberFormat value that makes the grid raise FormatText for a column.
    ''' </summary>
    Friend Const msFORMAT_TEXT_EVENT As String = "FormatText Event"

    Public Event FormatText As EventHandler(Of FormatTextEventArgs)
    Public Event FetchCellStyle As EventHandler(Of FetchCellStyleEventArgs)
    Public Event FetchRowStyle As EventHandler(Of FetchRowStyleEventArgs)
    Public Event HeadClick As EventHandler(Of ColEventArgs)
    Public Event BeforeColUpdate As EventHandler(Of BeforeColUpdateEventArgs)
    Public Event AfterColUpdate As EventHandler(Of ColEventArgs)
    Public Event AfterUpdate As EventHandler

    ''' <summary>
    ''' Column settings by name (the bound column's Name), kept before and after binding.
    ''' </summary>
    Private ReadOnly mcolColumns As New Dictionary(Of String, C1DataColumn)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly moColumns As C1DataColumnCollection
    Private ReadOnly moSplits As SplitCollection
    Private ReadOnly moSelectedRows As SelectedRowCollection
    Private moChildGrid As C1TrueDBGrid
    ''' <summary>
    ''' The column whose edit BeforeColUpdate is checking, and the value it holds there.
    ''' </summary>
    Private moEditColumn As C1DataColumn
    Private moEditValue As Object
    Private mbEditValueSet As Boolean
    Private mbColUpdated As Boolean
    Private mbRowUpdated As Boolean

    Public Property FetchRowStyles As Boolean
    Public Property MarqueeStyle As MarqueeEnum
    Public Property AllowRowSizing As RowSizingEnum
    Public Property AllowArrows As Boolean = True
    Public Property AllowColSelect As Boolean = True
    Public Property AllowRowSelect As Boolean = True
    Public Property AllowDrag As Boolean
    Public Property AllowFilter As Boolean = True
    Public Property AllowSort As Boolean = True
    Public Property AllowUpdateOnBlur As Boolean = True
    Public Property ExtendRightColumn As Boolean
    Public Property GroupByCaption As String = String.Empty
    Public Property PropBag As String = String.Empty
    Public ReadOnly Property Images As New List(Of Image)
    Public ReadOnly Property PrintInfo As New PrintInfo
    Public ReadOnly Property PreviewInfo As New PreviewInfo

    Public Sub New()
        MyBase.New()
        moColumns = New C1DataColumnCollection(Me)
        moSplits = New SplitCollection(New Split(Me))
        moSelectedRows = New SelectedRowCollection(Me)
        SelectionMode = DataGridViewSelectionMode.FullRowSelect
        AllowUserToAddRows = False
        AllowUserToDeleteRows = False
    End Sub

    ''' <summary>
    ''' Binds the grid. Without bHoldFields the column settings kept so far are dropped.
    ''' </summary>
    Public Sub SetDataBinding(ByVal oDataSource As Object, ByVal sDataMember As String, ByVal bHoldFields As Boolean)
        If Not bHoldFields Then mcolColumns.Clear()
        DataMember = sDataMember
        DataSource = oDataSource
    End Sub

    Public Shadows ReadOnly Property Columns As C1DataColumnCollection
        Get
            Return moColumns
        End Get
    End Property

    Public ReadOnly Property Splits As SplitCollection
        Get
            Return moSplits
        End Get
    End Property

    Public Shadows ReadOnly Property SelectedRows As SelectedRowCollection
        Get
            Return moSelectedRows
        End Get
    End Property

    ''' <summary>
    ''' The current row's index, -1 without one.
    ''' </summary>
    Public ReadOnly Property Bookmark As Integer
        Get
            If CurrentCell Is Nothing Then Return -1
            Return CurrentCell.RowIndex
        End Get
    End Property

    Public ReadOnly Property Row As Integer
        Get
            Return Bookmark
        End Get
    End Property

    Public ReadOnly Property FirstRow As Integer
        Get
            Return FirstDisplayedScrollingRowIndex
        End Get
    End Property

    Public Property RowHeight As Integer
        Get
            Return RowTemplate.Height
        End Get
        Set(ByVal value As Integer)
            RowTemplate.Height = value
            For Each oRow As DataGridViewRow In MyBase.Rows
                oRow.Height = value
            Next
        End Set
    End Property

    ''' <summary>
    ''' The height above the rows: the column headers'.
    ''' </summary>
    Public ReadOnly Property CaptionHeight As Integer
        Get
            Return ColumnHeadersHeight
        End Get
    End Property

    Public Property AllowUpdate As Boolean
        Get
            Return Not [ReadOnly]
        End Get
        Set(ByVal value As Boolean)
            [ReadOnly] = Not value
        End Set
    End Property

    Public Property AllowColMove As Boolean
        Get
            Return AllowUserToOrderColumns
        End Get
        Set(ByVal value As Boolean)
            AllowUserToOrderColumns = value
        End Set
    End Property

    Public Property RecordSelectors As Boolean
        Get
            Return RowHeadersVisible
        End Get
        Set(ByVal value As Boolean)
            RowHeadersVisible = value
        End Set
    End Property

    ''' <summary>
    ''' Scrolls by a number of columns and rows, within the grid.
    ''' </summary>
    Public Sub ScrollGrid(ByVal nColumns As Integer, ByVal nRows As Integer)
        If nRows <> 0 AndAlso MyBase.Rows.Count > 0 AndAlso FirstDisplayedScrollingRowIndex >= 0 Then
            FirstDisplayedScrollingRowIndex = Math.Max(0, Math.Min(MyBase.Rows.Count - 1, FirstDisplayedScrollingRowIndex + nRows))
        End If
        If nColumns <> 0 AndAlso MyBase.Columns.Count > 0 AndAlso FirstDisplayedScrollingColumnIndex >= 0 Then
            FirstDisplayedScrollingColumnIndex = Math.Max(0, Math.Min(MyBase.Columns.Count - 1, FirstDisplayedScrollingColumnIndex + nColumns))
        End If
    End Sub

    ''' <summary>
    ''' Commits the cell being edited, and its row, to the data source.
    ''' </summary>
    Public Sub UpdateData()
        EndEdit()
        If DataSource IsNot Nothing AndAlso BindingContext IsNot Nothing Then BindingContext(DataSource, DataMember).EndCurrentEdit()
    End Sub

    ''' <summary>
    ''' The grid dropped below the current row by ExpandChild; it starts hidden.
    ''' </summary>
    Public Property ChildGrid As C1TrueDBGrid
        Get
            Return moChildGrid
        End Get
        Set(ByVal value As C1TrueDBGrid)
            moChildGrid = value
            If moChildGrid IsNot Nothing Then moChildGrid.Visible = False
        End Set
    End Property

    ''' <summary>
    ''' Shows the child grid under the current row, in the parent's container.
    ''' </summary>
    Public Sub ExpandChild()
        If moChildGrid Is Nothing OrElse Bookmark < 0 Then Return
        Dim oRect As Rectangle = GetRowDisplayRectangle(Bookmark, False)
        moChildGrid.Location = New Point(Left + RowHeadersWidth, Top + oRect.Bottom)
        moChildGrid.Width = Math.Max(0, Width - RowHeadersWidth)
        moChildGrid.Visible = True
        moChildGrid.BringToFront()
    End Sub

    Public Sub CollapseChild()
        If moChildGrid IsNot Nothing Then moChildGrid.Visible = False
    End Sub

    Friend ReadOnly Property HScrollBar As ScrollBar
        Get
            Return HorizontalScrollBar
        End Get
    End Property

    ''' <summary>
    ''' The settings of a column by name, made when first asked for.
    ''' </summary>
    Friend Function GetColumn(ByVal sName As String) As C1DataColumn
        Dim oColumn As C1DataColumn = Nothing
        If Not mcolColumns.TryGetValue(sName, oColumn) Then
            oColumn = New C1DataColumn(Me, sName)
            mcolColumns.Add(sName, oColumn)
        End If
        Return oColumn
    End Function

    Friend Function GetColumn(ByVal nIndex As Integer) As C1DataColumn
        Return GetColumn(MyBase.Columns(nIndex).Name)
    End Function

    ''' <summary>
    ''' The bound column a setting applies to, Nothing before binding.
    ''' </summary>
    Friend Function GridColumn(ByVal sName As String) As DataGridViewColumn
        If Not MyBase.Columns.Contains(sName) Then Return Nothing
        Return MyBase.Columns(sName)
    End Function

    ''' <summary>
    ''' In BeforeColUpdate, the edited value of its column; otherwise the current row's cell.
    ''' </summary>
    Friend Property CurrentValue(ByVal oColumn As C1DataColumn) As Object
        Get
            If oColumn Is moEditColumn Then Return moEditValue
            Return MyBase.Rows(Bookmark).Cells(oColumn.DataField).Value
        End Get
        Set(ByVal value As Object)
            If oColumn Is moEditColumn Then
                moEditValue = value
                mbEditValueSet = True
            Else
                MyBase.Rows(Bookmark).Cells(oColumn.DataField).Value = value
            End If
        End Set
    End Property

    Protected Overrides Sub OnColumnAdded(ByVal e As DataGridViewColumnEventArgs)
        ' The callers sort the bound view themselves on HeadClick.
        e.Column.SortMode = DataGridViewColumnSortMode.NotSortable
        Dim oColumn As C1DataColumn = Nothing
        If mcolColumns.TryGetValue(e.Column.Name, oColumn) Then oColumn.Apply(e.Column)
        MyBase.OnColumnAdded(e)
    End Sub

    Protected Overrides Sub OnCellFormatting(ByVal e As DataGridViewCellFormattingEventArgs)
        MyBase.OnCellFormatting(e)
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return

        If FetchRowStyles Then RaiseEvent FetchRowStyle(Me, New FetchRowStyleEventArgs(e.RowIndex, e.CellStyle))

        Dim oColumn As C1DataColumn = Nothing
        If Not mcolColumns.TryGetValue(MyBase.Columns(e.ColumnIndex).Name, oColumn) Then Return
        If oColumn.DisplayColumn.FetchStyle Then
            RaiseEvent FetchCellStyle(Me, New FetchCellStyleEventArgs(e.RowIndex, oColumn.DisplayColumn, e.CellStyle))
        End If
        If oColumn.NumberFormat = msFORMAT_TEXT_EVENT Then
            Dim oArgs As New FormatTextEventArgs(oColumn, e.RowIndex, Convert.ToString(e.Value))
            RaiseEvent FormatText(Me, oArgs)
            e.Value = oArgs.Value
            e.FormattingApplied = True
        End If
    End Sub

    Protected Overrides Sub OnColumnHeaderMouseClick(ByVal e As DataGridViewCellMouseEventArgs)
        MyBase.OnColumnHeaderMouseClick(e)
        RaiseEvent HeadClick(Me, New ColEventArgs(e.ColumnIndex, GetColumn(e.ColumnIndex).DisplayColumn))
    End Sub

    Protected Overrides Sub OnCellValidating(ByVal e As DataGridViewCellValidatingEventArgs)
        MyBase.OnCellValidating(e)
        If e.Cancel OrElse Not IsEdited() Then Return

        Dim oColumn As C1DataColumn = GetColumn(e.ColumnIndex)
        Dim oArgs As New BeforeColUpdateEventArgs(e.ColumnIndex, oColumn.DisplayColumn, MyBase.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
        moEditColumn = oColumn
        moEditValue = e.FormattedValue
        mbEditValueSet = False
        Try
            RaiseEvent BeforeColUpdate(Me, oArgs)
        Finally
            moEditColumn = Nothing
        End Try
        If oArgs.Cancel Then
            e.Cancel = True
            mbEditValueSet = False
        Else
            mbColUpdated = True
        End If
    End Sub

    ''' <summary>
    ''' Whether the current cell's text was changed in its editing control.
    ''' </summary>
    Private Function IsEdited() As Boolean
        If IsCurrentCellDirty Then Return True
        Dim oEditor As IDataGridViewEditingControl = TryCast(EditingControl, IDataGridViewEditingControl)
        Return oEditor IsNot Nothing AndAlso oEditor.EditingControlValueChanged
    End Function

    ''' <summary>
    ''' After the edited value is put in: the value BeforeColUpdate gave the column, if it gave one,
    ''' goes in its place; then AfterColUpdate.
    ''' </summary>
    Protected Overrides Sub OnCellEndEdit(ByVal e As DataGridViewCellEventArgs)
        MyBase.OnCellEndEdit(e)
        If Not mbColUpdated Then Return
        mbColUpdated = False
        If mbEditValueSet Then
            mbEditValueSet = False
            Dim oCell As DataGridViewCell = MyBase.Rows(e.RowIndex).Cells(e.ColumnIndex)
            If moEditValue Is Nothing OrElse IsDBNull(moEditValue) OrElse Convert.ToString(moEditValue) = String.Empty Then
                oCell.Value = DBNull.Value
            Else
                oCell.Value = Convert.ChangeType(moEditValue, If(oCell.ValueType, GetType(String)))
            End If
        End If
        mbRowUpdated = True
        RaiseEvent AfterColUpdate(Me, New ColEventArgs(e.ColumnIndex, GetColumn(e.ColumnIndex).DisplayColumn))
    End Sub

    Protected Overrides Sub OnRowValidated(ByVal e As DataGridViewCellEventArgs)
        MyBase.OnRowValidated(e)
        If Not mbRowUpdated Then Return
        mbRowUpdated = False
        RaiseEvent AfterUpdate(Me, EventArgs.Empty)
    End Sub

End Class

''' <summary>
''' The page settings the designers give the grid; the grid does not print.
''' </summary>
Public Class PrintInfo
    Public Property PageSettings As PageSettings
End Class

''' <summary>
''' The print preview window's place, size and zoom the designers give the grid.
''' </summary>
Public Class PreviewInfo
    Public Property Location As Point
    Public Property Size As Size
    Public Property ZoomFactor As Double
End Class
