Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports C1.Win.C1TrueDBGrid

''' <summary>
''' What the program's grids share: their common look (InitGrid), their column widths kept in a
''' settings table by grid name (LoadGrid/SaveGrid), and, for one grid, its selection mode and a
''' SelectionChanged event.
''' </summary>
Public Class CGrid

    Public Enum enuMultiSelect
        SingleCell
        [Single]
        ColumnSelect
        enuSimple
    End Enum

    Private Const INI_SECTION As String = "Grid Layout"

    Private WithEvents moGrid As C1TrueDBGrid

    Public Event SelectionChanged()

    ''' <summary>
    ''' Columns whose clicks leave the selected row as it is (a check box column, say), and that
    ''' row.
    ''' </summary>
    Private ReadOnly mlistNoSelectCols As New Generic.List(Of Integer)
    Private mnSelectedRow As Integer = -1
    Private mbRestoring As Boolean

    ''' <summary>
    ''' Page up/down moves one row.
    ''' </summary>
    Public PageOneRow As Boolean

    ''' <summary>
    ''' nMultiSelect sets how rows are chosen; bFullRow selects whole rows.
    ''' </summary>
    Public Sub New(ByVal oGrid As C1TrueDBGrid, ByVal nMultiSelect As enuMultiSelect, ByVal bFullRow As Boolean)
        moGrid = oGrid
        moGrid.MultiSelect = (nMultiSelect = enuMultiSelect.enuSimple)
        Select Case nMultiSelect
            Case enuMultiSelect.SingleCell : moGrid.SelectionMode = DataGridViewSelectionMode.CellSelect
            ' A click in any column selects its row, but in the columns of the no-select list.
            Case enuMultiSelect.ColumnSelect : moGrid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            Case Else : moGrid.SelectionMode = If(bFullRow, DataGridViewSelectionMode.FullRowSelect, DataGridViewSelectionMode.RowHeaderSelect)
        End Select
    End Sub

    ''' <summary>
    ''' Selects row nRow alone; -1 selects none.
    ''' </summary>
    Public Sub SelectRow(ByVal nRow As Integer)
        moGrid.ClearSelection()
        If nRow >= 0 AndAlso nRow < moGrid.Rows.Count Then moGrid.Rows(nRow).Selected = True
        RaiseEvent SelectionChanged()
    End Sub

    ''' <summary>
    ''' Clicks in column nCol leave the selected row as it is.
    ''' </summary>
    Public Sub AddColToNoSelectList(ByVal nCol As Integer)
        If Not mlistNoSelectCols.Contains(nCol) Then mlistNoSelectCols.Add(nCol)
    End Sub

    Public Sub ClearRowSelections()
        moGrid.ClearSelection()
        RaiseEvent SelectionChanged()
    End Sub

    ''' <summary>
    ''' True when sText reads as a value of oType, the type of the column that e edits.
    ''' </summary>
    Public Shared Function ValidateGridData(ByVal e As BeforeColUpdateEventArgs, ByVal oType As Type, ByVal sText As String) As Boolean
        Try
            Convert.ChangeType(sText, oType)
            Return True
        Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
            Return False
        End Try
    End Function

    Private Sub moGrid_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles moGrid.SelectionChanged
        If mbRestoring Then Exit Sub
        If moGrid.CurrentCell IsNot Nothing AndAlso mlistNoSelectCols.Contains(moGrid.CurrentCell.ColumnIndex) AndAlso mnSelectedRow >= 0 AndAlso mnSelectedRow < moGrid.Rows.Count Then
            mbRestoring = True
            Try
                moGrid.ClearSelection()
                moGrid.Rows(mnSelectedRow).Selected = True
            Finally
                mbRestoring = False
            End Try
            Exit Sub
        End If
        mnSelectedRow = If(moGrid.SelectedRows.Count > 0, moGrid.SelectedRows(0), -1)
        RaiseEvent SelectionChanged()
    End Sub

    Private Sub moGrid_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles moGrid.KeyDown
        If Not PageOneRow OrElse (e.KeyCode <> Keys.PageDown AndAlso e.KeyCode <> Keys.PageUp) OrElse moGrid.CurrentRow Is Nothing Then Exit Sub
        Dim nRow As Integer = moGrid.CurrentRow.Index + If(e.KeyCode = Keys.PageDown, 1, -1)
        If nRow >= 0 AndAlso nRow < moGrid.Rows.Count Then moGrid.CurrentCell = moGrid.Rows(nRow).Cells(moGrid.CurrentCell.ColumnIndex)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' The program's grids: read-only, no new-row line.
    ''' </summary>
    Public Shared Sub InitGrid(ByVal oGrid As C1TrueDBGrid)
        oGrid.AllowUserToAddRows = False
        oGrid.AllowUserToDeleteRows = False
        oGrid.ReadOnly = True
    End Sub

    ''' <summary>
    ''' The grid's column widths as saved, else anWidths (by column order).
    ''' </summary>
    Public Shared Sub LoadGrid(ByVal oIni As CIni, ByVal oGrid As C1TrueDBGrid, ByVal anWidths() As Integer)
        Dim asWidths() As String = oIni.LoadData(INI_SECTION, oGrid.Name, String.Empty).Split(","c)
        Dim colColumns As DataGridViewColumnCollection = CType(oGrid, DataGridView).Columns
        For j As Integer = 0 To colColumns.Count - 1
            Dim nWidth As Integer = 0
            If j < asWidths.Length AndAlso Integer.TryParse(asWidths(j), nWidth) AndAlso nWidth > 0 Then
                colColumns(j).Width = nWidth
            ElseIf Not anWidths Is Nothing AndAlso j < anWidths.Length AndAlso anWidths(j) > 0 Then
                colColumns(j).Width = anWidths(j)
            End If
        Next j
    End Sub

    Public Shared Sub SaveGrid(ByVal oIni As CIni, ByVal oGrid As C1TrueDBGrid)
        Dim asWidths As New Generic.List(Of String)
        For Each oColumn As DataGridViewColumn In CType(oGrid, DataGridView).Columns
            asWidths.Add(CStr(oColumn.Width))
        Next oColumn
        oIni.SaveData(INI_SECTION, oGrid.Name, String.Join(",", asWidths.ToArray))
    End Sub

End Class

''' <summary>
''' A grid's sort by its column headers: a click on a column sorts by it, a second click the
''' other way.
''' </summary>
Public Class CCustomSort
    Implements IDisposable

    Private msLast As String = String.Empty

    ''' <summary>
    ''' The sort of a DataView by the column clicked: ascending, descending when it was so already.
    ''' </summary>
    Public Function GetSort(ByVal oColumn As C1DisplayColumn) As String
        Dim sField As String = "[" & oColumn.DataColumn.DataField & "]"
        msLast = If(msLast = sField & " ASC", sField & " DESC", sField & " ASC")
        Return msLast
    End Function

    ''' <summary>
    ''' Keeps the sort in force, so the next click on its column turns it.
    ''' </summary>
    Public Sub SetSort(ByVal oColumns As C1DisplayColumnCollection, ByVal sSort As String)
        msLast = If(sSort, String.Empty)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

End Class
