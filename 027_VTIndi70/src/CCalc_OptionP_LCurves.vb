Option Strict Off
Option Explicit On

''' <summary>
''' The profit and loss curves of an option position (OptionCurveSettings): for each day from the
''' start date to the end date (the first expiration of its options where none is set), the price
''' of the underlying at which the position, commissions in and out taken off, is worth the value
''' of the curve. The curves are the break-even (the value at entry) and, where they are drawn,
''' the fixed profit and the fixed loss. Arrays 0 to NumArrays - 1 hold the prices of each curve,
''' the NumArrays arrays after them the daily TBOs of those prices; a price is 0 on a day where no
''' price gives the value. The options are priced with the volatility and interest of the last
''' record of the (daily) DP; without them, or without an option, there are no curves.
''' </summary>
<ComClass(CCalc_OptionPLCurvesClassId, CCalc_OptionPLCurvesInterfaceId)> _
Public Class CCalc_OptionP_LCurves
    Inherits CCalcBase

    Private mtSettings As TypeOptionCurvesInfo
    Private mafValues() As Single = New Single() {}
    Private mabHighlight() As Boolean = New Boolean() {}

    Public Sub New()
        MyBase.New("Option Profile/Loss Curves", New Single() {})
    End Sub

    Public Property OptionCurveSettings() As TypeOptionCurvesInfo
        Get
            Return mtSettings
        End Get
        Set(ByVal value As TypeOptionCurvesInfo)
            mtSettings = value
        End Set
    End Property

    ''' <summary>
    ''' The position value of each curve.
    ''' </summary>
    Public ReadOnly Property OptionCurvesValues() As Single()
        Get
            Return mafValues.Clone
        End Get
    End Property

    ''' <summary>
    ''' True for the curve to stand out, the break-even.
    ''' </summary>
    Public ReadOnly Property BooleanValue(ByVal nIndex As Integer) As Boolean
        Get
            Return mabHighlight(nIndex)
        End Get
    End Property

    Public Overrides Sub Calculate(ByVal oDP As IOTDP, ByVal lStartRec As Integer)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim aoPositions() As CPositionInfo = mtSettings.aoPositions
            Dim lRec As Integer = oDP.NumRec - 1
            Dim colNames As New List(Of String)
            Dim colValues As New List(Of Single)
            Dim dEnd As Date = mtSettings.dEndDate
            Dim afIV(), afRate() As Single

            masArrayName = New String() {}
            maafData = New Single()() {}
            mafValues = New Single() {}
            mabHighlight = New Boolean() {}
            If aoPositions Is Nothing OrElse lRec < 0 Then Exit Sub

            ReDim afIV(aoPositions.Length - 1)
            ReDim afRate(aoPositions.Length - 1)
            For i As Integer = 0 To aoPositions.Length - 1
                If aoPositions(i).SymbolType = enuSymbolType.enuSymbolTypeOption Then
                    afIV(i) = aoPositions(i).IV(lRec)
                    afRate(i) = aoPositions(i).Interest(lRec)
                    If afIV(i) <= 0 OrElse aoPositions(i).Contract Is Nothing Then Exit Sub
                    If dEnd = Date.MinValue OrElse aoPositions(i).Contract.ExpirationDate < dEnd Then dEnd = aoPositions(i).Contract.ExpirationDate
                End If
            Next i
            If dEnd = Date.MinValue Then Exit Sub

            colNames.Add("Break-even")
            colValues.Add(mtSettings.fPositionValueAtEntry)
            If mtSettings.bDrawFixedProfit Then
                colNames.Add("Profit")
                colValues.Add(mtSettings.fPositionValueAtEntry + mtSettings.fFixedProfit)
            End If
            If mtSettings.bDrawFixedLoss Then
                colNames.Add("Loss")
                colValues.Add(mtSettings.fPositionValueAtEntry - mtSettings.fFixedLoss)
            End If

            Dim nCurves As Integer = colValues.Count
            Dim nDays As Integer = Math.Max(0, CInt(dEnd.Date.Subtract(mtSettings.dStartDate.Date).TotalDays) + 1)
            Dim fCommissions As Single = 2 * VTUtility70.CTradeStats.CalcOptionCommissions(aoPositions, mtSettings.fCommissionPerContract)
            Dim fStart As Single = If(mtSettings.fStockPrice > 0, mtSettings.fStockPrice, oDP.Close(lRec))

            ReDim maafData(2 * nCurves - 1)
            For n As Integer = 0 To nCurves - 1
                Dim fPrice As Single = fStart
                ReDim maafData(n)(nDays - 1)
                ReDim maafData(n + nCurves)(nDays - 1)
                For nDay As Integer = 0 To nDays - 1
                    Dim dDate As Date = mtSettings.dStartDate.Date.AddDays(nDay)
                    ' Each day starts from the price found the day before, so a curve keeps to
                    ' one side of the position where the value is reached on both.
                    fPrice = FindPrice(aoPositions, afIV, afRate, dDate, colValues(n) + fCommissions, If(fPrice > 0, fPrice, fStart), fStart / 100)
                    maafData(n)(nDay) = fPrice
                    maafData(n + nCurves)(nDay) = oDP.ConvertDateToTBO(dDate, enuPeriodicity.enuPeriodDaily, 1)
                Next nDay
            Next n

            masArrayName = colNames.ToArray
            mafValues = colValues.ToArray
            ReDim mabHighlight(nCurves - 1)
            mabHighlight(0) = True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The value of the position on dDate with the underlying at fPrice.
    ''' </summary>
    Private Shared Function PositionValue(ByVal aoPositions() As CPositionInfo, ByVal afIV() As Single, ByVal afRate() As Single, ByVal dDate As Date, ByVal fPrice As Single) As Double
        Dim dValue As Double
        Dim fOptionPrice As Single
        For i As Integer = 0 To aoPositions.Length - 1
            If aoPositions(i).SymbolType = enuSymbolType.enuSymbolTypeOption Then
                With aoPositions(i).Contract
                    VTUtility70.modOptionsUtils.CalculateOptionValue(.Call, fPrice, .StrikePrice, afRate(i), afIV(i), dDate, .ExpirationDate, fOptionPrice)
                End With
                dValue = dValue + aoPositions(i).Quantity * fOptionPrice
            Else
                dValue = dValue + aoPositions(i).Quantity * fPrice
            End If
        Next i
        Return dValue
    End Function

    ''' <summary>
    ''' The price nearest fFrom at which the position is worth dValue: steps of fStep outwards
    ''' from fFrom, up to 100 each way, find the first step across the value, and halving that
    ''' step 30 times the price. 0 when no step crosses the value.
    ''' </summary>
    Private Shared Function FindPrice(ByVal aoPositions() As CPositionInfo, ByVal afIV() As Single, ByVal afRate() As Single, ByVal dDate As Date, ByVal dValue As Double, ByVal fFrom As Single, ByVal fStep As Single) As Single
        Dim dLow, dHigh, dMiddle As Double
        Dim bFound As Boolean

        For k As Integer = 0 To 99
            For Each nSide As Integer In New Integer() {1, -1}
                dLow = fFrom + nSide * k * fStep
                dHigh = dLow + nSide * fStep
                If Math.Min(dLow, dHigh) > 0 AndAlso Math.Sign(PositionValue(aoPositions, afIV, afRate, dDate, dLow) - dValue) <> Math.Sign(PositionValue(aoPositions, afIV, afRate, dDate, dHigh) - dValue) Then
                    bFound = True
                    Exit For
                End If
            Next nSide
            If bFound Then Exit For
        Next k
        If Not bFound Then Return 0

        For j As Integer = 1 To 30
            dMiddle = (dLow + dHigh) / 2
            If Math.Sign(PositionValue(aoPositions, afIV, afRate, dDate, dMiddle) - dValue) = Math.Sign(PositionValue(aoPositions, afIV, afRate, dDate, dLow) - dValue) Then
                dLow = dMiddle
            Else
                dHigh = dMiddle
            End If
        Next j
        Return CSng((dLow + dHigh) / 2)
    End Function

End Class
