Option Strict Off
Option Explicit On

''' <summary>
''' The volatility of the DP: array 0 is the average true range, the simple average of the true
''' ranges over ParameterValue(0) records (14 by default; the DP's ATR reads it), array 1 the true
''' range of each record.
''' </summary>
<ComClass(CCalc_DPVolatilityClassId, CCalc_DPVolatilityInterfaceId)> _
Public Class CCalc_DPVolatility
    Inherits CCalcBase

    Public Sub New()
        MyBase.New("Volatility", New Single() {14}, "Average True Range", "True Range")
        mnUpdateOrder = 0
    End Sub

    Public Overrides Sub Calculate(ByVal oDP As IOTDP, ByVal lStartRec As Integer)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim afHigh() As Single = oDP.ArrHigh
            Dim afLow() As Single = oDP.ArrLow
            Dim afClose() As Single = oDP.ArrClose
            Dim lNumRec As Integer = oDP.NumRec
            Dim nPeriods As Integer = CInt(mafParamValue(0))
            Dim lFirst As Integer = PrepareSingleArrays(2, lNumRec, lStartRec)

            ' The true ranges first, as each average reads those before it.
            For lRec As Integer = lFirst To lNumRec - 1
                maafData(1)(lRec) = TrueRange(afHigh, afLow, afClose, lRec)
            Next lRec
            For lRec As Integer = lFirst To lNumRec - 1
                maafData(0)(lRec) = WindowAverage(maafData(1), nPeriods, lRec)
            Next lRec

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

End Class
