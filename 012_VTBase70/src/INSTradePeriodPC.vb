' Describes the trading calendar of one symbol at one periodicity and compression: its identity
' and tick values, its sessions, and conversions between dates, TBO integers, trade dates and time
' zones. SetDP attaches a COTDPBase. Sessions are addressed by a week date and a session number,
' and SessionNumber maps a date to a Short. ConvertTBOToDate and ConvertDateToTBO run in opposite
' directions between Integer and Date.
Option Explicit On
 
<System.Runtime.InteropServices.Guid("081B9D36-665D-4140-9BEC-4CE07E59D7BD")> Public Interface INSTradePeriodPC

    Sub SetDP(ByVal oDP As COTDPBase)

    #Region "Pseudo Contract/Symbol Connectivity Member Variables"
    ReadOnly Property Country() As String
    ReadOnly Property Symbol() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Short
    ReadOnly Property Offset() As Integer
    ReadOnly Property TickSize() As Double
    ReadOnly Property PriceModifier() As Double
    #End Region

    #Region "Read-only Properties"
    ReadOnly Property NumSessions() As Short
    ReadOnly Property NumDailySessions() As Short
    ''' <summary>
    ''' As the Default property, SessionOpen can be read as oPC(dWeekDate, nSession). SessionClose
    ''' takes the same two arguments.
    ''' </summary>
    Default ReadOnly Property SessionOpen(ByVal dWeekDate As Date, ByVal nSession As Short) As Date
    ReadOnly Property SessionClose(ByVal dWeekDate As Date, ByVal nSession As Short) As Date
    ReadOnly Property SessionNumber(ByVal dDate As Date) As Short
    ReadOnly Property AllSessions() As Boolean
    ReadOnly Property NumBarsPerYear() As Integer
    ReadOnly Property TimeZone() As enuNSTimeZone
    #End Region

    #Region "Interface Method"
    Function MakeTradeDate(ByVal dDate As Date) As Date
    Function ConvertTBOToDate(ByVal lTBO As Integer) As Date
    Function ConvertDateToTBO(ByVal dDate As Date) As Integer
    Function DateBarsAfter(ByVal dDate As Date, ByVal lNumBars As Integer) As Date
    Function PrevTradeDate(ByVal dDate As Date) As Date
    Function NextTradeDate(ByVal dDate As Date) As Date
    Function NumTradeBarsBetween(ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer
    ''' <summary>
    ''' Returns a Boolean and, through its two ByRef arguments, hands back a date and a TBO value in
    ''' one call.
    ''' </summary>
    Function ValidateDate(ByVal dDate As Date, ByVal nRec As Integer, ByRef dValidDate As Date, ByRef lTBO As Integer) As Boolean
    Function InSession(ByVal dDate As Date) As Boolean
    Function MakeOpenDate(ByVal dDate As Date) As Date
    Function MakeCloseDate(ByVal dDate As Date) As Date
    ''' <summary>
    ''' DateTZLocalToExchange and DateTZExchangeToLocal are opposite directions, each with its own
    ''' bUseDST flag.
    ''' </summary>
    Function DateTZLocalToExchange(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date
    Function DateTZExchangeToLocal(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date
    Function IsDuringDST(ByVal dDate As Date) As Boolean
    ''' <summary>
    ''' As with ValidateDate, the Boolean result is the status, and the adjusted date comes back
    ''' only through the ByRef dAdjustDate.
    ''' </summary>
    Function AdjustDailyDate(ByVal dDate As Date, ByVal bLocalTime As Boolean, ByRef dAdjustDate As Date) As Boolean
    Function IsValidDate(ByVal dDate As Date) As Boolean
    Function IsHoliday(ByVal dDate As Date) As Boolean
    ''' <summary>
    ''' Takes no input; both bounds come back through ByRef Date arguments.
    ''' </summary>
    Sub GetDateBounds(ByRef pdMinDate As Date, ByRef pdMaxDate As Date)
    Function AdjustDateDST(ByVal dDate As Date, ByVal bReverse As Boolean) As Date
    #End Region

End Interface
