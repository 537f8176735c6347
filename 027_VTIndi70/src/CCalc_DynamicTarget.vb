Option Strict Off
Option Explicit On

''' <summary>
''' Profit targets that follow the volatility: array 0, for a long position, is the close plus
''' ParameterValue(1) (2 by default) times the average true range over ParameterValue(0) records
''' (14 by default); array 1, for a short position, the close less as much.
''' </summary>
<ComClass(CCalc_DynamicTargetClassId, CCalc_DynamicTargetInterfaceId)> _
Public Class CCalc_DynamicTarget
    Inherits CCalcBase

    Public Sub New()
        MyBase.New("Dynamic Target", New Single() {14, 2}, "Long Target", "Short Target")
    End Sub

    Public Overrides Sub Calculate(ByVal oDP As IOTDP, ByVal lStartRec As Integer)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim afHigh() As Single = oDP.ArrHigh
            Dim afLow() As Single = oDP.ArrLow
            Dim afClose() As Single = oDP.ArrClose
            Dim lNumRec As Integer = oDP.NumRec
            Dim nPeriods As Integer = CInt(mafParamValue(0))
            Dim afTrueRange(lNumRec - 1) As Single
            Dim fDistance As Single

            For lRec As Integer = 0 To lNumRec - 1
                afTrueRange(lRec) = TrueRange(afHigh, afLow, afClose, lRec)
            Next lRec
            For lRec As Integer = PrepareSingleArrays(2, lNumRec, lStartRec) To lNumRec - 1
                fDistance = mafParamValue(1) * WindowAverage(afTrueRange, nPeriods, lRec)
                maafData(0)(lRec) = afClose(lRec) + fDistance
                maafData(1)(lRec) = afClose(lRec) - fDistance
            Next lRec

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

End Class
