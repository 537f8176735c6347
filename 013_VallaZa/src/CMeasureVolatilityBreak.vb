' Computes a volatility breakout measure: the distance of the close from a centre level, measured
' in units of a span and divided by a full-scale factor chosen by periodicity and compression. The
' span is series 0 of a 15-period median calculation, and the level is series 1 of a 5-period
' median calculation; both come from GetDPCalculation on the data provider. Inside the band level
' ± span, the value grows by 0.2 per span of distance. Beyond either edge, a further 0.8 per span
' is added, so the curve stays continuous but is five times steeper. Transform handles one record
' with a live adjustment on the final Daily record, while TransformAll builds the series that Plot
' draws.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VB = Microsoft.VisualBasic

<VB.ComClass("FFD0ABFA-5767-4B65-95F3-2596FD30DACF", "494D5F72-4FA1-4C4C-8D68-C7E4C9AF0F5D")> _
Public Class CMeasureVolatilityBreak
    Inherits VTBase70.CMeasurementBase

    ''' <summary>
    ''' Median length for the span series. Transform rejects records below it, and Plot passes it as
    ''' the first record to draw.
    ''' </summary>
    Private Const VTYNUMPERIODS As Integer = 15
    ''' <summary>
    ''' Median length for the centre-level series.
    ''' </summary>
    Private Const MEDIANNUMPERIODS As Integer = 5

    Private moPicture As VTBase70.IOTPicture
    Private moDP As VTBase70.IOTDP

    ' Parameters
    Private mlScale As Integer

#Region "INSMeasure Properties"
    Public Overrides ReadOnly Property DisplayName() As String
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                DisplayName = TL("Volatility Breakout")
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
                Exit Property
            End Try
        End Get
    End Property
    ''' <summary>
    ''' No parameters are exposed: the getter returns 0 and the setter discards the value.
    ''' </summary>
    Public Overloads Overrides Property Parameter(ByVal nParameter As Short) As Single
        Get
            Dim sNativeInfo As String = String.Empty

            Try
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal fValue As Single)
        End Set
    End Property
    Public Overrides ReadOnly Property PositiveThreshold() As Single
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                PositiveThreshold = 0.25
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
                NegativeThreshold = -0.25
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
                Exit Property
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Computes the breakout value of record lRec into fValue and returns False for records before
    ''' VTYNUMPERIODS. When bCalculateMaxValue is set, fGhostValue receives the value of record lRec
    ''' - BARS_BACK through a single recursive call with the flag cleared.
    ''' </summary>
    Public Overrides Function Transform(ByVal oDP As VTBase70.CNSDPBase, ByVal oIndicators As VTBase70.CIndicatorLibBase, ByVal lRec As Integer, ByVal bCalculateMaxValue As Boolean, ByVal dLastTick As Date, ByRef fValue As Single, ByRef fGhostValue As Single) As Boolean
        Dim fFullScale As Single
        Dim fClose As Single
        Dim fVSpan As Single
        Dim fOpen As Single
        Dim oMedianSpan As VTBase70.INSCalculations
        Dim oMedianOpen As VTBase70.INSCalculations
        Dim oOTDP As VTBase70.COTDPBase
        Dim alParam() As Single
        Dim fPrevGhostValue As Single
        Dim oTradePriod As VTBase70.INSTradePeriodPC
        Dim sNativeInfo As String = String.Empty

        Try
            ' Reset first so that an early exit or a caught exception leaves 0 in fValue.
            fValue = 0

            If lRec < VTYNUMPERIODS Then
                Transform = False
                Exit Function
            End If

            fFullScale = GetFullScale(oDP.Periodicity, oDP.Compression)

            fClose = oDP.Close(lRec)

            ' GetDPCalculation is reached through the COTDPBase view of the data provider.
            oOTDP = oDP

            ' Each calculation request gets its own one-element parameter array holding its period
            ' count.
            ReDim alParam(0)
            alParam(0) = VTYNUMPERIODS
            oMedianSpan = oOTDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypeMedian, enuTerm.enuTermNone, alParam)

            ReDim alParam(0)
            alParam(0) = MEDIANNUMPERIODS
            oMedianOpen = oOTDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypeMedian, enuTerm.enuTermNone, alParam)

            ' Except on the final record of a Daily series, both medians are read directly at
            ' lRec.
            If lRec < oDP.NumRec - 1 Or oDP.Periodicity <> enuPeriodicity.enuPeriodDaily Then
                fVSpan = oMedianSpan.SingleData(0, lRec)
                fOpen = oMedianOpen.SingleData(1, lRec)
            Else
                oTradePriod = oDP.TradePeriod(oDP.Periodicity, oDP.Compression)

                ' On the final Daily record, span and level are each passed to CalculateTimeRatio
                ' with their values at lRec - 1 and lRec, the bar date and the last tick time. The
                ' lRec >= VTYNUMPERIODS check keeps lRec - 1 valid.
                fVSpan = VTUtility70.CUtility.CalculateTimeRatio(oTradePriod, oDP.Date(lRec), dLastTick, oMedianSpan.SingleData(0, lRec - 1), oMedianSpan.SingleData(0, lRec))
                fOpen = VTUtility70.CUtility.CalculateTimeRatio(oTradePriod, oDP.Date(lRec), dLastTick, oMedianOpen.SingleData(1, lRec - 1), oMedianOpen.SingleData(1, lRec))
            End If

            ' A zero span would divide by zero, so the value is forced to 0.
            If fVSpan = 0 Then
                fValue = 0
            ElseIf fClose >= (fOpen + fVSpan) Then
                ' Example with level 100 and span 4: close 106 gives 0.2 * 6 / 4 + 0.8 * 2 / 4 =
                ' 0.3 + 0.4 = 0.7. At close 104, this branch and the inside branch both give 0.2,
                ' so the pieces meet at the band edge.
                fValue = 0.2 * (fClose - fOpen) / fVSpan + 0.8 * (fClose - (fOpen + fVSpan)) / fVSpan
            ElseIf fClose <= (fOpen - fVSpan) Then
                ' Mirror of the upper branch, with a negative second term below level - span. With
                ' the same level and span, close 94 gives -0.3 - 0.4 = -0.7.
                fValue = 0.2 * (fClose - fOpen) / fVSpan + 0.8 * (fClose - (fOpen - fVSpan)) / fVSpan
            Else
                ' Inside the band only the 0.2-weighted term applies; for example, close 102 with
                ' level 100 and span 4 gives 0.1.
                fValue = 0.2F * (fClose - fOpen) / fVSpan
            End If

            ' With Daily compression 1 the divisor is 10, so 0.7 becomes 0.07.
            fValue = fValue / fFullScale

            If bCalculateMaxValue Then
                ' The inner call receives False, so it sets its own ghost output, held in
                ' fPrevGhostValue, to 0 and does not recurse further.
                Call Transform(oDP, oIndicators, lRec - BARS_BACK, False, dLastTick, fGhostValue, fPrevGhostValue)
            Else
                fGhostValue = 0
            End If

            Transform = True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Builds the breakout value for every record from the full median arrays, using the same
    ''' piecewise formula as Transform. It applies no minimum record index and no last-tick
    ''' adjustment. Records with a zero span get 0.
    ''' </summary>
    Public Overrides Function TransformAll(ByVal oDP As VTBase70.CNSDPBase, ByVal oIndicators As VTBase70.CIndicatorLibBase, ByRef afValues() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            Dim i As Integer
            Dim afClose() As Single
            Dim afMedianSpan() As Single
            Dim afMedianOpen() As Single
            Dim fFullScale As Single
            Dim oMedianSpan As VTBase70.CCalculationsBase
            Dim oMedianOpen As VTBase70.CCalculationsBase
            Dim alParam() As Single

            ' afClose and both median arrays are indexed by record up to NumRec - 1, so each must
            ' hold at least NumRec entries.
            afClose = oDP.ArrClose

            ReDim afValues(oDP.NumRec - 1)

            fFullScale = GetFullScale(oDP.Periodicity, oDP.Compression)

            ReDim alParam(0)
            alParam(0) = VTYNUMPERIODS
            oMedianSpan = CType(oDP, VTBase70.COTDPBase).GetDPCalculation(enuDPCalculationType.enuDPCalculationTypeMedian, enuTerm.enuTermNone, alParam)
            ' Span values come from series 0 of the 15-period calculation, matching SingleData(0,
            ' ...) in Transform.
            afMedianSpan = oMedianSpan.ArraySingleData(0)

            ReDim alParam(0)
            alParam(0) = MEDIANNUMPERIODS
            oMedianOpen = CType(oDP, VTBase70.COTDPBase).GetDPCalculation(enuDPCalculationType.enuDPCalculationTypeMedian, enuTerm.enuTermNone, alParam)
            ' Level values come from series 1 of the 5-period calculation, matching SingleData(1,
            ' ...) in Transform.
            afMedianOpen = oMedianOpen.ArraySingleData(1)

            For i = 0 To oDP.NumRec - 1
                If afMedianSpan(i) = 0 Then
                    afValues(i) = 0
                ElseIf afClose(i) >= (afMedianOpen(i) + afMedianSpan(i)) Then
                    afValues(i) = 0.2 * (afClose(i) - afMedianOpen(i)) / afMedianSpan(i) + 0.8 * (afClose(i) - (afMedianOpen(i) + afMedianSpan(i))) / afMedianSpan(i)
                ElseIf afClose(i) <= (afMedianOpen(i) - afMedianSpan(i)) Then
                    afValues(i) = 0.2 * (afClose(i) - afMedianOpen(i)) / afMedianSpan(i) + 0.8 * (afClose(i) - (afMedianOpen(i) - afMedianSpan(i))) / afMedianSpan(i)
                Else
                    afValues(i) = 0.2F * (afClose(i) - afMedianOpen(i)) / afMedianSpan(i)
                End If

                afValues(i) = afValues(i) / fFullScale
            Next

            TransformAll = True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Reuses TransformAll and plots only when it returns True. The same series is passed as the
    ''' values and as both limit arrays, and VTYNUMPERIODS is given as the first record to draw.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As VTBase70.CNSDPBase, ByVal oIndicators As VTBase70.CIndicatorLibBase, ByVal oPlot As VTBase70.CSystemPlotExBase)
        Dim sNativeInfo As String = String.Empty
        Dim avPlot() As Single

        Try
            If TransformAll(oDP, oIndicators, avPlot) Then
                oPlot.PlotFullScaleAuto(avPlot, avPlot)
                oPlot.PlotFullIndicator(VTYNUMPERIODS, oDP.NumRec - 1, avPlot, System.Drawing.ColorTranslator.ToWin32(LineColor(0)), LineStyle(0), LineWidth(0), avPlot, avPlot)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
#End Region

#Region "Utility functions"
    ''' <summary>
    ''' Returns the divisor applied to the raw breakout value. Monthly, Weekly and every periodicity
    ''' other than Daily give 1. Daily gives 10 for compression 1, 5 for compression 5 and 3 for any
    ''' other compression.
    ''' </summary>
    Private Function GetFullScale(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Single
        Const WEEKLY_FULL_SCALE As Single = 1
        Const MONTHLY_FULL_SCALE As Single = 1
        Const OTHER_FULL_SCALE As Single = 1

        Const CMP_1_FULL_SCALE As Single = 10
        Const CMP_5_FULL_SCALE As Single = 5
        Const CMP_15_FULL_SCALE As Single = 3
        Const CMP_30_FULL_SCALE As Single = 3
        Const CMP_60_FULL_SCALE As Single = 3
        Const CMP_DEFAULT_FULL_SCALE As Single = 3

        Select Case nPeriodicity
            Case enuPeriodicity.enuPeriodMonthly
                GetFullScale = MONTHLY_FULL_SCALE

            Case enuPeriodicity.enuPeriodWeekly
                GetFullScale = WEEKLY_FULL_SCALE

            Case enuPeriodicity.enuPeriodDaily
                Select Case nCompression
                    Case 1
                        GetFullScale = CMP_1_FULL_SCALE
                    Case 5
                        GetFullScale = CMP_5_FULL_SCALE
                    Case 15
                        GetFullScale = CMP_15_FULL_SCALE
                    Case 30
                        GetFullScale = CMP_30_FULL_SCALE
                    Case 60
                        GetFullScale = CMP_60_FULL_SCALE
                    Case Else
                        GetFullScale = CMP_DEFAULT_FULL_SCALE
                End Select

            Case Else
                GetFullScale = OTHER_FULL_SCALE
        End Select
    End Function
#End Region
End Class
