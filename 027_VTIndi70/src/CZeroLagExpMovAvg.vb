' Wraps a moving-average indicator that is computed only from closing prices. The first parameter
' value is its period. Plot draws the result through PlotPriceIndicator, and GetEntryFilterData
' returns the same values for both long and short filtering. ValidParameters requires a period of
' at least one. Exceptions accepted by FilterNativeException are logged rather than rethrown.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility
Imports VTBase70
Imports VTUtility70

Public NotInheritable Class CZeroLagExpMovAvg
    Inherits CIndicatorBase

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

        Dim sNativeInfo As String = String.Empty
        Dim afIndicator() As Single
        Try
            With oDP
                ' The line is drawn only if indZeroLagExponentialMovingAverage reports success,
                ' and only close prices are passed in.
                If oIndicators.indZeroLagExponentialMovingAverage(0, .NumRec, .arrClose, mafParamValue(0), afIndicator) Then
                    ' Draws bars 0 to NumRec - 1 in the first configured color, style and width,
                    ' without the extra array arguments that PlotFullIndicator takes.
                    Call oPlot.PlotPriceIndicator(0, .NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0),
                        manLineWidth(0))
                End If
            End With

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Dim sNativeInfo As String = String.Empty
        Try
            ' A period of 0 fails and a period of 1 passes. The jump leaves the result False.
            If mafParamValue(0) < 1 Then
                sErrorDescription = "Periods cannot be less than one (1)."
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
                ' The calculation's True or False result is returned as is.
                GetEntryFilterData =
                    oIndicators.indZeroLagExponentialMovingAverage(0, .NumRec, .arrClose, mafParamValue(0), afLongIndicator)

                If GetEntryFilterData Then
                    ' Both outputs point to the same array. The False flag tells the caller that
                    ' no separate short array exists.
                    afShortIndicator = afLongIndicator
                End If
                bSeperateArrays = False
            End With

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

End Class
