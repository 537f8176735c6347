Imports VTBase70
Imports VTUtility70
Imports Xunit

Public Class ProcessTests

    ''' <summary>
    ''' A symbol's data loads 20 daily bars from the store; a trade of the feed 1% off the last
    ''' close becomes the forming bar's close, one 50% off within minutes is a bad tick and left
    ''' out.
    ''' </summary>
    <Fact>
    Public Sub TradeTakesTheFormingBarAndABadTickIsLeftOut()
        ' fClose is the last stored close; afCloses(0) and afCloses(1) hold the forming bar's
        ' close after the first and the second trade.
        Dim fClose As Single
        Dim afCloses(1) As Single

        CoreTests.RunThroughCore(
            Sub(oCore)
                Dim oDP As New VTVotingEngine70.CDP
                oDP.Initialize("TICKS", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, 0.01, enuPeriodicity.enuPeriodDaily, 1, Nothing, Nothing, Nothing, Nothing)
                ' Builds 20 daily bars from data set 1. They are then saved under the RT profile
                ' mode so the data server can load them from the store.
                Call New VTCore70.CTesting().CreateDataSet(1, oDP, 20, enuPeriodicity.enuPeriodDaily, 1, False)
                goGlobals.goLoadSave.SaveData("TICKS", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, "TICKS", String.Empty, enuProfileMode.enuRT, enuPeriodicity.enuPeriodDaily, 1, False, oDP.NumRec, oDP.ArrDate, oDP.ArrOpen, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, oDP.ArrOpenInt, 0)

                Dim oRTData As VTProcess70.CRTData = VTProcess70.goDataServer.GetReference("TICKS", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, Nothing)
                ' The daily timeframe and its 20 bars are requested before LoadData, which loads
                ' what was requested.
                oRTData.AddPCToLoad(enuPeriodicity.enuPeriodDaily, 1, 20)
                oRTData.LoadData(String.Empty, 0)
                Dim oLoaded As IOTDP = oRTData.DP(enuPeriodicity.enuPeriodDaily, 1)
                fClose = oLoaded.Close(oLoaded.NumRec - 1)
                ' Checked inside the callback, while the core is still running.
                Assert.Equal(20, oLoaded.NumRec)

                For j As Integer = 0 To 1
                    ' Two fields go with two values. j = 0 trades 1% above the last close and j =
                    ' 1 trades 50% above it. Both are stamped Now, so the second comes within
                    ' minutes of the first.
                    oRTData.OnFieldChange(2, New enuField() {enuField.enuFieldLast, enuField.enuFieldTradeTime}, New Object() {fClose * If(j = 0, 1.01F, 1.5F), Now}, False)
                    afCloses(j) = oLoaded.Close(oLoaded.NumRec - 1)
                Next j
                ' The count is still 20, so the trades changed the last bar and added none.
                Assert.Equal(20, oLoaded.NumRec)
            End Sub)

        Assert.Equal(fClose * 1.01F, afCloses(0), 3)
        ' The 50% trade left the close the 1% trade had set.
        Assert.Equal(afCloses(0), afCloses(1))
    End Sub

    ''' <summary>
    ''' A quote whose high is above and low below this week's bar widens the weekly bar both ways.
    ''' </summary>
    <Fact>
    Public Sub QuoteWidensTheWeeklyBarBothWays()
        Dim afBefore(1), afAfter(1) As Single

        CoreTests.RunThroughCore(
            Sub(oCore)
                Dim oDP As New VTVotingEngine70.CDP
                oDP.Initialize("WTICKS", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, 0.01, enuPeriodicity.enuPeriodWeekly, 1, Nothing, Nothing, Nothing, Nothing)
                Call New VTCore70.CTesting().CreateDataSet(1, oDP, 20, enuPeriodicity.enuPeriodWeekly, 1, False)
                goGlobals.goLoadSave.SaveData("WTICKS", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, "WTICKS", String.Empty, enuProfileMode.enuRT, enuPeriodicity.enuPeriodWeekly, 1, False, oDP.NumRec, oDP.ArrDate, oDP.ArrOpen, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, oDP.ArrOpenInt, 0)

                Dim oRTData As VTProcess70.CRTData = VTProcess70.goDataServer.GetReference("WTICKS", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, Nothing)
                oRTData.AddPCToLoad(enuPeriodicity.enuPeriodWeekly, 1, 20)
                oRTData.LoadData(String.Empty, 0)
                Dim oWeekly As IOTDP = oRTData.DP(enuPeriodicity.enuPeriodWeekly, 1)
                ' n is the last bar, the current week's.
                Dim n As Integer = oWeekly.NumRec - 1
                afBefore = {oWeekly.High(n), oWeekly.Low(n)}
                ' The open and both closes repeat the bar's own values, so only the high, raised
                ' by 1, and the low, lowered by 1, can change the bar.
                oRTData.OnFieldChange(6, New enuField() {enuField.enuFieldOpen, enuField.enuFieldHigh, enuField.enuFieldLow, enuField.enuFieldClose, enuField.enuFieldLast, enuField.enuFieldTradeTime},
                                      New Object() {oWeekly.Open(n), afBefore(0) + 1, afBefore(1) - 1, oWeekly.Close(n), oWeekly.Close(n), Now}, False)
                afAfter = {oWeekly.High(n), oWeekly.Low(n)}
            End Sub)

        ' Compared to three decimals, since the bar's values are Singles.
        Assert.Equal(afBefore(0) + 1, afAfter(0), 3)
        Assert.Equal(afBefore(1) - 1, afAfter(1), 3)
    End Sub

End Class
