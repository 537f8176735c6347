Option Strict Off
Option Explicit On

''' <summary>
''' The net long positions of the commitments of traders, at each record: array 0 of the
''' commercials, 1 of the large speculators, 2 of the small traders. The DP's COT commodity data
''' (COTCmdtyData) names the commodity but holds no positions, so the arrays are empty.
''' </summary>
<ComClass(CCalc_DPCOTDataClassId, CCalc_DPCOTDataInterfaceId)> _
Public Class CCalc_DPCOTData
    Inherits CCalcBase

    Public Sub New()
        MyBase.New("COT Net Longs", New Single() {}, "Commercials", "Large Speculators", "Small Traders")
    End Sub

    Public Overrides Sub Calculate(ByVal oDP As IOTDP, ByVal lStartRec As Integer)
        For j As Integer = 0 To masArrayName.Length - 1
            maafData(j) = New Single() {}
        Next j
    End Sub

End Class
