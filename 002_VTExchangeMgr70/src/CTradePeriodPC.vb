Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTBase70.modOTError

''' <summary>
''' The trade period of a time-based periodicity (minutes, daily, weekly, monthly, quarterly,
''' yearly) on an exchange's calendar. A TBO numbers the bars from CTradePeriod.MinDate on, over
''' the exchange's sessions and trade days (holidays and days without sessions skipped), so dates
''' and TBOs convert without price data.
''' Minute bars start at each session's open and are dated by their end: with 15 minutes and a
''' session 09:30-16:00 the first bar is 09:45 (09:30 to 09:45, both included) and the last 16:00;
''' a last bar cut by the close ends at the close. Longer bars are dated by the day only: a day bar
''' by its day, a longer bar by its last trade day. A date between bars belongs to the bar before
''' it (a Saturday to Friday's bar, 08:00 to the previous day's last bar).
''' Minute dates are taken and given in CalculatedTimeZone; the dates of longer bars are days of
''' the exchange and are not converted.
''' </summary>
Public Class CTradePeriodPC
    Inherits VTExchangeMgr70.CTradePeriodPCBase
    Implements VTBase70.INSTradePeriodPC

    ''' <summary>
    ''' Set by Initialize to the exchange copy that CTradePeriodMgr.GetReference made for this
    ''' symbol and zone. Terminate sets it to Nothing, so the calendar members that read it must not
    ''' be called after that.
    ''' </summary>
    Private moTradePeriod As CTradePeriod
    ''' <summary>
    ''' Bars of each weekday: one for a day with sessions when the bars are a day or longer.
    ''' </summary>
    Private manDayBars(6) As Integer
    ''' <summary>
    ''' Minute bars of session s on weekday k, counted the same way as manDayBars. TBO and TBODate
    ''' walk a day's sessions in opening order through this table.
    ''' </summary>
    Private manSessionBars(6)() As Integer

    ''' <summary>
    ''' Builds the per-weekday bar tables that TBO, TBODate and UnitsBefore rely on. It runs again
    ''' on every Refresh or Reset, so it rebuilds each table from scratch.
    ''' </summary>
    Friend Overrides Sub Initialize(ByVal oTradePeriod As CTradePeriod, ByVal nPeriodicity As VTBase70.enuPeriodicity, ByVal nCompression As Short)
        Dim k As Integer, s As Integer

        moTradePeriod = oTradePeriod
        mnPeriodicity = nPeriodicity
        ' A compression of 0 or less becomes 1, so the divisions by mnCompression in TBO and
        ' TBODate never divide by zero.
        mnCompression = CShort(IIf(nCompression < 1, 1, nCompression))
        For k = 0 To 6
            ' This reset is needed because Refresh and Reset call Initialize again on the same
            ' object; without it the sums below would keep adding to the old ones.
            manDayBars(k) = 0
            ' A weekday without sessions gets an empty array (upper bound -1), so the inner loop
            ' skips it and its manDayBars stays 0.
            ReDim manSessionBars(k)(moTradePeriod.SessionCount(k) - 1)
            For s = 0 To moTradePeriod.SessionCount(k) - 1
                If mnPeriodicity = enuPeriodicity.enuPeriodMinutes Then
                    ' Uses ceiling division, so a session cut short by the close still gets its
                    ' shorter last bar. Example: 09:30-16:00 is 390 minutes; with 15, (390+14)\15
                    ' = 26 bars; with 60, (390+59)\60 = 7, the last bar running 15:30-16:00.
                    manSessionBars(k)(s) = (moTradePeriod.SessionClose(k, s) - moTradePeriod.SessionOpen(k, s) + mnCompression - 1) \ mnCompression
                    manDayBars(k) = manDayBars(k) + manSessionBars(k)(s)
                Else
                    ' For day bars and longer, each weekday with a session counts as one unit.
                    ' UnitsBefore with these weights then counts trade days, however many sessions
                    ' the day has.
                    manDayBars(k) = 1
                End If
            Next
        Next
        ' Clients are told only after the tables are complete, so a client that converts dates in
        ' its handler sees the new calendar.
        NotifyClients(VTUtility70.ITradePeriodNotify.enuTradePeriodChangedType.Initialized)
    End Sub

    Friend Overrides Sub Terminate()
        ' Clients are notified while moTradePeriod is still set, so they can still read the period
        ' during the notice.
        NotifyClients(VTUtility70.ITradePeriodNotify.enuTradePeriodChangedType.Terminated)
        moTradePeriod = Nothing
    End Sub

    ''' <summary>
    ''' CTradePeriodMgr.FreeReference calls this when the last reference is gone, after it has
    ''' removed the period from its table.
    ''' </summary>
    Friend Overrides Sub Destroy()
        Terminate()
        mcolNotify = Nothing
        mlRefCount = 0
    End Sub

    Friend Overrides Sub Reset()
        ' Rebuilds the tables from the same exchange, periodicity and compression.
        Refresh(moTradePeriod)
    End Sub

    Friend Overrides Sub Refresh(ByVal oTradePeriod As CTradePeriod)
        ' Only the exchange is replaced; the periodicity and compression are kept.
        Initialize(oTradePeriod, mnPeriodicity, mnCompression)
    End Sub

    Friend Overrides ReadOnly Property Country() As String
        Get
            Return moTradePeriod.Country
        End Get
    End Property

    Friend Overrides ReadOnly Property Exchange() As String
        Get
            Return moTradePeriod.Exchange
        End Get
    End Property

    ''' <summary>
    ''' The zone this period's dates are taken and given in, which differs from TimeZone (the
    ''' exchange's own zone) when GetReference asked for another zone.
    ''' </summary>
    Friend Overrides ReadOnly Property CalculatedTimeZone() As VTBase70.enuNSTimeZone
        Get
            Return moTradePeriod.CalculatedTimeZone
        End Get
    End Property

    Friend Sub NotifyClients(ByVal nMessage As VTUtility70.ITradePeriodNotify.enuTradePeriodChangedType)
        Dim oNotify As VTUtility70.ITradePeriodNotify
        ' Nothing entries are skipped, since CTradePeriodMgr passes Nothing as oNotify for
        ' DefaultTP and MakeTradeDate.
        For Each oNotify In mcolNotify
            If Not oNotify Is Nothing Then oNotify.NotifyChange(Me, nMessage, mnPeriodicity, mnCompression)
        Next
    End Sub

#Region "Calendar"
    ''' <summary>
    ''' Only minute bars use sessions and zone conversion; every other periodicity works on whole
    ''' exchange days.
    ''' </summary>
    Private ReadOnly Property IsIntraday() As Boolean
        Get
            Return mnPeriodicity = enuPeriodicity.enuPeriodMinutes
        End Get
    End Property

    ''' <summary>
    ''' Bars (anWeight by weekday) of the trade days from MinDate up to, not including, dDay.
    ''' </summary>
    Private Function UnitsBefore(ByVal dDay As Date, ByVal anWeight() As Integer) As Long
        ' CountTradeDays returns one count per weekday, with holidays already removed; the weights
        ' turn those counts into units. With manDayBars the units are bars, with TradeDayWeights
        ' they are trade days. Example: dDay = Wed 1900-01-10 gives 9 days, one full week plus Mon
        ' and Tue; with Mon-Fri weighted 1 and no holidays, 2+2+1+1+1 = 7 trade days.
        Dim anCount() As Integer = Nothing
        Dim k As Integer

        moTradePeriod.CountTradeDays(dDay, anCount)
        For k = 0 To 6
            UnitsBefore = UnitsBefore + CLng(anCount(k)) * anWeight(k)
        Next
    End Function

    ''' <summary>
    ''' The trade day that holds unit lUnit (counted as in UnitsBefore); the first or last day of
    ''' the calendar for a unit outside it.
    ''' </summary>
    Private Function DayOfUnit(ByVal lUnit As Long, ByVal anWeight() As Integer) As Date
        ' Binary search over day offsets from MinDate, at about 17 UnitsBefore calls across the
        ' 200-year range.
        Dim nLow As Integer = 0
        Dim nHigh As Integer = (CTradePeriod.MaxDate.Date - CTradePeriod.MinDate).Days
        Dim nMiddle As Integer

        Do While nLow < nHigh
            nMiddle = (nLow + nHigh) \ 2
            ' UnitsBefore(day + 1) counts the units up to and including that day and never falls
            ' as the day grows. The search finds the first day whose running total passes lUnit,
            ' which is the day holding that 0-based unit. Example: with Mon-Fri weights, unit 5
            ' gives Mon 1900-01-08, because the total through Sat and Sun stays 5. A negative
            ' lUnit gives MinDate; one past the end gives the last day.
            If UnitsBefore(CTradePeriod.MinDate.AddDays(nMiddle + 1), anWeight) > lUnit Then
                nHigh = nMiddle
            Else
                nLow = nMiddle + 1
            End If
        Loop
        Return CTradePeriod.MinDate.AddDays(nLow)
    End Function

    Private Function TradeDayWeights() As Integer()
        Dim anWeight(6) As Integer, k As Integer
        For k = 0 To 6
            ' The weight is 1 for each weekday with sessions, whatever the periodicity, so trade
            ' days can be counted even when manDayBars holds minute bars.
            anWeight(k) = CInt(IIf(moTradePeriod.SessionCount(k) > 0, 1, 0))
        Next
        Return anWeight
    End Function

    Private Shared Function Clamp(ByVal dDate As Date) As Date
        ' Keeps dates inside the range that CountTradeDays and DayOfUnit search.
        If dDate < CTradePeriod.MinDate Then Return CTradePeriod.MinDate
        If dDate > CTradePeriod.MaxDate Then Return CTradePeriod.MaxDate
        Return dDate
    End Function

    ''' <summary>
    ''' The last trade day before dDay (exclusive), for a bar that ends there.
    ''' </summary>
    Private Function LastTradeDayBefore(ByVal dDay As Date) As Date
        Dim anWeight() As Integer = TradeDayWeights()
        ' The trade days before dDay, minus 1, give the 0-based index of the last trade day before
        ' it. Example: Sat 1900-01-06 has 5 trade days before it (Jan 1-5), so index 4 maps back
        ' to Fri Jan 5. With no trade day before dDay, the index is -1 and DayOfUnit returns
        ' MinDate.
        Return DayOfUnit(UnitsBefore(Clamp(dDay), anWeight) - 1, anWeight)
    End Function

    ''' <summary>
    ''' The trade day of dDate's day, or the last one before it.
    ''' </summary>
    Private Function TradeDayOf(ByVal dDate As Date) As Date
        ' Starts the count from the next midnight so that dDate's own day is counted. A Sunday
        ' gives the Friday before, and a holiday Monday gives the Friday before it.
        Return LastTradeDayBefore(dDate.Date.AddDays(1))
    End Function

    Private Function TBO(ByVal dDate As Date) As Long
        Dim dDay As Date, nDay As Integer, s As Integer
        Dim lTicks As Long, lOpen As Long, lClose As Long

        ' Minute bars: UnitsBefore gives the bars of the earlier trade days, then the sessions of
        ' dDate's day are walked. A time before the day's first open, between sessions, after the
        ' last close, or on a day that is not a trade day ends at the final TBO - 1. That is the
        ' last bar before the time.
        If IsIntraday Then
            dDate = Clamp(moTradePeriod.ToExchange(dDate))
            dDay = dDate.Date
            TBO = UnitsBefore(dDay, manDayBars)
            If moTradePeriod.IsTradeDay(dDay) Then
                nDay = CTradePeriod.DayIndex(dDay)
                lTicks = dDate.TimeOfDay.Ticks
                For s = 0 To moTradePeriod.SessionCount(nDay) - 1
                    lOpen = moTradePeriod.SessionOpen(nDay, s) * TimeSpan.TicksPerMinute
                    lClose = moTradePeriod.SessionClose(nDay, s) * TimeSpan.TicksPerMinute
                    If lTicks < lOpen Then Exit For
                    If lTicks <= lClose Then
                        ' A time exactly at the open belongs to the session's first bar, as the
                        ' summary's 09:30 to 09:45 bar includes both ends.
                        If lTicks = lOpen Then Return TBO
                        ' Subtracting one tick puts a time exactly at a bar's end into that bar.
                        ' Example: with 15 and an open of 09:30, 09:45 gives (15 minutes - 1
                        ' tick)\15 minutes = 0, while 09:45 plus one tick gives 1; 16:00 gives 25,
                        ' the 26th and last bar.
                        Return TBO + (lTicks - lOpen - 1) \ (mnCompression * TimeSpan.TicksPerMinute)
                    End If
                    TBO = TBO + manSessionBars(nDay)(s)
                Next
            End If
            Return TBO - 1
        End If

        dDate = Clamp(dDate)
        Select Case mnPeriodicity
            Case enuPeriodicity.enuPeriodWeekly
                ' Counts calendar weeks from Monday MinDate, not trade weeks, so a week without
                ' any trade day still takes a number. Example: Wed 1900-01-10 is 9 days in, which
                ' gives week 1.
                Return ((dDate.Date - CTradePeriod.MinDate).Days \ 7) \ mnCompression
            Case enuPeriodicity.enuPeriodMonthly, enuPeriodicity.enuPeriodQuarterly, enuPeriodicity.enuPeriodYearly
                ' Counts months since January 1900. Example: quarterly with compression 1, May
                ' 1900 gives (0 + 5 - 1)\3 = 1.
                Return ((dDate.Year - CTradePeriod.MinDate.Year) * 12 + dDate.Month - 1) \ MonthsPerBar()
            Case Else
                ' The trade-day index of dDate's day, or of the last trade day before it, divided
                ' by the compression. Math.Floor rounds negative results down, where integer
                ' division would round them toward zero. Example: with 5, index 7 gives bar 1.
                Return Math.Floor((UnitsBefore(dDate.Date.AddDays(1), manDayBars) - 1) / mnCompression)
        End Select
    End Function

    Private Function MonthsPerBar() As Integer
        Select Case mnPeriodicity
            Case enuPeriodicity.enuPeriodQuarterly
                Return 3 * mnCompression
            Case enuPeriodicity.enuPeriodYearly
                Return 12 * mnCompression
            Case Else
                Return mnCompression
        End Select
    End Function

    ''' <summary>
    ''' The inverse of TBO: it returns the end date of bar lTBO.
    ''' </summary>
    Private Function TBODate(ByVal lTBO As Long) As Date
        Dim dDay As Date, nDay As Integer, s As Integer, nMinutes As Integer

        Select Case mnPeriodicity
            Case enuPeriodicity.enuPeriodMinutes
                ' Finds the trade day that holds the bar, then turns lTBO into the bar's index
                ' within that day. Math.Max keeps the index at 0 or more when lTBO is before the
                ' calendar and DayOfUnit returned MinDate.
                dDay = DayOfUnit(lTBO, manDayBars)
                lTBO = Math.Max(0, lTBO - UnitsBefore(dDay, manDayBars))
                nDay = CTradePeriod.DayIndex(dDay)
                For s = 0 To moTradePeriod.SessionCount(nDay) - 1
                    nMinutes = moTradePeriod.SessionClose(nDay, s)
                    If lTBO < manSessionBars(nDay)(s) Then
                        ' The bar ends compression minutes after its own start and is cut at the
                        ' close. Example: 15 minutes, bar 25 of 09:30-16:00 gives 570 + 26*15 =
                        ' 960, which is 16:00; with 60, bar 6 gives 990, cut to 960. If the index
                        ' passes every session, nMinutes is left at the last close; for a day
                        ' without sessions it stays at 0, which is midnight.
                        nMinutes = Math.Min(nMinutes, CInt(moTradePeriod.SessionOpen(nDay, s) + (lTBO + 1) * mnCompression))
                        Exit For
                    End If
                    lTBO = lTBO - manSessionBars(nDay)(s)
                Next
                Return moTradePeriod.FromExchange(dDay.AddMinutes(nMinutes))
            Case enuPeriodicity.enuPeriodWeekly
                ' (lTBO+1)*7*compression days after MinDate is the Monday after the bar, so the
                ' last trade day before it is the bar's date. Example: TBO 1 with 1 gives Mon
                ' 1900-01-15, and so Fri Jan 12. The day count is bounded to the calendar.
                Return LastTradeDayBefore(CTradePeriod.MinDate.AddDays(Math.Max(0, Math.Min((lTBO + 1) * 7 * mnCompression, (CTradePeriod.MaxDate - CTradePeriod.MinDate).Days + 1))))
            Case enuPeriodicity.enuPeriodMonthly, enuPeriodicity.enuPeriodQuarterly, enuPeriodicity.enuPeriodYearly
                ' Adding (lTBO+1) bars of months to MinDate gives the first of the month after the
                ' bar. Example: quarterly TBO 1 gives 1 July 1900, and so the last trade day of
                ' June. The count is capped at the month after the calendar's last year.
                Return LastTradeDayBefore(CTradePeriod.MinDate.AddMonths(CInt(Math.Max(0, Math.Min((lTBO + 1) * MonthsPerBar(), (CTradePeriod.MaxDate.Year - CTradePeriod.MinDate.Year + 1) * 12)))))
            Case Else
                ' The bar's last trade-day unit. Example: with 5, TBO 1 is unit 9, the tenth trade
                ' day.
                Return DayOfUnit((lTBO + 1) * mnCompression - 1, manDayBars)
        End Select
    End Function

    ''' <summary>
    ''' The day of dDate at the exchange: converted for minute bars, as it is for longer ones.
    ''' </summary>
    Private Function ExchangeDay(ByVal dDate As Date) As Date
        ' Longer bars take the day as given, matching TBO, which does not convert their dates.
        If IsIntraday Then Return moTradePeriod.ToExchange(dDate).Date
        Return dDate.Date
    End Function

    ''' <summary>
    ''' The session (0 on) of the exchange time dDate, or -1.
    ''' </summary>
    Private Function SessionIndex(ByVal dDate As Date) As Integer
        ' Both ends are inclusive and seconds count through TotalMinutes, so 16:00:30 is outside a
        ' 16:00 close. Where one session closes as the next opens, the earlier session wins.
        Dim nDay As Integer = CTradePeriod.DayIndex(dDate), s As Integer
        Dim nMinutes As Double = dDate.TimeOfDay.TotalMinutes

        If moTradePeriod.IsTradeDay(dDate.Date) Then
            For s = 0 To moTradePeriod.SessionCount(nDay) - 1
                If nMinutes >= moTradePeriod.SessionOpen(nDay, s) AndAlso nMinutes <= moTradePeriod.SessionClose(nDay, s) Then Return s
            Next
        End If
        Return -1
    End Function
#End Region

    Private ReadOnly Property Symbol() As String Implements VTBase70.INSTradePeriodPC.Symbol
        Get
            Return moTradePeriod.Symbol
        End Get
    End Property

    Private ReadOnly Property NSCountry() As String Implements VTBase70.INSTradePeriodPC.Country
        Get
            Return moTradePeriod.Country
        End Get
    End Property

    Private ReadOnly Property NSExchange() As String Implements VTBase70.INSTradePeriodPC.Exchange
        Get
            Return moTradePeriod.Exchange
        End Get
    End Property

    Private ReadOnly Property Periodicity() As VTBase70.enuPeriodicity Implements VTBase70.INSTradePeriodPC.Periodicity
        Get
            Return mnPeriodicity
        End Get
    End Property

    Private ReadOnly Property Compression() As Short Implements VTBase70.INSTradePeriodPC.Compression
        Get
            Return mnCompression
        End Get
    End Property

    Private ReadOnly Property Offset() As Integer Implements VTBase70.INSTradePeriodPC.Offset
        Get
            Return mnOffset
        End Get
    End Property

    Public ReadOnly Property TickSize() As Double Implements VTBase70.INSTradePeriodPC.TickSize
        Get
            Return moTradePeriod.TickSize
        End Get
    End Property

    Public ReadOnly Property PriceModifier() As Double Implements VTBase70.INSTradePeriodPC.PriceModifier
        Get
            Return moTradePeriod.PriceModifier
        End Get
    End Property

    Private ReadOnly Property AllSessions() As Boolean Implements VTBase70.INSTradePeriodPC.AllSessions
        Get
            Return moTradePeriod.AllSessions
        End Get
    End Property

    Private ReadOnly Property NumSessions() As Short Implements VTBase70.INSTradePeriodPC.NumSessions
        Get
            Return moTradePeriod.NumSessions
        End Get
    End Property

    Private ReadOnly Property NumDailySessions() As Short Implements VTBase70.INSTradePeriodPC.NumDailySessions
        Get
            Return moTradePeriod.NumDailySessions
        End Get
    End Property

    Private ReadOnly Property TimeZone() As VTBase70.enuNSTimeZone Implements VTBase70.INSTradePeriodPC.TimeZone
        Get
            Return moTradePeriod.TimeZone.Id
        End Get
    End Property

    Private Sub SetDP(ByVal oDP As VTBase70.COTDPBase) Implements VTBase70.INSTradePeriodPC.SetDP
        ' The bars are numbered on the calendar; the price data is not needed.
    End Sub

    ''' <summary>
    ''' Open of session nSession (1 on) of dWeekDate's day, in CalculatedTimeZone; an empty date
    ''' where the day has no such session.
    ''' </summary>
    Private ReadOnly Property SessionOpen(ByVal dWeekDate As Date, ByVal nSession As Short) As Date Implements VTBase70.INSTradePeriodPC.SessionOpen
        Get
            Dim sNativeInfo As String = String.Empty
            Dim nDay As Integer = CTradePeriod.DayIndex(dWeekDate)
            Try
                If nSession >= 1 AndAlso nSession <= moTradePeriod.SessionCount(nDay) Then
                    ' Sessions count from 1 here and from 0 in CTradePeriod. The day is
                    ' dWeekDate's own weekday, taken without zone conversion or a holiday check;
                    ' only the result is converted.
                    SessionOpen = moTradePeriod.FromExchange(dWeekDate.Date.AddMinutes(moTradePeriod.SessionOpen(nDay, nSession - 1)))
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Private ReadOnly Property SessionClose(ByVal dWeekDate As Date, ByVal nSession As Short) As Date Implements VTBase70.INSTradePeriodPC.SessionClose
        Get
            Dim sNativeInfo As String = String.Empty
            Dim nDay As Integer = CTradePeriod.DayIndex(dWeekDate)
            Try
                If nSession >= 1 AndAlso nSession <= moTradePeriod.SessionCount(nDay) Then
                    ' Uses the same day and session rules as SessionOpen.
                    SessionClose = moTradePeriod.FromExchange(dWeekDate.Date.AddMinutes(moTradePeriod.SessionClose(nDay, nSession - 1)))
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The session (1 on) that dDate falls in, opening and closing time included; 0 out of session.
    ''' </summary>
    Private ReadOnly Property SessionNumber(ByVal dDate As Date) As Short Implements VTBase70.INSTradePeriodPC.SessionNumber
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' SessionIndex's -1 for no session becomes 0.
                SessionNumber = CShort(SessionIndex(moTradePeriod.ToExchange(dDate)) + 1)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The bars of the last year up to today.
    ''' </summary>
    Public ReadOnly Property NumBarsPerYear() As Integer Implements VTBase70.INSTradePeriodPC.NumBarsPerYear
        Get
            ' Both ends are midnight, so the difference of their TBOs covers the trade days from a
            ' year ago up to, not including, today.
            Return NumTradeBarsBetween(Today.AddYears(-1), Today)
        End Get
    End Property

    Public Function MakeTradeDate(ByVal dDate As Date) As Date Implements VTBase70.INSTradePeriodPC.MakeTradeDate
        Dim sNativeInfo As String = String.Empty
        Try
            ' The round trip through a TBO snaps dDate to its bar's own date. Example: 15-minute
            ' bars of 09:30-16:00 turn 10:07 into bar 2, which ends at 10:15; daily bars turn a
            ' Saturday into the Friday before.
            MakeTradeDate = TBODate(TBO(dDate))
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function ConvertTBOToDate(ByVal lTBO As Integer) As Date Implements VTBase70.INSTradePeriodPC.ConvertTBOToDate
        Dim sNativeInfo As String = String.Empty
        Try
            ConvertTBOToDate = TBODate(lTBO)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function ConvertDateToTBO(ByVal dDate As Date) As Integer Implements VTBase70.INSTradePeriodPC.ConvertDateToTBO
        Dim sNativeInfo As String = String.Empty
        Try
            ConvertDateToTBO = CInt(TBO(dDate))
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function DateBarsAfter(ByVal dDate As Date, ByVal lNumBars As Integer) As Date Implements VTBase70.INSTradePeriodPC.DateBarsAfter
        Dim sNativeInfo As String = String.Empty
        Try
            ' A date between bars counts from the bar before it; a negative lNumBars moves back.
            DateBarsAfter = TBODate(TBO(dDate) + lNumBars)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function PrevTradeDate(ByVal dDate As Date) As Date Implements VTBase70.INSTradePeriodPC.PrevTradeDate
        Dim sNativeInfo As String = String.Empty
        Try
            PrevTradeDate = TBODate(TBO(dDate) - 1)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function NextTradeDate(ByVal dDate As Date) As Date Implements VTBase70.INSTradePeriodPC.NextTradeDate
        Dim sNativeInfo As String = String.Empty
        Try
            NextTradeDate = TBODate(TBO(dDate) + 1)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Negative when dDate2 is the earlier.
    ''' </summary>
    Public Function NumTradeBarsBetween(ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer Implements VTBase70.INSTradePeriodPC.NumTradeBarsBetween
        Dim sNativeInfo As String = String.Empty
        Try
            ' Each date is first snapped to the bar holding it, so two times within the same bar
            ' give 0.
            NumTradeBarsBetween = CInt(TBO(dDate2) - TBO(dDate1))
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' A date of the calendar that is a bar's own date (in session for minute bars, a trade day for
    ''' longer ones) is accepted as it is, with its TBO in lTBO; nRec is not needed.
    ''' </summary>
    Public Function ValidateDate(ByVal dDate As Date, ByVal nRec As Integer, ByRef dValidDate As Date, ByRef lTBO As Integer) As Boolean Implements VTBase70.INSTradePeriodPC.ValidateDate
        Dim sNativeInfo As String = String.Empty
        Try
            ' When the date is not valid, False is returned and dValidDate and lTBO are left as
            ' the caller passed them.
            If Not IsValidDate(dDate) Then Exit Function
            dValidDate = dDate
            lTBO = CInt(TBO(dDate))
            ValidateDate = True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function InSession(ByVal dDate As Date) As Boolean Implements VTBase70.INSTradePeriodPC.InSession
        Dim sNativeInfo As String = String.Empty
        Try
            InSession = SessionIndex(moTradePeriod.ToExchange(dDate)) >= 0
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The first open of dDate's trade day (the last trade day before a day without trading), in
    ''' CalculatedTimeZone.
    ''' </summary>
    Public Function MakeOpenDate(ByVal dDate As Date) As Date Implements VTBase70.INSTradePeriodPC.MakeOpenDate
        Dim sNativeInfo As String = String.Empty
        Dim dDay As Date
        Try
            ' Sessions are kept in order of opening, so session 0 holds the day's first open.
            dDay = TradeDayOf(ExchangeDay(dDate))
            MakeOpenDate = moTradePeriod.FromExchange(dDay.AddMinutes(moTradePeriod.SessionOpen(CTradePeriod.DayIndex(dDay), 0)))
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The last close of dDate's trade day, as MakeOpenDate.
    ''' </summary>
    Public Function MakeCloseDate(ByVal dDate As Date) As Date Implements VTBase70.INSTradePeriodPC.MakeCloseDate
        Dim sNativeInfo As String = String.Empty
        Dim dDay As Date, nDay As Integer
        Try
            dDay = TradeDayOf(ExchangeDay(dDate))
            nDay = CTradePeriod.DayIndex(dDay)
            ' This takes the session that opens last on the trade day.
            MakeCloseDate = moTradePeriod.FromExchange(dDay.AddMinutes(moTradePeriod.SessionClose(nDay, moTradePeriod.SessionCount(nDay) - 1)))
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' dDate (exchange time) in CalculatedTimeZone.
    ''' </summary>
    Private Function DateTZExchangeToLocal(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date Implements VTBase70.INSTradePeriodPC.DateTZExchangeToLocal
        Dim sNativeInfo As String = String.Empty
        Try
            ' Unlike FromExchange, this has no MinDate/MaxDate or same-zone shortcut, and it
            ' passes bUseDST through.
            DateTZExchangeToLocal = moTradePeriod.TimeZone.ConvertDateTo(dDate, moTradePeriod.CalculatedZone, bUseDST)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Private Function DateTZLocalToExchange(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date Implements VTBase70.INSTradePeriodPC.DateTZLocalToExchange
        Dim sNativeInfo As String = String.Empty
        Try
            ' This is the reverse of DateTZExchangeToLocal, with the same differences from
            ' ToExchange.
            DateTZLocalToExchange = moTradePeriod.TimeZone.ConvertDateFrom(dDate, moTradePeriod.CalculatedZone, bUseDST)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Whether the exchange keeps daylight time at dDate (a time of CalculatedTimeZone).
    ''' </summary>
    Private Function IsDuringDST(ByVal dDate As Date) As Boolean Implements VTBase70.INSTradePeriodPC.IsDuringDST
        Dim sNativeInfo As String = String.Empty
        Try
            ' The date is converted first, so the daylight check is made on the exchange's clock.
            IsDuringDST = moTradePeriod.TimeZone.DateInDaylightRange(moTradePeriod.ToExchange(dDate))
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' dAdjustDate: the trade day of dDate (a time of CalculatedTimeZone with bLocalTime, else of
    ''' the exchange), or the last trade day before it. True when dDate's own day is a trade day.
    ''' </summary>
    Public Function AdjustDailyDate(ByVal dDate As Date, ByVal bLocalTime As Boolean, ByRef dAdjustDate As Date) As Boolean Implements VTBase70.INSTradePeriodPC.AdjustDailyDate
        Dim sNativeInfo As String = String.Empty
        Try
            If bLocalTime Then dDate = moTradePeriod.ToExchange(dDate)
            dAdjustDate = TradeDayOf(dDate)
            ' True only when no earlier day had to be taken. Example: a Saturday gives Friday and
            ' False.
            AdjustDailyDate = (dAdjustDate = dDate.Date)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' dDate moved back by the exchange's daylight shift while the exchange keeps daylight time
    ''' (forward with bReverse); unchanged otherwise.
    ''' </summary>
    Public Function AdjustDateDST(ByVal dDate As Date, ByVal bReverse As Boolean) As Date Implements VTBase70.INSTradePeriodPC.AdjustDateDST
        Dim sNativeInfo As String = String.Empty
        Try
            AdjustDateDST = dDate
            ' Here the check uses dDate as given, with no conversion. bReverse negates the shift,
            ' and the direction of the shift is DaylightBias's own sign.
            If moTradePeriod.TimeZone.DateInDaylightRange(dDate) Then
                AdjustDateDST = dDate.AddMinutes(CDbl(IIf(bReverse, -1, 1)) * moTradePeriod.TimeZone.DaylightBias)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' A bar's own date within the calendar's bounds: in a session for minute bars, a trade day
    ''' for longer ones.
    ''' </summary>
    Public Function IsValidDate(ByVal dDate As Date) As Boolean Implements VTBase70.INSTradePeriodPC.IsValidDate
        Dim sNativeInfo As String = String.Empty
        Try
            ' The bounds are inclusive, the same as Clamp's.
            If dDate < CTradePeriod.MinDate OrElse dDate > CTradePeriod.MaxDate Then Exit Function
            If IsIntraday Then
                IsValidDate = SessionIndex(moTradePeriod.ToExchange(dDate)) >= 0
            Else
                ' For longer bars the day is taken without conversion; a holiday or a weekday
                ' without sessions is invalid.
                IsValidDate = moTradePeriod.IsTradeDay(dDate.Date)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function IsHoliday(ByVal dDate As Date) As Boolean Implements VTBase70.INSTradePeriodPC.IsHoliday
        Dim sNativeInfo As String = String.Empty
        Try
            ' Only holidays falling on a weekday with sessions are kept by CTradePeriod, so a
            ' holiday listed for a weekend day gives False.
            IsHoliday = moTradePeriod.IsHoliday(dDate)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Sub GetDateBounds(ByRef dMinDate As Date, ByRef dMaxDate As Date) Implements VTBase70.INSTradePeriodPC.GetDateBounds
        ' These are the same bounds that Clamp and DayOfUnit use.
        dMinDate = CTradePeriod.MinDate
        dMaxDate = CTradePeriod.MaxDate
    End Sub

End Class
