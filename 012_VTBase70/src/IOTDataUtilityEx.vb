' Declares two COM-visible contracts for market data. The first manages stored data for whole
' symbol types: setup, batch downloads, per-symbol downloads and deletions, and last-update dates.
' The second talks to a remote source for history, quotes and option chains, between Connect and
' Disconnect. Both interfaces take a login pair in their Initialize member. Many members hand
' results back through ByRef arrays that the callee may fill or replace, with a Boolean result
' saying whether the call succeeded.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Fixed COM identifier for this interface. COM clients bind to it, so changing the GUID or the
''' order or signatures of its members breaks callers already built against it.
''' </summary>
<GuidAttribute("316BC0B0-F95B-41DA-9C34-9376AD80216B")> _
Public Interface IOmniDataBatchDownload

    ReadOnly Property IsOmniDataCurrentFeed() As Boolean
    ''' <summary>
    ''' The data location and the login pair arrive together here, along with the bMaintenance flag.
    ''' No other member of this interface accepts credentials, so this is the only point where they
    ''' reach the implementer.
    ''' </summary>
    Sub Initialize(ByVal sDataPath As String, _
                   ByVal sUser As String, _
                   ByVal sPassWord As String, _
                   ByVal bMaintenance As Boolean)
    ''' <summary>
    ''' Setup for one symbol type, separate from Initialize. It returns nothing, so a failure cannot
    ''' be reported through this call.
    ''' </summary>
    Sub InitializeSymbolType(ByVal nSymbolType As enuSymbolType, _
                             ByVal bAutomatic As Boolean)
    ''' <summary>
    ''' The check returns no value, so its outcome can only appear through the implementer's own
    ''' side effects.
    ''' </summary>
    Sub CheckDataInstallStatus(ByVal sCountry As String, _
                               ByVal nSymbolType As enuSymbolType, _
                               ByVal bUsingOmniDataFeed As Boolean)
    Sub Terminate()
    Sub Refresh(ByVal nSymbolType As enuSymbolType)
    Sub EditSettings(ByVal sIniPath As String)
    ''' <summary>
    ''' As everywhere in these interfaces, a symbol is keyed by four values together: symbol,
    ''' country, exchange and symbol type. The Boolean result reports success for that one symbol.
    ''' </summary>
    Function DownloadSymbol(ByVal sSymbol As String, _
                            ByVal sCountry As String, _
                            ByVal sExchange As String, _
                            ByVal nSymbolType As enuSymbolType) As Boolean
    ''' <summary>
    ''' nNumSymbolTypes is passed apart from anSymbolType, so the batch size need not equal the
    ''' array length. The two Boolean arrays are ByRef outputs that the callee may fill or
    ''' reallocate. Read them after the call rather than through references taken before it.
    ''' </summary>
    Function DownloadBatch(ByVal nWndParent As Integer, _
                           ByVal bSilent As Boolean, _
                           ByRef anSymbolType() As enuSymbolType, _
                           ByVal nNumSymbolTypes As Integer, _
                           ByVal bData As Boolean, _
                           ByRef abSymbolsDBUpdated() As Boolean, _
                           ByRef abFieldsListUpdated() As Boolean) As Boolean
    ''' <summary>
    ''' First of three delete variants that share the four-part symbol key. This one takes no limit;
    ''' the next two narrow the deletion by a date or by a bar count.
    ''' </summary>
    Function DeleteSymbolData(ByVal sSymbol As String, _
                              ByVal sCountry As String, _
                              ByVal sExchange As String, _
                              ByVal nSymbolType As enuSymbolType) As Boolean
    ''' <summary>
    ''' dDeleteAfterDate is the only limit on this variant. Records are chosen by date, not by
    ''' count.
    ''' </summary>
    Function DeleteSymbolDataByDate(ByVal sSymbol As String, _
                              ByVal sCountry As String, _
                              ByVal sExchange As String, _
                              ByVal nSymbolType As enuSymbolType, _
                              ByVal dDeleteAfterDate As Date) As Boolean
    ''' <summary>
    ''' nNumBarsToDelete is an Integer count of bars. The DeleteSymbolDataByDate variant limits by
    ''' date instead.
    ''' </summary>
    Function DeleteSymbolDataByBars(ByVal sSymbol As String, _
                              ByVal sCountry As String, _
                              ByVal sExchange As String, _
                              ByVal nSymbolType As enuSymbolType, _
                              ByVal nNumBarsToDelete As Integer) As Boolean

    ' Dates used as first arguements for downloading history or quotes
    Function QuotesLastUpdated(ByVal sCountry As String, _
                                ByVal nSymbolType As enuSymbolType) As Date

    ''' <summary>
    ''' Like QuotesLastUpdated, this date is keyed only by country and symbol type, not by
    ''' individual symbol. bData adds the same kind of flag that DownloadBatch takes.
    ''' </summary>
    Function SubscriptionsLastUpdated(ByVal sCountry As String, _
                                        ByVal nSymbolType As enuSymbolType, _
                                        ByVal bData As Boolean) As Date
    ' This will return true once if the symbol is optionable and
    ' the option data is classified for that symbol.
    Function IsOptionableSymbol(ByVal sSymbol As String, _
                                ByVal sCountry As String, _
                                ByVal sExchange As String, _
                                ByVal nSymbolType As enuSymbolType, _
                                ByRef bOptionable As Boolean) As Boolean
End Interface

''' <summary>
''' Distinct COM identifier from IOmniDataBatchDownload. COM treats the two as unrelated interfaces,
''' even though both deal in the same symbol keys.
''' </summary>
<GuidAttribute("0642EEAA-358E-4A68-9C9E-99F078C8A0C7")> _
Public Interface IOmniDataDownload

    ReadOnly Property Busy() As Boolean
    ''' <summary>
    ''' nTimeOut, nReTries and nLoginRetries are Short, so none of them can exceed 32767. Login
    ''' retries are counted separately from ordinary retries.
    ''' </summary>
    Sub Initialize(ByVal sUser As String, _
                   ByVal sPassword As String, _
                   ByVal nTimeOut As Short, _
                   ByVal nReTries As Short, _
                   ByVal nLoginRetries As Short)
    ''' <summary>
    ''' Connection failure comes back as False rather than as an exception through this contract.
    ''' </summary>
    Function Connect() As Boolean
    Sub Disconnect()

    ' Return an array of historical data between the given dates based on the requested times
    ' days or minutes.  Returns true if the function execution is successful.
    Function DownloaHistory(ByVal sSymbol As String, _
                            ByVal sCountry As String, _
                            ByVal sExchange As String, _
                            ByVal nSymbolType As enuSymbolType, _
                            ByVal dStartDate As Date, _
                            ByVal dEndDate As Date, _
                            ByRef nNumRecs As Short, _
                            ByRef adArrDate() As Date, _
                            ByRef afArrOpen() As Single, _
                            ByRef afArrHigh() As Single, _
                            ByRef afArrLow() As Single, _
                            ByRef afArrClose() As Single, _
                            ByRef afArrVolume() As Single, _
                            ByRef afArrOpenInt() As Single) As Boolean

    ' Adjusts nNumSybols so that only the valid symbols and their corresponding arrays data
    ' are returned all arrays are indexed consistently.
    Function DownloadQuotes(ByVal nNumSymbols As Short, _
                            ByRef asSymbol() As String, _
                            ByRef asCountry() As String, _
                            ByRef asExchange() As String, _
                            ByRef anSymbolType() As enuSymbolType, _
                            ByVal dQuoteDate As Date, _
                            ByRef abArrSuccess() As Boolean, _
                            ByRef afArrOpen() As Single, _
                            ByRef afArrHigh() As Single, _
                            ByRef afArrLow() As Single, _
                            ByRef afArrClose() As Single, _
                            ByRef afArrVolume() As Single, _
                            ByRef afArrOpenInt() As Single) As Boolean


    ''' <summary>
    ''' Single-symbol form of the quote download. Prices and volume come back as Single, which keeps
    ''' about seven significant digits. For example, a volume of 123456789 is stored as 123456792.
    ''' </summary>
    Function DownloadQuote(ByVal sSymbol As String, _
                           ByVal sCountry As String, _
                           ByVal sExchange As String, _
                           ByVal nSymbolType As enuSymbolType, _
                           ByVal dQuoteDate As Date, _
                           ByRef fOpen As Single, _
                           ByRef fHigh As Single, _
                           ByRef fLow As Single, _
                           ByRef fClose As Single, _
                           ByRef fVolume As Single, _
                           ByRef fOpenInt As Single) As Boolean

    ''' <summary>
    ''' Unlike DownloaHistory, the record count here is an Integer rather than a Short. Rows come
    ''' back as one array of TypeOptionableHistoryRecord instead of parallel price arrays.
    ''' </summary>
    Function DownloadOptionableHistory(ByVal sSymbol As String, _
                        ByVal sCountry As String, _
                        ByVal sExchange As String, _
                        ByVal nType As enuSymbolType, _
                        ByVal dStartDate As Date, _
                        ByVal dEndDate As Date, _
                        ByRef nNumRecs As Integer, _
                        ByRef atHistory() As TypeOptionableHistoryRecord) As Boolean

    ''' <summary>
    ''' Returns the chain itself rather than a success flag. dMarketDate and dLastUpdated are ByRef,
    ''' so the same call also reports both dates.
    ''' </summary>
    Function DownloadOptionChain(ByVal sSymbol As String, _
                                ByVal sCountry As String, _
                                ByVal sExchange As String, _
                                ByVal nSymbolType As enuSymbolType, _
                                ByRef dMarketDate As Date, _
                                ByRef dLastUpdated As Date) As IList(Of IOptionContract)

    ' True if the connection to the host is still alive, false if the connection to the 
    ' server has been lost.
    ReadOnly Property Connected() As Boolean

    ' The name of the vendor
    ReadOnly Property VendorName() As String
    ReadOnly Property QuotesSeperate() As Boolean
    ''' <summary>
    ''' Converts a symbol and exchange given in the caller's own naming into the vendor's string.
    ''' The symbol type is part of the input.
    ''' </summary>
    Function VendorSymbol(ByVal sOTSymbol As String, _
                          ByVal sOTExchange As String, _
                          ByVal nSymbolType As enuSymbolType) As String

End Interface
