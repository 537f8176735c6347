' A stand-in for the OmniData download service (IOmniDataDownload), a vendor's server that cannot
' be had here. It builds the option chain and the IV history of the optionable asked for from
' that symbol's daily bars in the program's price-data store (INSLoadSave): strikes around the
' last close, expirations the next monthly ones (the Saturday after each third Friday, the date
' the program's chains carry), values by the program's own Black-Scholes
' (VTUtility70.modOptionsUtils.CalculateOptionValue) at the volatility of the bars' daily returns.
' It serves no volume or open interest, and no stock quotes or stock history.
Option Strict On
Option Explicit On

Imports VTBase70
Imports VTUtility70

Public Class COmniDataDownload
    Implements IOmniDataDownload

    ''' <summary>
    ''' Trading days a year, to annualize the volatility of daily returns.
    ''' </summary>
    Private Const TRADING_DAYS As Integer = 252
    ''' <summary>
    ''' Daily returns the volatility of a day spans (its IVC); the average (IVAvg) spans them all.
    ''' </summary>
    Private Const VOLATILITY_BARS As Integer = 20
    ''' <summary>
    ''' The interest rate the values take (a fraction a year): the service has no rates to serve.
    ''' </summary>
    Private Const INTEREST_RATE As Single = 0.03F
    ''' <summary>
    ''' A chain's strikes each side of the last close, and its monthly expirations.
    ''' </summary>
    Private Const STRIKES_EACH_SIDE As Integer = 5
    Private Const EXPIRATIONS As Integer = 3
    ''' <summary>
    ''' Option quotes are in steps of 5 cents: the bid is the value rounded down, the ask up.
    ''' </summary>
    Private Const QUOTE_TICK As Single = 0.05F

    Private ReadOnly moStore As INSLoadSave
    Private mbConnected As Boolean

    Public Sub New(ByVal oStore As INSLoadSave)
        moStore = oStore
    End Sub

    Public ReadOnly Property VendorName() As String Implements IOmniDataDownload.VendorName
        Get
            Return "OmniData"
        End Get
    End Property

    Public ReadOnly Property Busy() As Boolean Implements IOmniDataDownload.Busy
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property Connected() As Boolean Implements IOmniDataDownload.Connected
        Get
            Return mbConnected
        End Get
    End Property

    Public ReadOnly Property QuotesSeperate() As Boolean Implements IOmniDataDownload.QuotesSeperate
        Get
            Return False
        End Get
    End Property

    Public Sub Initialize(ByVal sUser As String, ByVal sPassword As String, ByVal nTimeOut As Short, ByVal nReTries As Short, ByVal nLoginRetries As Short) Implements IOmniDataDownload.Initialize
    End Sub

    Public Function Connect() As Boolean Implements IOmniDataDownload.Connect
        mbConnected = True
        Return True
    End Function

    Public Sub Disconnect() Implements IOmniDataDownload.Disconnect
        mbConnected = False
    End Sub

    Public Function VendorSymbol(ByVal sOTSymbol As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String Implements IOmniDataDownload.VendorSymbol
        Return sOTSymbol
    End Function

    ''' <summary>
    ''' The chain on dMarketDate: calls and puts of the next EXPIRATIONS monthly expirations after
    ''' it, at the strikes around the last close. Each is valued at the last bar's open, high, low
    ''' and close, and the previous close a day earlier; dLastUpdated is the last bar's date.
    ''' Nothing when the store has fewer than two bars of the symbol.
    ''' </summary>
    Public Function DownloadOptionChain(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                                        ByRef dMarketDate As Date, ByRef dLastUpdated As Date) As IList(Of IOptionContract) Implements IOmniDataDownload.DownloadOptionChain
        Dim adDate() As Date = Nothing
        Dim afOpen() As Single = Nothing, afHigh() As Single = Nothing, afLow() As Single = Nothing
        Dim afClose() As Single = Nothing, afVolume() As Single = Nothing, afOpenInt() As Single = Nothing
        Dim nBars As Integer = LoadBars(sSymbol, sCountry, sExchange, nSymbolType, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt)
        Dim colChain As New List(Of IOptionContract)
        Dim nLast As Integer = nBars - 1
        Dim fVolatility As Single
        Dim fInterval, fStrike As Single
        Dim dExpiration As Date

        If nBars < 2 Then Return Nothing
        If dMarketDate = Date.MinValue Then dMarketDate = adDate(nLast).Date
        dLastUpdated = adDate(nLast)
        fVolatility = Volatility(afClose, nLast, VOLATILITY_BARS)
        fInterval = modOptionsUtils.StrikeInterval(afClose(nLast))

        dExpiration = dMarketDate
        For nExpiration As Integer = 1 To EXPIRATIONS
            dExpiration = NextExpiration(dExpiration)
            For nStrike As Integer = -STRIKES_EACH_SIDE To STRIKES_EACH_SIDE
                fStrike = CSng((Math.Round(afClose(nLast) / fInterval) + nStrike) * fInterval)
                If fStrike <= 0 Then Continue For
                For Each bCall As Boolean In New Boolean() {True, False}
                    colChain.Add(MakeContract(sSymbol, bCall, fStrike, dExpiration, dMarketDate, dLastUpdated, fVolatility, _
                                              afOpen(nLast), afHigh(nLast), afLow(nLast), afClose(nLast), afClose(nLast - 1)))
                Next
            Next nStrike
        Next nExpiration

        Return colChain
    End Function

    ''' <summary>
    ''' A record a bar of the store from dStartDate to dEndDate (from the third, the first with two
    ''' daily returns before it): the interest rate, and for calls and puts alike the volatility of
    ''' the VOLATILITY_BARS returns up to the bar (IVC) and of all of them (IVAvg). False when there
    ''' are none.
    ''' </summary>
    Public Function DownloadOptionableHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType, _
                                              ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Integer, _
                                              ByRef atHistory() As TypeOptionableHistoryRecord) As Boolean Implements IOmniDataDownload.DownloadOptionableHistory
        Dim adDate() As Date = Nothing
        Dim afOpen() As Single = Nothing, afHigh() As Single = Nothing, afLow() As Single = Nothing
        Dim afClose() As Single = Nothing, afVolume() As Single = Nothing, afOpenInt() As Single = Nothing
        Dim nBars As Integer = LoadBars(sSymbol, sCountry, sExchange, nType, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt)
        Dim colHistory As New List(Of TypeOptionableHistoryRecord)
        Dim tRecord As TypeOptionableHistoryRecord

        For i As Integer = 2 To nBars - 1
            If adDate(i) < dStartDate OrElse adDate(i) > dEndDate Then Continue For
            tRecord.Date = adDate(i).Date
            tRecord.fInterestRate = INTEREST_RATE
            tRecord.tParamsCalls.IVC = Volatility(afClose, i, VOLATILITY_BARS)
            tRecord.tParamsCalls.IVAvg = Volatility(afClose, i, i)
            tRecord.tParamsPuts = tRecord.tParamsCalls
            colHistory.Add(tRecord)
        Next i

        nNumRecs = colHistory.Count
        atHistory = colHistory.ToArray()
        Return nNumRecs > 0
    End Function

    Public Function DownloaHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                                   ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Short, ByRef adArrDate() As Date, _
                                   ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single, _
                                   ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single) As Boolean Implements IOmniDataDownload.DownloaHistory
        Throw New NotSupportedException("The OmniData stand-in serves no stock history.")
    End Function

    Public Function DownloadQuotes(ByVal nNumSymbols As Short, ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, _
                                   ByRef anSymbolType() As enuSymbolType, ByVal dQuoteDate As Date, ByRef abArrSuccess() As Boolean, _
                                   ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single, _
                                   ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single) As Boolean Implements IOmniDataDownload.DownloadQuotes
        Throw New NotSupportedException("The OmniData stand-in serves no stock quotes.")
    End Function

    Public Function DownloadQuote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                                  ByVal dQuoteDate As Date, ByRef fOpen As Single, ByRef fHigh As Single, ByRef fLow As Single, ByRef fClose As Single, _
                                  ByRef fVolume As Single, ByRef fOpenInt As Single) As Boolean Implements IOmniDataDownload.DownloadQuote
        Throw New NotSupportedException("The OmniData stand-in serves no stock quotes.")
    End Function

    Private Function LoadBars(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                              ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, _
                              ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single) As Integer
        Dim dLastUpdated As Date

        Return moStore.LoadData(sSymbol, sCountry, sExchange, nSymbolType, "", enuProfileMode.enuEOD, 0, Date.MinValue, enuPeriodicity.enuPeriodDaily, 1, _
                                adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, dLastUpdated)
    End Function

    ''' <summary>
    ''' The annualized volatility of the daily log returns of the closes up to afClose(nLast), over
    ''' at most nReturns of them; 0 with fewer than two.
    ''' </summary>
    Private Shared Function Volatility(ByVal afClose() As Single, ByVal nLast As Integer, ByVal nReturns As Integer) As Single
        Dim nFirst As Integer = Math.Max(1, nLast - nReturns + 1)
        Dim nCount As Integer = nLast - nFirst + 1
        Dim dReturn, dSum, dSumSquares As Double

        If nCount < 2 Then Return 0
        For i As Integer = nFirst To nLast
            dReturn = Math.Log(afClose(i) / afClose(i - 1))
            dSum += dReturn
            dSumSquares += dReturn * dReturn
        Next i
        Return CSng(Math.Sqrt(Math.Max(0, (dSumSquares - dSum * dSum / nCount) / (nCount - 1)) * TRADING_DAYS))
    End Function

    ''' <summary>
    ''' The first monthly expiration after dDate.
    ''' </summary>
    Private Shared Function NextExpiration(ByVal dDate As Date) As Date
        Dim dExpiration As Date = modOptionsUtils.MakeMonthThirdSaturday(dDate)

        If dExpiration <= dDate.Date Then dExpiration = modOptionsUtils.MakeMonthThirdSaturday(dExpiration.AddMonths(1))
        Return dExpiration
    End Function

    ''' <summary>
    ''' A contract valued on dMarketDate at the underlying's prices: open, high, low and last at
    ''' those of the bar (a put's high at the bar's low), the previous close a day earlier. The
    ''' greeks are at the last price; vega is the change of value for one point of volatility.
    ''' </summary>
    Private Shared Function MakeContract(ByVal sUnderlyer As String, ByVal bCall As Boolean, ByVal fStrike As Single, ByVal dExpiration As Date, _
                                         ByVal dMarketDate As Date, ByVal dLastUpdated As Date, ByVal fVolatility As Single, _
                                         ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fLast As Single, ByVal fPrevClose As Single) As IOptionContract
        Dim oContract As IOptionContract = New FenreTec.COptionContract()
        Dim fDelta, fGamma, fTheta As Single
        Dim fValue As Single = Value(bCall, fLast, fStrike, fVolatility, dMarketDate, dExpiration)

        oContract.Contract = New COption With {.Call = bCall, .StrikePrice = fStrike, .ExpirationDate = dExpiration, .UnderlyingSymbol = sUnderlyer, _
                                               .Symbol = modOptionsUtils.MakeOptionSymbol(sUnderlyer, dExpiration, bCall, fStrike), .Unit = 100, .IsFromRealChain = True}
        modOptionsUtils.OptionCalculateDeltaGammaTheta(bCall, fLast, fStrike, INTEREST_RATE, fVolatility, dMarketDate, dExpiration, fDelta, fGamma, fTheta)
        oContract.SetData(100, CSng(Math.Floor(fValue / QUOTE_TICK) * QUOTE_TICK), CSng(Math.Ceiling(fValue / QUOTE_TICK) * QUOTE_TICK), _
                          Value(bCall, fOpen, fStrike, fVolatility, dMarketDate, dExpiration), _
                          Value(bCall, If(bCall, fHigh, fLow), fStrike, fVolatility, dMarketDate, dExpiration), _
                          Value(bCall, If(bCall, fLow, fHigh), fStrike, fVolatility, dMarketDate, dExpiration), fValue, _
                          Value(bCall, fPrevClose, fStrike, fVolatility, dMarketDate.AddDays(-1), dExpiration), 0, 0, 0, fVolatility, _
                          fDelta, fGamma, fTheta, Value(bCall, fLast, fStrike, fVolatility + 0.01F, dMarketDate, dExpiration) - fValue, dLastUpdated)
        Return oContract
    End Function

    Private Shared Function Value(ByVal bCall As Boolean, ByVal fStock As Single, ByVal fStrike As Single, ByVal fVolatility As Single, ByVal dDate As Date, ByVal dExpiration As Date) As Single
        Dim fValue As Single

        modOptionsUtils.CalculateOptionValue(bCall, fStock, fStrike, INTEREST_RATE, fVolatility, dDate, dExpiration, fValue)
        Return fValue
    End Function

End Class
