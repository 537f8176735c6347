Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports VTBase70
Imports VTUtility70

''' <summary>
''' A chart window: a child window of the main window holding one CChart of a symbol's bars
''' from the data server, drawn through the drawing device on the window's panel.
''' </summary>
Public Class frmChart
    Inherits Form

    Private Const CHART_BARS As Integer = 300

    Private ReadOnly pnlChart As New Panel
    Private ReadOnly moChart As New CChart
    Private moPicture As IOTPicture
    Private moRTData As VTProcess70.CRTData
    Private ReadOnly mnPeriodicity As enuPeriodicity
    Private ReadOnly mnCompression As Short

    ''' <summary>
    ''' The chart of a symbol's bars of a periodicity/compression.
    ''' </summary>
    Public Sub New(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        mnPeriodicity = nPeriodicity
        mnCompression = nCompression
        Size = New Size(640, 420)
        pnlChart.Dock = DockStyle.Fill
        pnlChart.BackColor = Color.Black
        Controls.Add(pnlChart)

        moPicture = New Picture.CPicture(pnlChart)
        moChart.Initialize(moPicture, sSymbol & "|" & CPeriod.FieldPrefix(nPeriodicity, nCompression))
        LoadSymbol(sSymbol, sCountry, sExchange, nSymbolType)
        AddHandler pnlChart.Resize, AddressOf pnlChart_Resize
        AddHandler pnlChart.MouseDown, AddressOf pnlChart_MouseDown
        AddHandler pnlChart.MouseMove, AddressOf pnlChart_MouseMove
        AddHandler pnlChart.MouseUp, AddressOf pnlChart_MouseUp
    End Sub

    ''' <summary>
    ''' The chart shows a symbol's bars of the window's timeframe.
    ''' </summary>
    Private Sub LoadSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
        Text = TL("%1 - %2", sSymbol, CPeriod.GetDescription(mnPeriodicity, mnCompression, CPeriod.enuCPeriodDescription.enuRegular))
        moRTData = VTProcess70.goDataServer.GetReference(sSymbol, sCountry, sExchange, nSymbolType, moChart)
        moRTData.AddPCToLoad(mnPeriodicity, mnCompression, CHART_BARS)
        moRTData.LoadData(String.Empty, 0)
        moChart.SetData(moRTData.DP(mnPeriodicity, mnCompression), moRTData)
    End Sub

    ''' <summary>
    ''' Shows another symbol's bars in the window's timeframe. The chart windows linked to this one
    ''' (every other one of the same main window whose symbol is not locked) follow; bFollowing:
    ''' this window follows another's change and passes it on to none.
    ''' </summary>
    Public Sub ChangeSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, Optional ByVal bFollowing As Boolean = False)
        Dim sNativeInfo As String = String.Empty
        Try
            VTProcess70.goDataServer.FreeReference(moRTData, moChart)
            LoadSymbol(sSymbol, sCountry, sExchange, nSymbolType)
            Redraw()
            If bFollowing Then Exit Sub
            For Each frm As frmChart In Application.OpenForms.OfType(Of frmChart).ToArray
                If Not frm Is Me AndAlso frm.MdiParent Is MdiParent AndAlso Not frm.Chart.LockSymbol Then frm.ChangeSymbol(sSymbol, sCountry, sExchange, nSymbolType, True)
            Next frm
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The chart shown.
    ''' </summary>
    Public ReadOnly Property Chart() As CChart
        Get
            Return moChart
        End Get
    End Property

    ''' <summary>
    ''' The symbol's data shown.
    ''' </summary>
    Public ReadOnly Property RTData() As VTProcess70.CRTData
        Get
            Return moRTData
        End Get
    End Property

    ''' <summary>
    ''' The periodicity of the bars shown.
    ''' </summary>
    Public ReadOnly Property Periodicity() As enuPeriodicity
        Get
            Return mnPeriodicity
        End Get
    End Property

    ''' <summary>
    ''' The compression of the bars shown.
    ''' </summary>
    Public ReadOnly Property Compression() As Short
        Get
            Return mnCompression
        End Get
    End Property

    ''' <summary>
    ''' Sizes the chart to the panel and draws it.
    ''' </summary>
    Public Sub Redraw()
        Dim sNativeInfo As String = String.Empty
        Try
            moChart.Resize(pnlChart.ClientSize.Width, pnlChart.ClientSize.Height)
            moChart.Redraw()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Private Sub pnlChart_Resize(ByVal sender As Object, ByVal e As EventArgs)
        If pnlChart.ClientSize.Width > 0 AndAlso pnlChart.ClientSize.Height > 0 Then Redraw()
    End Sub

    ''' <summary>
    ''' The mouse on the panel goes to the chart (its graphs and the trade plans' chevrons), in the
    ''' panel's pixels.
    ''' </summary>
    Private Sub pnlChart_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        moChart.MouseDown(ChartButtons(e), ChartKeys(), e.X, e.Y)
    End Sub

    Private Sub pnlChart_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        moChart.MouseMove(ChartButtons(e), ChartKeys(), e.X, e.Y)
    End Sub

    Private Sub pnlChart_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        moChart.MouseUp(ChartButtons(e), ChartKeys(), e.X, e.Y)
    End Sub

    Private Shared Function ChartButtons(ByVal e As MouseEventArgs) As enuMouseButtons
        Dim nButtons As enuMouseButtons

        If (e.Button And System.Windows.Forms.MouseButtons.Left) <> 0 Then nButtons = nButtons Or enuMouseButtons.enuLeftButton
        If (e.Button And System.Windows.Forms.MouseButtons.Right) <> 0 Then nButtons = nButtons Or enuMouseButtons.enuRightButton
        If (e.Button And System.Windows.Forms.MouseButtons.Middle) <> 0 Then nButtons = nButtons Or enuMouseButtons.enuMiddleButton
        Return nButtons
    End Function

    Private Shared Function ChartKeys() As enuKeyMasks
        Dim nKeys As enuKeyMasks

        If (ModifierKeys And Keys.Shift) <> 0 Then nKeys = nKeys Or enuKeyMasks.enuShiftMask
        If (ModifierKeys And Keys.Control) <> 0 Then nKeys = nKeys Or enuKeyMasks.enuCtrlMask
        If (ModifierKeys And Keys.Alt) <> 0 Then nKeys = nKeys Or enuKeyMasks.enuAltMask
        Return nKeys
    End Function

    ''' <summary>
    ''' Keys go to the chart (Page Up/Down page its bars), which is drawn again when it takes one.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        If moChart.KeyDown(CShort(e.KeyCode), ChartKeys()) Then Redraw()
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        Redraw()
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        VTProcess70.goDataServer.FreeReference(moRTData, moChart)
        CType(moChart, IDisposable).Dispose()
        MyBase.OnFormClosed(e)
    End Sub

End Class
