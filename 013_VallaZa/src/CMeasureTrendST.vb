' Computes and plots the "Trend (S)" measurement using the shorter slow/fast pair of 15 and 8,
' passing it to the same CMeasureTrendLT routines that the M variant uses. Before each call,
' Transform, TransformAll and Plot derive a full-scale value from the chart's periodicity and
' compression through GetFullScale. The only differences from the M variant are this pair of
' constants, the display name and a flatter minute table. Errors follow the shared pattern: only
' exceptions that FilterNativeException accepts are caught and logged, with the native stack text
' appended.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports VTBase70
''' <summary>
''' The ComClass GUIDs differ from those of the M class, so COM registers the two as separate
''' classes.
''' </summary>
<ComClass("CEC99F43-9284-43DF-849B-A5CFCC9D06EA", "EBEE6E48-AF1F-4D6C-9235-1DFCB8D82CA7")> Public Class CMeasureTrendST
    Inherits CMeasurementBase

    Public Overrides ReadOnly Property DisplayName() As String
        Get
            Dim sStackInfo As String = String.Empty
            ' TL receives the literal "Trend (S)"; if a filtered exception is caught here, the
            ' getter returns Nothing because DisplayName was never assigned.
            Try
                DisplayName = TL("Trend (S)")
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStackInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, False)
            End Try
        End Get
    End Property

    Public Overrides Property Parameter(ByVal nParameter As Short) As Single
        Get
            Dim sStackInfo As String = String.Empty
            ' Nothing is assigned inside this Try, so every parameter index reads as 0, and values
            ' written through the setter are ignored.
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
    ''' The fast period of 8 and the slow period of 15 are what separate this measurement from the M
    ''' variant, which uses 12 and 26.
    ''' </summary>
    Const SLOW As Integer = 15
    Const FAST As Integer = 8

    Public Overrides Function Transform(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lRec As Integer, ByVal bCalculateMaxValue As Boolean, ByVal dLastTick As Date, ByRef fValue As Single, ByRef fGhostValue As Single) As Boolean
        'Transforms the data into the measure. Returns True if successful, False otherwise.
        Dim sStackInfo As String = String.Empty
        ' fFullScale is computed again on each call rather than stored, so a change in the
        ' provider's periodicity or compression takes effect on the next call.
        Try
            Dim fFullScale As Single

            'get the full scale
            fFullScale = GetFullScale(oDP.Periodicity, oDP.Compression)

            ' The shared routine receives fValue and fGhostValue ByRef and fills them; the Boolean
            ' it returns is passed straight back to the caller.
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

            ' If a filtered exception is caught, TransformAll returns False, and afValues holds
            ' whatever CMeasureTrendLT had written before the failure.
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

            ' Only the first line's color, style and width are used, matching the single trend
            ' line this measurement draws.
            CMeasureTrendLT.Plot(SLOW, FAST, fFullScale, ColorTranslator.ToWin32(LineColor(0)), LineStyle(0), LineWidth(0), oDP, oIndicators, oPlot)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, False)
        End Try
    End Sub

    Private Function GetFullScale(ByVal nPeriodicity As VTBase70.enuPeriodicity, ByVal nCompression As Short) As Single
        'Return the full scale for a given periodicity

        'get the full scale for a given periodicity
        Select Case nPeriodicity

            ' Ticks, daily bars and any periodicity without its own case all use 0.2.
            Case enuPeriodicity.enuPeriodTicks
                GetFullScale = 0.2

            Case enuPeriodicity.enuPeriodDaily
                GetFullScale = 0.2

            ' Within minute charts only 1-minute bars differ, with 0.02; every other compression,
            ' listed or not, gets 0.03, so 5, 60 and 240 minutes all give 0.03.
            Case enuPeriodicity.enuPeriodMinutes
                Select Case nCompression
                    Case 1
                        GetFullScale = 0.02
                    Case 5
                        GetFullScale = 0.03
                    Case 15
                        GetFullScale = 0.03
                    Case 30
                        GetFullScale = 0.03
                    Case 60
                        GetFullScale = 0.03
                    Case Else
                        GetFullScale = 0.03
                End Select
            ' Periodicities such as weekly fall through to this 0.2 default.
            Case Else
                GetFullScale = 0.2
        End Select
    End Function
End Class
