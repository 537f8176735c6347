' Produces cancel-long and cancel-short signals from the upper and lower channel lines that
' oIndicators.indDonchianChannels builds from highs and lows. Parameter 0 is the channel period
' and parameter 1 is a divisor for the channel range. CreateSignals runs the shared RunSignals
' over a range the caller gives, while CreatePlot runs it over every record and then plots. Each
' public member logs any exception that passes FilterNativeException, adding the native trace that
' the filter writes into strTrace.
Option Explicit On
Imports VTBase70

''' -----------------------------------------------------------------------------
''' Project VTChannelSystem
''' Class    CSystemDCC
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' The system CSystemDCC inherits much of its functionality from CSystemBase
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class CSystemDCC
    Inherits CSystemBase

    ''' <summary>
    ''' Reports parameter 0, rounded by CInt to the nearest integer (halves go to the even one), as
    ''' the history needed; afMaxParm is not read.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Const strProcName As String = "WarmupPeriod"

        Dim strTrace As String = String.Empty

        Try

            'just map the parameter to the event parameter
            '
            Return CInt(ParameterValue(0))
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & _
                                                      "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & strTrace, False)
        End Try

    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, _
                                       ByVal lEndRec As Integer, _
                                       ByVal oDP As CNSDPBase, _
                                       ByVal oSignals As CSignalsBase, _
                                       ByVal oIndicators As CIndicatorLibBase)

        Const strProcName As String = "CreateSignals"

        Dim strTrace As String = String.Empty
        Try

            ' Passes no plot and bPlot False, so signals are only added, never drawn.
            RunSignals(lStartRec, lEndRec, CInt(ParameterValue(0)), ParameterValue(1), oDP, oSignals, oIndicators, Nothing, False, _
                       manLineColor, manLineStyle, manLineWidth)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & _
                                                      "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & strTrace, False)
        End Try

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, _
                                    ByVal oSignals As CSignalsBase, _
                                    ByVal oIndicators As CIndicatorLibBase, _
                                    ByVal oPlot As CSystemPlotBase)

        Const strProcName As String = "CreatePlot"

        Dim strTrace As String = String.Empty
        Try

            ' Covers records 0 to NumRec - 1; with NumRec 0 the end is -1, so RunSignals returns
            ' at once.
            RunSignals(0, oDP.NumRec - 1, CInt(ParameterValue(0)), ParameterValue(1), oDP, oSignals, oIndicators, oPlot, True, _
                       manLineColor, manLineStyle, manLineWidth)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & _
                                                      "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & strTrace, False)
        End Try

    End Sub

    Private Shared Sub RunSignals(ByVal nStartRec As Integer, _
                                  ByVal nEndRec As Integer, _
                                  ByVal nDonchPeriods As Integer, _
                                  ByVal fFactor As Single, _
                                  ByVal oDP As CNSDPBase, _
                                  ByVal oSignals As CSignalsBase,
                                  ByVal oIndicators As CIndicatorLibBase, _
                                  ByVal oPlot As IOTSystemPlot, _
                                  ByVal bPlot As Boolean, _
                                  ByVal anLineColor() As Integer, _
                                  ByVal anLineStyle() As enuLineStyle, _
                                  ByVal anLineWidth() As Short)

        ' An empty or reversed range would give indDonchianChannels a count of zero or less.
        If nEndRec < nStartRec Then Exit Sub

        Dim bDoneDonch As Boolean

        With oIndicators
            Dim fUpper() As Single
            Dim fLower() As Single

            Dim afClose() As Single
            Dim afCLow() As Single
            Dim afCHigh() As Single

            Dim lRec As Integer

            Dim fExt As Single
            Dim fEntryLong As Single
            Dim fTempRange As Single

            ' The count spans both ends, so records 10 to 19 give 10. fUpper and fLower are filled
            ' by this call and read below by absolute record number.
            bDoneDonch = .indDonchianChannels(nStartRec, nEndRec - nStartRec + 1, oDP.ArrHigh, oDP.ArrLow, nDonchPeriods, Nothing, fUpper, fLower)

            If bDoneDonch Then

                afClose = oDP.ArrClose

                afCLow = oDP.ArrLow
                afCHigh = oDP.ArrHigh

                ' Starts no lower than 1 because both tests read record lRec - 1.
                For lRec = Math.Max(nStartRec, 1) To nEndRec

                    fTempRange = fUpper(lRec) - fLower(lRec)

                    ' fExt lies 1/fFactor of the range above the lower line and fEntryLong the
                    ' same distance below the upper line, e.g. upper 110, lower 100, factor 4
                    ' gives range 10, fExt 102.5, fEntryLong 107.5.
                    fExt = fLower(lRec) + fTempRange / fFactor

                    fEntryLong = fUpper(lRec) - fTempRange / fFactor

                    ' Cancel long when the low was at or below the lower line on the previous
                    ' record, is above it now, and the close is above fExt. VB And does not
                    ' short-circuit, so every term is evaluated.
                    If afCLow(lRec - 1) <= fLower(lRec - 1) And afCLow(lRec) > fLower(lRec) And _
                   afClose(lRec) > fExt Then

                        oSignals.addSignal(enuSignals.enuSignalsCancelLong, lRec)

                    ElseIf afCHigh(lRec - 1) >= fUpper(lRec - 1) And afCHigh(lRec) < fUpper(lRec) And _
                        afClose(lRec) < fEntryLong Then
                        ' Mirror case: the high was at or above the upper line, is now below it,
                        ' and the close is under fEntryLong; ElseIf allows at most one signal per
                        ' record.
                        oSignals.addSignal(enuSignals.enuSignalsCancelShort, lRec)

                    End If

                Next lRec
            End If
        End With

        ' Plotting happens only on the CreatePlot path and only after the channel was computed.
        If bPlot And bDoneDonch Then

            oPlot.PlotFullSignals(oSignals, Nothing, Nothing)

        End If

    End Sub

End Class
