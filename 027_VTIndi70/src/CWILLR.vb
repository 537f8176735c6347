' Wraps one indicator from the indicator library for charting and entry filtering. Plot and
' GetEntryFilterData both compute it through indWillR from the data provider's high, low and close
' arrays, using the first parameter value as the period. ValidParameters enforces the lower bound
' on that period. Any exception that passes FilterNativeException is logged, and the method then
' returns with whatever it has set so far.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility
Imports VTBase70
Imports VTUtility70

Public NotInheritable Class CWILLR
    Inherits CIndicatorBase

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

        Dim sNativeInfo As String = String.Empty
        Dim afIndicator() As Single
        Try
            Dim afHorzScaleVals(1) As Single
            Dim asHorzScaleLabels(1) As String
            With oDP
                ' Plotting happens only when indWillR returns True, so a failed calculation draws
                ' nothing. The call covers the bars from 0 to NumRec and fills afIndicator.
                If oIndicators.indWillR(0, .NumRec, .ArrHigh, .ArrLow, .ArrClose, mafParamValue(0), afIndicator) Then
                    ' Plots from bar 0 to the last index, NumRec - 1, using the first entry of
                    ' each line color, style and width array. The same indicator array is also
                    ' passed as both trailing array arguments.
                    Call oPlot.PlotFullIndicator(0, .NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0),
                        manLineWidth(0), afIndicator, afIndicator)
                    ' Each array declared with (1) holds two elements. The count of 2 given to
                    ' PlotFullScaleCustom therefore matches: slot 0 is -20 and slot 1 is -80, and
                    ' each label sits in the same slot as its value.
                    afHorzScaleVals(1) = -80
                    afHorzScaleVals(0) = -20
                    asHorzScaleLabels(1) = "-80"
                    asHorzScaleLabels(0) = "-20"
                    Call oPlot.PlotFullScaleCustom(2, afHorzScaleVals, asHorzScaleLabels, afIndicator, afIndicator, False,
                        oPlot.Palette(enuPCDPalette.enuPalSysplot1))
                End If
            End With

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' This clause catches only when FilterNativeException returns True. That call fills
            ' sNativeInfo, which is appended after the managed stack trace.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Dim sNativeInfo As String = String.Empty
        Try
            ' A period of 1 is rejected and a period of 2 passes. On rejection, GoTo skips the
            ' assignment below, so the function returns its default of False with the message set.
            If mafParamValue(0) < 2 Then
                sErrorDescription = "Periods cannot be less than two (2)."
                GoTo ExitProc
            End If
            ValidParameters = True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

ExitProc:
        Exit Function

    End Function

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Dim sNativeInfo As String = String.Empty
        Try
            With oDP
                ' The library call's success flag becomes the result directly, and afLongIndicator
                ' receives the values.
                GetEntryFilterData = oIndicators.indWillR(0, .NumRec, .ArrHigh, .ArrLow, .ArrClose, mafParamValue(0),
                    afLongIndicator)
                If GetEntryFilterData Then
                    ' Array assignment copies the reference, so the long and short filters share
                    ' one array. bSeperateArrays is then cleared whether or not the calculation
                    ' succeeded.
                    afShortIndicator = afLongIndicator
                End If
                bSeperateArrays = False
            End With

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

End Class
