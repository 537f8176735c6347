' Computes and plots the "Trend (M)" measurement by handing a fixed slow/fast pair (26 and 12) and
' a full-scale value to CMeasureTrendLT's shared CalculateTrend, CalculateTransformAll and Plot
' routines. Transform, TransformAll and Plot each look up the full scale with GetFullScale from
' the data provider's periodicity and compression first, so all three use the same scale for a
' given chart. Every member wraps its work in the same Try block, whose Catch runs only when
' FilterNativeException accepts the exception and which then logs the error along with the
' collected native stack text. Option Strict Off lets Double literals such as 0.2 be assigned to
' Single results without an explicit conversion.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports VTBase70
''' <summary>
''' The two ComClass GUIDs give the COM class and its interface fixed identities, so COM clients
''' keep binding to this class across rebuilds.
''' </summary>
<ComClass("4E8637E1-1919-4A7B-9943-CD29A0E3A63F", "C0CC6563-4E55-4A47-84BD-292BC3DCDEBA")> Public Class CMeasureTrendMT
    Inherits CMeasurementBase

    Public Overrides ReadOnly Property DisplayName() As String
        Get
            Dim sStackInfo As String = String.Empty
            ' The Catch filter runs FilterNativeException while the exception is still in flight,
            ' so Marshal.GetExceptionPointers can read its native context; if the filter returns
            ' False, the exception goes on to the caller without being logged here.
            Try
                DisplayName = TL("Trend (M)")
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStackInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, False)
            End Try
        End Get
    End Property

    Public Overrides Property Parameter(ByVal nParameter As Short) As Single
        Get
            Dim sStackInfo As String = String.Empty
            ' The Try block is empty and nothing is assigned, so the getter returns the Single
            ' default of 0 for every nParameter, and the setter discards the value.
            Try
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStackInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, False)
            End Try
        End Get
        Set(ByVal Value As Single)

        End Set
    End Property

    Public Overrides ReadOnly Property PositiveThreshold() As Single
        Get
            Dim sStackInfo As String = String.Empty
            Try
                ' Both thresholds are fixed at 0 for this measurement.
                PositiveThreshold = 0
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStackInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property NegativeThreshold() As Single
        Get
            Dim sStackInfo As String = String.Empty
            Try
                NegativeThreshold = 0
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStackInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' SLOW and FAST go to CMeasureTrendLT as its first two arguments; the ST variant passes 15 and
    ''' 8 instead.
    ''' </summary>
    Const SLOW As Integer = 26
    Const FAST As Integer = 12

    Public Overrides Function Transform(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lRec As Integer, ByVal bCalculateMaxValue As Boolean, ByVal dLastTick As Date, ByRef fValue As Single, ByRef fGhostValue As Single) As Boolean
        'Transforms the data into the measure. Returns True if successful, False otherwise.
        Dim sStackInfo As String = String.Empty
        Try
            Dim fFullScale As Single

            'get the full scale
            fFullScale = GetFullScale(oDP.Periodicity, oDP.Compression)

            ' The call's result becomes the return value; if a filtered exception is caught,
            ' Transform is never assigned and returns False.
            Transform = CMeasureTrendLT.CalculateTrend(SLOW, FAST, BARS_BACK, fFullScale, oDP, oIndicators, lRec, bCalculateMaxValue, dLastTick, fValue, fGhostValue)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, False)
        End Try
    End Function

    Public Overrides Function TransformAll(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afValues() As Single) As Boolean
        'Transforms the data into the measure. Returns True if successful, False otherwise.
        Dim sStackInfo As String = String.Empty
        Try
            Dim fFullScale As Single

            'get the full scale
            fFullScale = GetFullScale(oDP.Periodicity, oDP.Compression)

            ' afValues is passed ByRef so CMeasureTrendLT can resize or fill the caller's array
            ' directly.
            TransformAll = CMeasureTrendLT.CalculateTransformAll(SLOW, FAST, BARS_BACK, fFullScale, oDP, oIndicators, afValues)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, False)
        End Try
    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase)
        'Plots the measurement over the graph area
        'oPlot    - VtGraph
        '
        Dim sStackInfo As String = String.Empty
        Try
            Dim fFullScale As Single

            'get the full scale
            fFullScale = GetFullScale(oDP.Periodicity, oDP.Compression)

            ' LineColor(0) is converted with ColorTranslator.ToWin32 to the integer color form
            ' that the plot routine receives, together with the first line style and width.
            CMeasureTrendLT.Plot(SLOW, FAST, fFullScale, ColorTranslator.ToWin32(LineColor(0)), LineStyle(0), LineWidth(0), oDP, oIndicators, oPlot)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, False)
        End Try
    End Sub

    Private Function GetFullScale(ByVal nPeriodicity As VTBase70.enuPeriodicity, ByVal nCompression As Short) As Single
        'Return the full scale for a given periodicity

        'get the full scale for a given periodicity
        Select Case nPeriodicity

            ' Tick and daily charts share the 0.2 scale with every periodicity not listed below.
            Case enuPeriodicity.enuPeriodTicks
                GetFullScale = 0.2

            Case enuPeriodicity.enuPeriodDaily
                GetFullScale = 0.2

            ' Minute charts take their scale from the bar compression; for example, 30-minute bars
            ' give 0.04 and 60-minute bars give 0.06.
            Case enuPeriodicity.enuPeriodMinutes
                Select Case nCompression
                    Case 1
                        GetFullScale = 0.01
                    Case 5
                        GetFullScale = 0.03
                    Case 15
                        GetFullScale = 0.03
                    Case 30
                        GetFullScale = 0.04
                    Case 60
                        GetFullScale = 0.06
                    ' Compressions without their own case, such as 10 or 240 minutes, fall back to
                    ' 0.04, the same as 30-minute bars.
                    Case Else
                        GetFullScale = 0.04
                End Select
            Case Else
                GetFullScale = 0.2
        End Select
    End Function
End Class
