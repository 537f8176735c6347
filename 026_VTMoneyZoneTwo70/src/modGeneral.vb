' Computes money zone high and low levels by loading a fresh CMoneyZone from a caller's parameter
' array and asking it for entry-filter data from a start record. Results come back through the
' ByRef arrays, and the Boolean only signals success.
Option Strict On
Option Explicit On 

Imports VTBase70.TTCOMM70
Imports VTBase70.TTUTILS70

Friend Module modGeneral
    Friend goMouse As VTBase70.INSMouse


    Public Const VBTRACETXTFILE As String = "MoneyZone2.txt"


    Friend Function GetMZLevels(ByVal oDp As VTBase70.CNSDPBase, _
                                ByVal oIndicators As VTBase70.CIndicatorLibBase, _
                                ByVal bPlot As Boolean, _
                                ByVal oPlot As VTBase70.CSystemPlotBase, _
                                ByVal nEntryRec As Integer, _
                                ByVal afParams() As Single, _
                                ByRef afMZHigh() As Single, _
                                ByRef afMZLow() As Single) As Boolean
        Dim bResultFlag As Boolean
        Dim oPartialDPs As VTMoneyZoneTwo70.CMoneyZone

        oPartialDPs = New VTMoneyZoneTwo70.CMoneyZone
        If oPartialDPs Is Nothing Then Return False

        ' afParams needs at least seven values, since index 6 is read below.
        For nIdx = 0 To 3
            oPartialDPs.ParameterValue(nIdx) = afParams(nIdx)
        Next
        oPartialDPs.ParameterValue(oPartialDPs.NumParameters - 1) = 100
        ' This runs after the forced 100, so with only five parameters slot 4 ends as afParams(6).
        oPartialDPs.ParameterValue(4) = afParams(6)

        ' A False here ends the helper with False, and bResultFlag does not affect the return.
        If oPartialDPs.GetEntryFilterDataWithStartRec(oDp, nEntryRec, oIndicators, _
                                                      afMZHigh, _
                                                      afMZLow, _
                                                      bResultFlag) = False Then Return False

        oPartialDPs = Nothing

        Return True

    End Function

End Module
