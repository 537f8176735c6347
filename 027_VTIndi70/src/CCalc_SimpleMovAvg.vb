Option Strict Off
Option Explicit On

''' <summary>
''' The simple moving average of the closes over ParameterValue(0) records (14 by default). The
''' first records, before a full period, average the closes there are.
''' </summary>
<ComClass(CCalc_SimpleMovAvgClassId, CCalc_SimpleMovAvgInterfaceId)> _
Public Class CCalc_SimpleMovAvg
    Inherits CCalcBase

    Public Sub New()
        MyBase.New("Simple Moving Average", New Single() {14}, "Simple Moving Average")
    End Sub

    Public Overrides Sub Calculate(ByVal oDP As IOTDP, ByVal lStartRec As Integer)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim afClose() As Single = oDP.ArrClose
            Dim lNumRec As Integer = oDP.NumRec
            Dim nPeriods As Integer = CInt(mafParamValue(0))

            For lRec As Integer = PrepareSingleArrays(1, lNumRec, lStartRec) To lNumRec - 1
                maafData(0)(lRec) = WindowAverage(afClose, nPeriods, lRec)
            Next lRec

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

End Class
