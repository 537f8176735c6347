Imports VTBase70
Imports VTIndi70
Imports VTLanguage70
Imports VTVotingEngine70
Imports Xunit

Public Class LanguageTests

    ' Six daily bars: open, high, low, close. Closes 10 11 12 11 13 14; bar 3 falls, bar 4 gaps
    ' up from the close before it.
    Private Shared ReadOnly mafBars(,) As Single = {
        {10, 10.5, 9.5, 10}, {10.5, 11.5, 10, 11}, {11, 12.5, 11, 12},
        {12, 12, 10.5, 11}, {11, 13.5, 11, 13}, {13.5, 14.5, 13.5, 14}}

    Private Shared Function TestDP() As CDP
        Dim oDP As New CDP
        oDP.Initialize("TEST", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, 0.01, enuPeriodicity.enuPeriodDaily, 1, Nothing, Nothing, Nothing, Nothing)
        For j As Integer = 0 To mafBars.GetLength(0) - 1
            oDP.AddBar(#1/2/2023#.AddDays(j), j, mafBars(j, 0), mafBars(j, 1), mafBars(j, 2), mafBars(j, 3), 1000, 0, False)
        Next j
        Return oDP
    End Function

    ''' <summary>
    ''' The DP's arrays may run past its bars; the bars' values are compared.
    ''' </summary>
    Private Shared Sub AssertValues(ByVal afExpected() As Single, ByVal afActual() As Single)
        Assert.True(afActual.Length >= afExpected.Length)
        For j As Integer = 0 To afExpected.Length - 1
            Assert.Equal(afExpected(j), afActual(j), 3)
        Next j
    End Sub

    Private Shared Function PlugInData(ByVal sProgID As String, ByVal fPeriod As Single) As Single()
        Dim oIndicator As CIndicatorBase = gdelCreatePlottable(sProgID)
        Dim afLong() As Single = Nothing
        Dim afShort() As Single = Nothing
        Dim bSeperateArrays As Boolean = True

        oIndicator.NumParameters = 1
        oIndicator.ParameterValue(0) = fPeriod
        Assert.True(oIndicator.GetEntryFilterData(TestDP(), New CIndicatorLib, afLong, afShort, bSeperateArrays))
        Assert.Same(afLong, afShort)
        Assert.False(bSeperateArrays)
        Return afLong
    End Function

    <Fact>
    Public Sub IndicatorPlugInsMadeByTheirProgIDsGiveTheirData()
        ' %R over 3 bars, -100 * (highest high - close) / (highest high - lowest low): bar 3 is
        ' (12.5 - 11) / (12.5 - 10), bar 5 (14.5 - 14) / (14.5 - 10.5).
        AssertValues(New Single() {-50, -25, -50 / 3, -60, -50 / 3, -12.5}, PlugInData("VTIndi70.CWILLR", 3))

        ' Zero lag over 3 bars: the average of 2 * close - the close before (10 12 13 10 15 15),
        ' the mean of the first three, then halfway to each new value.
        AssertValues(New Single() {10, 11, 35 / 3, 65 / 6, 155 / 12, 335 / 24}, PlugInData("VTIndi70.CZeroLagExpMovAvg", 3))
    End Sub

    <Fact>
    Public Sub ScriptFunctionsComputeOnTheSymbolData()
        _modIndicators._Initialize(New CIndicatorLib)
        _modIndicators.SymbolData = TestDP()

        AssertValues(New Single() {10, 10.5, 11, 34 / 3, 12, 38 / 3}, _modIndicators.MovingAverageSimple(3))
        ' Gains 1 1 0 2 1 and losses 0 0 1 0 0, Wilder-averaged over 3: 29/27 against 4/27 at bar 5.
        AssertValues(New Single() {0, 100, 100, 200 / 3, 250 / 3, 2900 / 33}, _modIndicators.RelativeStrengthIndex(3))
        ' The 2-bar less the 3-bar exponential average: 67/6 - 11 at bar 3, 727/54 - 13 at bar 5.
        AssertValues(New Single() {0, 0, 0.5, 1 / 6, 7 / 18, 25 / 54}, _modIndicators.MovingAverageConvergenceDivergence(2, 3))
        ' ATR: true ranges 1 1.5 1.5 1.5 2.5 1.5, Wilder-averaged over 3.
        AssertValues(New Single() {1, 1.25, 4 / 3, 25 / 18, 95 / 54, 271 / 162}, _modIndicators.WildersVolatility(3))
    End Sub

    <Fact>
    Public Sub APlugInThatCannotBeMadeGivesTheFailureResult()
        _modIndicators.SymbolData = TestDP()

        ' Not loaded, so not in the list: one zero a bar.
        Assert.Equal(New Single(5) {}, _modIndicators.VWMACD(12, 26))

        ' Listed, but its assembly is not there: the error is logged and there is no data.
        CLanguageLib.mcolIndicators.Add("VTVolumeSystemsTwo70.CVolWeightedMACD", "Volume Weighted MACD")
        Try
            modOTError.ResetError()
            Assert.Null(_modIndicators.VWMACD(12, 26))
            Assert.True(modOTError.ErrorOccurred())
        Finally
            CLanguageLib.mcolIndicators.Remove("Volume Weighted MACD")
        End Try
    End Sub

End Class
