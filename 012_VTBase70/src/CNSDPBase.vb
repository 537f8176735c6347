' Abstract price-series provider whose derived classes supply the bars, per-record prices, arrays
' and series description. Callers reach these either through the public members or through INSDP.
' Most abstract members carry Implements clauses and so serve the interface directly. The array
' members and the GetDP family are reached through private wrappers that forward to them. Deriving
' from MarshalByRefObject lets instances be used by reference across application-domain
' boundaries.
Option Strict On
Option Explicit On

Public MustInherit Class CNSDPBase
    Inherits MarshalByRefObject
    Implements INSDP

#Region " Internal interfaces, INSDP "
    'explicit interface implementation
    Private ReadOnly Property INSDP_ArrClose() As Single() Implements INSDP.ArrClose
        Get
            ' Each wrapper in this region only forwards to the abstract member of the same name,
            ' so derived classes override the public member and the interface follows
            ' automatically.
            Return ArrClose()
        End Get
    End Property
    Private ReadOnly Property INSDP_ArrDate() As Date() Implements INSDP.ArrDate
        Get
            Return ArrDate()
        End Get
    End Property
    Private ReadOnly Property INSDP_ArrHigh() As Single() Implements INSDP.ArrHigh
        Get
            Return ArrHigh()
        End Get
    End Property
    Private ReadOnly Property INSDP_ArrLow() As Single() Implements INSDP.ArrLow
        Get
            Return ArrLow()
        End Get
    End Property
    Private ReadOnly Property INSDP_ArrOpen() As Single() Implements INSDP.ArrOpen
        Get
            Return ArrOpen()
        End Get
    End Property
    Private ReadOnly Property INSDP_ArrVolume() As Single() Implements INSDP.ArrVolume
        Get
            Return ArrVolume()
        End Get
    End Property
    Private ReadOnly Property INSDP_ArrOpenInt() As Single() Implements INSDP.ArrOpenInt
        Get
            ' ArrOpenInt is a property here, unlike the other Arr members, so it is called without
            ' parentheses.
            Return ArrOpenInt
        End Get
    End Property
    Private Function INSDP_GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP Implements INSDP.GetDP
        ' The CNSDPBase result is returned as INSDP with no cast, since this class implements that
        ' interface.
        Return GetDP(nType, nPeriodicity, nCompression)
    End Function
    Private Function INSDP_GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP Implements INSDP.GetDPEx
        Return GetDPEx(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)
    End Function
    Private Function INSDP_GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As INSDP Implements INSDP.GetDPExEx
        Return GetDPExEx(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, bKeepReference)
    End Function
#End Region

#Region "Internal functions - available to users (internal export)"


#Region " GetDP Functions "
    ''' <summary>
    ''' The three GetDP variants take progressively more input. The first takes a confirmation type
    ''' with periodicity and compression, the second adds an explicit symbol, country, exchange and
    ''' symbol type, and the third adds a bKeepReference flag as well.
    ''' </summary>
    Public MustOverride Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase
    Public MustOverride Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase
    Public MustOverride Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As CNSDPBase
#End Region

#Region " ATR "
    ''' <summary>
    ''' ATREx adds a period count to the record index that ATR takes.
    ''' </summary>
    Public MustOverride ReadOnly Property ATR(ByVal nRec As Integer) As Single Implements INSDP.ATR
    Public MustOverride ReadOnly Property ATREx(ByVal nrec As Integer, ByVal lPeriods As Integer) As Single Implements INSDP.ATREx

#End Region

#Region " Write Methods "
    ''' <summary>
    ''' Maps a date to an Integer record position.
    ''' </summary>
    Public MustOverride Function FindRecordByDate(ByVal dDate As Date) As Integer Implements INSDP.FindRecordByDate

#End Region

#Region " Read Methods"
    ''' <summary>
    ''' Per-record accessors take a record index nRec. OHLC has no Implements clause, so it is
    ''' reachable only through this class and its descendants, not through INSDP.
    ''' </summary>
    Public MustOverride ReadOnly Property Close(ByVal nRec As Integer) As Single Implements INSDP.Close
    Public MustOverride ReadOnly Property [Date](ByVal nRec As Integer) As Date Implements INSDP.[Date]
    Public MustOverride ReadOnly Property OHLC() As Boolean
    Public MustOverride ReadOnly Property TradePeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC Implements INSDP.TradePeriod
    Public MustOverride ReadOnly Property High(ByVal nRec As Integer) As Single Implements INSDP.High
    Public MustOverride ReadOnly Property Low(ByVal nRec As Integer) As Single Implements INSDP.Low
    Public MustOverride ReadOnly Property Volume(ByVal nRec As Integer) As Single Implements INSDP.Volume
    Public MustOverride ReadOnly Property OpenInt(ByVal nRec As Integer) As Single Implements INSDP.OpenInt
#Region " Arrays "
    ''' <summary>
    ''' Whole-series versions of the prices and dates; INSDP reaches them through the wrappers at
    ''' the top of the class.
    ''' </summary>
    Public MustOverride Function ArrClose() As Single()
    Public MustOverride Function ArrDate() As Date()
    Public MustOverride Function ArrHigh() As Single()
    Public MustOverride Function ArrOpen() As Single()
    Public MustOverride Function ArrLow() As Single()
    Public MustOverride Function ArrVolume() As Single()
    Public MustOverride ReadOnly Property ArrOpenInt() As Single()
#End Region
#End Region

#End Region

#Region " Pairs Functions"
    ''' <summary>
    ''' Pair members expose two IOTDP providers, PairDP1 and PairDP2, with per-date prices and
    ''' per-record weights for each, a ratio array and a spread operation. None of them is bound to
    ''' INSDP.
    ''' </summary>
    Public MustOverride ReadOnly Property PairPrice1(ByVal nPriceTYpe As enuPrice, ByVal dDate As Date) As Single
    Public MustOverride ReadOnly Property PairPrice2(ByVal nPriceTYpe As enuPrice, ByVal dDate As Date) As Single
    Public MustOverride Property PairDP1() As IOTDP
    Public MustOverride Property PairDP2() As IOTDP

    Public MustOverride ReadOnly Property PairWeight1(ByVal nRec As Integer) As Single
    Public MustOverride ReadOnly Property PairWeight2(ByVal nRec As Integer) As Single
    Public MustOverride Function ArrPairRatio() As Single()

    Public MustOverride Property SpreadOperation() As enuSpreadOperation
    Public MustOverride Property IsPairTrader() As Boolean

#End Region

#Region " Options Functions "
    ''' <summary>
    ''' Option access goes through the IOptionable held in OptionData; both option members are bound
    ''' to INSDP.
    ''' </summary>
    Public MustOverride Property OptionData() As IOptionable Implements INSDP.OptionData
    Public MustOverride ReadOnly Property SupportsOptions() As Boolean Implements INSDP.SupportsOptions
#End Region

#Region " Series Description "
    ''' <summary>
    ''' These describe the series rather than single bars; every member from NumRec to Exchange is
    ''' bound to INSDP.
    ''' </summary>
    Public MustOverride ReadOnly Property NumRec() As Integer Implements INSDP.NumRec
    Public MustOverride ReadOnly Property Periodicity() As enuPeriodicity Implements INSDP.Periodicity
    Public MustOverride ReadOnly Property Compression() As Short Implements INSDP.Compression
    Public MustOverride ReadOnly Property Symbol() As String Implements INSDP.Symbol
    Public MustOverride ReadOnly Property SymbolType() As enuSymbolType Implements INSDP.SymbolType
    Public MustOverride ReadOnly Property Country() As String Implements INSDP.Country
    Public MustOverride ReadOnly Property Exchange() As String Implements INSDP.Exchange
    ''' <summary>
    ''' TickSize, Open and ProfitData carry no INSDP binding here; COTDPBase maps them to IOTDP
    ''' through its own wrappers.
    ''' </summary>
    Public MustOverride ReadOnly Property TickSize() As Double
    Public MustOverride ReadOnly Property Open(ByVal nRec As Integer) As Single
    Public MustOverride Property ProfitData() As IProfitData
#End Region

End Class
