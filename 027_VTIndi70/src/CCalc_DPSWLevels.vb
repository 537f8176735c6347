Option Strict Off
Option Explicit On

''' <summary>
''' Support and resistance from the swing points of the term (a swing high is above the highs of
''' 2, 5 or 10 records on each side for a short, medium or long term; see TermSwingBars). Array 0
''' holds at each record the resistance, the high of the last swing high known by then, that is
''' nBars records after it; array 1 the support, the low of the last swing low. Both are 0 until
''' the first swing point is known.
''' </summary>
<ComClass(CCalc_DPSWLevelsClassId, CCalc_DPSWLevelsInterfaceId)> _
Public Class CCalc_DPSWLevels
    Inherits CCalcBase

    Public Sub New()
        MyBase.New("Swing Levels", New Single() {}, "Resistance", "Support")
    End Sub

    Public Overrides Sub Calculate(ByVal oDP As IOTDP, ByVal lStartRec As Integer)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim afHigh() As Single = oDP.ArrHigh
            Dim afLow() As Single = oDP.ArrLow
            Dim lNumRec As Integer = oDP.NumRec
            Dim nBars As Integer = TermSwingBars()

            ' Each record carries the levels of the record before it on, so a level reads only
            ' records up to its own.
            For lRec As Integer = PrepareSingleArrays(2, lNumRec, lStartRec) To lNumRec - 1
                If lRec > 0 Then
                    maafData(0)(lRec) = maafData(0)(lRec - 1)
                    maafData(1)(lRec) = maafData(1)(lRec - 1)
                Else
                    maafData(0)(lRec) = 0
                    maafData(1)(lRec) = 0
                End If
                If IsSwing(afHigh, True, lRec - nBars, nBars, lRec + 1) Then maafData(0)(lRec) = afHigh(lRec - nBars)
                If IsSwing(afLow, False, lRec - nBars, nBars, lRec + 1) Then maafData(1)(lRec) = afLow(lRec - nBars)
            Next lRec

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

End Class
