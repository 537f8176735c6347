Imports VTBase70

''' <summary>
''' Net percent change of the close over a number of bars, its only parameter. CMeasureTrend
''' inherits it and hands it the bar count.
''' </summary>
<ComClass(CMeasureNetPercentClassId, CMeasureNetPercentInterfaceId)>
Public Class CMeasureNetPercent
    Inherits VTBase70.CMeasurementBase
    'Variables to store parameter values
    Dim mnNumBars As Integer

    Public Overrides ReadOnly Property DisplayName() As String
        Get
            Dim sKey As String = String.Empty

            Try
                DisplayName = TL("Net Percent")
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sKey)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKey, False)
                Exit Property
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Index 0 is the bar count. Any other index reads as 0, and setting it is ignored.
    ''' </summary>
    Public Overrides Property Parameter(ByVal nParameter As Short) As Single
        Get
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
                mnNumBars = CInt(fValue)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Percent change of the close at lRec against the close mnNumBars bars earlier; the ghost is
    ''' the same change BARS_BACK bars earlier. False, with fValue 0, when that earlier bar does not
    ''' exist or its close is 0.
    ''' </summary>
    Public Overrides Function Transform(ByVal oDP As VTBase70.CNSDPBase, ByVal oIndicators As VTBase70.CIndicatorLibBase, ByVal lRec As Integer, ByVal bCalculateMaxValue As Boolean, ByVal dLastTick As Date, ByRef fValue As Single, ByRef fGhostValue As Single) As Boolean
        Dim sKey As String = String.Empty

        Dim fOldClose As Single, fTemp As Single

        Try
            fValue = 0

            If lRec - mnNumBars < 0 Then
                Transform = False
                Exit Function
            End If

            fOldClose = oDP.Close(lRec - mnNumBars)
            If fOldClose = 0 Then
                Transform = False
                Exit Function
            End If

            ' Example: a close of 105 against 100 gives 5.
            fValue = 100 * (oDP.Close(lRec) - fOldClose) / fOldClose

            If bCalculateMaxValue Then
                Call Transform(oDP, oIndicators, lRec - BARS_BACK, False, dLastTick, fGhostValue, fTemp)
            Else
                fGhostValue = 0
            End If

            Transform = True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sKey)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKey, False)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' The same change for every bar; the first mnNumBars bars, and bars whose earlier close is 0,
    ''' stay 0.
    ''' </summary>
    Public Overrides Function TransformAll(ByVal oDP As VTBase70.CNSDPBase, ByVal oIndicators As VTBase70.CIndicatorLibBase, ByRef afValues() As Single) As Boolean
        Dim sKey As String = String.Empty

        Dim i As Integer
        Dim ArrClose() As Single

        Try
            ReDim afValues(oDP.NumRec - 1)

            ArrClose = oDP.ArrClose()

            For i = mnNumBars To oDP.NumRec - 1
                If ArrClose(i - mnNumBars) <> 0 Then
                    afValues(i) = 100 * (ArrClose(i) - ArrClose(i - mnNumBars)) / ArrClose(i - mnNumBars)
                End If
            Next i

            TransformAll = True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sKey)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKey, False)
            Exit Function
        End Try
    End Function

    Public Overrides Sub Plot(ByVal oDP As VTBase70.CNSDPBase, ByVal oIndicators As VTBase70.CIndicatorLibBase, ByVal oPlot As VTBase70.CSystemPlotExBase)
        Dim sKey As String = String.Empty

        Dim afValues() As Single

        Try
            If TransformAll(oDP, oIndicators, afValues) Then
                Call oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afValues, System.Drawing.ColorTranslator.ToWin32(LineColor(0)), LineStyle(0), LineWidth(0), afValues, afValues)
                Call oPlot.PlotFullScaleAuto(afValues, afValues)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sKey)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKey, False)
            Exit Sub
        End Try
    End Sub
End Class
