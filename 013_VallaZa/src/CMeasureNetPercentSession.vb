' Computes, for each bar, the percent change of its close against a daily close taken a set number
' of sessions back, divided by a full-scale factor. Transform works out one record and can also
' give a ghost value from BARS_BACK records earlier; TransformAll fills a whole array in one pass;
' Plot hands that array to the plot tool. Both transform paths read the session offset held in
' mnNumBars, which is set through Parameter index 0. Exceptions accepted by FilterNativeException
' are logged through modOTError.LogError, and the member then returns its default value.
Imports VTBase70

<ComClass("3D5740D8-BCE4-4824-AD3C-8D889D313FA8", "55C2DE5D-EFDF-470C-BAA7-4560CF204E00")>
Public Class CMeasureNetPercentSession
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
                DisplayName = TL("Net Percent (Session)")
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sKey)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKey, False)
                Exit Property
            End Try

        End Get
    End Property

    Public Overrides Property Parameter(ByVal nParameter As Short) As Single
        Get
            'Return parameter for the specified index
            Dim sKey As String = String.Empty

            Try
                ' Only index 0 is recognised; any other index leaves the getter's default of 0.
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
                ' CInt rounds to the nearest integer, with halves going to the even number, so 2.5
                ' stores 2 and 3.5 stores 4.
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
                ' Both thresholds are fixed at 0, whatever the offset or data.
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

    Public Overrides Function Transform(ByVal oDP As VTBase70.CNSDPBase, ByVal oIndicators As VTBase70.CIndicatorLibBase, ByVal lRec As Integer, ByVal bCalculateMaxValue As Boolean, ByVal dLastTick As Date, ByRef fValue As Single, ByRef fGhostValue As Single) As Boolean
        'Transform the data array ArrInput into the array ArrOutput.  The 
        '  measurement must first be set by calling SetParameter
        Dim sKey As String = String.Empty

        Dim nFullScale As Single
        Dim fClose As Single, fClosehalf As Single, fTemp As Single
        Dim lDayRec As Integer
        Dim oDayDP As VTBase70.CNSDPBase

        Try
            fValue = 0

            ' The record index must be at least 2 before any lookup is tried.
            If lRec <= 1 Then
                Transform = False
            Else
                ' Daily bars are fetched at compression 1, so the reference close is a session
                ' close even when oDP is intraday.
                oDayDP = oDP.GetDP(VTBase70.enuDPConfirmation.enuDPConfirmationTimeFrame, VTBase70.enuPeriodicity.enuPeriodDaily, 1)
                If oDayDP Is Nothing OrElse oDayDP.NumRec < 2 Then Transform = False : Exit Function

                lDayRec = oDayDP.FindRecordByDate(oDP.Date(lRec))
                ' The daily index must be above 1 and at least mnNumBars, so that subtracting the
                ' offset still gives a valid index. For example, day index 5 with offset 1
                ' compares against the daily close at index 4.
                If lDayRec <= 1 OrElse lDayRec - mnNumBars < 0 Then Transform = False : Exit Function

                fClose = oDP.Close(lRec)
                ' fClose comes from the caller's own bars, while the reference close comes from
                ' the daily series.
                fClosehalf = oDayDP.Close(lDayRec - mnNumBars)

                If fClosehalf = 0 Or fClose = 0 Then
                    Transform = False
                Else
                    nFullScale = GetFullScale(oDP.Periodicity, oDP.Compression)
                    ' Example: fClose 102, fClosehalf 100 and full scale 10 give 100 * 2 / 100 /
                    ' 10 = 0.2.
                    fValue = 100 * (fClose - fClosehalf) / fClosehalf / nFullScale

                    If bCalculateMaxValue Then
                        ' The nested call passes False, so it never goes deeper than one level.
                        ' Its fValue is fGhostValue, which it sets to 0 first, so a failed earlier
                        ' lookup leaves the ghost at 0. fTemp only takes the nested ghost, which
                        ' is thrown away.
                        Call Transform(oDP, oIndicators, lRec - BARS_BACK, False, dLastTick, fGhostValue, fTemp)
                        ' A ghost whose sign is opposite to the current value is cleared. For
                        ' example, 0.2 with a ghost of -0.1 gives a ghost of 0, while a zero on
                        ' either side keeps the ghost as it is.
                        If (fValue > 0 And fGhostValue < 0) Or (fValue < 0 And fGhostValue > 0) Then
                            fGhostValue = 0 ' Check for sign change
                        End If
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

    Public Overrides Function TransformAll(ByVal oDP As VTBase70.CNSDPBase, ByVal oIndicators As VTBase70.CIndicatorLibBase, ByRef afValues() As Single) As Boolean
        'Transform the data array ArrInput into the array ArrOutput.  The 
        '  indicator must first be set by calling SetParameter
        Dim sKey As String = String.Empty

        Dim i As Integer, nFullScale As Single, lDayRec As Integer
        Dim ArrClose() As Single, adClose() As Single, adDate() As Date
        Dim oDayDP As VTBase70.CNSDPBase

        Try
            ' An empty series gives False before afValues is resized.
            If oDP.NumRec <= 0 Then TransformAll = False : Exit Function

            ReDim afValues(oDP.NumRec - 1)

            oDayDP = oDP.GetDP(VTBase70.enuDPConfirmation.enuDPConfirmationTimeFrame, VTBase70.enuPeriodicity.enuPeriodDaily, 1)
            ' When no daily data is available, afValues is already sized but left all zeros, and
            ' the result is False.
            If oDayDP Is Nothing OrElse oDayDP.NumRec < 2 Then TransformAll = False : Exit Function

            nFullScale = GetFullScale(oDP.Periodicity, oDP.Compression)

            adDate = oDP.ArrDate()
            adClose = oDP.ArrClose()
            ArrClose = oDayDP.ArrClose()
            For i = 0 To oDP.NumRec - 1
                ' The offset is subtracted straight from the found daily index. Unlike Transform,
                ' there is no check that the index is above 1, so day index 1 with offset 1 still
                ' gets a value here.
                lDayRec = oDayDP.FindRecordByDate(adDate(i)) - mnNumBars
                ' AndAlso stops a negative index from ever reaching ArrClose. Skipped records, and
                ' those with a zero reference close, stay 0.
                If lDayRec >= 0 AndAlso ArrClose(lDayRec) <> 0 Then
                    afValues(i) = 100 * (adClose(i) - ArrClose(lDayRec)) / ArrClose(lDayRec) / nFullScale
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
                ' Plotting starts at record 0, because TransformAll may fill every record. The
                ' same array is passed as the values and as both extra arrays.
                Call oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afValues, System.Drawing.ColorTranslator.ToWin32(LineColor(0)), LineStyle(0), LineWidth(0), afValues, afValues)
                Call oPlot.PlotFullScaleAuto(afValues, afValues)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sKey)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKey, False)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' The full scale is 10 for every periodicity and compression, so nCompression has no effect
    ''' here.
    ''' </summary>
    Private Function GetFullScale(ByVal nPeriodicity As VTBase70.enuPeriodicity, ByVal nCompression As Short) As Single
        'Returns the full scale for the specific periodicity and ccompression
        GetFullScale = 10
    End Function
End Class
