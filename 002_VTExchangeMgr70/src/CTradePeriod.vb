Option Strict Off
Option Explicit On

Imports VTBase70

''' <summary>
''' One exchange's trading calendar: its sessions (in the exchange's own time), its time zone and
''' its holidays, with the symbol and the time zone (CalculatedTimeZone) in which a trade period
''' takes and gives its dates. The exchanges come from the Exchanges.txt file of CTradePeriodMgr.
''' Days are counted from MinDate, a Monday; a weekday index runs from 0 (Monday) to 6 (Sunday).
''' </summary>
Friend Class CTradePeriod

    Friend Shared ReadOnly MinDate As Date = #1/1/1900#
    Friend Shared ReadOnly MaxDate As Date = #12/31/2099 11:59:59 PM#

    Private Shared ReadOnly masDayNames() As String = {"MON", "TUE", "WED", "THU", "FRI", "SAT", "SUN"}

    Private msSymbol As String = String.Empty
    Private msCountry As String
    Private msExchange As String
    Private mdTickSize As Double
    Private mdPriceModifier As Double
    Private mbAllSessions As Boolean
    Private mnNumSessions As Short
    Private moTimeZone As CTimeZone
    Private moCalculatedTimeZone As CTimeZone
    ''' <summary>
    ''' Opens and closes of each weekday's sessions, minutes past midnight, in the order of opening.
    ''' </summary>
    Private manOpen(6)() As Integer
    Private manClose(6)() As Integer
    ''' <summary>
    ''' The holidays that fall on a weekday with sessions, sorted; manHolidaysBefore(i, k) counts
    ''' those before madHolidays(i) that fall on weekday k.
    ''' </summary>
    Private madHolidays() As Date
    Private manHolidaysBefore(,) As Integer

    ''' <summary>
    ''' asSessions holds entries like "Mon-Fri 09:30-16:00": days, open and close in the exchange's
    ''' time, the close after the open on the same day.
    ''' </summary>
    Friend Sub New(ByVal sCountry As String, ByVal sExchange As String, ByVal oTimeZone As CTimeZone, ByVal dTickSize As Double, ByVal dPriceModifier As Double, ByVal bAllSessions As Boolean, ByVal asSessions() As String, ByVal colHolidays As Generic.List(Of Date))
        Dim colOpen(6) As Generic.List(Of Integer), colClose(6) As Generic.List(Of Integer)
        Dim asParts() As String, asDays() As String, asTimes() As String
        Dim sSession As String
        Dim nFirst As Integer, nLast As Integer, nOpen As Integer, nClose As Integer
        Dim i As Integer, k As Integer, j As Integer
        Dim dHoliday As Date

        msCountry = sCountry
        msExchange = sExchange
        moTimeZone = oTimeZone
        moCalculatedTimeZone = oTimeZone
        mdTickSize = dTickSize
        mdPriceModifier = dPriceModifier
        mbAllSessions = bAllSessions

        For k = 0 To 6
            colOpen(k) = New Generic.List(Of Integer)
            colClose(k) = New Generic.List(Of Integer)
        Next
        For Each sSession In asSessions
            asParts = Split(Trim(sSession), " ")
            asDays = Split(UCase(asParts(0)), "-")
            asTimes = Split(asParts(asParts.Length - 1), "-")
            nFirst = Array.IndexOf(masDayNames, asDays(0))
            nLast = Array.IndexOf(masDayNames, asDays(asDays.Length - 1))
            nOpen = CInt(TimeSpan.Parse(asTimes(0)).TotalMinutes)
            nClose = CInt(TimeSpan.Parse(asTimes(1)).TotalMinutes)
            If nFirst < 0 OrElse nLast < nFirst OrElse nClose <= nOpen Then
                Throw New FormatException("Exchange " & sExchange & ": session """ & sSession & """ is not like ""Mon-Fri 09:30-16:00""")
            End If
            For k = nFirst To nLast
                j = 0
                Do While j < colOpen(k).Count AndAlso colOpen(k)(j) < nOpen
                    j = j + 1
                Loop
                colOpen(k).Insert(j, nOpen)
                colClose(k).Insert(j, nClose)
            Next
            mnNumSessions = mnNumSessions + 1
        Next
        For k = 0 To 6
            manOpen(k) = colOpen(k).ToArray
            manClose(k) = colClose(k).ToArray
        Next

        colHolidays = colHolidays.FindAll(Function(d As Date) manOpen(DayIndex(d)).Length > 0)
        colHolidays.Sort()
        madHolidays = colHolidays.ToArray
        ReDim manHolidaysBefore(madHolidays.Length, 6)
        For i = 0 To madHolidays.Length - 1
            dHoliday = madHolidays(i)
            For k = 0 To 6
                manHolidaysBefore(i + 1, k) = manHolidaysBefore(i, k)
            Next
            manHolidaysBefore(i + 1, DayIndex(dHoliday)) += 1
        Next
    End Sub

    ''' <summary>
    ''' This exchange for sSymbol, with its dates in nCalculatedTimeZone (oCalculatedTimeZone).
    ''' The copy shares the sessions and holidays.
    ''' </summary>
    Friend Function Copy(ByVal sSymbol As String, ByVal oCalculatedTimeZone As CTimeZone) As CTradePeriod
        Copy = CType(MemberwiseClone(), CTradePeriod)
        Copy.msSymbol = sSymbol & String.Empty
        Copy.moCalculatedTimeZone = oCalculatedTimeZone
    End Function

    Friend ReadOnly Property Symbol() As String
        Get
            Return msSymbol
        End Get
    End Property

    Friend ReadOnly Property Country() As String
        Get
            Return msCountry
        End Get
    End Property

    Friend ReadOnly Property Exchange() As String
        Get
            Return msExchange
        End Get
    End Property

    Friend ReadOnly Property CalculatedTimeZone() As enuNSTimeZone
        Get
            Return moCalculatedTimeZone.Id
        End Get
    End Property

    Friend ReadOnly Property TickSize() As Double
        Get
            Return mdTickSize
        End Get
    End Property

    Friend ReadOnly Property PriceModifier() As Double
        Get
            Return mdPriceModifier
        End Get
    End Property

    Friend ReadOnly Property AllSessions() As Boolean
        Get
            Return mbAllSessions
        End Get
    End Property

    ''' <summary>
    ''' The sessions of the exchange's file line, each over its days.
    ''' </summary>
    Friend ReadOnly Property NumSessions() As Short
        Get
            Return mnNumSessions
        End Get
    End Property

    ''' <summary>
    ''' The most sessions on one day.
    ''' </summary>
    Friend ReadOnly Property NumDailySessions() As Short
        Get
            Dim k As Integer
            For k = 0 To 6
                NumDailySessions = Math.Max(NumDailySessions, manOpen(k).Length)
            Next
        End Get
    End Property

    ''' <summary>
    ''' The exchange's own zone.
    ''' </summary>
    Friend ReadOnly Property TimeZone() As CTimeZone
        Get
            Return moTimeZone
        End Get
    End Property

    Friend Function IsHoliday(ByVal dDate As Date) As Boolean
        Return Array.BinarySearch(madHolidays, dDate.Date) >= 0
    End Function

    Friend Shared Function DayIndex(ByVal dDate As Date) As Integer
        Return (CInt(dDate.DayOfWeek) + 6) Mod 7
    End Function

    Friend Function SessionCount(ByVal nDay As Integer) As Integer
        Return manOpen(nDay).Length
    End Function

    Friend Function SessionOpen(ByVal nDay As Integer, ByVal nSession As Integer) As Integer
        Return manOpen(nDay)(nSession)
    End Function

    Friend Function SessionClose(ByVal nDay As Integer, ByVal nSession As Integer) As Integer
        Return manClose(nDay)(nSession)
    End Function

    ''' <summary>
    ''' A day of the exchange with sessions that is no holiday.
    ''' </summary>
    Friend Function IsTradeDay(ByVal dDate As Date) As Boolean
        Return manOpen(DayIndex(dDate)).Length > 0 AndAlso Not IsHoliday(dDate)
    End Function

    ''' <summary>
    ''' anCount(k): the trade days on weekday k from MinDate up to, not including, dDate's day.
    ''' </summary>
    Friend Sub CountTradeDays(ByVal dDate As Date, ByRef anCount() As Integer)
        Dim nDays As Integer = (dDate.Date - MinDate).Days
        Dim nHolidays As Integer = Array.BinarySearch(madHolidays, dDate.Date)
        Dim k As Integer

        If nHolidays < 0 Then nHolidays = Not nHolidays
        ReDim anCount(6)
        For k = 0 To 6
            If manOpen(k).Length > 0 Then
                anCount(k) = nDays \ 7 + CInt(IIf(k < nDays Mod 7, 1, 0)) - manHolidaysBefore(nHolidays, k)
            End If
        Next
    End Sub

    ''' <summary>
    ''' dDate, a time of CalculatedTimeZone, in the exchange's time. A date outside MinDate to
    ''' MaxDate (an empty date) is not converted.
    ''' </summary>
    Friend Function ToExchange(ByVal dDate As Date) As Date
        If dDate <= MinDate OrElse dDate >= MaxDate Then Return dDate
        If moCalculatedTimeZone Is moTimeZone OrElse moCalculatedTimeZone.Info.Id = moTimeZone.Info.Id Then Return dDate
        Return moTimeZone.ConvertDateFrom(dDate, moCalculatedTimeZone, True)
    End Function

    ''' <summary>
    ''' dDate, a time of the exchange, in CalculatedTimeZone.
    ''' </summary>
    Friend Function FromExchange(ByVal dDate As Date) As Date
        If dDate <= MinDate OrElse dDate >= MaxDate Then Return dDate
        If moCalculatedTimeZone Is moTimeZone OrElse moCalculatedTimeZone.Info.Id = moTimeZone.Info.Id Then Return dDate
        Return moTimeZone.ConvertDateTo(dDate, moCalculatedTimeZone, True)
    End Function

    Friend ReadOnly Property CalculatedZone() As CTimeZone
        Get
            Return moCalculatedTimeZone
        End Get
    End Property

End Class
