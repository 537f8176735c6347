' Computes a velocity measure: the percentage change of the close over MOM_BARS bars, divided by a
' full-scale factor that GetFullScale picks from the periodicity and compression. Transform
' evaluates one record. On the final record of a Daily series, it replaces the reference close
' with a value from CalculateTimeRatio that also depends on the last tick time. TransformAll and
' Plot compute the whole series with the plain formula. Each member catches exceptions through
' FilterNativeException, logs the native details and returns its default result. Both thresholds
' are zero and no parameters are exposed.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VB = Microsoft.VisualBasic

<VB.ComClass("3367A813-5E43-418C-9D3F-0648321A8F87", "23AD9FDF-314F-4794-9498-96268C51AC98")> _
Public Class CMeasureVelocity
    Inherits VTBase70.CMeasurementBase

    ''' <summary>
    ''' Look-back distance in bars. Transform requires lRec above it, and TransformAll and Plot
    ''' start their loops at it so that index i - MOM_BARS never drops below zero.
    ''' </summary>
    Private Const MOM_BARS As Integer = 3

#Region "INSMeasure Implementation"
    Public Overrides ReadOnly Property DisplayName() As String
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                DisplayName = TL("Velocity")
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
                Exit Property
            End Try
        End Get
    End Property
    ''' <summary>
    ''' No parameters are exposed: the empty Try leaves the getter's result at 0, and the setter
    ''' discards the value.
    ''' </summary>
    Public Overloads Overrides Property Parameter(ByVal nParameter As Short) As Single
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
    ''' Computes the velocity of record lRec into fValue and returns True on success. When
    ''' bCalculateMaxValue is set, fGhostValue receives the velocity of record lRec - BARS_BACK
    ''' through one recursive call with the flag cleared, so recursion stops after one level.
    ''' </summary>
    Public Overrides Function Transform(ByVal oDP As VTBase70.CNSDPBase, ByVal oIndicators As VTBase70.CIndicatorLibBase, ByVal lRec As Integer, ByVal bCalculateMaxValue As Boolean, ByVal dLastTick As Date, ByRef fValue As Single, ByRef fGhostValue As Single) As Boolean
        Dim fFullScale As Single
        Dim fClose As Single
        Dim fOldClose As Single
        Dim oTradePriod As VTBase70.INSTradePeriodPC
        Dim fPrevGhostValue As Single
        Dim sNativeInfo As String = String.Empty

        Try
            ' Cleared first so that every early exit, and any caught exception, leaves 0 in
            ' fValue.
            fValue = 0

            If lRec <= MOM_BARS Then
                Transform = False
                Exit Function
            End If
            ' A zero reference close would divide by zero in the percentage formula, so the record
            ' is rejected.
            If oDP.Close(lRec - MOM_BARS) = 0 Then
                Transform = False
                Exit Function
            End If

            fFullScale = GetFullScale(oDP.Periodicity, oDP.Compression)

            fClose = oDP.Close(lRec)

            ' Only the last record of a Daily series takes the CalculateTimeRatio path, which is
            ' passed the current bar's date, the last tick time and the two closes around the
            ' reference bar; every other record uses the plain close MOM_BARS back.
            If lRec < oDP.NumRec - 1 Or oDP.Periodicity <> enuPeriodicity.enuPeriodDaily Then
                fOldClose = oDP.Close(lRec - MOM_BARS)
            Else
                ' The interpolation reads the close at lRec - 1 - MOM_BARS, so that index must not
                ' be negative.
                If lRec - MOM_BARS < 1 Then
                    Transform = False
                    Exit Function
                End If

                oTradePriod = oDP.TradePeriod(oDP.Periodicity, oDP.Compression)
                ' Receives the trade period, the bar date, the last tick time and the closes at
                ' lRec - 4 and lRec - 3; its result stands in for the plain reference close.
                fOldClose = VTUtility70.CUtility.CalculateTimeRatio(oTradePriod, oDP.Date(lRec), dLastTick, oDP.Close(lRec - 1 - MOM_BARS), oDP.Close(lRec - MOM_BARS))
            End If

            ' Example: close 105 and reference close 100 on Daily compression 1 (full scale 2)
            ' give 100 * 5 / 100 / 2 = 2.5.
            fValue = 100 * (fClose - fOldClose) / fOldClose / fFullScale

            If bCalculateMaxValue Then
                ' fPrevGhostValue only absorbs the inner call's ghost output, which that call sets
                ' to 0 because it receives False for the flag.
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
    ''' Fills afValues with one velocity per record, using the plain reference close for every
    ''' record, including the last one. Returns False without resizing afValues when there are
    ''' MOM_BARS or fewer records.
    ''' </summary>
    Public Overrides Function TransformAll(ByVal oDP As VTBase70.CNSDPBase, ByVal oIndicators As VTBase70.CIndicatorLibBase, ByRef afValues() As Single) As Boolean
        Dim i As Integer
        Dim fFullScale As Single
        Dim sNativeInfo As String = String.Empty

        Try
            If oDP.NumRec <= MOM_BARS Then
                TransformAll = False
                Exit Function
            End If

            fFullScale = GetFullScale(oDP.Periodicity, oDP.Compression)

            ' ReDim zero-fills the array, so the first MOM_BARS entries and any record whose
            ' reference close is 0 stay at 0.
            ReDim afValues(oDP.NumRec - 1)

            For i = MOM_BARS To oDP.NumRec - 1
                If oDP.Close(i - MOM_BARS) <> 0 Then
                    afValues(i) = 100 * (oDP.Close(i) - oDP.Close(i - MOM_BARS)) / oDP.Close(i - MOM_BARS) / fFullScale
                End If
            Next

            TransformAll = True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Builds the velocity series with the same formula as TransformAll. It passes the series as
    ''' the plotted values and also as both the lower and upper limit arrays to PlotFullScaleAuto
    ''' and PlotFullIndicator. The first record handed to the plot is MOM_BARS, which skips the
    ''' leading zero entries.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As VTBase70.CNSDPBase, ByVal oIndicators As VTBase70.CIndicatorLibBase, ByVal oPlot As VTBase70.CSystemPlotExBase)
        Dim sNativeInfo As String = String.Empty

        Try
            Dim avIndicator() As Single
            Dim avLowerLimit() As Single
            Dim avUpperLimit() As Single
            Dim i As Integer

            Dim fFullScale As Single

            fFullScale = GetFullScale(oDP.Periodicity, oDP.Compression)

            ReDim avIndicator(oDP.NumRec - 1)
            ReDim avLowerLimit(oDP.NumRec - 1)
            ReDim avUpperLimit(oDP.NumRec - 1)

            For i = MOM_BARS To oDP.NumRec - 1

                If oDP.Close(i - MOM_BARS) <> 0 Then
                    avIndicator(i) = 100 * (oDP.Close(i) - oDP.Close(i - MOM_BARS)) / oDP.Close(i - MOM_BARS) / fFullScale
                End If

                avLowerLimit(i) = avIndicator(i)
                avUpperLimit(i) = avIndicator(i)
            Next

            oPlot.PlotFullScaleAuto(avLowerLimit, avUpperLimit)
            ' LineColor(0) is converted to a Win32 color value before it reaches the plot object.
            oPlot.PlotFullIndicator(MOM_BARS, oDP.NumRec - 1, avIndicator, System.Drawing.ColorTranslator.ToWin32(LineColor(0)), LineStyle(0), LineWidth(0), avLowerLimit, avUpperLimit)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
#End Region

#Region "Utility functions"
    ''' <summary>
    ''' Returns the divisor that normalises the percentage change. Monthly and Weekly give 10. Daily
    ''' gives 2 for compression 1, 3 for compression 5 and 10 for any other compression. Every other
    ''' periodicity also gives 10.
    ''' </summary>
    Private Function GetFullScale(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Single
        Const WEEKLY_FULL_SCALE As Single = 10
        Const MONTHLY_FULL_SCALE As Single = 10

        Const CMP_1_FULL_SCALE As Single = 2
        Const CMP_5_FULL_SCALE As Single = 3
        Const CMP_15_FULL_SCALE As Single = 10
        Const CMP_30_FULL_SCALE As Single = 10
        Const CMP_60_FULL_SCALE As Single = 10
        Const CMP_DEFAULT_FULL_SCALE As Single = 10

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
                GetFullScale = CMP_DEFAULT_FULL_SCALE
        End Select
    End Function
#End Region
End Class
