Imports VTBase70
Imports VTExchangeMgr70
Imports VTUtility70
Imports Xunit

Public Class TradePeriodTests

    ''' <summary>
    ''' The manager is created once for the whole class, when the type is first used. Every test
    ''' takes its trade-period references from this same instance.
    ''' </summary>
    Private Shared ReadOnly moMgr As CTradePeriodMgr = StartManager()

    Private Shared Function StartManager() As CTradePeriodMgr
        Dim oMgr As New CTradePeriodMgr
        ' Storing the manager in modUtilityMain.goTradePeriodMgr means code that reads that global
        ' reaches the same instance the tests take references from.
        modUtilityMain.goTradePeriodMgr = oMgr
        Return oMgr
    End Function

    ''' <summary>
    ''' Returns a trade-period reference for IBM on NYSE at the given periodicity and compression.
    ''' The time zone defaults to Eastern, so results read as New York times unless a test passes
    ''' another zone. Each test hands its reference back with moMgr.FreeReference.
    ''' </summary>
    Private Shared Function NYSE(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, Optional ByVal nTimeZone As enuNSTimeZone = enuNSTimeZone.enuTZEastern) As INSTradePeriodPC
        Return moMgr.GetReference("IBM", "US", "NYSE", nPeriodicity, nCompression, nTimeZone, Nothing)
    End Function

    <Fact>
    Public Sub FifteenMinuteBarsRoundTripAndSkipWeekendAndHoliday()
        Dim oTP As INSTradePeriodPC = NYSE(enuPeriodicity.enuPeriodMinutes, 15)
        ' This is the offset of the bar ending at 10:15. The asserts below convert it back, and
        ' step to offset + 1 to reach the following 15-minute bar.
        Dim lTBO As Integer = oTP.ConvertDateToTBO(#1/16/2024 10:15:00 AM#)

        ' A bar is dated by its end; a time before the open belongs to the day before's last bar.
        Assert.Equal(#1/16/2024 10:15:00 AM#, oTP.MakeTradeDate(#1/16/2024 10:07:00 AM#))
        ' Here "the day before" skips both the weekend and the Monday holiday, so 8:00 on the
        ' Tuesday falls into the prior Friday's closing bar.
        Assert.Equal(#1/12/2024 4:00:00 PM#, oTP.MakeTradeDate(#1/16/2024 8:00:00 AM#))
        Assert.Equal(#1/16/2024 10:15:00 AM#, oTP.ConvertTBOToDate(lTBO))
        Assert.Equal(#1/16/2024 10:30:00 AM#, oTP.ConvertTBOToDate(lTBO + 1))
        ' 26 is the count of 15-minute bars in one whole session. Bars end from 9:45 to 16:00:
        ' that is 6 hours 15 minutes, or 25 steps, plus the first bar.
        Assert.Equal(26, oTP.NumTradeBarsBetween(#1/11/2024 4:00:00 PM#, #1/12/2024 4:00:00 PM#))
        ' Friday's last bar is followed by Tuesday's first: Monday 15 January is a holiday.
        Assert.Equal(#1/16/2024 9:45:00 AM#, oTP.NextTradeDate(#1/12/2024 4:00:00 PM#))
        ' Gives the reference back to the shared manager that handed it out.
        moMgr.FreeReference(oTP, Nothing)
    End Sub

    <Fact>
    Public Sub DailyBarsRoundTripAndSkipWeekendAndHoliday()
        Dim oTP As INSTradePeriodPC = NYSE(enuPeriodicity.enuPeriodDaily, 1)

        ' The input is a Saturday, so the daily bar takes the date of the Friday before it.
        Assert.Equal(#1/12/2024#, oTP.MakeTradeDate(#1/13/2024#))
        ' A time inside the day maps to the same daily offset as the day itself, so the round trip
        ' drops the 2 PM time part.
        Assert.Equal(#1/16/2024#, oTP.ConvertTBOToDate(oTP.ConvertDateToTBO(#1/16/2024 2:00:00 PM#)))
        ' Going forward from Friday skips Saturday, Sunday and the Monday holiday; PrevTradeDate
        ' skips the same three days going back.
        Assert.Equal(#1/16/2024#, oTP.NextTradeDate(#1/12/2024#))
        Assert.Equal(#1/12/2024#, oTP.PrevTradeDate(#1/16/2024#))
        ' Good Friday, 29 March 2024.
        Assert.Equal(#4/1/2024#, oTP.NextTradeDate(#3/28/2024#))
        moMgr.FreeReference(oTP, Nothing)
    End Sub

    <Fact>
    Public Sub WeeklyBarIsDatedByItsLastTradeDay()
        Dim oTP As INSTradePeriodPC = NYSE(enuPeriodicity.enuPeriodWeekly, 1)

        ' The Monday falls in a week whose Friday is the Good Friday holiday. The weekly bar is
        ' therefore dated by that week's Thursday.
        Assert.Equal(#3/28/2024#, oTP.MakeTradeDate(#3/25/2024#))
        ' The following week has no holiday, so its bar ends on its Friday.
        Assert.Equal(#4/5/2024#, oTP.NextTradeDate(#3/28/2024#))
        moMgr.FreeReference(oTP, Nothing)
    End Sub

    <Fact>
    Public Sub SessionsFollowTheExchangesDaylightTime()
        ' With Greenwich as the zone, times are given in UTC, while the sessions still follow New
        ' York's clock and its daylight-saving shift.
        Dim oTP As INSTradePeriodPC = NYSE(enuPeriodicity.enuPeriodMinutes, 15, enuNSTimeZone.enuTZGreenwich)

        ' 09:30 New York is 14:30 UTC in winter and 13:30 in summer.
        Assert.Equal(#1/16/2024 2:30:00 PM#, oTP.MakeOpenDate(#1/16/2024 3:00:00 PM#))
        ' In July the same New York open is one hour earlier in UTC than in January.
        Assert.Equal(#7/16/2024 1:30:00 PM#, oTP.MakeOpenDate(#7/16/2024 3:00:00 PM#))
        ' 13:31 UTC is one minute after the summer open, so it belongs to the first bar, which
        ' ends at 13:45.
        Assert.Equal(#7/16/2024 1:45:00 PM#, oTP.MakeTradeDate(#7/16/2024 1:31:00 PM#))
        moMgr.FreeReference(oTP, Nothing)
    End Sub

    <Fact>
    Public Sub TickPeriodTakesItsSessionsFromTheMinuteCalendar()
        ' The expected close of 16:00 is the same session close the minute periods use.
        Dim oTP As INSTradePeriodPC = NYSE(enuPeriodicity.enuPeriodTicks, 1)

        Assert.Equal(#1/16/2024 4:00:00 PM#, oTP.MakeCloseDate(#1/16/2024 10:00:00 AM#))
        moMgr.FreeReference(oTP, Nothing)
    End Sub

    <Fact>
    Public Sub PeriodsLongerThanADaySortByTheDefaultCalendar()
        Dim oThreeWeeks As New CPeriod, oMonthly As New CPeriod

        ' Only the periodicity and compression are set on these CPeriod objects; the comparison
        ' below works from those two values.
        oThreeWeeks.Periodicity = enuPeriodicity.enuPeriodWeekly
        oThreeWeeks.Compression = 3
        oMonthly.Periodicity = enuPeriodicity.enuPeriodMonthly
        oMonthly.Compression = 1
        ' A week is 5 trade days: 3 weeks weigh 15, a month 22.
        Assert.True(oThreeWeeks.CompareTo(oMonthly) < 0)
        ' The comparison is checked in both directions, so the ordering holds either way round for
        ' this pair.
        Assert.True(oMonthly.CompareTo(oThreeWeeks) > 0)
    End Sub

End Class
