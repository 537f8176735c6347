Imports VTBase70
Imports VTVotingEngine70
Imports Xunit

Public Class CalculationTests

    ' Eight daily bars: open, high, low, close. Bar 5 opens above the close before it and bar 7
    ' lies wholly above it, so their true ranges reach back to the previous close.
    Private Shared ReadOnly mafBars(,) As Single = {
        {10, 10.5, 9.5, 10}, {10.5, 11.5, 10, 11}, {11, 12.5, 11, 12}, {12, 12, 10.5, 11},
        {11, 13.5, 11, 13}, {13.5, 14.5, 13.5, 14}, {14, 14, 11.5, 12}, {12.5, 15.5, 12.5, 15}}

    Private Shared Function TestDP() As CDP
        Dim oDP As New CDP
        oDP.Initialize("TEST", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, 0.01, enuPeriodicity.enuPeriodDaily, 1, Nothing, Nothing, Nothing, Nothing)
        For j As Integer = 0 To mafBars.GetLength(0) - 1
            AddBar(oDP, j)
        Next j
        Return oDP
    End Function

    Private Shared Sub AddBar(ByVal oDP As CDP, ByVal j As Integer)
        oDP.AddBar(#1/2/2023#.AddDays(j), j, mafBars(j, 0), mafBars(j, 1), mafBars(j, 2), mafBars(j, 3), 1000, 0, False)
    End Sub

    Private Shared Sub AssertValues(ByVal afExpected() As Single, ByVal afActual() As Single)
        Assert.Equal(afExpected.Length, afActual.Length)
        For j As Integer = 0 To afExpected.Length - 1
            Assert.Equal(afExpected(j), afActual(j), 4)
        Next j
    End Sub

    <Fact>
    Public Sub MovingAverageAveragesTheClosesOfItsPeriod()
        Dim oDP As CDP = TestDP()

        ' Closes 10 11 12 11 13 14 12 15 over 3 bars; the first two bars average what there is.
        Dim oAverage As CCalculationsBase = oDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypeSimpleMovAvg, enuTerm.enuTermNone, New Single() {3})
        AssertValues(New Single() {10, 10.5, 11, 34 / 3, 12, 38 / 3, 13, 41 / 3}, oAverage.ArraySingleData(0))

        ' Another period is another calculation, not the cached one.
        Dim oAverage4 As CCalculationsBase = oDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypeSimpleMovAvg, enuTerm.enuTermNone, New Single() {4})
        Assert.NotEqual(oAverage.UniqueID, oAverage4.UniqueID)
        Assert.Equal((11 + 13 + 14 + 12) / 4.0F, oAverage4.SingleData(0, 6), 4)
    End Sub

    <Fact>
    Public Sub VolatilityAveragesTheTrueRanges()
        Dim oDP As CDP = TestDP()

        ' True ranges 1 1.5 1.5 1.5 2.5 1.5 2.5 3.5: bar 5 from the close before it (13) to its
        ' high, bar 7 from the close before it (12) to its high.
        Dim oVolatility As CCalculationsBase = oDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypeVolatility, enuTerm.enuTermShort, New Single() {3})
        AssertValues(New Single() {1, 1.5, 1.5, 1.5, 2.5, 1.5, 2.5, 3.5}, oVolatility.ArraySingleData(1))
        AssertValues(New Single() {1, 1.25, 4 / 3, 1.5, 5.5 / 3, 5.5 / 3, 6.5 / 3, 2.5}, oVolatility.ArraySingleData(0))

        ' A new bar is added to the arrays by the update from its record; a bar falling from 15
        ' to 13 has a true range of 15 - 13 = 2 and the average (2.5 + 3.5 + 2) / 3.
        oDP.AddBar(#1/10/2023#, 8, 14, 14.5, 13, 13.5, 1000, 0, False)
        oVolatility.Calculate(oDP, 8)
        Assert.Equal(9, oVolatility.ArrayNumRec(0))
        Assert.Equal(2.0F, oVolatility.SingleData(1, 8), 4)
        Assert.Equal(8 / 3.0F, oVolatility.SingleData(0, 8), 4)
        Assert.Equal(2.5F, oVolatility.SingleData(0, 7), 4)
    End Sub

End Class
