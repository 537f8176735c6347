' Part of the stand-in for the ComponentOne TrueDBGrid over a Windows Forms DataGridView: the
' grid's columns (C1DataColumn: data field, number format, values; C1DisplayColumn: how it shows),
' their collections by name or index, the single split and the selected rows. A column's settings
' are kept by name and put on the DataGridView's column of that name when it is bound.
Option Strict On
Option Explicit On

Imports System.Windows.Forms

Public Class C1DataColumn

    Private ReadOnly moGrid As C1TrueDBGrid
    Private ReadOnly msDataField As String
    Private ReadOnly moDisplayColumn As C1DisplayColumn
    Private msNumberFormat As String = String.Empty

    Friend Sub New(ByVal oGrid As C1TrueDBGrid, ByVal sDataField As String)
        moGrid = oGrid
        msDataField = sDataField
        moDisplayColumn = New C1DisplayColumn(oGrid, Me)
    End Sub

    Public ReadOnly Property DataField As String
        Get
            Return msDataField
        End Get
    End Property

    Friend ReadOnly Property DisplayColumn As C1DisplayColumn
        Get
            Return moDisplayColumn
        End Get
    End Property

    ''' <summary>
    ''' "FormatText Event" has the grid raise FormatText for the column; "Currency" shows it as
    ''' currency.
    ''' </summary>
    Public Property NumberFormat As String
        Get
            Return msNumberFormat
        End Get
        Set(ByVal value As String)
            msNumberFormat = value
            Dim oColumn As DataGridViewColumn = moGrid.GridColumn(msDataField)
            If oColumn IsNot Nothing Then Apply(oColumn)
        End Set
    End Property

    Public Function CellValue(ByVal nRow As Integer) As Object
        Return moGrid.Rows(nRow).Cells(msDataField).Value
    End Function

    ''' <summary>
    ''' The current row's value; in BeforeColUpdate, the value being put in.
    ''' </summary>
    Public Property Value As Object
        Get
            Return moGrid.CurrentValue(Me)
        End Get
        Set(ByVal value As Object)
            moGrid.CurrentValue(Me) = value
        End Set
    End Property

    Public Property Text As String
        Get
            Return Convert.ToString(Value)
        End Get
        Set(ByVal value As String)
            Me.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Puts the kept settings on the bound column.
    ''' </summary>
    Friend Sub Apply(ByVal oColumn As DataGridViewColumn)
        oColumn.DefaultCellStyle.Format = If(msNumberFormat = "Currency", "C", String.Empty)
        moDisplayColumn.Apply(oColumn)
    End Sub

End Class

Public Class C1DisplayColumn

    Private ReadOnly moGrid As C1TrueDBGrid
    Private ReadOnly moDataColumn As C1DataColumn
    Private mbVisible As Boolean = True
    Private mbLocked As Boolean
    ''' <summary>
    ''' 0 until set: the bound column keeps its own width.
    ''' </summary>
    Private mnWidth As Integer

    Public Property FetchStyle As Boolean
    Public Property Merge As ColumnMergeEnum

    Friend Sub New(ByVal oGrid As C1TrueDBGrid, ByVal oDataColumn As C1DataColumn)
        moGrid = oGrid
        moDataColumn = oDataColumn
    End Sub

    Public ReadOnly Property DataColumn As C1DataColumn
        Get
            Return moDataColumn
        End Get
    End Property

    Public Property Visible As Boolean
        Get
            Return mbVisible
        End Get
        Set(ByVal value As Boolean)
            mbVisible = value
            ApplyToGrid()
        End Set
    End Property

    Public Property Locked As Boolean
        Get
            Return mbLocked
        End Get
        Set(ByVal value As Boolean)
            mbLocked = value
            ApplyToGrid()
        End Set
    End Property

    Public Property Width As Integer
        Get
            Dim oColumn As DataGridViewColumn = moGrid.GridColumn(moDataColumn.DataField)
            If oColumn IsNot Nothing Then Return oColumn.Width
            Return mnWidth
        End Get
        Set(ByVal value As Integer)
            mnWidth = value
            ApplyToGrid()
        End Set
    End Property

    Private Sub ApplyToGrid()
        Dim oColumn As DataGridViewColumn = moGrid.GridColumn(moDataColumn.DataField)
        If oColumn IsNot Nothing Then Apply(oColumn)
    End Sub

    Friend Sub Apply(ByVal oColumn As DataGridViewColumn)
        oColumn.Visible = mbVisible
        oColumn.ReadOnly = mbLocked
        If mnWidth > 0 Then oColumn.Width = mnWidth
    End Sub

End Class

''' <summary>
''' The grid's data columns by name or by the bound column's index.
''' </summary>
Public Class C1DataColumnCollection

    Private ReadOnly moGrid As C1TrueDBGrid

    Friend Sub New(ByVal oGrid As C1TrueDBGrid)
        moGrid = oGrid
    End Sub

    Default Public ReadOnly Property Item(ByVal sName As String) As C1DataColumn
        Get
            Return moGrid.GetColumn(sName)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal nIndex As Integer) As C1DataColumn
        Get
            Return moGrid.GetColumn(nIndex)
        End Get
    End Property

End Class

''' <summary>
''' The split's display columns by name or by the bound column's index.
''' </summary>
Public Class C1DisplayColumnCollection

    Private ReadOnly moGrid As C1TrueDBGrid

    Friend Sub New(ByVal oGrid As C1TrueDBGrid)
        moGrid = oGrid
    End Sub

    Default Public ReadOnly Property Item(ByVal sName As String) As C1DisplayColumn
        Get
            Return moGrid.GetColumn(sName).DisplayColumn
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal nIndex As Integer) As C1DisplayColumn
        Get
            Return moGrid.GetColumn(nIndex).DisplayColumn
        End Get
    End Property

End Class

''' <summary>
''' The grid's one split: the whole grid.
''' </summary>
Public Class Split

    Private ReadOnly moGrid As C1TrueDBGrid
    Private ReadOnly moDisplayColumns As C1DisplayColumnCollection

    Friend Sub New(ByVal oGrid As C1TrueDBGrid)
        moGrid = oGrid
        moDisplayColumns = New C1DisplayColumnCollection(oGrid)
    End Sub

    Public ReadOnly Property DisplayColumns As C1DisplayColumnCollection
        Get
            Return moDisplayColumns
        End Get
    End Property

    Public ReadOnly Property Style As DataGridViewCellStyle
        Get
            Return moGrid.DefaultCellStyle
        End Get
    End Property

    Public ReadOnly Property Rows As DataGridViewRowCollection
        Get
            Return moGrid.Rows
        End Get
    End Property

    Public ReadOnly Property HScrollBar As ScrollBar
        Get
            Return moGrid.HScrollBar
        End Get
    End Property

    Public Property AllowColMove As Boolean
        Get
            Return moGrid.AllowColMove
        End Get
        Set(ByVal value As Boolean)
            moGrid.AllowColMove = value
        End Set
    End Property

End Class

Public Class SplitCollection

    Private ReadOnly moSplit As Split

    Friend Sub New(ByVal oSplit As Split)
        moSplit = oSplit
    End Sub

    Default Public ReadOnly Property Item(ByVal nIndex As Integer) As Split
        Get
            If nIndex <> 0 Then Throw New ArgumentOutOfRangeException(NameOf(nIndex))
            Return moSplit
        End Get
    End Property

End Class

''' <summary>
''' The indices of the grid's selected rows.
''' </summary>
Public Class SelectedRowCollection

    Private ReadOnly moGrid As DataGridView

    Friend Sub New(ByVal oGrid As DataGridView)
        moGrid = oGrid
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return moGrid.SelectedRows.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal nIndex As Integer) As Integer
        Get
            Return moGrid.SelectedRows(nIndex).Index
        End Get
    End Property

    Public Sub Clear()
        moGrid.ClearSelection()
    End Sub

End Class
