' Part of the stand-in for the ComponentOne TrueDBGrid over a Windows Forms DataGridView: the
' arguments of the grid's events and the enums the program's grids are set with. A cell's style
' is the DataGridView's cell style of the cell being formatted.
Option Strict On
Option Explicit On

Imports System.Windows.Forms

''' <summary>
''' Shows the current cell or row plainly (the only marquee used).
''' </summary>
Public Enum MarqueeEnum
    NoMarquee = 0
End Enum

Public Enum RowSizingEnum
    None = 0
End Enum

Public Enum ColumnMergeEnum
    None = 0
End Enum

''' <summary>
''' A column's event: its index among the bound columns and the column.
''' </summary>
Public Class ColEventArgs
    Inherits EventArgs

    Public ReadOnly Property ColIndex As Integer
    Public ReadOnly Property Column As C1DisplayColumn

    Friend Sub New(ByVal nColIndex As Integer, ByVal oColumn As C1DisplayColumn)
        ColIndex = nColIndex
        Column = oColumn
    End Sub
End Class

''' <summary>
''' Before an edited cell is put in: its old value; Cancel keeps the cell in edit.
''' </summary>
Public Class BeforeColUpdateEventArgs
    Inherits ColEventArgs

    Public ReadOnly Property OldValue As Object
    Public Property Cancel As Boolean

    Friend Sub New(ByVal nColIndex As Integer, ByVal oColumn As C1DisplayColumn, ByVal oOldValue As Object)
        MyBase.New(nColIndex, oColumn)
        OldValue = oOldValue
    End Sub
End Class

''' <summary>
''' The text a cell shows: Value comes in as the cell's value and goes out as the shown text.
''' </summary>
Public Class FormatTextEventArgs
    Inherits EventArgs

    Public ReadOnly Property Column As C1DataColumn
    Public ReadOnly Property Row As Integer
    Public Property Value As String

    Friend Sub New(ByVal oColumn As C1DataColumn, ByVal nRow As Integer, ByVal sValue As String)
        Column = oColumn
        Row = nRow
        Value = sValue
    End Sub
End Class

Public Class FetchCellStyleEventArgs
    Inherits EventArgs

    Public ReadOnly Property Row As Integer
    Public ReadOnly Property Column As C1DisplayColumn
    Public ReadOnly Property CellStyle As DataGridViewCellStyle

    Friend Sub New(ByVal nRow As Integer, ByVal oColumn As C1DisplayColumn, ByVal oCellStyle As DataGridViewCellStyle)
        Row = nRow
        Column = oColumn
        CellStyle = oCellStyle
    End Sub
End Class

Public Class FetchRowStyleEventArgs
    Inherits EventArgs

    Public ReadOnly Property Row As Integer
    Public ReadOnly Property CellStyle As DataGridViewCellStyle

    Friend Sub New(ByVal nRow As Integer, ByVal oCellStyle As DataGridViewCellStyle)
        Row = nRow
        CellStyle = oCellStyle
    End Sub
End Class
