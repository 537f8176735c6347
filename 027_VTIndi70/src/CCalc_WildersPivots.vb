Option Strict Off
Option Explicit On

''' <summary>
''' Wilder's pivot points, each record's from the record before it (the first record has none):
''' the pivot X = (high + low + close) / 3, the buy point 2X - high, the sell point 2X - low, the
''' high breakout point 2X - 2 low + high and the low breakout point 2X - 2 high + low.
''' </summary>
<ComClass(CCalc_WildersPivotsClassId, CCalc_WildersPivotsInterfaceId)> _
Public Class CCalc_WildersPivots
    Inherits CCalcBase

    Public Sub New()
        MyBase.New("Wilder's Pivots", New Single() {}, "Pivot", "Buy Point", "Sell Point", "High Breakout Point", "Low Breakout Point")
    End Sub

    Public Overrides Sub Calculate(ByVal oDP As IOTDP, ByVal lStartRec As Integer)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim afHigh() As Single = oDP.ArrHigh
            Dim afLow() As Single = oDP.ArrLow
            Dim afClose() As Single = oDP.ArrClose
            Dim lNumRec As Integer = oDP.NumRec
            Dim fH, fL, fX As Single

            For lRec As Integer = Math.Max(1, PrepareSingleArrays(5, lNumRec, lStartRec)) To lNumRec - 1
                fH = afHigh(lRec - 1)
                fL = afLow(lRec - 1)
                fX = (fH + fL + afClose(lRec - 1)) / 3
                maafData(0)(lRec) = fX
                maafData(1)(lRec) = 2 * fX - fH
                maafData(2)(lRec) = 2 * fX - fL
                maafData(3)(lRec) = 2 * fX - 2 * fL + fH
                maafData(4)(lRec) = 2 * fX - 2 * fH + fL
            Next lRec

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

End Class
