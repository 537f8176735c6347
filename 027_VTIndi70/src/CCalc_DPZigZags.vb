Option Strict Off
Option Explicit On

''' <summary>
''' The zigzag of the highs and lows: a peak is the highest high before the lows fall
''' ParameterValue(0) percent (5 by default) below it, a valley the lowest low before the highs
''' rise as much above it. Array 0 (Single) is the zigzag line, straight between the pivots and on
''' from the last one to the current extreme and the last close; it is 0 before the first pivot.
''' Array 1 (Integer) marks the peaks 1 and the valleys -1. As a pivot moves while the price
''' runs on, every Calculate works out the whole series.
''' </summary>
<ComClass(CCalc_DPZigZagsClassId, CCalc_DPZigZagsInterfaceId)> _
Public Class CCalc_DPZigZags
    Inherits CCalcBase

    Public Sub New()
        MyBase.New("ZigZag", New Single() {5}, "ZigZag", "Pivots")
    End Sub

    Public Overrides Sub Calculate(ByVal oDP As IOTDP, ByVal lStartRec As Integer)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim afHigh() As Single = oDP.ArrHigh
            Dim afLow() As Single = oDP.ArrLow
            Dim afClose() As Single = oDP.ArrClose
            Dim lNumRec As Integer = oDP.NumRec
            Dim fReversal As Single = If(mafParamValue(0) > 0, mafParamValue(0) / 100, 0.05F)
            Dim anPivot(lNumRec - 1) As Integer
            Dim afLine(lNumRec - 1) As Single
            Dim nDirection As Integer       '1 up (a peak is forming), -1 down, 0 not yet known
            Dim lHigh, lLow As Integer

            For lRec As Integer = 1 To lNumRec - 1
                Select Case nDirection
                    Case 0
                        If afHigh(lRec) > afHigh(lHigh) Then lHigh = lRec
                        If afLow(lRec) < afLow(lLow) Then lLow = lRec
                        If lLow < lHigh AndAlso afHigh(lHigh) >= afLow(lLow) * (1 + fReversal) Then
                            anPivot(lLow) = -1
                            nDirection = 1
                        ElseIf lHigh < lLow AndAlso afLow(lLow) <= afHigh(lHigh) * (1 - fReversal) Then
                            anPivot(lHigh) = 1
                            nDirection = -1
                        End If
                    Case 1
                        If afHigh(lRec) > afHigh(lHigh) Then
                            lHigh = lRec
                        ElseIf afLow(lRec) <= afHigh(lHigh) * (1 - fReversal) Then
                            anPivot(lHigh) = 1
                            nDirection = -1
                            lLow = lRec
                        End If
                    Case -1
                        If afLow(lRec) < afLow(lLow) Then
                            lLow = lRec
                        ElseIf afHigh(lRec) >= afLow(lLow) * (1 + fReversal) Then
                            anPivot(lLow) = -1
                            nDirection = 1
                            lHigh = lRec
                        End If
                End Select
            Next lRec

            ' The line joins the pivots, the extreme still forming and the last close.
            Dim colRec As New List(Of Integer)
            Dim colPrice As New List(Of Single)
            For lRec As Integer = 0 To lNumRec - 1
                If anPivot(lRec) <> 0 Then
                    colRec.Add(lRec)
                    colPrice.Add(If(anPivot(lRec) = 1, afHigh(lRec), afLow(lRec)))
                End If
            Next lRec
            If colRec.Count > 0 Then
                If nDirection = 1 AndAlso lHigh > colRec(colRec.Count - 1) Then
                    colRec.Add(lHigh)
                    colPrice.Add(afHigh(lHigh))
                ElseIf nDirection = -1 AndAlso lLow > colRec(colRec.Count - 1) Then
                    colRec.Add(lLow)
                    colPrice.Add(afLow(lLow))
                End If
                If lNumRec - 1 > colRec(colRec.Count - 1) Then
                    colRec.Add(lNumRec - 1)
                    colPrice.Add(afClose(lNumRec - 1))
                End If
                afLine(colRec(0)) = colPrice(0)
                For k As Integer = 1 To colRec.Count - 1
                    For lRec As Integer = colRec(k - 1) + 1 To colRec(k)
                        afLine(lRec) = colPrice(k - 1) + (colPrice(k) - colPrice(k - 1)) * (lRec - colRec(k - 1)) / (colRec(k) - colRec(k - 1))
                    Next lRec
                Next k
            End If

            maafData(0) = afLine
            maanData(1) = anPivot

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

End Class
