Option Strict Off
Option Explicit On

''' <summary>
''' The equity of one unit bought at the first close and held: at each record, the close less the
''' first close, times the price factor of the DP's profit data (1 where it has none).
''' </summary>
<ComClass(CCalc_EquityCurveClassId, CCalc_EquityCurveInterfaceId)> _
Public Class CCalc_EquityCurve
    Inherits CCalcBase

    Public Sub New()
        MyBase.New("Equity Curve", New Single() {}, "Equity")
    End Sub

    Public Overrides Sub Calculate(ByVal oDP As IOTDP, ByVal lStartRec As Integer)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim afClose() As Single = oDP.ArrClose
            Dim lNumRec As Integer = oDP.NumRec
            Dim dFactor As Double = 1

            If Not oDP.ProfitData Is Nothing Then
                If oDP.ProfitData.PriceFactor > 0 Then dFactor = oDP.ProfitData.PriceFactor
            End If
            For lRec As Integer = PrepareSingleArrays(1, lNumRec, lStartRec) To lNumRec - 1
                maafData(0)(lRec) = CSng((afClose(lRec) - afClose(0)) * dFactor)
            Next lRec

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

End Class
