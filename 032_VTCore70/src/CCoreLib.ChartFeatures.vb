Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports VTBase70
Imports VTUtility70

''' <summary>
''' The chart window's features: View > Playback feature with its popup commands, View > Patterns
''' feature and View > Check speed.
''' </summary>
Partial Public Class CCoreLib

    Private Const PLAYBACK_INTERVAL As Integer = 250
    Private Const CHECK_SPEED_RUNS As Integer = 5

    ''' <summary>
    ''' The chart window in playback, Nothing while playback is off; mnPlaybackRec is the last bar
    ''' it shows (-1: all bars), and the timer steps it on every mnPlaybackInterval milliseconds.
    ''' </summary>
    Private mfrmPlayback As frmChart
    Private mnPlaybackRec As Integer = -1
    Private mnPlaybackInterval As Integer = PLAYBACK_INTERVAL
    Private WithEvents mtmrPlayback As Timer

    ''' <summary>
    ''' View > Playback feature: switches the open chart's playback on (its bars replayed from the
    ''' first loaded one) or off (all bars shown again); the check mark follows.
    ''' </summary>
    Public Sub mnuViewPlaybackFeatureClick() Implements IVTMDIMain.mnuViewPlaybackFeatureClick
        Dim sNativeInfo As String = String.Empty
        Try
            If Not mfrmPlayback Is Nothing Then
                EndPlayback()
            ElseIf Not mfrmChart Is Nothing Then
                mfrmPlayback = mfrmChart
                AddHandler mfrmPlayback.FormClosed, AddressOf PlaybackChartClosed
                If Not moMainUI Is Nothing Then moMainUI.mnuViewPlaybackFeatureChecked = True
                mnuPopupPlaybackPlayClick()
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Plays on from the bar shown; after Stop or at the last bar, from the first bar again.
    ''' Without playback it switches playback on.
    ''' </summary>
    Public Sub mnuPopupPlaybackPlayClick() Implements IVTMDIMain.mnuPopupPlaybackPlayClick
        If mfrmPlayback Is Nothing Then
            mnuViewPlaybackFeatureClick()
            Exit Sub
        End If
        If mnPlaybackRec < 0 OrElse mnPlaybackRec >= PlaybackDP.NumRec - 1 Then ShowPlaybackBar(0)
        If mtmrPlayback Is Nothing Then mtmrPlayback = New Timer
        mtmrPlayback.Interval = mnPlaybackInterval
        mtmrPlayback.Start()
    End Sub

    ''' <summary>
    ''' Holds the bar shown.
    ''' </summary>
    Public Sub mnuPopupPlaybackPauseClick() Implements IVTMDIMain.mnuPopupPlaybackPauseClick
        If Not mtmrPlayback Is Nothing Then mtmrPlayback.Stop()
    End Sub

    ''' <summary>
    ''' Stops the replay and shows all bars; Play starts from the first bar again.
    ''' </summary>
    Public Sub mnuPopupPlaybackStopClick() Implements IVTMDIMain.mnuPopupPlaybackStopClick
        mnuPopupPlaybackPauseClick()
        If Not mfrmPlayback Is Nothing Then ShowPlaybackBar(-1)
    End Sub

    ''' <summary>
    ''' Asks for the time between two bars of the replay, in milliseconds.
    ''' </summary>
    Public Sub mnuPopupPlaybackPropertiesClick() Implements IVTMDIMain.mnuPopupPlaybackPropertiesClick
        Dim sInterval As String = InputBox(TL("Milliseconds between two bars:"), TL("Playback"), CStr(mnPlaybackInterval))

        If IsNumeric(sInterval) AndAlso CInt(sInterval) > 0 Then
            mnPlaybackInterval = CInt(sInterval)
            If Not mtmrPlayback Is Nothing Then mtmrPlayback.Interval = mnPlaybackInterval
        End If
    End Sub

    Private ReadOnly Property PlaybackDP() As IOTDP
        Get
            Return CType(mfrmPlayback.Chart, INSChart).DP
        End Get
    End Property

    ''' <summary>
    ''' Shows the bars up to record nRec (all of them for -1) and draws the chart.
    ''' </summary>
    Private Sub ShowPlaybackBar(ByVal nRec As Integer)
        mnPlaybackRec = nRec
        CType(mfrmPlayback.Chart, INSChart).RightDate = If(nRec < 0, Date.MinValue, PlaybackDP.Date(nRec))
        mfrmPlayback.Redraw()
    End Sub

    ''' <summary>
    ''' The next bar; the replay holds at the last.
    ''' </summary>
    Private Sub mtmrPlayback_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mtmrPlayback.Tick
        Dim sNativeInfo As String = String.Empty
        Try
            If mfrmPlayback Is Nothing Then Exit Sub
            If mnPlaybackRec + 1 >= PlaybackDP.NumRec - 1 Then mtmrPlayback.Stop()
            ShowPlaybackBar(Math.Min(mnPlaybackRec + 1, PlaybackDP.NumRec - 1))
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            mtmrPlayback.Stop()
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Playback off: all bars shown again, the check mark cleared.
    ''' </summary>
    Private Sub EndPlayback()
        mnuPopupPlaybackStopClick()
        RemoveHandler mfrmPlayback.FormClosed, AddressOf PlaybackChartClosed
        mfrmPlayback = Nothing
        If Not moMainUI Is Nothing Then moMainUI.mnuViewPlaybackFeatureChecked = False
    End Sub

    Private Sub PlaybackChartClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        mnuPopupPlaybackPauseClick()
        mfrmPlayback = Nothing
        mnPlaybackRec = -1
        If Not moMainUI Is Nothing Then moMainUI.mnuViewPlaybackFeatureChecked = False
    End Sub

    ''' <summary>
    ''' View > Patterns feature: switches the pattern analysis (021's pattern manager) on or off;
    ''' the open chart is drawn again with its pattern plot set up or taken off. No pattern
    ''' recognizer is in the program, so the plot holds no pattern.
    ''' </summary>
    Public Sub mnuViewPatternsFeatureClick() Implements IVTMDIMain.mnuViewPatternsFeatureClick
        Dim sNativeInfo As String = String.Empty
        Try
            VTPatternEngine70.goPatternMgr.PatternsEnabled = Not VTPatternEngine70.goPatternMgr.PatternsEnabled
            If Not moMainUI Is Nothing Then moMainUI.mnuViewPatternsFeatureChecked = VTPatternEngine70.goPatternMgr.PatternsEnabled
            If Not mfrmChart Is Nothing Then mfrmChart.Redraw()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' View > Check speed: times the open chart's analysis (CHECK_SPEED_RUNS runs after one
    ''' untimed) in each chart speed mode, as a share of the entire chart's time, and sets the chart
    ''' speed to the fastest mode whose signal on the last bar is the entire chart's.
    ''' </summary>
    Public Sub mnuViewCheckSpeedClick() Implements IVTMDIMain.mnuViewCheckSpeedClick
        Dim sNativeInfo As String = String.Empty
        Try
            Dim anSpeeds() As enuChartSpeed = {enuChartSpeed.enuAnalyzeEntireChart, enuChartSpeed.enuVoteLineOnly, enuChartSpeed.enuCacheSignals, enuChartSpeed.enuFocusListSignalOnly}
            Dim asSpeeds() As String = {TL("Entire chart"), TL("Vote line only"), TL("Cache signals"), TL("Focus-list signal only")}
            Dim asSignals() As String = {TL("flat"), TL("long"), TL("short")}
            Dim anSignal(anSpeeds.Length - 1) As enuSignals
            Dim alTicks(anSpeeds.Length - 1) As Long
            Dim nBest As Integer
            Dim sResult As String

            If mfrmChart Is Nothing Then
                ReportTest(TL("Check speed"), TL("No chart is open"))
                Exit Sub
            End If
            For n As Integer = 0 To anSpeeds.Length - 1
                anSignal(n) = mfrmChart.Chart.AnalyzeSignal(anSpeeds(n))
                Dim oWatch As Stopwatch = Stopwatch.StartNew
                For j As Integer = 1 To CHECK_SPEED_RUNS
                    mfrmChart.Chart.AnalyzeSignal(anSpeeds(n))
                Next j
                alTicks(n) = Math.Max(1, oWatch.ElapsedTicks)
                If n > 0 AndAlso anSignal(n) = anSignal(0) AndAlso alTicks(n) < alTicks(nBest) Then nBest = n
            Next n
            goGlobals.ChartSpeed = anSpeeds(nBest)

            sResult = TL("Chart of %1, time to the entire chart's:", mfrmChart.Text)
            For n As Integer = 0 To anSpeeds.Length - 1
                sResult &= vbCrLf & TL("%1: %2, signal %3", asSpeeds(n), (alTicks(n) / alTicks(0)).ToString("0.00"), asSignals(anSignal(n)))
            Next n
            ReportTest(TL("Check speed"), sResult & vbCrLf & TL("Chart speed: %1", asSpeeds(nBest)))
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

End Class
