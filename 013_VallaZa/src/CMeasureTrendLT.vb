' Computes a trend reading for each bar as the MACD of the closing prices divided by that bar's
' close, then divided by a full-scale factor that depends on bar periodicity and compression. The
' MACD uses a fast period of 30 and a slow period of 55. Transform gives one bar plus a ghost
' value from BARS_BACK bars earlier. TransformAll fills an array for every bar, and Plot draws the
' same series. The instance overrides choose the scale with GetFullScale and pass it, with the
' constants, to Shared helpers that take periods and scale as arguments.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports VTBase70

<ComClass("6ABAEA75-CE1B-4CB2-BB6E-4D89B122009B", "D1D48D8A-4AB8-4843-B799-FA4138A9DA8D")> _
Public Class CMeasureTrendLT
    Inherits VTBase70.CMeasurementBase

    ''' <summary>
    ''' Every indMACD call below passes the fast period before the slow one.
    ''' </summary>
    Const SLOW As Integer = 55
    Const FAST As Integer = 30

    Public Overrides ReadOnly Property DisplayName() As String
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                DisplayName = TL("Trend (L)")
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
                Exit Property
            End Try
        End Get
    End Property

    ''' <summary>
    ''' No parameters are used: the getter always yields 0 and the setter discards the value.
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

    ''' <summary>
    ''' Both thresholds are fixed at 0, so the only dividing line between positive and negative
    ''' readings is zero itself.
    ''' </summary>
    Public Overrides ReadOnly Property PositiveThreshold() As Single
        Get
            Dim sNativeInfo As String = String.Empty

            Try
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
                NegativeThreshold = 0
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
                Exit Property
            End Try
        End Get
    End Property

    ''' <summary>
    ''' If an exception is caught, Exit Function returns the default False and leaves the ByRef
    ''' outputs as they were.
    ''' </summary>
    Public Overrides Function Transform(ByVal oDP As VTBase70.CNSDPBase, ByVal oIndicators As VTBase70.CIndicatorLibBase, ByVal lRec As Integer, ByVal bCalculateMaxValue As Boolean, ByVal dLastTick As Date, ByRef fValue As Single, ByRef fGhostValue As Single) As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            Dim fFullScale As Single

            fFullScale = GetFullScale(oDP.Periodicity, oDP.Compression)

            Return CalculateTrend(SLOW, FAST, BARS_BACK, fFullScale, oDP, oIndicators, lRec, bCalculateMaxValue, dLastTick, fValue, fGhostValue)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            Exit Function
        End Try
    End Function

    Public Overrides Function TransformAll(ByVal oDP As VTBase70.CNSDPBase, ByVal oIndicators As VTBase70.CIndicatorLibBase, ByRef afValues() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            Dim fFullScale As Single

            fFullScale = GetFullScale(oDP.Periodicity, oDP.Compression)

            Return CalculateTransformAll(SLOW, FAST, BARS_BACK, fFullScale, oDP, oIndicators, afValues)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' The whole MACD series is recomputed on each call and then read at one index. fValue is reset
    ''' first, so a failed indMACD returns False with fValue 0, and in that case fGhostValue is
    ''' never touched.
    ''' </summary>
    Friend Shared Function CalculateTrend(ByVal nSLOW As Integer, ByVal nFAST As Integer, ByVal nBARS As Integer, ByVal fFullScale As Single, ByVal oDP As VTBase70.CNSDPBase, ByVal oIndicators As VTBase70.CIndicatorLibBase, ByVal lRec As Integer, ByVal bCalculateMaxValue As Boolean, ByVal dLastTick As Date, ByRef fValue As Single, ByRef fGhostValue As Single) As Boolean
        Dim fMACD() As Single, fClose() As Single

        fValue = 0

        fClose = oDP.ArrClose()
        If Not oIndicators.indMACD(0, oDP.NumRec, fClose, nFAST, nSLOW, fMACD) Then
            Exit Function
        End If

        If fClose(lRec) <> 0 Then
            ' Example: a MACD of 1.5 over a close of 100 on daily bars (scale 0.2) gives 1.5 / 100
            ' / 0.2 = 0.075. A zero close leaves fValue at 0 rather than dividing by zero.
            fValue = fMACD(lRec) / fClose(lRec) / fFullScale
        End If

        ' AndAlso short-circuits, so the look-back index is read only when it is non-negative.
        ' With lRec 3 and nBARS 5 the index would be -2, and the ghost value becomes 0.
        If bCalculateMaxValue AndAlso lRec - nBARS >= 0 AndAlso fClose(lRec - nBARS) <> 0 Then
            fGhostValue = (fMACD(lRec - nBARS) / fClose(lRec - nBARS)) / fFullScale
        Else
            fGhostValue = 0
        End If

        CalculateTrend = True
    End Function

    ''' <summary>
    ''' afValues is resized only after indMACD succeeds; on failure the caller's array is untouched
    ''' and False is returned. ReDim without Preserve zero-fills, so bars with a zero close read 0.
    ''' </summary>
    Friend Shared Function CalculateTransformAll(ByVal nSLOW As Integer, ByVal nFAST As Integer, ByVal nBARS As Integer, ByVal fFullScale As Single, ByVal oDP As VTBase70.CNSDPBase, ByVal oIndicators As VTBase70.CIndicatorLibBase, ByRef afValues() As Single) As Boolean
        Dim fMACD() As Single, fClose() As Single
        Dim lRec As Integer

        fClose = oDP.ArrClose()
        If Not oIndicators.indMACD(0, oDP.NumRec, fClose, nFAST, nSLOW, fMACD) Then
            Exit Function
        End If

        ReDim afValues(oDP.NumRec - 1)
        For lRec = 0 To oDP.NumRec - 1
            If fClose(lRec) <> 0 Then
                afValues(lRec) = fMACD(lRec) / fClose(lRec) / fFullScale
            End If
        Next

        CalculateTransformAll = True
    End Function

    Public Overrides Sub Plot(ByVal oDP As VTBase70.CNSDPBase, ByVal oIndicators As VTBase70.CIndicatorLibBase, ByVal oPlot As VTBase70.CSystemPlotExBase)
        Dim sNativeInfo As String = String.Empty

        Try
            Dim fFullScale As Single

            fFullScale = GetFullScale(oDP.Periodicity, oDP.Compression)

            ' The Shared overload takes the colour as an Integer, so LineColor is converted with
            ' ColorTranslator.ToWin32.
            Call Plot(SLOW, FAST, fFullScale, System.Drawing.ColorTranslator.ToWin32(Me.LineColor), Me.LineStyle, Me.LineWidth, oDP, oIndicators, oPlot)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the same per-bar values as CalculateTransformAll, then calls PlotFullScaleAuto before
    ''' PlotFullIndicator across bars 0 to NumRec - 1. If indMACD fails, nothing is plotted.
    ''' </summary>
    Public Overloads Shared Sub Plot(ByVal nSLOW As Integer, ByVal nFAST As Integer, ByVal fFullScale As Single, ByVal nLineColor As Integer, ByVal nLineStyle As VTBase70.enuLineStyle, ByVal nLineWidth As Short, ByVal oDP As VTBase70.CNSDPBase, ByVal oIndicators As VTBase70.CIndicatorLibBase, ByVal oPlot As VTBase70.CSystemPlotExBase)
        Dim afTrend() As Single
        Dim sNativeInfo As String = String.Empty

        Try
            Dim fValues() As Single, fClose() As Single
            Dim lRec As Integer

            ' fValues is sized before the MACD call; bars with a zero close stay at the
            ' zero-filled default.
            ReDim fValues(oDP.NumRec - 1)

            fClose = oDP.ArrClose()
            If Not oIndicators.indMACD(0, oDP.NumRec, fClose, nFAST, nSLOW, afTrend) Then
                Exit Sub
            End If

            For lRec = 0 To oDP.NumRec - 1
                If fClose(lRec) <> 0 Then
                    fValues(lRec) = afTrend(lRec) / fClose(lRec) / fFullScale
                End If
            Next

            oPlot.PlotFullScaleAuto(fValues, fValues)
            oPlot.PlotFullIndicator(0, oDP.NumRec - 1, fValues, nLineColor, nLineStyle, nLineWidth, fValues, fValues)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' A smaller divisor makes the same MACD-to-close ratio plot larger. A ratio of 0.001 gives 0.1
    ''' on 1-minute bars but 0.005 on daily bars.
    ''' </summary>
    Private Function GetFullScale(ByVal nPeriodicity As VTBase70.enuPeriodicity, ByVal nCompression As Short) As Single
        Select Case nPeriodicity
            Case VTBase70.enuPeriodicity.enuPeriodDaily, VTBase70.enuPeriodicity.enuPeriodWeekly
                GetFullScale = 0.2
            Case VTBase70.enuPeriodicity.enuPeriodMinutes
                ' 5 and 15 minutes share 0.02, and any minute compression not listed, such as 10,
                ' falls to 0.04.
                Select Case nCompression
                    Case 1
                        GetFullScale = 0.01
                    Case 5
                        GetFullScale = 0.02
                    Case 15
                        GetFullScale = 0.02
                    Case 30
                        GetFullScale = 0.04
                    Case 60
                        GetFullScale = 0.06
                    Case Else
                        GetFullScale = 0.04
                End Select
            ' Every periodicity other than minutes falls back to the daily and weekly value of
            ' 0.2.
            Case Else
                GetFullScale = 0.2
        End Select
    End Function

End Class
