Option Strict Off
Option Explicit On

''' <summary>
''' Trend lines through the swing points of the term (see TermSwingBars): an upper line joins a
''' swing high to the next, lower, swing high, a lower line a swing low to the next, higher, one.
''' A line is known once its second swing point is (nBars records after it), and is in force from
''' then until the close crosses it (nBroken, with nStopValid -1) or the next line of its side
''' replaces it. Its value at record x is fSlope * x + fIntercept; nStart is its first swing point
''' and nStop its last record. Arrays 0 and 1 hold the value of the upper and the lower line in
''' force at each record, 0 where there is none.
''' </summary>
<ComClass(CCalc_DPTrendLinesClassId, CCalc_DPTrendLinesInterfaceId)> _
Public Class CCalc_DPTrendLines
    Inherits CCalcBase

    Public Sub New()
        MyBase.New("Trend Lines", New Single() {}, "Upper Trend Line", "Lower Trend Line")
    End Sub

    ''' <summary>
    ''' A swing point can move the lines before it, so every Calculate works out the whole series.
    ''' </summary>
    Public Overrides Sub Calculate(ByVal oDP As IOTDP, ByVal lStartRec As Integer)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim afClose() As Single = oDP.ArrClose
            Dim lNumRec As Integer = oDP.NumRec

            FindLines(True, oDP.ArrHigh, afClose, lNumRec, matUpperLines, maafData(0))
            FindLines(False, oDP.ArrLow, afClose, lNumRec, matLowerLines, maafData(1))

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Private Sub FindLines(ByVal bUpper As Boolean, ByVal afPrice() As Single, ByVal afClose() As Single, ByVal lNumRec As Integer, ByRef atLines() As tTrendLine, ByRef afLine() As Single)
        Dim nBars As Integer = TermSwingBars()
        Dim nSign As Integer = If(bUpper, 1, -1)
        Dim colLines As New List(Of tTrendLine)
        Dim lPrevSwing As Integer = -1
        Dim nActive As Integer = -1
        Dim tLine As tTrendLine
        Dim fValue As Single

        ReDim afLine(lNumRec - 1)
        For lRec As Integer = 0 To lNumRec - 1
            Dim lSwing As Integer = lRec - nBars
            If IsSwing(afPrice, bUpper, lSwing, nBars, lRec + 1) Then
                If lPrevSwing >= 0 AndAlso nSign * (afPrice(lSwing) - afPrice(lPrevSwing)) < 0 Then
                    If nActive >= 0 Then
                        tLine = colLines(nActive)
                        tLine.nStop = lRec - 1
                        tLine.nStopValid = -1
                        colLines(nActive) = tLine
                    End If
                    tLine = New tTrendLine
                    tLine.fSlope = (afPrice(lSwing) - afPrice(lPrevSwing)) / (lSwing - lPrevSwing)
                    tLine.fIntercept = afPrice(lPrevSwing) - tLine.fSlope * lPrevSwing
                    tLine.nStart = lPrevSwing
                    tLine.nBroken = -1
                    tLine.nStop = lNumRec - 1
                    colLines.Add(tLine)
                    nActive = colLines.Count - 1
                End If
                lPrevSwing = lSwing
            End If
            If nActive >= 0 Then
                tLine = colLines(nActive)
                fValue = tLine.fSlope * lRec + tLine.fIntercept
                afLine(lRec) = fValue
                ' An upper line breaks when the close goes above it, a lower one below.
                If nSign * (afClose(lRec) - fValue) > 0 Then
                    tLine.nBroken = lRec
                    tLine.nStop = lRec
                    tLine.nStopValid = -1
                    colLines(nActive) = tLine
                    nActive = -1
                End If
            End If
        Next lRec
        atLines = colLines.ToArray
    End Sub

End Class
