Imports System.IO
Imports System.Text.RegularExpressions
Imports VTBase70
Imports VTCore70
Imports VTUtility70
Imports Xunit

Public Class TestUITests

    ''' <summary>
    ''' Two random runs of the main window's Error Handling menu from the same seed click the same
    ''' commands in the same order, and each reports the commands that logged an error.
    ''' </summary>
    <Fact>
    Public Sub RandomUserInterfaceRunRepeatsItsCommandsFromTheSameSeed()
        ' Declared outside the lambda so that the window can be disposed after the core run ends.
        Dim frm As VisualTrader70.mdiMain = Nothing
        Dim sLog As String = CoreTests.RunThroughCore(
            Sub(oCore)
                ' The window is initialized with the core and made its main UI before the random
                ' run starts, since the run clicks that window's menu commands.
                frm = New VisualTrader70.mdiMain
                frm.Init(oCore)
                oCore.moMainUI = frm
                For nRun As Integer = 1 To 2
                    oCore.StartUIRandom(1234, "Error Handling")
                    ' Calls the timer handler directly until the window's testing flag turns off,
                    ' so the run needs no message loop; if the flag never clears, this loop does
                    ' not end.
                    Do While frm.tmrTestingEnabled
                        oCore.tmrTestingTimer()
                    Loop
                Next nRun
            End Sub)
        frm.Dispose()
        ' Collects the command name after each "step N," in log order, across both runs.
        Dim asSteps() As String = Regex.Matches(sLog, "User interface random: step \d+, (\w+)").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray()

        ' 40 steps means 20 per run; the first 20 must equal the last 20 in order.
        Assert.Equal(40, asSteps.Length)
        Assert.Equal(asSteps.Take(20), asSteps.Skip(20))
        ' Checks that more than one command was picked, so the runs do not match only because one
        ' command repeated.
        Assert.True(asSteps.Distinct.Count > 1)
        Assert.Equal(2, Regex.Matches(sLog, "User interface random: Seed 1234, 20 commands run, 20 raised errors: mnuTestErrorHandling").Count)
    End Sub

    ''' <summary>
    ''' The EOD update adds to the store the day's bar that the feed's ticks made, not before the
    ''' close but after it; a second tick of the EOD timer the same day adds nothing.
    ''' </summary>
    <Fact>
    Public Sub EODUpdateAddsTheDaysBarFromTheFeedOnce()
        Dim sFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".csv")
        ' Starts three days back and steps back over a weekend, for example from Sunday to
        ' Saturday to Friday, so the last bar falls on a weekday.
        Dim dLast As Date = Today.AddDays(-3)
        Dim asLines As New List(Of String)
        Dim anStored(3) As Integer

        Do While dLast.DayOfWeek = DayOfWeek.Saturday OrElse dLast.DayOfWeek = DayOfWeek.Sunday
            dLast = dLast.AddDays(-1)
        Loop
        ' Covers the 31 calendar days up to dLast, weekdays only. Each line holds open 10, high
        ' 11, low 9, close 10.5 and volume 1000, so asLines.Count is the number of bars imported.
        For j As Integer = 30 To 0 Step -1
            Dim dDate As Date = dLast.AddDays(-j)
            If dDate.DayOfWeek <> DayOfWeek.Saturday AndAlso dDate.DayOfWeek <> DayOfWeek.Sunday Then asLines.Add(dDate.ToString("yyyy-MM-dd") & ",10,11,9,10.5,1000,0")
        Next j
        File.WriteAllLines(sFile, asLines)
        Dim sLog As String = CoreTests.RunThroughCore(
            Sub(oCore)
                oCore.ImportDataFile(sFile, "EODTEST", "US", "NYSE")
                oCore.mnuFileNewClick("EOD")
                oCore.mnuToolsInitializeDatafeedClick()
                Dim oData As VTProcess70.CRTData = CType(modUtilityMain.goWorld, CWorld).SymbolData(0)
                Dim oDP As IOTDP = oData.DP(enuPeriodicity.enuPeriodDaily, 1)
                Dim dEnd As Date = Now.AddSeconds(15)
                ' Waits up to 15 seconds, pumping messages, until the feed's ticks have made a bar
                ' dated after dLast. On timeout it goes on, and the counts below fail.
                Do While oDP.Date(oDP.NumRec - 1) <= dLast AndAlso Now < dEnd
                    Windows.Forms.Application.DoEvents()
                    Threading.Thread.Sleep(50)
                Loop

                ' Before any EOD update, the store holds only the imported bars.
                anStored(0) = StoredBars()
                ' A minute before and a minute after the close of the bar's day, in the computer's time.
                Dim oTP As INSTradePeriodPC = oData.TP(enuPeriodicity.enuPeriodDaily, 1)
                ' The close of the newest bar's day, converted from its trade period's time zone
                ' to the computer's time.
                Dim dClose As Date = CType(modUtilityMain.goTradePeriodMgr, VTExchangeMgr70.CTradePeriodMgr).TimeZoneMgr.ConvertDate(oTP.MakeCloseDate(oDP.Date(oDP.NumRec - 1)), oTP.TimeZone, enuNSTimeZone.enuTZSystem, True)
                modUtilityMain.goGlobals.LabModeBegin = True
                ' Pass 1 is one minute before the close, and passes 2 and 3 are one minute after.
                ' The expected counts are unchanged, then plus one, then still plus one, since the
                ' same day's second update must add nothing.
                For j As Integer = 1 To 3
                    modUtilityMain.goGlobals.LabMarketDate = dClose.AddMinutes(If(j = 1, -1, 1))
                    oCore.tmrEODUpdateTimer()
                    anStored(j) = StoredBars()
                Next j
                ' Lab mode is turned off again before the feed is disconnected.
                modUtilityMain.goGlobals.LabModeBegin = False
                oCore.mnuToolsDisconnectClick()
            End Sub)

        Assert.Equal({asLines.Count, asLines.Count, asLines.Count + 1, asLines.Count + 1}, anStored)
        ' Exactly one log line may report the added bar across all three timer ticks.
        Assert.Single(Regex.Matches(sLog, "EOD update: 1 daily bars of 1 symbols added to the data store").Cast(Of Match))
    End Sub

    ''' <summary>
    ''' Returns the count LoadData gives for EODTEST's daily bars, which the test compares with the
    ''' number of lines imported. The loaded arrays themselves are not used.
    ''' </summary>
    Private Shared Function StoredBars() As Integer
        Dim adDate() As Date = Nothing
        Dim afOpen() As Single = Nothing, afHigh() As Single = Nothing, afLow() As Single = Nothing
        Dim afClose() As Single = Nothing, afVolume() As Single = Nothing, afOpenInt() As Single = Nothing

        Return modUtilityMain.goGlobals.goLoadSave.LoadData("EODTEST", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, String.Empty, enuProfileMode.enuRT, 0, Nothing, enuPeriodicity.enuPeriodDaily, 1, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, Nothing)
    End Function

End Class
