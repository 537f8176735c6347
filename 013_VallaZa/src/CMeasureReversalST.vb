Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Drawing
Imports VTBase70

''' <summary>
''' Short-term reversal measure. The SLOW, FAST, DELAY and BARS settings and the interval-dependent
''' scale are handed to the shared routines on CMeasureReversalLT, so all three entry points here
''' plot the same curve.
''' </summary>
<ComClass("354A0DE7-135C-444F-A0F0-F6A6C1990EA5", "2FA27238-BAFC-4F36-BAEA-A206D3F22B4B")> _
Public Class CMeasureReversalST
    Inherits VTBase70.CMeasurementBase

    ''' <summary>
    ''' All three shared-routine calls below pass SLOW, FAST, DELAY and BARS in this order, so
    ''' changing a value here changes single-bar values, whole-series values and the plot together.
    ''' </summary>
    Const SLOW As Int32 = 15
    Const FAST As Int32 = 8
    Const DELAY As Int32 = 9
    Const BARS As Int32 = 2

    Public Overrides ReadOnly Property DisplayName() As String
        Get
            Dim sNativeInfo As String = String.Empty

            ' The `When` filter runs before the stack unwinds, while Marshal.GetExceptionPointers
            ' can still describe the native fault. Only exceptions the filter accepts are caught
            ' and logged; any others propagate to the caller.
            Try
                DisplayName = TL("Reversal (S)")
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
                ' Leaving early returns Nothing as the name, because DisplayName was never
                ' assigned.
                Exit Property
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The getter returns the Single default of 0 for any index, and the setter stores nothing. The
    ''' measure's settings come only from the constants above.
    ''' </summary>
    Public Overrides Property Parameter(ByVal nParameter As Short) As Single
        Get
            Dim sNativeInfo As String = String.Empty

            Try
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Single)
        End Set
    End Property

    Public Overrides ReadOnly Property PositiveThreshold() As Single
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                ' A zero threshold on both sides means the sign of the value alone separates
                ' positive from negative readings.
                PositiveThreshold = 0
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
                Exit Property
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property NegativeThreshold() As Single
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                ' Matches PositiveThreshold, so a reading of exactly 0 falls on neither side.
                NegativeThreshold = 0
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
                Exit Property
            End Try
        End Get
    End Property

    Public Overrides Function Transform(ByVal oDP As VTBase70.CNSDPBase, ByVal oIndicators As VTBase70.CIndicatorLibBase, ByVal lRec As Integer, ByVal bCalculateMaxValue As Boolean, ByVal dLastTick As Date, ByRef fValue As Single, ByRef fGhostValue As Single) As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            Dim fFullScale As Single

            ' The same scale must be used in Transform, TransformAll and Plot, or single-bar
            ' values would not match the plotted curve.
            fFullScale = GetFullScale(oDP.Periodicity, oDP.Compression)

            ' The results travel back through the ByRef fValue and fGhostValue. The return value
            ' tells the caller whether those outputs hold a result for bar lRec.
            Return CMeasureReversalLT.CalculateReversal(SLOW, FAST, DELAY, BARS, fFullScale, oDP, oIndicators, lRec, bCalculateMaxValue, dLastTick, fValue, fGhostValue)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            ' After a logged exception the function returns its default False, so callers should
            ' not use fValue or fGhostValue.
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Unlike Transform, this fills a whole array through the ByRef afValues rather than computing
    ''' one bar at a time.
    ''' </summary>
    Public Overrides Function TransformAll(ByVal oDP As VTBase70.CNSDPBase, ByVal oIndicators As VTBase70.CIndicatorLibBase, ByRef afValues() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            Dim fFullScale As Single

            fFullScale = GetFullScale(oDP.Periodicity, oDP.Compression)

            ' Passes the same constants and scale as Transform, so that each array entry matches
            ' what Transform gives for that bar.
            Return CMeasureReversalLT.CalculateTransformAll(SLOW, FAST, DELAY, BARS, fFullScale, oDP, oIndicators, afValues)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            ' The function then returns its default False. Any contents of afValues should not be
            ' trusted after that.
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Draws the curve into oPlot using this measure's own line color, style and width. The shared
    ''' routine cannot read these properties itself.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As VTBase70.CNSDPBase, ByVal oIndicators As VTBase70.CIndicatorLibBase, ByVal oPlot As VTBase70.CSystemPlotExBase)
        Dim sNativeInfo As String = String.Empty

        Try
            Dim fFullScale As Single

            fFullScale = GetFullScale(oDP.Periodicity, oDP.Compression)
            ' ColorTranslator.ToWin32 turns the .NET Color into a Win32 RGB integer, the form the
            ' shared routine takes.
            Call CMeasureReversalLT.Plot(SLOW, FAST, DELAY, BARS, fFullScale, System.Drawing.ColorTranslator.ToWin32(Me.LineColor), Me.LineStyle, Me.LineWidth, oDP, oIndicators, oPlot)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' A logged failure ends the sub quietly, with no error returned to the caller.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Divisor for the raw reading, chosen by bar interval. Intraday compressions other than 1, 5,
    ''' 15, 30 and 60 use 6, and any other periodicity uses the daily value of 10.
    ''' </summary>
    Private Function GetFullScale(ByVal nPeriodicity As VTBase70.enuPeriodicity, ByVal nCompression As Short) As Single
        ' The result depends on the chart interval: periodicity first, and compression only for
        ' minute bars.
        Select Case nPeriodicity
            Case VTBase70.enuPeriodicity.enuPeriodDaily, VTBase70.enuPeriodicity.enuPeriodWeekly
                GetFullScale = 10
            Case VTBase70.enuPeriodicity.enuPeriodMinutes
                ' Worked values: 15-minute bars give 4 and 60-minute bars give 8. A 10-minute
                ' chart matches no listed case, so it falls through to 6, the same as 30-minute
                ' bars.
                Select Case nCompression
                    Case 1
                        GetFullScale = 1
                    Case 5
                        GetFullScale = 2
                    Case 15
                        GetFullScale = 4
                    Case 30
                        GetFullScale = 6
                    Case 60
                        GetFullScale = 8
                    Case Else
                        GetFullScale = 6
                End Select
            ' Covers every periodicity other than daily, weekly and minutes. Their compression is
            ' ignored, so, for example, a multi-day compression still gets the daily value of 10.
            Case Else
                GetFullScale = 10
        End Select
    End Function

End Class
