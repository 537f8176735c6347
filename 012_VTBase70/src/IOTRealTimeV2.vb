' Declares the COM-visible feed provider. It starts and ends a session, opens symbols to obtain
' integer handles, and requests history and fields for a handle. It also registers
' IOTRealTimeClient sinks, identified by a returned cookie.
Imports System.Runtime.InteropServices

<Guid("206A4B2E-44BA-4536-BF7E-7B6FE2B326C1")> Public Interface IOTRealTimeV2
    ReadOnly Property VendorName() As String
    ''' <summary>
    ''' As the Default property, feed(service) reads the connection state for one service.
    ''' </summary>
    Default ReadOnly Property Connected(ByVal nService As enuService) As Boolean
    Sub Initialize(ByVal sHost As String, ByVal sUser As String, ByVal sPassword As String, ByVal nTimeOut As Short)
    Sub Terminate()
    ''' <summary>
    ''' The returned handle is what RequestData, RequestFields and CloseSymbol take as
    ''' lSymbolHandle, matching the lSymbolHandle the client events carry.
    ''' </summary>
    Function OpenSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bUsePrePostMarketData As Boolean) As Integer
    Function RequestData(ByVal lSymbolHandle As Integer, ByVal dStartDatetime As Date, ByVal dEndDateTime As Date, ByVal nNumRecs As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nDownloadCompression As Short, ByVal bDownloadPrePostMarketData As Boolean) As Boolean
    Property RequestFields(ByVal lSymbolHandle As Integer) As Integer
    Sub CloseSymbol(ByVal lSymbolHandle As Integer)
    Function VendorSymbol(ByVal sOTSymbol As String, ByVal sCountry As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String
    ''' <summary>
    ''' Returns an Integer cookie that Unadvise takes to remove this registration.
    ''' </summary>
    Function Advise(ByRef oRTClient As IOTRealTimeClient, ByVal lAdvEventMask As Integer) As Integer
    Sub Unadvise(ByVal lCookie As Integer)
    ReadOnly Property EnableFastNotify() As Boolean
End Interface
