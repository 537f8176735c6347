Option Strict Off
Option Explicit On

''' <summary>
''' Running medians over ParameterValue(0) records (15 by default): array 0 of the span (high less
''' low) of each record, array 1 of the opens. The first records, before a full period, take the
''' median of the records there are.
''' </summary>
<ComClass(CCalc_DPMedianClassId, CCalc_DPMedianInterfaceId)> _
Public Class CCalc_DPMedian
    Inherits CCalcBase

    Public Sub New()
        MyBase.New("Median", New Single() {15}, "Median Span", "Median Open")
    End Sub

    Public Overrides Sub Calculate(ByVal oDP As IOTDP, ByVal lStartRec As Integer)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim afHigh() As Single = oDP.ArrHigh
            Dim afLow() As Single = oDP.ArrLow
            Dim afOpen() As Single = oDP.ArrOpen
            Dim lNumRec As Integer = oDP.NumRec
            Dim nPeriods As Integer = CInt(mafParamValue(0))
            Dim afSpan(lNumRec - 1) As Single

            For lRec As Integer = 0 To lNumRec - 1
                afSpan(lRec) = afHigh(lRec) - afLow(lRec)
            Next lRec
            For lRec As Integer = PrepareSingleArrays(2, lNumRec, lStartRec) To lNumRec - 1
                maafData(0)(lRec) = WindowMedian(afSpan, nPeriods, lRec)
                maafData(1)(lRec) = WindowMedian(afOpen, nPeriods, lRec)
            Next lRec

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

End Class
