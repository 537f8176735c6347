Imports VTBase70

''' <summary>
''' The first GUID is the COM class ID and the second the interface ID. Changing either breaks
''' clients bound to them.
''' </summary>
<ComClass("BA6AF107-EF70-4BC7-A70D-2161EBF226A4", "9057BFE0-0A70-4752-9D0D-45F51BBF40F2")>
Public Class CMeasureNetPercentBar
    Inherits VTBase70.CMeasurementBase
    'Variables to store parameter values
    Dim mnNumBars As Integer

    'Provide Name and Shortname of the measurement indicator. For example:
    '   Moving Median, MMD
    '   Directional Movement Index, DMI
    'This shortname will be used only for callout displays (hints, info boxes, etc.)
    Public Overrides ReadOnly Property DisplayName() As String
        Get
            Dim sKey As String = String.Empty

            Try
                DisplayName = TL("Net Percent (Bar)")
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sKey)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKey, False)
                Exit Property
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Only index 0 is defined. Any other index reads as 0, and setting it is ignored.
    ''' </summary>
    Public Overrides Property Parameter(ByVal nParameter As Short) As Single
        Get
            'Return parameter for the specified index
            Dim sKey As String = String.Empty

            Try
                If 0 = nParameter Then
                    Parameter = mnNumBars
                    Exit Property
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sKey)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKey, False)
            End Try
        End Get

        Set(ByVal fValue As Single)
            If 0 = nParameter Then
                ' CInt rounds half to even, so 2.5 becomes 2 and 3.5 becomes 4.
                mnNumBars = CInt(fValue)
            Else
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property PositiveThreshold() As Single
        Get
            'Return threshold for 100% value change, i.e. 50%
            Dim sKey As String = String.Empty

            Try
                PositiveThreshold = 0
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sKey)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKey, False)
                Exit Property
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property NegativeThreshold() As Single
        Get
            'Return threshold for -100% value change, i.e. 50%
            Dim sKey As String = String.Empty

            Try
                NegativeThreshold = 0
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sKey)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKey, False)
                Exit Property
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Percent change of the close at lRec against the close mnNumBars bars earlier, divided by the
    ''' full scale for the periodicity. Returns False for the first two records or a zero close.
    ''' </summary>
    Public Overrides Function Transform(ByVal oDP As VTBase70.CNSDPBase, ByVal oIndicators As VTBase70.CIndicatorLibBase, ByVal lRec As Integer, ByVal bCalculateMaxValue As Boolean, ByVal dLastTick As Date, ByRef fValue As Single, ByRef fGhostValue As Single) As Boolean
        'Transform the data array ArrInput into the array ArrOutput.  The 
        '  measurement must first be set by calling SetParameter
        Dim sKey As String = String.Empty

        Dim nFullScale As Single, lHalfWay As Integer
        Dim fClose As Single, fClosehalf As Single, fTemp As Single
        Dim oTradePeriod As VTBase70.INSTradePeriodPC

        Try
            ' Zeroed before any check so every early False leaves 0. The nested ghost call depends
            ' on this: fGhostValue comes back 0 when the earlier bar fails.
            fValue = 0

            If lRec <= 1 Then
                Transform = False
            Else
                nFullScale = GetFullScale(oDP.Periodicity, oDP.Compression)

                fClose = oDP.Close(lRec)

                ' Only the last record of intraday data takes the time-ratio branch. Every other
                ' bar reads the earlier close directly. Or evaluates both sides, so both
                ' conditions are always read.
                If lRec < oDP.NumRec - 1 Or oDP.Periodicity <> VTBase70.enuPeriodicity.enuPeriodMinutes Then
                    If lRec - mnNumBars < 0 Then
                        Transform = False
                        Exit Function
                    End If
                    fClosehalf = oDP.Close(lRec - mnNumBars)
                Else
                    lHalfWay = lRec - mnNumBars
                    ' The time ratio also reads Close(lHalfWay - 1), so lHalfWay must be at least
                    ' 1.
                    If lHalfWay < 1 Then       'need at least one day before the current
                        Transform = False
                        Exit Function
                    End If

                    'begin with a day ago but will possibly act upon current day's data as well
                    '   in a partial day needs to be current rather than yesterday's value
                    oTradePeriod = oDP.TradePeriod(oDP.Periodicity, oDP.Compression)
                    fClosehalf = VTUtility70.CUtility.CalculateTimeRatio(oTradePeriod, oDP.Date(lRec), dLastTick, oDP.Close(lHalfWay - 1), oDP.Close(lHalfWay))
                End If

                ' Single division by zero gives infinity or NaN rather than an exception, so a
                ' zero base close has to be caught here.
                If fClosehalf = 0 Or fClose = 0 Then
                    Transform = False
                Else
                    ' Example on daily data: a close of 105 against 100 gives 100 * 5 / 100 / 10 =
                    ' 0.5. On 1-minute intraday the scale of 0.5 turns the same move into 10.
                    fValue = 100 * (fClose - fClosehalf) / fClosehalf / nFullScale

                    If bCalculateMaxValue Then
                        ' The ghost is this measure taken BARS_BACK bars earlier. Passing False
                        ' stops the recursion after one level, and the nested ghost lands in fTemp
                        ' and is dropped.
                        Call Transform(oDP, oIndicators, lRec - BARS_BACK, False, dLastTick, fGhostValue, fTemp)
                    Else
                        fGhostValue = 0
                    End If

                    Transform = True
                End If
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sKey)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKey, False)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Each bar is compared with the close exactly one bar before it.
    ''' </summary>
    Public Overrides Function TransformAll(ByVal oDP As VTBase70.CNSDPBase, ByVal oIndicators As VTBase70.CIndicatorLibBase, ByRef afValues() As Single) As Boolean
        'Transform the data array ArrInput into the array ArrOutput.  The 
        '  indicator must first be set by calling SetParameter
        Dim sKey As String = String.Empty

        Dim i As Integer
        Dim nFullScale As Single
        Dim ArrClose() As Single

        Try
            ' ReDim fills with 0, so index 0 and any bar following a zero close stay 0. NumRec of
            ' 0 gives an empty array and the loop does not run.
            ReDim afValues(oDP.NumRec - 1)

            ArrClose = oDP.ArrClose()
            nFullScale = GetFullScale(oDP.Periodicity, oDP.Compression)

            For i = 1 To oDP.NumRec - 1
                If ArrClose(i - 1) <> 0 Then
                    afValues(i) = 100 * (ArrClose(i) - ArrClose(i - 1)) / ArrClose(i - 1) / nFullScale
                End If
            Next i

            TransformAll = True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sKey)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKey, False)
            Exit Function
        End Try
    End Function

    Public Overrides Sub Plot(ByVal oDP As VTBase70.CNSDPBase, ByVal oIndicators As VTBase70.CIndicatorLibBase, ByVal oPlot As VTBase70.CSystemPlotExBase)
        'Call the Plot method of the plot tool passed in, with the data and
        '   required parameters as defined by this measurement
        'The measurement must first be set by calling SetParameter
        Dim sKey As String = String.Empty

        Dim afValues() As Single

        Try
            If TransformAll(oDP, oIndicators, afValues) Then
                ' Plotting starts at 1 because index 0 never receives a value.
                Call oPlot.PlotFullIndicator(1, oDP.NumRec - 1, afValues, System.Drawing.ColorTranslator.ToWin32(LineColor(0)), LineStyle(0), LineWidth(0), afValues, afValues)
                Call oPlot.PlotFullScaleAuto(afValues, afValues)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sKey)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKey, False)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Divisor for the percent change. It is 10 for daily, weekly and any other periodicity. For
    ''' intraday it is 0.5 at 1-minute compression and 2 at every other compression.
    ''' </summary>
    Private Function GetFullScale(ByVal nPeriodicity As VTBase70.enuPeriodicity, ByVal nCompression As Short) As Single
        'Returns the full scale for the specific periodicity and ccompression
        Select Case nPeriodicity
            Case enuPeriodicity.enuPeriodDaily
                GetFullScale = 10
            Case enuPeriodicity.enuPeriodWeekly
                GetFullScale = 10
            Case enuPeriodicity.enuPeriodMinutes
                Select Case nCompression
                    Case 1
                        GetFullScale = 0.5
                    Case 5
                        GetFullScale = 2
                    Case 15
                        GetFullScale = 2
                    Case 30
                        GetFullScale = 2
                    Case 60
                        GetFullScale = 2
                    Case Else
                        GetFullScale = 2
                End Select
            Case Else
                GetFullScale = 10
        End Select
    End Function
End Class
