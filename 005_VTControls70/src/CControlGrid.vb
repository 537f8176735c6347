' Implements a scrollable data grid with one or more hierarchies. It renders into an off-screen
' buffer on an IOTPicture surface and hosts its own horizontal and vertical scrollbar child
' controls. Callers set NumHierarchies, then NumColumns, then AddColumn for each column, then
' NumDataRows and NumRows. They fill cells through the Data properties and Set methods, and use
' SetRecordSort to map each display row to a hierarchy and record pair. Draw rebuilds the buffer
' through DrawGrid and DrawRow only while the control is dirty, and DrawRow hands each cell to a
' painter chosen by the column type. Mouse input goes to the scrollbars first, and
' ConvertXYToRowCol then turns it into a row and column that the events report.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70

<ComClass("82B06F63-7DC4-418c-A5E5-A093AE4850EF", "0C0C9A0E-B8B1-4ef9-B046-AF9FE1726901", "014499C0-35C6-435d-B4DF-FDB21C02FAEE")> Partial Public Class CControlGrid
    Inherits CControlBase
    Implements IVTControls

#Region "CControlGrid Interface"
    ''' <summary>
    ''' Column kinds set per column by AddColumn or ColType, and DrawRow chooses the cell painter
    ''' from this value. enuColumnTypeIsInTrade has no case in that Select, so such cells show only
    ''' their background and separator lines. Members take implicit values counting up from 0, so
    ''' inserting one in the middle changes the value of every member after it.
    ''' </summary>
    Public Enum enuColumnType
        enuColumnTypeString
        enuColumnTypeBoolean
        enuColumnTypeLong
        enuColumnTypeSingle
        enuColumnTypeDate
        enuColumnTypeCylinder
        enuColumnTypeCylinderWithScale
        enuColumnTypeContinuationLine
        enuColumnTypeColoredRectangle
        enuColumnTypeBitmap
        enuColumnTypeSignal
        enuColumnTypePattern
        enuColumnTypeLeadingIndicator
        enuColumnTypeSetup
        enuColumnTypeIsInTrade
    End Enum

    ''' <summary>
    ''' DblClick and DragDropStart pass the name from hierarchy 0's column table, even when the
    ''' clicked row belongs to another hierarchy.
    ''' </summary>
    Public Event DblClick(ByVal nHierarchy As Short, ByVal sColumnName As String, ByVal lRow As Integer)
    Public Event Click(ByVal nHierarchy As Short, ByVal sColumnName As String, ByVal lRow As Integer)
    Public Event HeadClick(ByVal nHierarchy As Short, ByVal sColumnName As String)
    Public Event DeadAreaClick(ByVal nHierarchy As Short, ByVal sColumnName As String, ByVal lRow As Integer)
    Public Shadows Event ScrollBarsChanged()
    ''' <summary>
    ''' UpdateTooltip and MouseOver pass the column index as text rather than the column name.
    ''' AddColumn registers that text as an alias key, so handlers can still use it with the Col and
    ''' Data properties. The last argument is True for the header row, for the area below the last
    ''' row, and whenever no record applies.
    ''' </summary>
    Public Event UpdateTooltip(ByVal nHierarchy As Short, ByVal sColumnName As String, ByVal lRowNumber As Integer, ByVal bDeadArea As Boolean)
    Public Event MouseOver(ByVal nHierarchy As Short, ByVal sColumnName As String, ByVal lRowNumber As Integer, ByVal bDeadArea As Boolean)
    Public Event DragDropStart(ByVal nHierarchy As Short, ByVal sColumnName As String, ByVal lRowNumber As Integer)
    Public Event DragDropEnd(ByVal lTargetRecord As Integer)

    ''' <summary>
    ''' Child scrollbars created by InitializeControls. The horizontal Value counts visible columns
    ''' scrolled off to the left, and the vertical Value is the first display row shown. Their
    ''' Change and Scroll events only mark the grid dirty.
    ''' </summary>
    Private WithEvents mhscPosition As CControlHScrollbar
    Private WithEvents mvscPosition As CControlVScrollbar

    ''' <summary>
    ''' Returns the grid itself typed as IVTControls. Like every Try block here, the Catch runs only
    ''' when FilterNativeException accepts the exception and then logs through LogError. Any
    ''' exception the filter rejects propagates to the caller.
    ''' </summary>
    Public ReadOnly Property VTControls() As IVTControls
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                VTControls = Me
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The same object, seen through IOTGraph.
    ''' </summary>
    Public ReadOnly Property OTGraph() As IOTGraph
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                OTGraph = Me
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' When set, DrawGrid draws the header row from hierarchy 1's captions instead of hierarchy
    ''' 0's, so at least two hierarchies must exist before the next draw.
    ''' </summary>
    Public WriteOnly Property GroupView() As Boolean
        Set(ByVal Value As Boolean)
            Dim sNativeInfo As String = String.Empty

            Try
                mbGroupView = Value
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' When set, DrawRow lays out hierarchy-1 rows around the signal column position from
    ''' GetSymbolSignalColumnX, instead of stretching their last visible column to the grid edge.
    ''' </summary>
    Public WriteOnly Property BothView() As Boolean
        Set(ByVal Value As Boolean)
            Dim sNativeInfo As String = String.Empty

            Try
                mbBothView = Value
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Set
    End Property

    Public Property NumHierarchies() As Integer
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                NumHierarchies = mnNumHierarchies
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            Dim lIndex As Integer

            ' Setting the same count does nothing. A different count is refused with Err.Raise
            ' once any columns or data rows exist, because the name maps below are recreated
            ' empty. The error is raised outside any Try block, so it reaches the caller.
            If mnNumHierarchies = Value Then Exit Property
            If mnNumColumns > 0 Or mlNumDataRows > 0 Then
                Err.Raise(-1, "CControlGrid.NumHierarchies (Let)", "Can't change number of hierarchies after data has been set.")
            End If

            mnNumHierarchies = Value
            ' One name map per hierarchy, compared case-insensitively under current-culture rules,
            ' so "Price" and "PRICE" find the same column. AddColumn fills these maps.
            ReDim mcolColumnNames(mnNumHierarchies - 1)
            For lIndex = 0 To mnNumHierarchies - 1
                mcolColumnNames(lIndex) = New SortedList(Of String, Integer)(StringComparer.CurrentCultureIgnoreCase)
            Next lIndex
            If mnNumHierarchies > 0 And mnNumColumns > 0 And mlNumDataRows > 0 Then
                ReDim Preserve matData(0 To mnNumHierarchies - 1, 0 To mnNumColumns - 1, 0 To mlNumDataRows - 1)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Decides only whether DrawGrid highlights the bookmarked record. GetBookmark and
    ''' SetBookmarkByRow move the bookmark whether or not this is on.
    ''' </summary>
    Public Property BookmarksEnabled() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                BookmarksEnabled = mbBookmarksEnabled
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbBookmarksEnabled = Value
        End Set
    End Property
    Public Property BookmarksAutomatic() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                BookmarksAutomatic = mbBookmarksAutomatic
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbBookmarksAutomatic = Value
        End Set
    End Property

    Public Property NumColumns() As Integer
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                NumColumns = mnNumColumns
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            Dim lHierarchy As Integer
            Dim lColumn As Integer

            ' Setting the same count does nothing and leaves existing column settings alone.
            If mnNumColumns = Value Then Exit Property
            mnNumColumns = Value
            ' Plain ReDim discards every column's name, caption, type, width and flags, and the
            ' loop restores the defaults: visible, left-aligned, white background. The name maps
            ' filled by AddColumn are left in place, so columns are added after this count is
            ' final. The array is sized by the current hierarchy count, which has to be set first.
            ReDim matColumns(0 To mnNumHierarchies - 1, 0 To mnNumColumns - 1)
            For lHierarchy = 0 To mnNumHierarchies - 1
                For lColumn = 0 To mnNumColumns - 1
                    matColumns(lHierarchy, lColumn).bVisible = True
                    matColumns(lHierarchy, lColumn).nAlign = IVTControls.enuAlignment.vbLeftJustify
                    matColumns(lHierarchy, lColumn).lBackgroundColor = vbWhite
                Next lColumn
            Next lHierarchy
            ' matData is resized only when all three dimensions are positive, and otherwise stays
            ' as it was.
            If mnNumHierarchies > 0 And mnNumColumns > 0 And mlNumDataRows > 0 Then
                ReDim Preserve matData(0 To mnNumHierarchies - 1, 0 To mnNumColumns - 1, 0 To mlNumDataRows - 1)
            End If
            ' The number of columns and their widths decide how far the horizontal scrollbar has
            ' to reach.
            Call RecalculateScrollbars()
        End Set
    End Property

    Public Property NumRows() As Integer
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                NumRows = mlNumRows
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            Dim lRow As Integer

            If mlNumRows = Value Then Exit Property
            ' Display rows index matSort and matSortHierarchy and are counted apart from
            ' NumDataRows, which sizes record storage. Any change clears the bookmark, because the
            ' old row positions no longer point at the same records.
            mlNumRows = Value
            mlBookmarkRow = -1
            mlBookmarkRec = -1
            mnBookmarkHierarchy = -1
            SetDirty("NumRows (Let)")

            ' With zero rows the sort arrays keep a single element, so they always exist. Drawing
            ' and hit-testing limit their loops by mlNumRows, not by array length.
            If mlNumRows > 0 Then
                ReDim Preserve matSort(0 To mlNumRows - 1)
                ReDim Preserve matSortHierarchy(0 To mlNumRows - 1)
            Else
                ReDim Preserve matSort(0)
                ReDim Preserve matSortHierarchy(0)
            End If
            ' Every row is reset to the identity order on hierarchy 0, so row 0 shows record 0,
            ' row 1 shows record 1, and so on. Callers that need another order or hierarchy must
            ' call SetRecordSort again after each NumRows change.
            For lRow = 0 To mlNumRows - 1
                Call SetRecordSort(lRow, 0, lRow)
            Next lRow
            Call RecalculateScrollbars()
        End Set
    End Property

    Public Property NumDataRows() As Integer
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                NumDataRows = mlNumDataRows
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            If mlNumDataRows = Value Then Exit Property

            SetDirty("NumDataRows (Let)")
            mlNumDataRows = Value
            ' Preserve works here because only the last (row) dimension changes. Existing cells
            ' keep their values and added rows start zeroed. If hierarchies or columns are still
            ' zero, matData is left untouched.
            If mnNumHierarchies > 0 And mnNumColumns > 0 And mlNumDataRows > 0 Then
                ReDim Preserve matData(0 To mnNumHierarchies - 1, 0 To mnNumColumns - 1, 0 To mlNumDataRows - 1)
            End If
            ' A change in the data row count refreshes the scroll ranges, which depend on
            ' mlNumRows, the grid height and the column widths.
            Call RecalculateScrollbars()
        End Set
    End Property

    ''' <summary>
    ''' Column properties look the name up in the hierarchy's map and then index matColumns. The
    ''' name may also be the column index as text, because AddColumn registers both. In a setter, an
    ''' unknown name makes SortedList throw KeyNotFoundException outside any Try block. In a getter
    ''' it goes through the catch filter.
    ''' </summary>
    Public Shadows Property ColCaption(ByVal nHierarchy As Short, ByVal sColumnName As String) As String
        Get
            Dim nColumn As Integer
            Dim sNativeInfo As String = String.Empty

            Try
                nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
                ColCaption = matColumns(nHierarchy, nColumn).sCaption
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            Dim nColumn As Integer

            nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
            ' Column attribute setters like this one do not call SetDirty, so the change appears
            ' on the next redraw that something else triggers.
            matColumns(nHierarchy, nColumn).sCaption = Value
        End Set
    End Property

    Public Property ColVisible(ByVal nHierarchy As Short, ByVal sColumnName As String) As Boolean
        Get
            Dim nColumn As Integer
            Dim sNativeInfo As String = String.Empty

            Try
                nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
                ColVisible = matColumns(nHierarchy, nColumn).bVisible
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Dim nColumn As Integer

            nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
            ' Showing or hiding a column changes both the horizontal scroll range and the width
            ' ResizeColumns shares out, so both are recomputed here. The other column setters
            ' leave layout alone.
            matColumns(nHierarchy, nColumn).bVisible = Value
            Call RecalculateScrollbars()
            Call Resize()
        End Set
    End Property

    Public Property ColDrawRowLine(ByVal nHierarchy As Short, ByVal sColumnName As String) As Boolean
        Get
            Dim nColumn As Integer
            Dim sNativeInfo As String = String.Empty

            Try
                nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
                ColDrawRowLine = matColumns(nHierarchy, nColumn).bDrawRowLine
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Dim nColumn As Integer

            nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
            matColumns(nHierarchy, nColumn).bDrawRowLine = Value
        End Set
    End Property

    Public Property ColDrawColLine(ByVal nHierarchy As Short, ByVal sColumnName As String) As Boolean
        Get
            Dim nColumn As Integer
            Dim sNativeInfo As String = String.Empty

            Try
                nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
                ColDrawColLine = matColumns(nHierarchy, nColumn).bDrawColLine
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Dim nColumn As Integer

            nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
            matColumns(nHierarchy, nColumn).bDrawColLine = Value
        End Set
    End Property

    ''' <summary>
    ''' Used for every cell in the column unless UsePerRowBackgroundColor is on or the row is the
    ''' highlighted bookmark. DrawRowColumnLine applies that priority.
    ''' </summary>
    Public Property ColBackgroundColor(ByVal nHierarchy As Short, ByVal sColumnName As String) As Integer
        Get
            Dim nColumn As Integer
            Dim sNativeInfo As String = String.Empty

            Try
                nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
                ColBackgroundColor = matColumns(nHierarchy, nColumn).lBackgroundColor
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            Dim nColumn As Integer

            nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
            matColumns(nHierarchy, nColumn).lBackgroundColor = Value
        End Set
    End Property

    ''' <summary>
    ''' When True, each cell's DataRowBackgroundColor replaces the column colour for that cell.
    ''' </summary>
    Public Property UsePerRowBackgroundColor(ByVal nHierarchy As Short, ByVal sColumnName As String) As Boolean
        Get
            Dim nColumn As Integer
            Dim sNativeInfo As String = String.Empty

            Try
                nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
                UsePerRowBackgroundColor = matColumns(nHierarchy, nColumn).bUsePerRowBackgroundColor
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Dim nColumn As Integer

            nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
            matColumns(nHierarchy, nColumn).bUsePerRowBackgroundColor = Value
        End Set
    End Property

    Public Property ColWidth(ByVal nHierarchy As Short, ByVal sColumnName As String) As Single
        Get
            Dim nColumn As Integer
            Dim sNativeInfo As String = String.Empty

            Try
                nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
                ColWidth = matColumns(nHierarchy, nColumn).fWidth
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            Dim nColumn As Integer

            nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
            ' The setter writes the minimum as well as the current width. ResizeColumns later
            ' rebuilds fWidth of non-fixed columns as fMinWidth plus a share of the spare width,
            ' so the getter can return more than was set.
            matColumns(nHierarchy, nColumn).fMinWidth = Value
            matColumns(nHierarchy, nColumn).fWidth = Value
        End Set
    End Property

    Public Property ColType(ByVal nHierarchy As Short, ByVal sColumnName As String) As enuColumnType
        Get
            Dim nColumn As Integer
            Dim sNativeInfo As String = String.Empty

            Try
                nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
                ColType = matColumns(nHierarchy, nColumn).nType
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As enuColumnType)
            Dim nColumn As Integer

            nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
            ' Changing the type does not convert stored values. DrawRow simply reads whichever
            ' tData field the new type uses.
            matColumns(nHierarchy, nColumn).nType = Value
        End Set
    End Property

    ''' <summary>
    ''' Format string passed to Format for Single and Date columns. Every other type ignores it.
    ''' </summary>
    Public Property ColFormat(ByVal nHierarchy As Short, ByVal sColumnName As String) As String
        Get
            Dim nColumn As Integer
            Dim sNativeInfo As String = String.Empty

            Try
                nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
                ColFormat = matColumns(nHierarchy, nColumn).sFormat
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            Dim nColumn As Integer

            nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
            matColumns(nHierarchy, nColumn).sFormat = Value
        End Set
    End Property

    ''' <summary>
    ''' Read by the text, cylinder, tick-mark and bitmap painters. Cylinders and tick marks compute
    ''' positions only for left and right alignment. Bitmaps handle left, right and centre.
    ''' </summary>
    Public Property ColAlign(ByVal nHierarchy As Short, ByVal sColumnName As String) As IVTControls.enuAlignment
        Get
            Dim nColumn As Integer
            Dim sNativeInfo As String = String.Empty

            Try
                nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
                ColAlign = matColumns(nHierarchy, nColumn).nAlign
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As IVTControls.enuAlignment)
            Dim nColumn As Integer

            nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
            matColumns(nHierarchy, nColumn).nAlign = Value
        End Set
    End Property

    ''' <summary>
    ''' Column index whose left edge GetSymbolSignalColumnX reports. In BothView hierarchy-1 rows,
    ''' that column is moved to this edge and column 2 is capped so it ends there.
    ''' </summary>
    Public WriteOnly Property SignalColIndex() As Short
        Set(ByVal Value As Short)
            Dim sNativeInfo As String = String.Empty

            Try
                mnSignalColIndex = Value
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' When False, DrawLeadingIndicator adds extensions for raw slice indices below 0 or above
    ''' nTotalSlices - 2. When True those extensions are not drawn.
    ''' </summary>
    Public WriteOnly Property ClockViewNormal() As Boolean
        Set(ByVal Value As Boolean)
            Dim sNativeInfo As String = String.Empty

            Try
                mbClockViewNormal = Value
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Column index that DrawRow passes to AdjustSetupColWidth for every visible column it draws.
    ''' </summary>
    Public WriteOnly Property SetupColIndex() As Short
        Set(ByVal Value As Short)
            Dim sNativeInfo As String = String.Empty

            Try
                mnSetupColIndex = Value
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' ResizeColumns never stretches fixed columns, and DrawRow does not widen one to the grid edge
    ''' when it is the last visible column. Their minimum width still counts against the width
    ''' shared out among the others.
    ''' </summary>
    Public Property ColFixedWidth(ByVal nHierarchy As Short, ByVal sColumnName As String) As Boolean
        Get
            Dim nColumn As Integer
            Dim sNativeInfo As String = String.Empty

            Try
                nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
                ColFixedWidth = matColumns(nHierarchy, nColumn).bFixedWidth
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Dim nColumn As Integer

            nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
            matColumns(nHierarchy, nColumn).bFixedWidth = Value
        End Set
    End Property

    ''' <summary>
    ''' Data properties index matData by hierarchy, resolved column and record index, not by display
    ''' row. An lRow outside 0 to NumDataRows - 1 throws IndexOutOfRangeException. The setter marks
    ''' the grid dirty before storing the value.
    ''' </summary>
    Public Property DataString(ByVal nHierarchy As Short, ByVal sColumnName As String, ByVal lRow As Integer) As String
        Get
            Dim nColumn As Integer
            Dim sNativeInfo As String = String.Empty

            Try
                nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
                ' The same lookup-then-index pattern is used by every named Data getter below.
                DataString = matData(nHierarchy, nColumn, lRow).sData
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            Dim nColumn As Integer

            nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
            SetDirty("DataString()")
            matData(nHierarchy, nColumn, lRow).sData = Value
        End Set
    End Property

    Public Property DataLong(ByVal nHierarchy As Short, ByVal sColumnName As String, ByVal lRow As Integer) As Integer
        Get
            Dim nColumn As Integer
            Dim sNativeInfo As String = String.Empty

            Try
                nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
                DataLong = matData(nHierarchy, nColumn, lRow).lData
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            Dim nColumn As Integer

            nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
            SetDirty("DataLong")
            matData(nHierarchy, nColumn, lRow).lData = Value
        End Set
    End Property

    ''' <summary>
    ''' The Ex variants take a numeric column index, skip the name lookup and never call SetDirty.
    ''' Their changes therefore appear only after some other call marks the grid dirty.
    ''' </summary>
    Public Property DataLongEx(ByVal nHierarchy As Short, ByVal nColumn As Short, ByVal lRow As Integer) As Integer
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                DataLongEx = matData(nHierarchy, nColumn, lRow).lData
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            matData(nHierarchy, nColumn, lRow).lData = Value
        End Set
    End Property

    ''' <summary>
    ''' DrawRow shows this value through implicit string conversion, so cells read "True" or
    ''' "False".
    ''' </summary>
    Public Property DataBoolean(ByVal nHierarchy As Short, ByVal sColumnName As String, ByVal lRow As Integer) As Boolean
        Get
            Dim nColumn As Integer
            Dim sNativeInfo As String = String.Empty

            Try
                nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
                DataBoolean = matData(nHierarchy, nColumn, lRow).bData
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Dim nColumn As Integer

            nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
            SetDirty("DataBoolean")
            matData(nHierarchy, nColumn, lRow).bData = Value
        End Set
    End Property

    Public Property DataSingle(ByVal nHierarchy As Short, ByVal sColumnName As String, ByVal lRow As Integer) As Single
        Get
            Dim nColumn As Integer
            Dim sNativeInfo As String = String.Empty

            Try
                nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
                DataSingle = matData(nHierarchy, nColumn, lRow).fData
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            Dim nColumn As Integer

            nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
            SetDirty("DataSingle")
            matData(nHierarchy, nColumn, lRow).fData = Value
        End Set
    End Property

    Public Property DataDate(ByVal nHierarchy As Short, ByVal sColumnName As String, ByVal lRow As Integer) As Date
        Get
            Dim nColumn As Integer
            Dim sNativeInfo As String = String.Empty

            Try
                nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
                DataDate = matData(nHierarchy, nColumn, lRow).dData
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Date)
            Dim nColumn As Integer

            nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
            SetDirty("DataDate")
            matData(nHierarchy, nColumn, lRow).dData = Value
        End Set
    End Property

    ''' <summary>
    ''' Shown only when the column's UsePerRowBackgroundColor is True. DrawBitmap also passes this
    ''' value as the second argument of moPicture.Texture.
    ''' </summary>
    Public Property DataRowBackgroundColor(ByVal nHierarchy As Short, ByVal sColumnName As String, ByVal lRow As Integer) As Integer
        Get
            Dim nColumn As Integer
            Dim sNativeInfo As String = String.Empty

            Try
                nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
                DataRowBackgroundColor = matData(nHierarchy, nColumn, lRow).lBackgroundColor
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            Dim nColumn As Integer

            nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
            SetDirty("DataRowBackgroundColor")
            matData(nHierarchy, nColumn, lRow).lBackgroundColor = Value
        End Set
    End Property

    ''' <summary>
    ''' DrawRow ORs &amp;HFF000000 into this value before drawing, so only the low 24 bits matter.
    ''' On the highlighted row those 24 bits are inverted.
    ''' </summary>
    Public Property DataTextColorEx(ByVal nHierarchy As Short, ByVal nColumn As Short, ByVal lRow As Integer) As Integer
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                DataTextColorEx = matData(nHierarchy, nColumn, lRow).lTextColor
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            matData(nHierarchy, nColumn, lRow).lTextColor = Value
        End Set
    End Property

    ''' <summary>
    ''' The same field that SetDataCylinderEx writes. Cylinder and coloured-rectangle cells use it
    ''' as their fill colour.
    ''' </summary>
    Public Property DataColorEx(ByVal nHierarchy As Short, ByVal nColumn As Short, ByVal lRow As Integer) As Integer
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                DataColorEx = matData(nHierarchy, nColumn, lRow).lImageColor
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            matData(nHierarchy, nColumn, lRow).lImageColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Reflects the visibility that RecalculateScrollbars last set, which depends on whether all
    ''' columns fit.
    ''' </summary>
    Public ReadOnly Property HorizontalScrollbarVisible() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                HorizontalScrollbarVisible = mhscPosition.VTControls.Visible
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Reflects the visibility that RecalculateScrollbars last set, which depends on whether all
    ''' rows fit.
    ''' </summary>
    Public ReadOnly Property VerticalScrollbarVisible() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                VerticalScrollbarVisible = mvscPosition.VTControls.Visible
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the live child scrollbar, not a copy.
    ''' </summary>
    Public ReadOnly Property VerticalScrollbar() As CControlVScrollbar
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                VerticalScrollbar = mvscPosition
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property HorizontalScrollbar() As CControlHScrollbar
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                HorizontalScrollbar = mhscPosition
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Moves the bookmark by nOffset display rows (negative moves up) and clamps it to 0 to NumRows
    ''' - 1. It returns the record and hierarchy now at that row and scrolls the vertical bar so the
    ''' row is in view. An offset of 0 re-reads the current bookmark. With no rows or no bookmark,
    ''' both outputs are -1 and nothing moves.
    ''' </summary>
    Public Sub GetBookmark(ByVal nOffset As Integer, ByRef lRecord As Integer, ByRef nHierarchy As Integer)
        Dim sNativeInfo As String = String.Empty

        Try
            If mlNumRows <= 0 Or mlBookmarkRow < 0 Then
                lRecord = -1
                nHierarchy = -1
                Exit Sub
            End If

            mlBookmarkRow = mlBookmarkRow + nOffset
            If mlBookmarkRow < 0 Then
                mlBookmarkRow = 0
            ElseIf mlBookmarkRow >= mlNumRows Then
                mlBookmarkRow = mlNumRows - 1
            End If
            mlBookmarkRec = matSort(mlBookmarkRow)
            mnBookmarkHierarchy = matSortHierarchy(mlBookmarkRow)
            lRecord = mlBookmarkRec
            nHierarchy = mnBookmarkHierarchy
            ' The visible window below the top row is mlNumRows - Max rows. RecalculateScrollbars
            ' makes that one less than the number of rows that fit. Example: 50 rows with 10 that
            ' fit give Max 41 and a window of 9. A bookmark at 20 with Value 5 satisfies 20 >= 14,
            ' so Value becomes 20 - 9 + 1 = 12. A bookmark above the window becomes the top row,
            ' and when all rows fit no scrolling happens.
            If mlBookmarkRow < mvscPosition.Value Then
                mvscPosition.Value = mlBookmarkRow
            ElseIf mlBookmarkRow >= mvscPosition.Value + (mlNumRows - mvscPosition.Max) Then
                mvscPosition.Value = mlBookmarkRow - (mlNumRows - mvscPosition.Max) + 1
            End If
            ' The highlight lives in the cached buffer, so moving the bookmark needs a rebuild.
            Call SetDirty("Bookmark changed")
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same clamping and scrolling as GetBookmark, but to an absolute display row and
    ''' without returning the record. It works even when no bookmark was set before, and does
    ''' nothing when there are no rows.
    ''' </summary>
    Public Sub SetBookmarkByRow(ByVal lRow As Integer)
        Dim sNativeInfo As String = String.Empty

        Try
            If mlNumRows <= 0 Then Exit Sub

            mlBookmarkRow = lRow
            If mlBookmarkRow < 0 Then
                mlBookmarkRow = 0
            ElseIf mlBookmarkRow >= mlNumRows Then
                mlBookmarkRow = mlNumRows - 1
            End If
            mlBookmarkRec = matSort(mlBookmarkRow)
            mnBookmarkHierarchy = matSortHierarchy(mlBookmarkRow)
            If mlBookmarkRow < mvscPosition.Value Then
                mvscPosition.Value = mlBookmarkRow
            ElseIf mlBookmarkRow >= mvscPosition.Value + (mlNumRows - mvscPosition.Max) Then
                mvscPosition.Value = mlBookmarkRow - (mlNumRows - mvscPosition.Max) + 1
            End If
            Call SetDirty("Bookmark set externally")
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Registers the column under its name and under its index as text, both mapping to nColumn, so
    ''' later calls may use either. SortedList.Add throws ArgumentException if the name or index
    ''' text is already in that hierarchy's map, for example a name that equals another column's
    ''' index. New columns draw a column line by default, while row lines stay off.
    ''' </summary>
    Public Sub AddColumn(ByVal nHierarchy As Short, ByVal nColumn As Short, ByVal sName As String, ByVal nType As enuColumnType, ByVal sCaption As String)
        Dim sNativeInfo As String = String.Empty

        Try
            ' The arrays must already be sized by NumHierarchies and NumColumns. An nColumn
            ' outside 0 to NumColumns - 1 throws on the matColumns lines only after both keys have
            ' been added.
            mcolColumnNames(nHierarchy).Add(sName, nColumn)
            mcolColumnNames(nHierarchy).Add(CStr(nColumn), nColumn)
            matColumns(nHierarchy, nColumn).sName = sName
            matColumns(nHierarchy, nColumn).nType = nType
            matColumns(nHierarchy, nColumn).sCaption = sCaption
            matColumns(nHierarchy, nColumn).bDrawColLine = True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' fLeading and fTrend are readings that CalculateLeadingSliceIndex maps onto 0 to 30 slices,
    ''' with 0 in the middle. The clock colour's top byte is forced to FF here, so callers supply
    ''' only the low 24 bits. This method does not mark the grid dirty.
    ''' </summary>
    Public Sub SetDataLeadingIndiEx(ByVal nHierarchy As Short, ByVal nColumn As Short, ByVal lRow As Integer, ByVal fTrend As Single, ByVal fLeading As Single, ByVal lClockColor As Integer)
        Dim sNativeInfo As String = String.Empty

        Try
            matData(nHierarchy, nColumn, lRow).tLeadingIndi.fLeading = fLeading
            matData(nHierarchy, nColumn, lRow).tLeadingIndi.fTrend = fTrend
            matData(nHierarchy, nColumn, lRow).tLeadingIndi.lClockColor = &HFF000000 Or lClockColor
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the stored readings and the clock colour, whose top byte SetDataLeadingIndiEx has
    ''' already forced to FF.
    ''' </summary>
    Public Sub GetDataLeadingIndiEx(ByVal nHierarchy As Short, ByVal sColumnName As String, ByVal lRow As Integer, ByRef fTrend As Single, ByRef fLeading As Single, ByRef lClockColor As Integer)
        Dim nColumn As Integer
        Dim sNativeInfo As String = String.Empty

        Try
            nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
            fLeading = matData(nHierarchy, nColumn, lRow).tLeadingIndi.fLeading
            fTrend = matData(nHierarchy, nColumn, lRow).tLeadingIndi.fTrend
            lClockColor = matData(nHierarchy, nColumn, lRow).tLeadingIndi.lClockColor
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Both arrays are cloned, so the caller may reuse its buffers afterwards. DrawSetup reads
    ''' nNumColors entries from each array, so nNumColors must not exceed either length. Any call
    ''' turns on mbSetupDataSet, which AdjustSetupColWidth requires before it resizes the setup
    ''' column. This method does not mark the grid dirty.
    ''' </summary>
    Public Sub SetDataSetupEx(ByVal nHierarchy As Short, ByVal nColumn As Short, ByVal lRow As Integer, ByVal nNumColors As Integer, ByRef abCurrTimeframes() As Boolean, ByRef alColors() As Integer, ByVal sSetupSort As String)
        Dim sNativeInfo As String = String.Empty

        Try
            matData(nHierarchy, nColumn, lRow).tColSetup.nNumColors = nNumColors
            matData(nHierarchy, nColumn, lRow).tColSetup.abCurrTimeframes = CType(abCurrTimeframes.Clone, Boolean())
            matData(nHierarchy, nColumn, lRow).tColSetup.alColors = CType(alColors.Clone, Integer())
            matData(nHierarchy, nColumn, lRow).tColSetup.sSetupDataSort = sSetupSort
            mbSetupDataSet = True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the sort text that SetDataSetupEx stored for the cell.
    ''' </summary>
    Public Function GetSetupSort(ByVal nHierarchy As Short, ByVal sColumnName As String, ByVal lRow As Integer) As String
        Dim nColumn As Integer
        Dim sNativeInfo As String = String.Empty

        Try
            nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
            GetSetupSort = matData(nHierarchy, nColumn, lRow).tColSetup.sSetupDataSort
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' For cylinder columns, fImageWidth is a fraction of the cell width (0.5 fills half) and
    ''' nImageHeight is the bar height in pixels, centred in the row. For bitmap columns,
    ''' SetDataBitmap stores a pixel width in the same field.
    ''' </summary>
    Public Sub SetDataCylinderEx(ByVal nHierarchy As Short, ByVal nColumn As Short, ByVal lRow As Integer, ByVal fImageWidth As Single, ByVal nImageHeight As Short, ByVal lImageColor As Integer)
        Dim sNativeInfo As String = String.Empty

        Try
            matData(nHierarchy, nColumn, lRow).fImageWidth = fImageWidth
            matData(nHierarchy, nColumn, lRow).nImageHeight = nImageHeight
            matData(nHierarchy, nColumn, lRow).lImageColor = lImageColor
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Sub GetDataCylinder(ByVal nHierarchy As Short, ByVal sColumnName As String, ByVal lRow As Integer, ByRef fImageWidth As Single, ByRef nImageHeight As Short, ByRef lImageColor As Integer)
        Dim nColumn As Integer
        Dim sNativeInfo As String = String.Empty

        Try
            nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
            fImageWidth = matData(nHierarchy, nColumn, lRow).fImageWidth
            nImageHeight = matData(nHierarchy, nColumn, lRow).nImageHeight
            lImageColor = matData(nHierarchy, nColumn, lRow).lImageColor
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the drawn size in pixels plus the texture coordinates and offsets, which DrawBitmap
    ''' passes unchanged to moPicture.Texture. Unlike the Ex setters, it marks the grid dirty.
    ''' </summary>
    Public Sub SetDataBitmap(ByVal nHierarchy As Short, ByVal nColumn As Short, ByVal lRow As Integer, ByVal fImageWidth As Single, ByVal nImageHeight As Short, ByVal fTU1 As Single, ByVal fTV1 As Single, ByVal fTU2 As Single, ByVal fTV2 As Single, ByVal fOffsetX As Single, ByVal fOffsetY As Single)
        Dim sNativeInfo As String = String.Empty

        Try
            matData(nHierarchy, nColumn, lRow).fImageWidth = fImageWidth
            matData(nHierarchy, nColumn, lRow).nImageHeight = nImageHeight
            matData(nHierarchy, nColumn, lRow).fTU1 = fTU1
            matData(nHierarchy, nColumn, lRow).fTV1 = fTV1
            matData(nHierarchy, nColumn, lRow).fTU2 = fTU2
            matData(nHierarchy, nColumn, lRow).fTV2 = fTV2
            matData(nHierarchy, nColumn, lRow).fOffsetX = fOffsetX
            matData(nHierarchy, nColumn, lRow).fOffsetY = fOffsetY
            SetDirty("SetDataBitmap")
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Sub GetDataBitmap(ByVal nHierarchy As Short, ByVal sColumnName As String, ByVal lRow As Integer, ByRef fImageWidth As Single, ByRef nImageHeight As Short, ByRef fTU1 As Single, ByRef fTV1 As Single, ByRef fTU2 As Single, ByRef fTV2 As Single, ByRef fOffsetX As Single, ByRef fOffsetY As Single)
        Dim nColumn As Integer
        Dim sNativeInfo As String = String.Empty

        Try
            nColumn = mcolColumnNames(nHierarchy).Item(sColumnName)
            fImageWidth = matData(nHierarchy, nColumn, lRow).fImageWidth
            nImageHeight = matData(nHierarchy, nColumn, lRow).nImageHeight
            fTU1 = matData(nHierarchy, nColumn, lRow).fTU1
            fTV1 = matData(nHierarchy, nColumn, lRow).fTV1
            fTU2 = matData(nHierarchy, nColumn, lRow).fTU2
            fTV2 = matData(nHierarchy, nColumn, lRow).fTV2
            fOffsetX = matData(nHierarchy, nColumn, lRow).fOffsetX
            fOffsetY = matData(nHierarchy, nColumn, lRow).fOffsetY
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the display mapping: which hierarchy and which record index appear at display row
    ''' lRow.
    ''' </summary>
    Public Sub GetRecordSort(ByVal lRow As Integer, ByRef nHierarchy As Integer, ByRef lSortedRecord As Integer)
        Dim sNativeInfo As String = String.Empty

        Try
            nHierarchy = matSortHierarchy(lRow)
            lSortedRecord = matSort(lRow)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sets one entry of the display order, so the sort arrays must already be sized by NumRows.
    ''' Drawing, hit-testing and bookmarks all go through this mapping, so any record can appear at
    ''' any row and rows of different hierarchies can be interleaved.
    ''' </summary>
    Public Sub SetRecordSort(ByVal lRow As Integer, ByVal nHierarchy As Short, ByVal lSortedRecord As Integer)
        Dim sNativeInfo As String = String.Empty

        Try
            SetDirty("SetRecordSort")
            matSortHierarchy(lRow) = nHierarchy
            matSort(lRow) = lSortedRecord
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
#End Region

#Region "Privates"
    ''' <summary>
    ''' Set by InitializeControls once the scrollbars exist. RecalculateScrollbars and Resize return
    ''' immediately until then.
    ''' </summary>
    Private mbInitialized As Boolean
    Private mbGroupView As Boolean
    Private mbBothView As Boolean
    Private mnNumHierarchies As Integer
    Private mnNumColumns As Integer
    Private mlNumRows As Integer
    Private mlNumDataRows As Integer
    Private mnSignalColIndex As Short
    Private mcolColumnNames() As SortedList(Of String, Integer) 'map hierarchy, column name onto column index
    Private matColumns(,) As tColumnInfo        'nHierarchy, nColumn
    Private matData(,,) As tData                'nHierarchy, nColumn, lRow
    ''' <summary>
    ''' Parallel display-order arrays: entry i holds the hierarchy and record drawn at display row
    ''' i.
    ''' </summary>
    Private matSortHierarchy() As Integer       'lRow
    Private matSort() As Integer                'lRow
    Private mbBookmarksEnabled As Boolean
    Private mbBookmarksAutomatic As Boolean
    ''' <summary>
    ''' The bookmark is kept both as a display row, used for moving and scrolling, and as a record
    ''' plus hierarchy, used for highlighting. All three at -1 mean there is no bookmark.
    ''' </summary>
    Private mlBookmarkRow As Integer
    Private mlBookmarkRec As Integer
    Private mnBookmarkHierarchy As Integer
    ''' <summary>
    ''' Height in pixels of the header and of every data row. All vertical layout, hit-testing and
    ''' cell painter sizes are derived from it.
    ''' </summary>
    Private mnRowHeight As Integer
    ''' <summary>
    ''' Drawing area inside the scrollbars, recomputed by Resize. DrawRow clips columns and DrawGrid
    ''' stops adding rows at these limits.
    ''' </summary>
    Private mfGridHeight As Single
    Private mfGridWidth As Single
    ''' <summary>
    ''' Off-screen buffer handle from CreateBuffer. DrawGrid refills it only when dirty and replays
    ''' it on every Draw.
    ''' </summary>
    Private mlBuffer As Integer
    ''' <summary>
    ''' Texture handle from LoadTexture, used by DrawBitmap for bitmap cells.
    ''' </summary>
    Private mlTexture As Integer
    Private mbSetupDataSet As Boolean
    Private mnSetupColIndex As Short
    Private mbClockViewNormal As Boolean

    Private moFont As stdole.IFontDisp

    ''' <summary>
    ''' Parent origin from the previous Draw. A change forces a rebuild because the buffer holds
    ''' absolute coordinates.
    ''' </summary>
    Private mfLastParentY As Single
    Private mfLastParentX As Single

    Private Sub InitializeControls()
        ' A second call returns here, so the scrollbars are created only once.
        If Not mhscPosition Is Nothing Then Exit Sub

        mhscPosition = AddControl("hscPosition", IVTControls.enuControlTypes.enuControlsHScrollbar, Me, IVTControls.enuTextureID.enuTextureHScrollbar, "", "", Nothing, moClient, 5, 30, mfWidth - 20, mfHeight - 40)
        ' Both bars start with the same placeholder rectangle. Resize moves them to the bottom and
        ' right edges.
        mvscPosition = AddControl("vscPosition", IVTControls.enuControlTypes.enuControlsVScrollbar, Me, IVTControls.enuTextureID.enuTextureVScrollbar, "", "", Nothing, moClient, 5, 30, mfWidth - 20, mfHeight - 40)
        mhscPosition.VTControls.BackColor = 0
        mvscPosition.VTControls.BackColor = 0
        mhscPosition.SmallChange = 1
        mvscPosition.SmallChange = 1
        ' The vertical LargeChange of 10 pages by ten rows, while the horizontal bar moves one
        ' column for both small and large steps.
        mhscPosition.LargeChange = 1
        mvscPosition.LargeChange = 10
        mhscPosition.Min = 0
        mvscPosition.Min = 0
        ' Adding the bars to mcolControls is what lets Draw, the mouse handlers, Reset, Dirty and
        ' Blink pass through to them.
        mcolControls.Add(mhscPosition, mhscPosition.VTControls.Name)
        mcolControls.Add(mvscPosition, mvscPosition.VTControls.Name)

        ' The flag must be set before the two calls below, because both exit early without it.
        mbInitialized = True
        Call RecalculateScrollbars()
        Call Resize()
    End Sub

    ''' <summary>
    ''' Sets both scrollbar ranges from the row count, the grid height and hierarchy 0's column
    ''' widths, and shows each bar only while its Max is above 0. It raises ScrollBarsChanged and
    ''' returns True when either bar's visibility flipped.
    ''' </summary>
    Private Function RecalculateScrollbars() As Boolean
        Dim lNumPages As Integer
        Dim fRemainingWidth As Single
        Dim bChanged As Boolean
        Dim lMaxColumn As Integer

        If Not mbInitialized Then Exit Function

        'vertical
        lNumPages = mlNumRows - Fix(mfGridHeight / mnRowHeight) + 1
        ' Max is the number of rows that do not fit, plus one. Example: 50 rows in a 200-pixel
        ' grid with 20-pixel rows give 50 - 10 + 1 = 41. Five rows give -4, so Max is 0 and the
        ' bar hides.
        If lNumPages > 0 Then
            mvscPosition.Max = lNumPages
        Else
            mvscPosition.Max = 0
        End If
        ' Visibility is compared before it is assigned, so bChanged records a flip rather than the
        ' current state.
        bChanged = (mvscPosition.VTControls.Visible <> (mvscPosition.Max > 0))
        mvscPosition.VTControls.Visible = mvscPosition.Max > 0

        'horizontal
        fRemainingWidth = mfWidth - VTUtility70.modUtility.TIIf(mvscPosition.VTControls.Visible, 12, 0)
        ' Walks the columns from the right, subtracting visible widths from the width beside the
        ' vertical bar, to find how many leading columns must scroll away. Example: width 300 and
        ' five visible 100-pixel columns reach -100 at column 1. The loop stops there and the next
        ' line bumps the count to 2, so scrolling two columns shows columns 2 to 4. Three
        ' 100-pixel columns in 350 pixels leave 50 and give Max 0.
        lMaxColumn = mnNumColumns
        Do While lMaxColumn > 0 And fRemainingWidth >= -1
            lMaxColumn = lMaxColumn - 1
            ' Only hierarchy 0's widths count here, even though DrawRow uses the widths of each
            ' row's own hierarchy.
            If matColumns(0, lMaxColumn).bVisible Then
                fRemainingWidth = fRemainingWidth - matColumns(0, lMaxColumn).fWidth
            End If
        Loop
        If fRemainingWidth <= -1 And lMaxColumn > 0 Then lMaxColumn = lMaxColumn + 1
        mhscPosition.Max = VTUtility70.modUtility.TIIf(lMaxColumn = 0 And fRemainingWidth < 0, 0, lMaxColumn)
        bChanged = bChanged Or (mhscPosition.VTControls.Visible <> (mhscPosition.Max > 0))
        mhscPosition.VTControls.Visible = mhscPosition.Max > 0
        ' The event fires only when a bar appeared or disappeared, not on every range change.
        If bChanged Then
            RaiseEvent ScrollBarsChanged()
        End If
        RecalculateScrollbars = bChanged
    End Function

    ''' <summary>
    ''' Lays out in two passes, because scrollbar visibility and grid size depend on each other. The
    ''' first pass sizes the grid from the current visibility, shares width among the columns, moves
    ''' the bars and recalculates them. The second pass recomputes the grid size from the possibly
    ''' changed visibility and moves the bars again. The columns keep the widths from the first
    ''' pass.
    ''' </summary>
    Private Sub Resize()
        Dim nHierarchy As Integer

        If Not mbInitialized Then Exit Sub

        mfGridWidth = mfWidth - VTUtility70.modUtility.TIIf(mvscPosition.VTControls.Visible, 16, 0)
        mfGridHeight = mfHeight - VTUtility70.modUtility.TIIf(mhscPosition.VTControls.Visible, 16, 0)
        For nHierarchy = 0 To mnNumHierarchies - 1
            Call ResizeColumns(nHierarchy)
        Next nHierarchy
        ' First-pass placement: the horizontal bar runs along the bottom 14 pixels for the grid
        ' width, and the vertical bar runs down the right edge for the grid height.
        mhscPosition.VTControls.Move(0, mfHeight - 14, mfGridWidth, 14)
        mvscPosition.VTControls.Move(mfWidth - 12, 0, 14, mfGridHeight)
        Call RecalculateScrollbars()
        ' Second-pass offsets and positions set the final grid area that DrawGrid, DrawRow and
        ' ConvertXYToRowCol use.
        mfGridWidth = mfWidth - VTUtility70.modUtility.TIIf(mvscPosition.VTControls.Visible, 17, 0)
        mfGridHeight = mfHeight - VTUtility70.modUtility.TIIf(mhscPosition.VTControls.Visible, 16, 0)
        mhscPosition.VTControls.Move(0, mfHeight - 14, mfGridWidth, 14)
        mvscPosition.VTControls.Move(mfWidth - 14, 0, 16, mfGridHeight)
    End Sub

    ''' <summary>
    ''' Shares the grid width left after every visible column's minimum equally among the visible
    ''' non-fixed columns. Example: grid 400 with minimums 50 (fixed), 100 and 50 sums to 200, so
    ''' each of the two stretchable columns gains 100, giving 50, 200 and 150. When nothing is left
    ''' over, stretchable columns fall back to their minimum. Hidden and fixed columns are never
    ''' changed.
    ''' </summary>
    Private Sub ResizeColumns(ByVal nHierarchy As Integer)
        Dim fFixedWidth As Single
        Dim anConvert() As Integer
        Dim lNumConvert As Integer
        Dim lColumn As Integer
        Dim fGrow As Single

        ' With no columns there is nothing to size, and the ReDim below would otherwise get an
        ' upper bound of -1.
        If mnNumColumns = 0 Then Exit Sub
        ReDim anConvert(0 To mnNumColumns - 1)
        For lColumn = 0 To mnNumColumns - 1
            If Not matColumns(nHierarchy, lColumn).bFixedWidth And matColumns(nHierarchy, lColumn).bVisible Then
                anConvert(lNumConvert) = lColumn
                lNumConvert = lNumConvert + 1
            End If
            If matColumns(nHierarchy, lColumn).bVisible Then
                fFixedWidth = fFixedWidth + matColumns(nHierarchy, lColumn).fMinWidth
            End If
        Next lColumn
        ' Returning here when no column can stretch also avoids dividing by zero below.
        If lNumConvert = 0 Then Exit Sub
        fGrow = (mfGridWidth - fFixedWidth) / lNumConvert
        For lColumn = 0 To lNumConvert - 1
            If fGrow > 0 Then
                matColumns(nHierarchy, anConvert(lColumn)).fWidth = matColumns(nHierarchy, anConvert(lColumn)).fMinWidth + fGrow
            Else
                matColumns(nHierarchy, anConvert(lColumn)).fWidth = matColumns(nHierarchy, anConvert(lColumn)).fMinWidth
            End If
        Next lColumn
    End Sub

    ''' <summary>
    ''' Refills the buffer only when mbDirty is set, then always replays it, so an unchanged frame
    ''' costs one DrawBuffer call. The header takes the first row band, and data rows follow from
    ''' the vertical scrollbar's Value until the rows run out or the grid height is filled.
    ''' </summary>
    Private Sub DrawGrid(ByVal fX As Single, ByVal fY As Single)
        Dim fRowY As Single
        Dim lSortedRow As Integer
        Dim lSortedRecord As Integer
        Dim lSortedRecordHierarchy As Integer
        Dim bSelected As Boolean
        Dim fHeight As Single

        If mbDirty Then
            moPicture.ClearBuffer(mlBuffer)
            moPicture.EnableBuffer(mlBuffer, True, 0)

            If mfWidth > 0 And mfHeight > 0 And mfGridWidth > 0 And mfGridHeight > 0 Then
                If mnNumColumns > 0 Then
                    ' The header cells draw captions, not data, but the record index 0 passed here
                    ' still reaches AdjustSetupColWidth.
                    If mbGroupView Then
                        Call DrawRow(1, 0, True, False, fX, fY, 0)
                    Else
                        Call DrawRow(0, 0, True, False, fX, fY, 0)
                    End If
                    ' lSortedRow is a display row here, starting at the first row the vertical bar
                    ' shows.
                    lSortedRow = mvscPosition.Value
                    fRowY = mnRowHeight
                    ' fRowY starts one row height down, below the header. A last row cut by the
                    ' grid bottom gets a reduced height inside DrawRow.
                    Do While lSortedRow < mlNumRows And fRowY < mfGridHeight
                        If fRowY + mnRowHeight <= mfGridHeight Then
                            fHeight = mnRowHeight
                        Else
                            fHeight = mfGridHeight - fRowY
                        End If
                        lSortedRecord = matSort(lSortedRow)
                        lSortedRecordHierarchy = matSortHierarchy(lSortedRow)
                        ' The highlight follows the bookmarked record and hierarchy rather than
                        ' the display row, and appears only while BookmarksEnabled is on.
                        bSelected = mbBookmarksEnabled And mlBookmarkRec = lSortedRecord And mnBookmarkHierarchy = lSortedRecordHierarchy
                        Call DrawRow(lSortedRecordHierarchy, lSortedRecord, False, bSelected, fX, fY, fRowY)
                        lSortedRow = lSortedRow + 1
                        fRowY = fRowY + mnRowHeight
                    Loop
                End If

                moPicture.Line(38, fX, fY, fX + mfWidth, fY + mfHeight, mlBackColor)
                moPicture.Line(22, fX, fY, fX + mfGridWidth, fY + mfGridHeight, &HFF000000)
            End If
            ' Cleared only after a full rebuild, so later frames reuse the buffer until some
            ' setter or event marks the grid dirty again.
            mbDirty = False
        End If

        ' Replayed on every frame, whether or not it was rebuilt.
        moPicture.DrawBuffer(mlBuffer)
    End Sub

    ''' <summary>
    ''' Draws one header or data row. It finds the last visible column, skips the columns scrolled
    ''' off to the left, then places visible columns from left to right until the grid width is
    ''' reached, clipping the one that crosses the edge. lSortedRow is a record index taken from
    ''' matSort, not a display position.
    ''' </summary>
    Private Sub DrawRow(ByVal nHierarchy As Integer, ByVal lSortedRow As Integer, ByVal bColumnHeaders As Boolean, ByVal bSelected As Boolean, ByVal fX As Single, ByVal fY As Single, ByVal fRowY As Single)
        Dim nColumn As Integer
        Dim nLastColumn As Integer
        Dim lColScroll As Integer
        Dim fColX As Single
        Dim fHeight As Single
        Dim sText As String
        Dim fWidth As Single
        Dim lTextColor As Integer
        Dim fSigX As Single

        nLastColumn = mnNumColumns - 1
        ' The search stops at column 0 even if that column is hidden, so nLastColumn is at least 0
        ' whenever columns exist.
        Do While Not matColumns(nHierarchy, nLastColumn).bVisible And nLastColumn > 0
            nLastColumn = nLastColumn - 1
        Loop
        If fRowY + mnRowHeight <= mfGridHeight Then
            fHeight = mnRowHeight
        Else
            fHeight = mfGridHeight - fRowY
        End If

        ' The horizontal Value counts only visible columns. Example: Value 2 with column 0 hidden
        ' and columns 1 to 3 visible skips columns 0, 1 and 2, and drawing starts at column 3.
        lColScroll = mhscPosition.Value
        nColumn = 0
        Do While lColScroll > 0 And nColumn < mnNumColumns
            If matColumns(nHierarchy, nColumn).bVisible Then
                lColScroll = lColScroll - 1
            End If
            nColumn = nColumn + 1
        Loop

        fSigX = GetSymbolSignalColumnX()

        Do While nColumn < mnNumColumns And fColX < mfGridWidth
            If matColumns(nHierarchy, nColumn).bVisible Then
                ' A column crossing the right edge is drawn only up to that edge. fColX still
                ' advances by the full stored width, which is what ends the loop.
                fWidth = VTUtility70.modUtility.TIIf((fColX + matColumns(nHierarchy, nColumn).fWidth > mfGridWidth), mfGridWidth - fColX, matColumns(nHierarchy, nColumn).fWidth)
                If Not (mbBothView And nHierarchy = 1) Then
                    ' Outside BothView hierarchy 1, the last visible non-fixed column is widened
                    ' to the grid edge, so no unfilled strip is left on the right.
                    If nColumn = nLastColumn And Not matColumns(nHierarchy, nColumn).bFixedWidth Then
                        fWidth = mfGridWidth - fColX
                    End If
                Else
                    ' In BothView hierarchy-1 rows, column 2 is capped against the signal column
                    ' position and the signal column is drawn starting at that position.
                    If nColumn = 2 And fSigX > 0 Then
                        fWidth = VTUtility70.modUtility.TIIf((fWidth + fX > fSigX), fSigX, fWidth)
                    End If
                    If nColumn = mnSignalColIndex Then
                        If fSigX > 0 Then
                            fColX = fSigX
                        End If
                    End If
                End If
                ' Called for every visible column, with the setup column's index and the width of
                ' the column currently being drawn. AdjustSetupColWidth does nothing unless that
                ' index is a setup-type column and setup data has been stored.
                Call AdjustSetupColWidth(nHierarchy, mnSetupColIndex, lSortedRow, fWidth)
                If bColumnHeaders Then
                    ' Header cells draw the caption in bold over the column background. The header
                    ' draws a row line along its bottom edge, but no column line.
                    Call DrawTextData(matColumns(nHierarchy, nColumn).sCaption, matColumns(nHierarchy, nColumn).nAlign, &HFF000000, True, fX + fColX, fY + fRowY, fWidth, fHeight)
                    Call DrawRowColumnLine(matColumns(nHierarchy, nColumn).lBackgroundColor, 0, False, True, False, False, fX + fColX, fY + fRowY, fWidth, fHeight)
                Else
                    ' Data cells pass the per-cell background and the column's line flags.
                    ' Selection overrides both background choices inside DrawRowColumnLine.
                    Call DrawRowColumnLine(matColumns(nHierarchy, nColumn).lBackgroundColor, matData(nHierarchy, nColumn, lSortedRow).lBackgroundColor, matColumns(nHierarchy, nColumn).bUsePerRowBackgroundColor, matColumns(nHierarchy, nColumn).bDrawRowLine, matColumns(nHierarchy, nColumn).bDrawColLine, bSelected, fX + fColX, fY + fRowY, fWidth, fHeight)
                    If bSelected Then
                        ' Selection inverts the low 24 bits before forcing the top byte. For
                        ' example, &H000080 becomes &HFFFF7F, then &HFFFFFF7F.
                        lTextColor = (&HFFFFFF - matData(nHierarchy, nColumn, lSortedRow).lTextColor) Or &HFF000000
                    Else
                        lTextColor = matData(nHierarchy, nColumn, lSortedRow).lTextColor Or &HFF000000
                    End If
                    Select Case matColumns(nHierarchy, nColumn).nType
                        Case enuColumnType.enuColumnTypeString
                            sText = matData(nHierarchy, nColumn, lSortedRow).sData
                            Call DrawTextData(sText, matColumns(nHierarchy, nColumn).nAlign, lTextColor, False, fX + fColX, fY + fRowY, fWidth, fHeight)
                        Case enuColumnType.enuColumnTypeSingle
                            ' Single and Date cells go through Format with the column's format
                            ' string. Boolean and Long cells rely on implicit conversion under
                            ' Option Strict Off, so 42 shows as "42".
                            sText = Format(matData(nHierarchy, nColumn, lSortedRow).fData, matColumns(nHierarchy, nColumn).sFormat)
                            Call DrawTextData(sText, matColumns(nHierarchy, nColumn).nAlign, lTextColor, False, fX + fColX, fY + fRowY, fWidth, fHeight)
                        Case enuColumnType.enuColumnTypeBoolean
                            sText = matData(nHierarchy, nColumn, lSortedRow).bData
                            Call DrawTextData(sText, matColumns(nHierarchy, nColumn).nAlign, lTextColor, False, fX + fColX, fY + fRowY, fWidth, fHeight)
                        Case enuColumnType.enuColumnTypeLong
                            sText = matData(nHierarchy, nColumn, lSortedRow).lData
                            Call DrawTextData(sText, matColumns(nHierarchy, nColumn).nAlign, lTextColor, False, fX + fColX, fY + fRowY, fWidth, fHeight)
                        Case enuColumnType.enuColumnTypeDate
                            sText = Format(matData(nHierarchy, nColumn, lSortedRow).dData, matColumns(nHierarchy, nColumn).sFormat)
                            Call DrawTextData(sText, matColumns(nHierarchy, nColumn).nAlign, lTextColor, False, fX + fColX, fY + fRowY, fWidth, fHeight)
                        Case enuColumnType.enuColumnTypeLeadingIndicator
                            Call DrawLeadingIndicator(nHierarchy, nColumn, lSortedRow, fX + fColX, fY + fRowY, fWidth, fHeight)
                        Case enuColumnType.enuColumnTypeSetup
                            Call DrawSetup(nHierarchy, nColumn, lSortedRow, fX + fColX, fY + fRowY, fWidth, fHeight)
                        Case enuColumnType.enuColumnTypeCylinder
                            Call DrawCylinder(nHierarchy, nColumn, lSortedRow, matColumns(nHierarchy, nColumn).nAlign, fX + fColX, fY + fRowY, fWidth, fHeight, matColumns(nHierarchy, nColumn).fWidth)
                        Case enuColumnType.enuColumnTypeCylinderWithScale
                            ' Scale columns draw the bar and then tick marks, whose count comes
                            ' from the cell's DataLong value.
                            Call DrawCylinder(nHierarchy, nColumn, lSortedRow, matColumns(nHierarchy, nColumn).nAlign, fX + fColX, fY + fRowY, fWidth, fHeight, matColumns(nHierarchy, nColumn).fWidth)
                            Call DrawCylinderTickMarks(nHierarchy, nColumn, lSortedRow, matColumns(nHierarchy, nColumn).nAlign, fX + fColX, fY + fRowY, fWidth, fHeight, matColumns(nHierarchy, nColumn).fWidth)
                        Case enuColumnType.enuColumnTypeContinuationLine
                            Call DrawContinuationLine(fX + fColX, fY + fRowY, fWidth, fHeight)
                        Case enuColumnType.enuColumnTypeColoredRectangle
                            Call DrawColoredRectangle(nHierarchy, nColumn, lSortedRow, matColumns(nHierarchy, nColumn).nAlign, fX + fColX, fY + fRowY, fWidth, fHeight, matColumns(nHierarchy, nColumn).fWidth)
                        Case enuColumnType.enuColumnTypeBitmap
                            Call DrawBitmap(nHierarchy, nColumn, lSortedRow, matColumns(nHierarchy, nColumn).nAlign, fX + fColX, fY + fRowY, fWidth, fHeight, matColumns(nHierarchy, nColumn).fWidth)
                        Case enuColumnType.enuColumnTypeSignal
                            ' A signal cell is painted only when GetSymbolSignalColumnX returned a
                            ' non-zero offset, so nothing is drawn when the signal column is the
                            ' first one drawn or is scrolled away.
                            If fSigX > 0 Then
                                Call DrawSignal(nHierarchy, nColumn, lSortedRow, matColumns(nHierarchy, nColumn).nAlign, fX + fColX, fY + fRowY, fWidth, fHeight, matColumns(nHierarchy, nColumn).fWidth, bSelected)
                            End If
                        Case enuColumnType.enuColumnTypePattern
                            Call DrawPattern(nHierarchy, nColumn, lSortedRow, matColumns(nHierarchy, nColumn).nAlign, fX + fColX, fY + fRowY, fWidth, fHeight, matColumns(nHierarchy, nColumn).fWidth)
                    End Select
                End If
                ' The column's stored width (possibly just changed by AdjustSetupColWidth) moves
                ' the next column's position, not the clipped width.
                fColX = fColX + matColumns(nHierarchy, nColumn).fWidth
            End If
            nColumn = nColumn + 1
        Loop
    End Sub

    ''' <summary>
    ''' Returns the x offset, relative to the grid's left edge, of column mnSignalColIndex in
    ''' hierarchy 0 after horizontal scrolling. It returns 0 when that column is scrolled off,
    ''' starts beyond the grid width, or is the first column drawn, and callers treat 0 as having no
    ''' position. The index check comes before the visibility check, so a hidden signal column still
    ''' reports where it would start.
    ''' </summary>
    Private Function GetSymbolSignalColumnX() As Single
        Dim lColScroll As Integer
        Dim nColumn As Integer
        Dim fColX As Single
        Dim fSigX As Single

        lColScroll = mhscPosition.Value
        nColumn = 0
        Do While lColScroll > 0 And nColumn < mnNumColumns
            If matColumns(0, nColumn).bVisible Then
                lColScroll = lColScroll - 1
            End If
            nColumn = nColumn + 1
        Loop

        Do While nColumn < mnNumColumns And fColX < mfGridWidth
            If nColumn = mnSignalColIndex Then
                fSigX = fColX
                Exit Do
            End If
            If matColumns(0, nColumn).bVisible Then
                fColX = fColX + matColumns(0, nColumn).fWidth
            End If
            nColumn = nColumn + 1
        Loop

        GetSymbolSignalColumnX = fSigX
    End Function

    ''' <summary>
    ''' Skips empty text and cells 2 pixels wide or less. Left alignment insets the text 2 pixels,
    ''' centre 1 and right none, and every case gives moPicture.Text the width minus 2. Unknown
    ''' alignments fall back to left without the inset. Only header captions are drawn bold.
    ''' </summary>
    Private Sub DrawTextData(ByVal sText As String, ByVal nAlign As IVTControls.enuAlignment, ByVal lTextColor As Integer, ByVal bBold As Boolean, ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single)
        Dim nTextAlign As VTBase70.enuTextFormat

        If Len(sText) = 0 Then
            Exit Sub
        End If
        If fWidth <= 2 Then
            Exit Sub
        End If
        Select Case nAlign
            Case IVTControls.enuAlignment.vbLeftJustify
                nTextAlign = enuTextFormat.vtwTAFormatLeft Or enuTextFormat.vtwTAFormatVCenter
                fX = fX + 2
            Case IVTControls.enuAlignment.vbCenter
                nTextAlign = enuTextFormat.vtwTAFormatHCenter Or enuTextFormat.vtwTAFormatVCenter
                fX = fX + 1
            Case IVTControls.enuAlignment.vbRightJustify
                nTextAlign = enuTextFormat.vtwTAFormatRight Or enuTextFormat.vtwTAFormatVCenter
                fX = fX + 0
            Case Else
                nTextAlign = enuTextFormat.vtwTAFormatLeft Or enuTextFormat.vtwTAFormatVCenter
        End Select
        If bBold Then
            Call moPicture.Text(sText, fX, fY, fWidth - 2, fHeight, lTextColor, moFontBold, nTextAlign)
        Else
            Call moPicture.Text(sText, fX, fY, fWidth - 2, fHeight, lTextColor, moFont, nTextAlign)
        End If
    End Sub

    Private Sub DrawContinuationLine(ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single)
        ' A vertical line through the cell's centre, spanning the drawn row height.
        Call moPicture.Line(0, fX + fWidth / 2, fY, fX + fWidth / 2, fY + fHeight, &HFF0000FF)
    End Sub

    ''' <summary>
    ''' Fills the cell and then adds the optional separators. The background priority is selection
    ''' (&amp;HFF400000) first, then the per-row colour, then the column colour. The column line
    ''' runs down the right edge and the row line along the bottom edge, both in &amp;HFF404040.
    ''' </summary>
    Private Sub DrawRowColumnLine(ByVal lBackgroundColor As Integer, ByVal lPerRowBackgroundColor As Integer, ByVal bPerRowBackgroundColor As Boolean, ByVal bDrawRowLine As Boolean, ByVal bDrawColumnLine As Boolean, ByVal bSelected As Boolean, ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single)
        If bSelected Then
            Call moPicture.Line(38, fX, fY, fX + fWidth, fY + fHeight, &HFF400000)
        ElseIf bPerRowBackgroundColor Then
            Call moPicture.Line(38, fX, fY, fX + fWidth, fY + fHeight, lPerRowBackgroundColor)
        Else
            Call moPicture.Line(38, fX, fY, fX + fWidth, fY + fHeight, lBackgroundColor)
        End If
        If bDrawColumnLine Then
            Call moPicture.Line(0, fX + fWidth, fY, fX + fWidth, fY + fHeight, &HFF404040)
        End If
        If bDrawRowLine Then
            Call moPicture.Line(0, fX, fY + fHeight, fX + fWidth, fY + fHeight, &HFF404040)
        End If
    End Sub

    ''' <summary>
    ''' Draws lData evenly spaced ticks across the cell width minus 2, measured from the left or
    ''' right edge by alignment; centred cells get no tick positions. Even-numbered ticks start at
    ''' the top of the bar and odd ones at the row's middle, so every second tick is longer.
    ''' Example: row 20, bar 10, top 100: even ticks run 105 to 115 and odd ticks 110 to 115. A
    ''' baseline follows at the bar's visible bottom.
    ''' </summary>
    Private Sub DrawCylinderTickMarks(ByVal nHierarchy As Integer, ByVal nColumn As Integer, ByVal lSortedRow As Integer, ByVal nAlign As IVTControls.enuAlignment, ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal fColWidth As Single)
        Dim nCylinderHight As Single
        Dim nTickX As Single
        Dim nUsableWidth As Single
        Dim nX1 As Single
        Dim nY1 As Single
        Dim nY2 As Single

        ' For a row cut off by the grid bottom, the bar height becomes what remains below the top
        ' margin. Row 20, bar 10 and 12 visible pixels give 12 - 5 = 7. A negative result means
        ' none of the bar shows, so nothing is drawn.
        If fHeight < mnRowHeight Then
            nCylinderHight = fHeight - (mnRowHeight - matData(nHierarchy, nColumn, lSortedRow).nImageHeight) / 2
            If nCylinderHight < 0 Then
                Exit Sub
            End If
        Else
            nCylinderHight = matData(nHierarchy, nColumn, lSortedRow).nImageHeight
        End If

        Dim lLoopCount As Integer
        ' Tick i lies at i / lData of the usable width, so the last tick sits at the far edge. An
        ' lData of 0 draws no ticks, but the baseline is still drawn.
        For lLoopCount = 1 To matData(nHierarchy, nColumn, lSortedRow).lData
            nUsableWidth = (fWidth - 2) * (lLoopCount / matData(nHierarchy, nColumn, lSortedRow).lData)
            If nAlign = IVTControls.enuAlignment.vbLeftJustify Then
                nTickX = fX + nUsableWidth
                nY1 = CShort(fY + (mnRowHeight - VTUtility70.modUtility.TIIf((lLoopCount Mod 2) = 0, CInt(matData(nHierarchy, nColumn, lSortedRow).nImageHeight), 0)) / 2)
                nX1 = nTickX
                nY2 = CShort(fY + (mnRowHeight + matData(nHierarchy, nColumn, lSortedRow).nImageHeight) / 2)
            ElseIf nAlign = IVTControls.enuAlignment.vbRightJustify Then
                nTickX = fX + fWidth - nUsableWidth
                nY1 = CShort(fY + (mnRowHeight - VTUtility70.modUtility.TIIf((lLoopCount Mod 2) = 0, CInt(matData(nHierarchy, nColumn, lSortedRow).nImageHeight), 0)) / 2)
                nX1 = nTickX
                nY2 = CShort(fY + (mnRowHeight + matData(nHierarchy, nColumn, lSortedRow).nImageHeight) / 2)
            Else
                'no centered ticks
            End If
            ' Ticks starting below the grid bottom are skipped, and those crossing it are trimmed.
            If nY1 < fY + mfGridHeight Then
                If nY2 > fY + mfGridHeight Then nY2 = fY + mfGridHeight
                Call moPicture.Line(0, nTickX, nY1, nX1, nY2, &HFF000000)
            End If
        Next lLoopCount

        ' The CShort conversion rounds the top of the bar, and adding the clipped height puts the
        ' baseline at the bottom of the part that is visible.
        nY2 = CShort(fY + (mnRowHeight - matData(nHierarchy, nColumn, lSortedRow).nImageHeight) / 2) + nCylinderHight
        Call moPicture.Line(0, fX, nY2, fX + fWidth, nY2, &HFF000000)
    End Sub

    ''' <summary>
    ''' Fills a bar whose length is fImageWidth times (cell width - 2), capped at the cell width. It
    ''' grows right from the left edge or left from the right edge, and centre alignment sets no
    ''' coordinates. Example: a 102-pixel cell with fImageWidth 0.5 gives a 50-pixel bar. The bar is
    ''' nImageHeight tall, centred vertically in the row and trimmed at the grid bottom.
    ''' </summary>
    Private Sub DrawCylinder(ByVal nHierarchy As Integer, ByVal nColumn As Integer, ByVal lSortedRow As Integer, ByVal nAlign As IVTControls.enuAlignment, ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal fColWidth As Single)
        Dim nUsableWidth As Single
        Dim nCylinderHight As Single
        Dim nX1 As Single
        Dim nX2 As Single
        Dim nY1 As Single
        Dim nY2 As Single

        nUsableWidth = (fWidth - 2) * matData(nHierarchy, nColumn, lSortedRow).fImageWidth
        If fHeight < mnRowHeight Then
            nCylinderHight = fHeight - (mnRowHeight - matData(nHierarchy, nColumn, lSortedRow).nImageHeight) / 2
            If nCylinderHight < 0 Then
                Exit Sub
            End If
        Else
            nCylinderHight = matData(nHierarchy, nColumn, lSortedRow).nImageHeight
        End If

        If nAlign = IVTControls.enuAlignment.vbLeftJustify Then
            nX1 = fX
            nY1 = fY + (mnRowHeight - matData(nHierarchy, nColumn, lSortedRow).nImageHeight) / 2
            nX2 = nX1 + VTUtility70.modUtility.TIIf((nUsableWidth > fWidth), fWidth, nUsableWidth)
            nY2 = nY1 + nCylinderHight
        ElseIf nAlign = IVTControls.enuAlignment.vbRightJustify Then
            nX1 = fX + fWidth
            nY1 = fY + (mnRowHeight - matData(nHierarchy, nColumn, lSortedRow).nImageHeight) / 2
            nX2 = nX1 - VTUtility70.modUtility.TIIf((nUsableWidth > fWidth), fWidth, nUsableWidth)
            nY2 = nY1 + nCylinderHight
        End If
        If nY1 < fY + mfGridHeight Then
            If nY2 > fY + mfGridHeight Then nY2 = fY + mfGridHeight
            Call moPicture.Line(38, nX1, nY1, nX2, nY2, matData(nHierarchy, nColumn, lSortedRow).lImageColor)
        End If
    End Sub

    ''' <summary>
    ''' Draws a texture region of fImageWidth by nImageHeight pixels. It is placed 1 pixel in from
    ''' the left, flush right or centred, and always centred vertically, with CInt rounding the
    ''' centring offsets. The texture coordinates and offsets come unchanged from SetDataBitmap.
    ''' </summary>
    Private Sub DrawBitmap(ByVal nHierarchy As Integer, ByVal nColumn As Integer, ByVal lSortedRow As Integer, ByVal nAlign As IVTControls.enuAlignment, ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal fColWidth As Single)
        Dim nX As Single
        Dim nY As Single

        Select Case nAlign
            Case IVTControls.enuAlignment.vbLeftJustify
                nX = fX + 1
            Case IVTControls.enuAlignment.vbRightJustify
                nX = fX + fWidth - matData(nHierarchy, nColumn, lSortedRow).fImageWidth
            Case IVTControls.enuAlignment.vbCenter
                nX = fX + CInt((fWidth - matData(nHierarchy, nColumn, lSortedRow).fImageWidth) / 2)
        End Select
        nY = fY + CInt((fHeight - matData(nHierarchy, nColumn, lSortedRow).nImageHeight) / 2)
        moPicture.Texture(mlTexture, matData(nHierarchy, nColumn, lSortedRow).lBackgroundColor, matData(nHierarchy, nColumn, lSortedRow).fTU1, matData(nHierarchy, nColumn, lSortedRow).fTV1, matData(nHierarchy, nColumn, lSortedRow).fTU2, matData(nHierarchy, nColumn, lSortedRow).fTV2, matData(nHierarchy, nColumn, lSortedRow).fOffsetX, matData(nHierarchy, nColumn, lSortedRow).fOffsetY, nX, nY, matData(nHierarchy, nColumn, lSortedRow).fImageWidth, matData(nHierarchy, nColumn, lSortedRow).nImageHeight)

    End Sub

    ''' <summary>
    ''' Fills a square of row height minus 5 pixels in the cell's image colour, centred horizontally
    ''' and 2.5 pixels below the row top. In a row cut off by the grid bottom the height shrinks to
    ''' the visible part, and a negative height draws nothing. Alignment and column width are
    ''' ignored.
    ''' </summary>
    Private Sub DrawColoredRectangle(ByVal nHierarchy As Integer, ByVal nColumn As Integer, ByVal lSortedRow As Integer, ByVal nAlign As IVTControls.enuAlignment, ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal fColWidth As Single)
        Dim nRecHeight As Single
        Dim nRecWidth As Single
        Dim nX1 As Single
        Dim nX2 As Single
        Dim nY1 As Single
        Dim nY2 As Single

        nRecWidth = mnRowHeight - 5
        nRecHeight = mnRowHeight - 5

        If fHeight < mnRowHeight Then
            nRecHeight = fHeight - (mnRowHeight - nRecHeight) / 2
            If nRecHeight < 0 Then
                Exit Sub
            End If
        End If
        nX1 = fX + (fWidth - nRecWidth) / 2
        nY1 = fY + (mnRowHeight - (mnRowHeight - 5)) / 2
        nX2 = nX1 + nRecWidth
        nY2 = nY1 + nRecHeight
        Call moPicture.Line(38, nX1, nY1, nX2, nY2, matData(nHierarchy, nColumn, lSortedRow).lImageColor)

    End Sub

    ''' <summary>
    ''' Draws a 30-slice gauge inside a 3-pixel margin. After an outline it draws, left to right, a
    ''' lead-in in &amp;HFFFFFFFF, a span from the trend slice to the leading slice in the clock
    ''' colour, a 2-slice marker at the leading slice in &amp;HFFFF0000, and a tail in
    ''' &amp;HFFFFFFFF. When the leading slice is left of the trend slice (bSwapped), the marker
    ''' comes first and the clock-coloured span follows it.
    ''' </summary>
    Private Sub DrawLeadingIndicator(ByVal nHierarchy As Integer, ByVal nColumn As Integer, ByVal lSortedRow As Integer, ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single)
        Dim bSwapped As Boolean
        Dim nBarHeight As Single
        Dim nUsableWidth As Single
        Dim nSliceWidth As Single
        Dim nBarX1 As Single
        Dim nBarX2 As Single
        Dim nRightBoundaryX As Single
        Dim nTopX As Single
        Dim nBarY1 As Single
        Dim nBarY2 As Single
        Dim nMinIndex As Integer
        Dim nMaxIndex As Integer
        Dim nCurrIdx As Integer
        Dim nCurrRealIdx As Integer
        Dim nMargin As Integer
        Dim nTotalSlices As Integer = 30
        Dim nPrevIdx As Integer
        Dim nPrevRealIdx As Integer
        Dim nMarkerSlices As Integer = 2

        nMargin = 3
        nRightBoundaryX = fX + fWidth - nMargin

        nCurrIdx = CalculateLeadingSliceIndex(matData(nHierarchy, nColumn, lSortedRow).tLeadingIndi.fLeading, nTotalSlices, nCurrRealIdx)
        nPrevIdx = CalculateLeadingSliceIndex(matData(nHierarchy, nColumn, lSortedRow).tLeadingIndi.fTrend, nTotalSlices, nPrevRealIdx)
        If nCurrIdx < nPrevIdx Then
            nMinIndex = nCurrIdx
            nMaxIndex = nPrevIdx
            bSwapped = True
        Else
            nMinIndex = nPrevIdx
            nMaxIndex = nCurrIdx
            bSwapped = False
        End If

        ' Example: a 66-pixel cell gives 60 usable pixels and 2-pixel slices. Leading 0.6 and
        ' trend 0.2 map to slices 24 and 18, so with fX at 0 the segments cover 3-39, 39-51, 51-55
        ' and 55-63. Swapping the two readings gives 3-39, a marker at 39-43, 43-51 in the clock
        ' colour, then 51-63.
        nUsableWidth = fWidth - 2 * nMargin
        nBarHeight = mnRowHeight - 5
        nSliceWidth = nUsableWidth / nTotalSlices
        ' In a row cut off by the grid bottom, the bar keeps its top and loses height. If no
        ' height is left, the gauge is not drawn.
        If fHeight < mnRowHeight Then
            nBarHeight = fHeight - (mnRowHeight - nBarHeight) / 2
            If nBarHeight < 0 Then
                Exit Sub
            End If
        End If

        nBarX1 = fX + nMargin
        nBarY1 = fY + (mnRowHeight - (mnRowHeight - 5)) / 2
        Call moPicture.Line(22, nBarX1, nBarY1, nBarX1 + nUsableWidth, nBarY1 + nBarHeight + 1, &HFF404040)

        nBarX1 = fX + nMargin
        nBarY1 = fY + (mnRowHeight - (mnRowHeight - 5)) / 2
        nBarX2 = nBarX1 + nMinIndex * nSliceWidth
        nBarY2 = nBarY1 + nBarHeight
        Call moPicture.Line(38, nBarX1, nBarY1, nBarX2, nBarY2, &HFFFFFFFF)
        nBarX1 = nBarX2
        If bSwapped Then
            nBarX2 = nBarX1 + nMarkerSlices * nSliceWidth
        Else
            ' When the leading slice falls in the last two slices, the span stops two slices short
            ' of the right edge so the marker still fits. With ClockViewNormal off and the raw
            ' index beyond that point, another clock-coloured piece runs back from the span start
            ' by the overshoot, never past the left margin.
            If nMaxIndex >= nTotalSlices - nMarkerSlices Then
                nBarX2 = fX + fWidth - nMargin - nMarkerSlices * nSliceWidth
                If Not mbClockViewNormal And nCurrRealIdx > nTotalSlices - nMarkerSlices Then
                    nTopX = (nCurrRealIdx - nTotalSlices + nMarkerSlices) * nSliceWidth
                    nTopX = nBarX1 - nTopX
                    If nTopX < fX + nMargin Then nTopX = fX + nMargin
                    Call moPicture.Line(38, nBarX1, nBarY1, nTopX, nBarY2, VTUtility70.modUtility.TIIf(bSwapped, &HFFFF0000, matData(nHierarchy, nColumn, lSortedRow).tLeadingIndi.lClockColor))
                End If
            Else
                nBarX2 = nBarX1 + (nMaxIndex - nMinIndex) * nSliceWidth
            End If
            ' A divider line marks where the span begins.
            Call moPicture.Line(22, nBarX1, nBarY1, nBarX1, nBarY2, &HFF404040)
        End If
        Call moPicture.Line(38, nBarX1, nBarY1, nBarX2, nBarY2, VTUtility70.modUtility.TIIf(bSwapped, &HFFFF0000, matData(nHierarchy, nColumn, lSortedRow).tLeadingIndi.lClockColor))

        nBarX1 = nBarX2
        If Not bSwapped Then
            nBarX2 = nBarX1 + nMarkerSlices * nSliceWidth
        Else
            ' In the swapped case, the span covers the distance between the two slices minus the
            ' marker's two slices. With ClockViewNormal off and a raw leading index below 0, the
            ' span is pushed right by that many slices and clamped at the right boundary.
            nBarX2 = nBarX1 + (nMaxIndex - nMinIndex - nMarkerSlices) * nSliceWidth
            Call moPicture.Line(22, nBarX2, nBarY1, nBarX2, nBarY2, &HFF404040)
            If Not mbClockViewNormal And nCurrRealIdx < 0 Then
                nBarX2 = nBarX2 + (0 - nCurrRealIdx) * nSliceWidth
                If nBarX2 > nRightBoundaryX Then nBarX2 = nRightBoundaryX
            End If
        End If
        Call moPicture.Line(38, nBarX1, nBarY1, nBarX2, nBarY2, VTUtility70.modUtility.TIIf(Not bSwapped, &HFFFF0000, matData(nHierarchy, nColumn, lSortedRow).tLeadingIndi.lClockColor))
        nBarX1 = nBarX2
        nBarX2 = nRightBoundaryX
        ' The tail is drawn only when more than 1 pixel remains before the right boundary.
        If nBarX2 - nBarX1 > 1 Then
            Call moPicture.Line(38, nBarX1, nBarY1, nBarX2, nBarY2, &HFFFFFFFF)
        End If
    End Sub

    ''' <summary>
    ''' Maps a reading onto a slice index: 0 lands in the middle, +1 at the right end and -1 at the
    ''' left end. The Integer assignment rounds to the nearest whole number, with halves going to
    ''' even. nRealIndex gets the unclamped value, and the result is clamped to 0 to nTotalSlices.
    ''' Example with 30 slices: 0.6 gives 15 + 9 = 24, 1.2 gives 33 (returned as 30, real 33), and
    ''' -1.4 gives -6 (returned as 0).
    ''' </summary>
    Private Function CalculateLeadingSliceIndex(ByVal fIndicator As Single, ByVal nTotalSlices As Integer, ByRef nRealIndex As Integer) As Integer
        Dim nRet As Integer

        nRet = nTotalSlices / 2 + fIndicator * (nTotalSlices / 2)
        nRealIndex = nRet
        If nRet < 0 Then
            nRet = 0
        End If
        If nRet > nTotalSlices Then
            nRet = nTotalSlices
        End If
        CalculateLeadingSliceIndex = nRet
    End Function

    ''' <summary>
    ''' Draws up to nNumColors squares of row height minus 5 pixels, 2 pixels apart, starting 3
    ''' pixels in. Entries with colour -1 leave a gap but still take their slot, and drawing stops
    ''' before a square that would cross the cell's right edge. Each square is outlined, and one
    ''' flagged in abCurrTimeframes gets a line from its top middle to its right middle. Example
    ''' with 20-pixel rows: squares at 3-18, 20-35 and 37-52.
    ''' </summary>
    Private Sub DrawSetup(ByVal nHierarchy As Integer, ByVal nColumn As Integer, ByVal lSortedRow As Integer, ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single)
        Dim fBarHt As Single
        Dim fBarWidth As Single
        Dim nSlideX1 As Single
        Dim nSlideY1 As Single
        Dim nSlideX2 As Single
        Dim nSlideY2 As Single
        Dim lColor As Integer
        Dim lLoopCount As Integer

        fBarHt = mnRowHeight - 5
        fBarWidth = fBarHt
        If fHeight < mnRowHeight Then
            fBarHt = fHeight - (mnRowHeight - fBarHt) / 2
            If fBarHt < 0 Then
                Exit Sub
            End If
        End If
        nSlideX1 = fX + 3
        nSlideY1 = fY + (mnRowHeight - (mnRowHeight - 5)) / 2
        For lLoopCount = 0 To matData(nHierarchy, nColumn, lSortedRow).tColSetup.nNumColors - 1
            nSlideX2 = nSlideX1 + fBarWidth
            If matData(nHierarchy, nColumn, lSortedRow).tColSetup.alColors(lLoopCount) <> -1 Then
                nSlideY2 = nSlideY1 + fBarHt
                If nSlideX2 > fX + fWidth Then
                    Exit For
                End If
                ' The top byte is forced to FF, so stored colours need only their low 24 bits.
                lColor = &HFF000000 Or matData(nHierarchy, nColumn, lSortedRow).tColSetup.alColors(lLoopCount)
                Call moPicture.Line(38, nSlideX1, nSlideY1, nSlideX2, nSlideY2, lColor)
                Call moPicture.Line(22, nSlideX1, nSlideY1, nSlideX2, nSlideY2, &HFF404040)
                If matData(nHierarchy, nColumn, lSortedRow).tColSetup.abCurrTimeframes(lLoopCount) Then
                    Call moPicture.Line(22, nSlideX1 + fBarWidth - fBarWidth / 2, nSlideY1, nSlideX2, nSlideY2 - fBarHt + fBarHt / 2, &HFF404040)
                End If

            End If
            nSlideX1 = nSlideX2 + 2
        Next lLoopCount
    End Sub

    ''' <summary>
    ''' Fits the setup column to its squares. n squares need (rowHeight - 5) * n + 2 * (n - 1) + 6
    ''' pixels, which is 55 for three squares with 20-pixel rows and matches DrawSetup's layout. A
    ''' wider drawn width sets the column to that need, but not below its minimum. Otherwise, if the
    ''' stored width is at most the drawn width, it becomes the need. The cell already being drawn
    ''' keeps the width it was given.
    ''' </summary>
    Private Sub AdjustSetupColWidth(ByVal nHierarchy As Integer, ByVal nColumn As Integer, ByVal lSortedRow As Integer, ByVal fWidth As Single)
        Dim nLoopCount As Integer
        Dim fCurrColWidth As Single
        Dim fMinColWidth As Single
        Dim fTotalWidth As Single
        Dim fRecHeight As Single

        If matColumns(nHierarchy, nColumn).nType <> enuColumnType.enuColumnTypeSetup Then
            Exit Sub
        End If

        If Not mbSetupDataSet Then
            Exit Sub
        End If

        ' The square count comes from the row being drawn, so rows with different counts can pull
        ' the width back and forth as they are drawn.
        nLoopCount = matData(nHierarchy, nColumn, lSortedRow).tColSetup.nNumColors
        fCurrColWidth = matColumns(nHierarchy, nColumn).fWidth
        fMinColWidth = matColumns(nHierarchy, nColumn).fMinWidth
        fRecHeight = mnRowHeight - 5
        fTotalWidth = fRecHeight * nLoopCount + 2 * (nLoopCount - 1) + 6
        If fWidth > fTotalWidth Then
            If fTotalWidth > fMinColWidth Then
                matColumns(nHierarchy, nColumn).fWidth = fTotalWidth
            Else
                matColumns(nHierarchy, nColumn).fWidth = fMinColWidth
            End If
        ElseIf fCurrColWidth <= fWidth Then
            matColumns(nHierarchy, nColumn).fWidth = fTotalWidth
        End If
    End Sub

    ''' <summary>
    ''' Paints a glyph for the signal code held in the cell's DataLong, inside the inset area from
    ''' CalculateSignalArea. Codes with no branch below, including 0, draw nothing. On the
    ''' highlighted row, a non-zero signal first gets a slightly larger backing rectangle in
    ''' &amp;HFFF0F0F0.
    ''' </summary>
    Private Sub DrawSignal(ByVal nHierarchy As Integer, ByVal nColumn As Integer, ByVal lSortedRow As Integer, ByVal nAlign As IVTControls.enuAlignment, ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal fColWidth As Single, ByVal bSelected As Boolean)
        Dim nSigHeight As Single
        Dim nSigWidth As Single
        Dim nX As Single
        Dim nY As Single
        Dim eSignal As VTBase70.enuSignals

        Call CalculateSignalArea(fX, fY, fWidth, fHeight, nX, nY, nSigWidth, nSigHeight)

        eSignal = CType(matData(nHierarchy, nColumn, lSortedRow).lData, VTBase70.enuSignals)
        If bSelected And Not eSignal = 0 Then
            Call moPicture.Line(38, nX - 1, nY - 1, nX + nSigWidth + 2, nY + nSigHeight + 2, &HFFF0F0F0)
        End If


        If eSignal = enuSignals.vtwSignalBuy Then 'up triangle(s)

            Call moPicture.Triangle(nX, nY + nSigHeight, nX + nSigWidth / 2, nY, nX + nSigWidth, nY + nSigHeight, &HFF00FF00, &HFF00FF00)

        ElseIf eSignal = enuSignals.vtwSignalBuy2 Then

            ' The second triangle, one pixel in from each side, is drawn over the first with
            ' &HFFF0F0F0 as its second colour.
            Call moPicture.Triangle(nX, nY + nSigHeight, nX + nSigWidth / 2, nY, nX + nSigWidth, nY + nSigHeight, &HFF00FF00, &HFF00FF00)
            Call moPicture.Triangle(nX + 1, nY + nSigHeight, nX + nSigWidth / 2, nY + 1, nX - 1 + nSigWidth, nY + nSigHeight, &HFF00FF00, &HFFF0F0F0)

        ElseIf eSignal = enuSignals.vtwSignalBuyAlt Then

            ' The Alt variants draw an arrow from three lines and repeat them one pixel to the
            ' right for a 2-pixel stroke. The buy arrow points up and the sell arrow down.
            Call moPicture.Line(0, nX + nSigWidth / 2, nY, nX + nSigWidth / 2, nY + nSigHeight, &HFF00FF00)
            Call moPicture.Line(0, nX + nSigWidth / 2, nY, nX + nSigWidth / 4, nY + nSigHeight / 2, &HFF00FF00)
            Call moPicture.Line(0, nX + nSigWidth / 2, nY, nX + nSigWidth - nSigWidth / 4, nY + nSigHeight / 2, &HFF00FF00)

            Call moPicture.Line(0, nX + 1 + nSigWidth / 2, nY, nX + 1 + nSigWidth / 2, nY + nSigHeight, &HFF00FF00)
            Call moPicture.Line(0, nX + 1 + nSigWidth / 2, nY, nX + 1 + nSigWidth / 4, nY + nSigHeight / 2, &HFF00FF00)
            Call moPicture.Line(0, nX + 1 + nSigWidth / 2, nY, nX + 1 + nSigWidth - nSigWidth / 4, nY + nSigHeight / 2, &HFF00FF00)

        ElseIf eSignal = enuSignals.vtwSignalSell Then

            Call moPicture.Triangle(nX, nY, nX + nSigWidth / 2, nY + nSigHeight, nX + nSigWidth, nY, &HFF0000FF, &HFF0000FF)

        ElseIf eSignal = enuSignals.vtwSignalSell2 Then

            Call moPicture.Triangle(nX, nY, nX + nSigWidth / 2, nY + nSigHeight, nX + nSigWidth, nY, &HFF0000FF, &HFF0000FF)
            ' The inner triangle in &HFFF0F0F0 is inset 3 pixels at the sides and 2 to 3 pixels
            ' vertically, leaving a coloured border from the first triangle.
            Call moPicture.Triangle(nX + 3, nY + 2, nX + nSigWidth / 2, nY + nSigHeight - 3, nX - 3 + nSigWidth, nY + 2, &HFFF0F0F0, &HFFF0F0F0)

        ElseIf eSignal = enuSignals.vtwSignalSellAlt Then

            Call moPicture.Line(0, nX + nSigWidth / 2, nY, nX + nSigWidth / 2, nY + nSigHeight, &HFF0000FF)
            Call moPicture.Line(0, nX + nSigWidth / 2, nY + nSigHeight, nX + nSigWidth / 4, nY + nSigHeight / 2, &HFF0000FF)
            Call moPicture.Line(0, nX + nSigWidth / 2, nY + nSigHeight, nX + nSigWidth - nSigWidth / 4, nY + nSigHeight / 2, &HFF0000FF)

            Call moPicture.Line(0, nX + 1 + nSigWidth / 2, nY, nX + 1 + nSigWidth / 2, nY + nSigHeight, &HFF0000FF)
            Call moPicture.Line(0, nX + 1 + nSigWidth / 2, nY + nSigHeight, nX + 1 + nSigWidth / 4, nY + nSigHeight / 2, &HFF0000FF)
            Call moPicture.Line(0, nX + 1 + nSigWidth / 2, nY + nSigHeight, nX + 1 + nSigWidth - nSigWidth / 4, nY + nSigHeight / 2, &HFF0000FF)

        ElseIf eSignal = enuSignals.vtwSignalS2D Or eSignal = enuSignals.vtwSignalBreakingSupport Then

            ' Both of these codes draw the same rectangle over the middle half of the area.
            Call moPicture.Line(38, nX + nSigWidth / 4, nY + nSigHeight / 4, nX + nSigWidth - nSigWidth / 4, nY + nSigHeight - nSigHeight / 4, &HFF000000)

        ElseIf eSignal = enuSignals.vtwSignalTwoRedCndl Then

            Call moPicture.Triangle(nX, nY, nX + nSigWidth / 2, nY + nSigHeight, nX + nSigWidth, nY, &HFF0000FF, &HFF0000FF)
            ' A red-style down triangle with an ellipse over its upper part. The green variant
            ' below mirrors it with the ellipse spanning the lower part.
            Call moPicture.Ellipse(nX + nSigWidth / 8, nY, nX + 6 * nSigWidth / 8, nY + 3 * nSigHeight / 4, &HFF0000FF, &HFFFFFFFF, 0.35, 0.15)

        ElseIf eSignal = enuSignals.vtwSignalTwoGreenCndl Then

            Call moPicture.Triangle(nX, nY + nSigHeight, nX + nSigWidth / 2, nY, nX + nSigWidth, nY + nSigHeight, &HFF00FF00, &HFF00FF00)
            Call moPicture.Ellipse(nX + nSigWidth / 8, nY + nSigHeight, nX + 6 * nSigWidth / 8, nY + nSigHeight / 4, &HFF00FF00, &HFFFFFFFF, 0.35, 0.15)

        End If
    End Sub

    ''' <summary>
    ''' Insets 20 percent of the width on the left and right, and shrinks the height by 20 percent
    ''' at the top and bottom. The vertical start uses 20 percent of the width, minus 1. Example: a
    ''' 20 by 20 cell at (0, 0) gives x 4, y 3 and a 12 by 12 area.
    ''' </summary>
    Private Sub CalculateSignalArea(ByVal fLeftX As Single, ByVal fBottomY As Single, ByVal fUseableWidth As Single, ByVal fUseableHeight As Single, ByRef fX As Single, ByRef fY As Single, ByRef fWidth As Single, ByRef fHeight As Single)
        fX = fLeftX + fUseableWidth * 0.2   'default is 20%
        fY = fBottomY + fUseableWidth * 0.2 - 1 'default is 20%
        fWidth = fUseableWidth - fUseableWidth * 0.2 * 2
        fHeight = fUseableHeight - fUseableHeight * 0.2 * 2
    End Sub

    ''' <summary>
    ''' Works in a square the size of the cell's shorter side, insets it through
    ''' CalculateSignalArea, then recentres it horizontally in the cell. The pattern code in
    ''' DataLong selects one of two ellipse colours, and any other code draws nothing. Example: a 60
    ''' by 20 cell gives a 12-pixel circle at nX = fX + 24.
    ''' </summary>
    Private Sub DrawPattern(ByVal nHierarchy As Integer, ByVal nColumn As Integer, ByVal lSortedRow As Integer, ByVal nAlign As IVTControls.enuAlignment, ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal fColWidth As Single)
        Dim nSigHeight As Single
        Dim nSigWidth As Single
        Dim nX As Single
        Dim nY As Single
        Dim ePattern As VTBase70.enuPatternDirection

        nSigWidth = VTUtility70.modUtility.TIIf((fWidth < fHeight), fWidth, fHeight)
        Call CalculateSignalArea(fX, fY, nSigWidth, nSigWidth, nX, nY, nSigWidth, nSigHeight)
        nX = fX + (fWidth - nSigWidth) / 2

        ePattern = CType(matData(nHierarchy, nColumn, lSortedRow).lData, VTBase70.enuPatternDirection)
        If ePattern = enuPatternDirection.vtwPatternLongBO Or ePattern = enuPatternDirection.vtwPatternShortBO Or ePattern = enuPatternDirection.vtwPatternLongAnomaly Then
            Call moPicture.Ellipse(nX, nY, nX + nSigWidth, nY + nSigHeight, &HFF00FF00, &HFF00FF00)
        ElseIf ePattern = enuPatternDirection.vtwPatternShortBD Or ePattern = enuPatternDirection.vtwPatternLongBD Or ePattern = enuPatternDirection.vtwPatternShortAnomaly Then
            Call moPicture.Ellipse(nX, nY, nX + nSigWidth, nY + nSigHeight, &HFF0000FF, &HFF0000FF)
        End If
    End Sub

    ''' <summary>
    ''' Turns a point into display row, record, hierarchy and column. The header band yields row -1,
    ''' and data rows map through the vertical scroll position and matSort. A row past the end sets
    ''' bDeadArea and record -1 and leaves nHierarchy as passed in. Callers pass bDeadArea False and
    ''' nColumn 0, because neither is reset here and the column scan starts from the incoming
    ''' nColumn.
    ''' </summary>
    Private Sub ConvertXYToRowCol(ByVal fX As Single, ByVal fY As Single, ByVal fOriX As Single, ByVal fOriY As Single, ByRef nHierarchy As Integer, ByRef nColumn As Integer, ByRef lRecordNumber As Integer, ByRef bDeadArea As Boolean, ByRef lRow As Integer)
        Dim lColScroll As Integer
        Dim fColX As Single
        Dim nLastVisibleColumn As Integer

        ' Example: with 20-pixel rows and the control top at 100, y 145 gives Fix(45 / 20) - 1 =
        ' 1, so with the vertical bar at 10 the display row is 11. y 110 gives -1, which is the
        ' header.
        lRow = Fix((fY - (mfY + fOriY)) / mnRowHeight) - 1
        If lRow >= 0 Then
            lRow = lRow + mvscPosition.Value
            If lRow >= mlNumRows Then
                lRecordNumber = -1
                bDeadArea = True
            Else
                nHierarchy = matSortHierarchy(lRow)
                lRecordNumber = matSort(lRow)
            End If
        Else
            ' Header hits report the negative row as the record, so callers can tell them apart
            ' from data rows by record < 0.
            lRecordNumber = lRow
        End If
        lColScroll = mhscPosition.Value
        ' Skips the same visible columns that DrawRow skips, using the hit row's hierarchy.
        Do While lColScroll > 0 And nColumn < mnNumColumns
            If matColumns(nHierarchy, nColumn).bVisible Then
                lColScroll = lColScroll - 1
            End If
            nColumn = nColumn + 1
        Loop
        nLastVisibleColumn = -1
        fColX = mfX + fOriX
        ' Scans visible columns by their stored widths and returns at the first one that strictly
        ' contains x. A point exactly on a boundary, or right of the last column scanned, falls
        ' through and reports the last visible column scanned, or -1 if there was none.
        Do While mnNumColumns > 0 And nColumn < mnNumColumns And fColX < (mfX + fOriX) + mfGridWidth
            If matColumns(nHierarchy, nColumn).bVisible Then
                nLastVisibleColumn = nColumn
                If fX > fColX And fX < fColX + matColumns(nHierarchy, nColumn).fWidth Then
                    Exit Sub
                End If
                fColX = fColX + matColumns(nHierarchy, nColumn).fWidth
            End If
            nColumn = nColumn + 1
        Loop
        nColumn = nLastVisibleColumn
        If nLastVisibleColumn = -1 Then
            nLastVisibleColumn = -1
        End If
    End Sub

#End Region

#Region " Control Utilities "
    ''' <summary>
    ''' Creates a child control by type, wires it to the client with Advise before setting any
    ''' properties, applies the common defaults and registers it with a frame parent. Unknown types
    ''' return Nothing. Labels get a back colour of &amp;HFFFFFF and every other type -1. All of
    ''' them get foreground &amp;HFF000000.
    ''' </summary>
    Public Function AddControl(ByVal sName As String, ByVal nType As IVTControls.enuControlTypes, ByVal oParent As IVTControls, ByVal nStyle As IVTControls.enuTextureID, ByVal sCaption As String, ByVal sToolTip As String, ByVal oFont As stdole.Font, ByVal oClient As IVTControlsClient, ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single) As IVTControls
        Dim oControl As IVTControls
        Dim sNativeInfo As String = String.Empty

        Try
            Select Case nType
                Case IVTControls.enuControlTypes.enuControlsButton
                    oControl = New CControlButton
                Case IVTControls.enuControlTypes.enuControlsLabel
                    oControl = New CControlLabel
                Case IVTControls.enuControlTypes.enuControlsHScrollbar
                    oControl = New CControlHScrollbar
                Case IVTControls.enuControlTypes.enuControlsVScrollbar
                    oControl = New CControlVScrollbar
                Case IVTControls.enuControlTypes.enuControlsOptionButton
                    oControl = New CControlOptionButton
                Case IVTControls.enuControlTypes.enuControlsCheckbox
                    oControl = New CControlCheckbox
                Case IVTControls.enuControlTypes.enuControlsCombo
                    oControl = New CControlComboBox
                Case IVTControls.enuControlTypes.enuControlsFrame
                    oControl = New CControlFrame
                Case IVTControls.enuControlTypes.enuControlsStatusbar
                    oControl = New CControlStatusbar
                Case IVTControls.enuControlTypes.enuControlsGrid
                    oControl = New CControlGrid
                Case IVTControls.enuControlTypes.enuControlsClock
                    oControl = New CControlClock
                Case IVTControls.enuControlTypes.enuControlsDisplayColors
                    oControl = New CControlDisplayColors
                Case IVTControls.enuControlTypes.enuControlsWorldGrid
                    oControl = New CControlWorldGrid
                Case IVTControls.enuControlTypes.enuControlsToolTip
                    oControl = New CControlButton
                    oControl.Style = IVTControls.enuTextureID.enuTextureToolTip
                Case Else
                    AddControl = Nothing
                    Exit Function
            End Select
            oControl.Advise(oClient)
            With oControl
                .Name = sName
                .Parent = oParent
                .Style = nStyle
                .Visible = True
                .Enabled = True
                .Move(fX, fY, fWidth, fHeight)
                .Caption = sCaption
                .ToolTip = sToolTip
                If Not oFont Is Nothing Then .Font = oFont
                .BackColor = VTUtility70.modUtility.TIIf(nType = IVTControls.enuControlTypes.enuControlsLabel, &HFFFFFF, -1)
                .ForeColor = &HFF000000
            End With  'oControl
            ' Only frame parents keep their own child list here. For any other parent, including
            ' this grid, the caller has to add the control to its collection, as
            ' InitializeControls does.
            If oParent Is Nothing Then
            ElseIf oParent.ControlType = IVTControls.enuControlTypes.enuControlsFrame Then
                CType(oParent, CControlFrame).AddControl(oControl)
            Else
            End If
            AddControl = oControl
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

#End Region

#Region " Scrollbar Events "
    Private Sub mhscPosition_Change(ByVal bMouseClick As Boolean) Handles mhscPosition.Change
        Dim sNativeInfo As String = String.Empty

        Try
            ' Any change of scroll position invalidates the cached buffer, so the next Draw shows
            ' the new rows or columns.
            Call SetDirty("mhscPosition_Change")
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    Private Sub mhscPosition_Scroll() Handles mhscPosition.Scroll
        Dim sNativeInfo As String = String.Empty

        Try
            ' Dragging the horizontal thumb rebuilds the grid on the next Draw, just as a
            ' completed change does.
            Call SetDirty("mhscPosition_Scroll")
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    Private Sub mvscPosition_Change(ByVal bMouseClick As Boolean) Handles mvscPosition.Change
        Dim sNativeInfo As String = String.Empty

        Try
            Call SetDirty("mvscPosition_Change")
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    Private Sub mvscPosition_Scroll() Handles mvscPosition.Scroll
        Dim sNativeInfo As String = String.Empty

        Try
            ' Dragging the vertical thumb rebuilds the rows on the next Draw, just as a completed
            ' change does.
            Call SetDirty("mvscPosition_Scroll")
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

#End Region

#Region "IVTControls"
    ''' <summary>
    ''' Rebuilds the grid and draws it at the parent offset plus this control's position, then draws
    ''' the child scrollbars on top. A hidden grid clears its buffer and skips drawing its children
    ''' as well.
    ''' </summary>
    Friend Overrides Sub Draw(ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single)
        Dim oControl As IVTControls

        If Not mbVisible Then moPicture.ClearBuffer(mlBuffer) : Exit Sub
        ' The buffer holds absolute coordinates, so a parent move has to force a rebuild even when
        ' no data changed.
        If fX <> mfLastParentX Or fY <> mfLastParentY Then
            SetDirty("Parent position changed")
        End If
        mfLastParentX = fX
        mfLastParentY = fY

        Call DrawGrid(fX + mfX, fY + mfY)

        'Draw controls on grid
        For Each oControl In mcolControls
            CType(oControl, VTBase70.IOTGraph).Draw(fX + mfX, fY + mfY)
        Next oControl  'oControl
    End Sub

    ''' <summary>
    ''' Must run before any drawing. It creates the buffer and loads the texture for bitmap cells,
    ''' and only then creates the scrollbars, which the loop below initializes on the same picture.
    ''' </summary>
    Friend Overrides Sub Initialize(ByVal oPicture As VTBase70.IOTPicture)
        Dim oControl As VTBase70.IOTGraph

        moPicture = oPicture
        mlBuffer = moPicture.CreateBuffer(Me, VTBase70.enuZOrder.enuZOrderBackgroundMiddle, msName)
        ' load texture
        mlTexture = moPicture.LoadTexture(gsAppPath & "\Textures\Controls.bmp", _
                                            256, _
                                            &HFFFF00FF)

        InitializeControls()

        For Each oControl In mcolControls
            oControl.Initialize(oPicture, Nothing, Nothing)
        Next oControl
    End Sub

    ''' <summary>
    ''' Releases the buffer and the picture reference, then terminates the children. The texture
    ''' handle is only zeroed.
    ''' </summary>
    Friend Overrides Sub Terminate()
        Dim oControl As VTBase70.IOTGraph

        mlTexture = 0
        moPicture.DestroyBuffer(mlBuffer)
        moPicture = Nothing
        For Each oControl In mcolControls
            oControl.Terminate()
        Next oControl
    End Sub

    ''' <summary>
    ''' Returns True for any press inside the control. The press hides the tooltip and restarts its
    ''' timer, and is offered to the scrollbars first. Otherwise, a plain left press on a data row
    ''' raises DragDropStart. mbClicked makes the next Reset report a change and mark the grid
    ''' dirty.
    ''' </summary>
    Friend Overrides Function MouseDown(ByVal nButton As VTBase70.enuMouseButtons, ByVal nShift As VTBase70.enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOriX As Single, ByVal fOriY As Single) As Boolean
        Dim oControl As IVTControls
        Dim bDeadArea As Boolean
        Dim lRow As Integer
        Dim lRecord As Integer
        Dim nColumn As Integer
        Dim nHierarchy As Integer

        If Not mbEnabled Or Not mbVisible Then Exit Function
        If fX >= mfX + fOriX And fX <= mfX + fOriX + mfWidth And fY >= mfY + fOriY And fY <= mfY + fOriY + mfHeight Then    'clicked on control?
            mbMouseOver = True

            mbTooltip = False
            mdTooltipTime = Now() 'clear tooltip time
            Call moClient.HideToolTip(Me)

            For Each oControl In mcolControls
                If CType(oControl, VTBase70.IOTGraph).MouseDown(nButton, nShift, fX, fY, fOriX + mfX, fOriY + mfY) Then
                    MouseDown = True
                    Exit Function
                End If
            Next oControl  'oControl
            Call ConvertXYToRowCol(fX, fY, fOriX, fOriY, nHierarchy, nColumn, lRecord, bDeadArea, lRow)
            If Not bDeadArea And lRecord >= 0 And nButton = enuMouseButtons.vtwMouseButtonLeft And nShift = 0 Then
                ' The column name comes from hierarchy 0's table, whichever hierarchy the row
                ' belongs to.
                RaiseEvent DragDropStart(nHierarchy, matColumns(0, nColumn).sName, lRecord)
            End If
            mbClicked = True
            Call SetDirty("IOTGraph_MouseDown")
            MouseDown = True
        End If
    End Function

    ''' <summary>
    ''' Offers the move to the scrollbars when the pointer is inside or the left button is held, so
    ''' a scrollbar drag continues after the pointer leaves the grid. Inside with no button pressed,
    ''' it raises MouseOver. A tooltip starts after 3 seconds of hovering and then updates on every
    ''' later move inside the grid.
    ''' </summary>
    Friend Overrides Function MouseMove(ByVal nButton As VTBase70.enuMouseButtons, ByVal nShift As VTBase70.enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOriX As Single, ByVal fOriY As Single) As Boolean
        Dim oControl As IVTControls
        Dim bDeadArea As Boolean
        Dim lRow As Integer
        Dim lRecord As Integer
        Dim nColumn As Integer
        Dim nHierarchy As Integer

        If mbEnabled And mbVisible Then
            If fX >= mfX + fOriX And fX <= mfX + fOriX + mfWidth And fY >= mfY + fOriY And fY <= mfY + fOriY + mfHeight Or nButton = enuMouseButtons.vtwMouseButtonLeft Then    'clicked on control?
                For Each oControl In mcolControls
                    If CType(oControl, VTBase70.IOTGraph).MouseMove(nButton, nShift, fX, fY, fOriX + mfX, fOriY + mfY) Then
                        MouseMove = True
                        Exit Function
                    End If
                Next oControl  'oControl
            End If
            If fX >= mfX + fOriX And fX <= mfX + fOriX + mfWidth And fY >= mfY + fOriY And fY <= mfY + fOriY + mfHeight Then
                If nButton = enuMouseButtons.vtwMouseButtonNone Then
                    Call ConvertXYToRowCol(fX, fY, fOriX, fOriY, nHierarchy, nColumn, lRecord, bDeadArea, lRow)
                    RaiseEvent MouseOver(nHierarchy, CStr(nColumn), lRecord, bDeadArea Or lRecord < 0)
                End If
                If fX >= mfX + fOriX And fX <= mfX + fOriX + mfWidth And fY >= mfY + fOriY And fY <= mfY + fOriY + mfHeight Then
                    ' And binds tighter than Or. A new tooltip needs no button and 3 seconds since
                    ' mdTooltipTime, but once mbTooltip is on it refreshes on every move, whether
                    ' or not a button is down.
                    If nButton = enuMouseButtons.vtwMouseButtonNone And Not mbTooltip And Now.Subtract(mdTooltipTime).TotalSeconds >= 3 Or mbTooltip Then
                        mbTooltip = True
                        ' A -1 left by the first lookup would make the second lookup's column scan
                        ' index column -1, so it is raised to 0.
                        If nColumn < 0 Then nColumn = 0
                        Call ConvertXYToRowCol(fX, fY, fOriX, fOriY, nHierarchy, nColumn, lRecord, bDeadArea, lRow)
                        RaiseEvent UpdateTooltip(nHierarchy, CStr(nColumn), lRecord, bDeadArea Or lRecord < 0)
                        moClient.ShowToolTip(msToolTip, fX, fY)
                    End If
                    mbMouseOver = True
                    MouseMove = True
                    Exit Function
                End If
            End If
        End If  'mbEnabled?
        ' Reached when the pointer is outside or the grid is disabled or hidden. The hover state
        ' and tooltip are cleared once, and the timer restarts.
        If mbMouseOver Then
            mbMouseOver = False
            mbTooltip = False
            mdTooltipTime = Now() 'clear tooltip time
            Call moClient.HideToolTip(Me)
        End If

    End Function

    ''' <summary>
    ''' Only resets the tooltip and passes the wheel to the scrollbars. The grid returns True only
    ''' when one of them handles it, and does not change the scroll position itself.
    ''' </summary>
    Friend Overrides Function MouseScroll(ByVal bScrollUp As Boolean, ByVal nKey As Short, ByVal fX As Single, ByVal fY As Single, ByVal fOriX As Single, ByVal fOriY As Single) As Boolean
        Dim oControl As IVTControls

        If mbEnabled And mbVisible Then
            If fX >= mfX + fOriX And fX <= mfX + fOriX + mfWidth And fY >= mfY + fOriY And fY <= mfY + fOriY + mfHeight Then    'clicked on control?
                mbMouseOver = True

                mbTooltip = False
                mdTooltipTime = Now() 'clear tooltip time
                Call moClient.HideToolTip(Me)

                For Each oControl In mcolControls
                    If CType(oControl, VTBase70.IOTGraph).MouseScroll(bScrollUp, nKey, fX, fY, fOriX + mfX, fOriY + mfY) Then
                        MouseScroll = True
                        Exit Function
                    End If
                Next oControl  'oControl
            End If
        End If

    End Function

    ''' <summary>
    ''' The scrollbars get the first chance. Otherwise the grid clears mbClicked, marks itself dirty
    ''' and raises DblClick for data rows only. It returns True for any double-click inside the
    ''' control, the header included.
    ''' </summary>
    Friend Overrides Function DoubleClick(ByVal fX As Single, ByVal fY As Single, ByVal fOriX As Single, ByVal fOriY As Single) As Boolean
        Dim oControl As IVTControls
        Dim bDeadArea As Boolean
        Dim lRow As Integer
        Dim lRecord As Integer
        Dim nColumn As Integer
        Dim nHierarchy As Integer

        If mbEnabled And mbVisible Then
            If fX >= mfX + fOriX And fX <= mfX + fOriX + mfWidth And fY >= mfY + fOriY And fY <= mfY + fOriY + mfHeight Then    'clicked on control?
                For Each oControl In mcolControls
                    If CType(oControl, VTBase70.IOTGraph).DblClick(fX, fY, fOriX + mfX, fOriY + mfY) Then
                        DoubleClick = True
                        Exit Function
                    End If
                Next oControl  'oControl
                mbClicked = False
                Call SetDirty("IOTGraph_DblClick")
                Call ConvertXYToRowCol(fX, fY, fOriX, fOriY, nHierarchy, nColumn, lRecord, bDeadArea, lRow)
                If Not bDeadArea Then
                    If lRecord >= 0 Then
                        RaiseEvent DblClick(nHierarchy, matColumns(0, nColumn).sName, lRecord)
                    End If
                End If
                DoubleClick = True
            End If
        End If

    End Function

    ''' <summary>
    ''' Reports True when a press has happened since the last call, or when any child reports True.
    ''' It also hides a tooltip that is still on after the pointer moved away.
    ''' </summary>
    Friend Overrides Function Reset() As Boolean
        Dim oControl As IVTControls

        If mbClicked Then Reset = True : Call SetDirty("IVTControls_Reset") 'ProcessControlClicked called?
        mbClicked = False

        If mbTooltip And Not mbMouseOver Then 'has tooltip been turned on?
            mbTooltip = False
            mdTooltipTime = Now() 'clear tooltip time
            Call moClient.HideToolTip(Me)
        End If

        For Each oControl In mcolControls
            If oControl.Reset() Then Reset = True
        Next oControl  'oControl

    End Function

    ''' <summary>
    ''' A selection made in another control clears this grid's bookmark, while the grid ignores
    ''' notifications it sent itself. Nothing is marked dirty when no bookmark was set.
    ''' </summary>
    Friend Overrides Sub ResetSelection(ByVal oSource As IVTControls)
        If oSource Is Me Then Exit Sub
        If mlBookmarkRow <> -1 Or mlBookmarkRec <> -1 Or mnBookmarkHierarchy <> -1 Then
            Call SetDirty("ResetSelection")
            mlBookmarkRow = -1
            mlBookmarkRec = -1
            mnBookmarkHierarchy = -1
        End If
    End Sub

    Friend Overrides Sub ClearOptionGroup(ByVal oControlClicked As IVTControls)
        Dim oControl As IVTControls

        For Each oControl In mcolControls
            ' Passes the notification to the scrollbars. The grid keeps no option-group state of
            ' its own.
            oControl.ClearOptionGroup(oControlClicked)
        Next oControl  'oControl
    End Sub

    Private Sub IVTControls_Blink(ByVal bActive As Boolean) Implements IVTControls.Blink
        Dim oControl As IVTControls

        For Each oControl In mcolControls
            ' Passes the blink state to the scrollbars. The grid itself draws nothing that blinks.
            oControl.Blink(bActive)
        Next oControl  'oControl
    End Sub

    ''' <summary>
    ''' Reports the grid's own name when it is dirty. Otherwise it reports the first visible dirty
    ''' child, prefixed with the grid's name and a colon, and hidden children are not checked.
    ''' </summary>
    Private Function IVTControls_Dirty(ByRef sName As String) As Boolean Implements IVTControls.Dirty
        Dim oControl As IVTControls

        If mbDirty Then sName = msName : IVTControls_Dirty = True : Exit Function
        For Each oControl In mcolControls
            If oControl.Visible Then
                If oControl.Dirty(sName) Then
                    sName = msName & ": " & sName
                    IVTControls_Dirty = True
                    Exit Function
                End If
            End If
        Next oControl  'oControl
    End Function

    ''' <summary>
    ''' Truncates to whole pixels, so 10.7 becomes 10 and -3.5 becomes -3. A move to the same
    ''' rectangle is ignored. Otherwise the grid marks itself dirty and runs Resize, so the columns
    ''' and scrollbars follow the new size.
    ''' </summary>
    Private Sub IVTControls_Move(ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single) Implements IVTControls.Move
        fX = Fix(fX)
        fY = Fix(fY)
        fWidth = Fix(fWidth)
        fHeight = Fix(fHeight)

        If mfX = fX And mfY = fY And mfWidth = fWidth And mfHeight = fHeight Then Exit Sub
        mfX = fX
        mfY = fY
        mfWidth = fWidth
        mfHeight = fHeight
        Call SetDirty("IVTControls_Move")
        Call Resize()

    End Sub

#End Region

End Class
