' Builds the shared indicator series for the pattern systems: true range, ATR as a simple moving
' average of true range over nATRPeriods, and typical price, all computed through the indicator
' library over the record window.
Imports VTBase70

Public Class CInitPat
	Friend Shared Function bInitIndicators(ByRef afHigh() As Single, _
										   ByRef afLow() As Single, _
										   ByRef afClose() As Single, _
										   ByRef afTR() As Single, _
										   ByRef afATR() As Single, _
										   ByRef afTypicalPrice() As Single, _
										   ByVal nStartRec As Integer, _
										   ByVal nNumRec As Integer, _
										   ByVal nStart As Integer, _
										   ByVal nATRPeriods As Integer, _
										   ByVal oIndicators As CIndicatorLibBase) As Boolean

		Dim nIndex As Integer
		' A failed indicator call marks the result False, but the remaining calls still run.
		bInitIndicators = True

		If Not oIndicators.indTrueRange(nStartRec, nNumRec, afHigh, afLow, afClose, afTR) Then
			bInitIndicators = False
		End If

		If Not oIndicators.indSimpleMovAvg(nStartRec, nNumRec, afTR, nATRPeriods, afATR) Then
			bInitIndicators = False
		End If

		If Not oIndicators.indTypicalPrice(nStartRec, nNumRec, afHigh, afLow, afClose, afTypicalPrice) Then
			bInitIndicators = False
		End If

		' Zeroes ATR from index 0 up to nStart - 1, the bars before a full ATR window.
		For nIndex = 0 To nStart - 1
			afATR(nIndex) = 0
		Next nIndex

		Return bInitIndicators

	End Function


End Class
