Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports VTBase70
Imports VTUtility70

''' <summary>
''' The focus list: the open profile's symbols, one row each, with the signal, its age in bars
''' and the strategy of every timeframe analysed, as the analysis writes them to a focus-list
''' table of the profile database. It reads the table again whenever an analysis changes.
''' </summary>
Public Class frmFocusList
    Inherits Form

    Private ReadOnly msTable As String
    Private ReadOnly grdList As New DataGridView
    Private WithEvents moAnalyzeServer As VTProcess70.CAnalyzeServer

    ''' <summary>
    ''' sTable is the focus-list table shown ("FocusList", or a strategy's).
    ''' </summary>
    Public Sub New(ByVal sTable As String, ByVal sCaption As String)
        msTable = sTable
        Text = sCaption
        Size = New Size(560, 360)
        grdList.Dock = DockStyle.Fill
        grdList.ReadOnly = True
        grdList.AllowUserToAddRows = False
        grdList.RowHeadersVisible = False
        grdList.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        Controls.Add(grdList)
        moAnalyzeServer = VTProcess70.goAnalyzeServer
        RefreshList()
    End Sub

    ''' <summary>
    ''' Reads the table: symbol and name, then per timeframe of the world its signal and strategy;
    ''' FocusList then the position held of the symbol (quantity, price, last trade).
    ''' </summary>
    Public Sub RefreshList()
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oTable As New DataTable
            Dim asPrefix As New Generic.List(Of String)
            Dim nPeriodicity As enuPeriodicity
            Dim nCompression As Short
            Dim bStrategies, bPatterns As Boolean

            oTable.Columns.Add(TL("Symbol"))
            oTable.Columns.Add(TL("Name"))
            If Not goWorld Is Nothing Then
                For j As Integer = 0 To goWorld.NumPCS - 1
                    goWorld.PCByIndex(j, nPeriodicity, nCompression, bStrategies, bPatterns)
                    asPrefix.Add(CPeriod.FieldPrefix(nPeriodicity, nCompression))
                    oTable.Columns.Add(CPeriod.GetDescription(nPeriodicity, nCompression, CPeriod.enuCPeriodDescription.enuRegular))
                    oTable.Columns.Add(TL("%1 strategy", CPeriod.GetDescription(nPeriodicity, nCompression, CPeriod.enuCPeriodDescription.enuShort)))
                Next j
            End If
            Dim bPositions As Boolean = String.Equals(msTable, CProfile.FOCUS_LIST, StringComparison.OrdinalIgnoreCase)
            If bPositions Then
                oTable.Columns.Add(TL("Position"))
                oTable.Columns.Add(TL("Price"))
                oTable.Columns.Add(TL("Last trade"))
            End If

            If Not goGlobals.gdbProfile Is Nothing Then
                Dim rs As dao.Recordset = goGlobals.gdbProfile.OpenRecordset("SELECT * FROM [" & SQLFixup(msTable) & "] ORDER BY [Symbol]")
                Do While Not rs.EOF
                    Dim aoRow As New Generic.List(Of Object)
                    aoRow.Add(rs.Fields("Symbol").Value)
                    aoRow.Add(rs.Fields("Name").Value)
                    For Each sPrefix As String In asPrefix
                        aoRow.Add(SignalText(rs.Fields(sPrefix & "Signal").Value))
                        aoRow.Add(rs.Fields(sPrefix & "Strategy").Value)
                    Next sPrefix
                    If bPositions Then
                        For Each sColumn As String In CProfile.masFLPositionColumns
                            aoRow.Add(rs.Fields(sColumn).Value)
                        Next sColumn
                    End If
                    oTable.Rows.Add(aoRow.ToArray)
                    rs.MoveNext()
                Loop
                rs.Close()
            End If
            grdList.DataSource = oTable
            grdList.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The symbol of the row selected, empty when none.
    ''' </summary>
    Public ReadOnly Property SelectedSymbol() As String
        Get
            If grdList.CurrentRow Is Nothing Then Return String.Empty
            Return CStr(grdList.CurrentRow.Cells(0).Value)
        End Get
    End Property

    ''' <summary>
    ''' A signal as the analysis writes it (the bars in it above its low 16 bits): "Long (n)",
    ''' "Short (n)" or nothing.
    ''' </summary>
    Friend Shared Function SignalText(ByVal oValue As Object) As String
        If oValue Is Nothing OrElse IsDBNull(oValue) Then Return String.Empty
        Dim nValue As Integer = CInt(oValue)
        Dim nSignal As Integer = nValue And &HFFFF
        Dim nBars As Integer = nValue >> 16
        If (nSignal And (enuSignals.enuSignalsLong Or enuSignals.enuSignalsTradingLong)) <> 0 Then Return TL("Long (%1)", nBars)
        If (nSignal And (enuSignals.enuSignalsShort Or enuSignals.enuSignalsTradingShort)) <> 0 Then Return TL("Short (%1)", nBars)
        Return String.Empty
    End Function

    Private Sub moAnalyzeServer_Changed(ByVal oAnalysis As IAnalyze, ByVal nMessage As IOTAnalyzeNotify.enuAnalysisChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Handles moAnalyzeServer.Changed
        AnalysisChanged()
    End Sub

    Private Sub moAnalyzeServer_Voted(ByVal oAnalysis As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Handles moAnalyzeServer.Voted
        AnalysisChanged()
    End Sub

    Private Sub AnalysisChanged()
        If IsDisposed Then Exit Sub
        If InvokeRequired Then BeginInvoke(New MethodInvoker(AddressOf RefreshList)) Else RefreshList()
    End Sub

End Class
