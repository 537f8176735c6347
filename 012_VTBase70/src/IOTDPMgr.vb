' Creates and hands out IOTDP series and INSTradePeriodPC calendars by symbol, country, exchange,
' type and timeframe, and resolves or confirms symbols. The lookups can write to a ByRef tSymbol.
' GetDataReference returns an IOTDP and also an IOTRTData through a ByRef argument, and
' FreeDataReference takes that IOTRTData back. Free each reference with the object it returned.
Option Explicit On
 
<System.Runtime.InteropServices.Guid("30CB134B-4439-4639-BDC5-B4CCE73F8CF8")> Public Interface IOTDPMgr

    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean) As IOTDP
    ''' <summary>
    ''' Same arguments as GetDPEx, plus a bKeepReference flag.
    ''' </summary>
    Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean, ByVal bKeepReference As Boolean) As IOTDP
    Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean, ByRef oRTData As IOTRTData) As IOTDP
    Sub FreeDataReference(ByVal oRTData As IOTRTData)

    Function GetTradePeriod(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC
    ''' <summary>
    ''' The confirming symbol comes back only through the four ByRef outputs, while the DP inputs
    ''' pass by value and stay unchanged for the caller.
    ''' </summary>
    Sub GetConfirmingSymbolOT(ByVal nType As enuDPConfirmation, ByVal sDPSymbol As String, ByVal sDPCountry As String, ByVal sDPExchange As String, ByVal nDPSymbolType As enuSymbolType, ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String, ByRef nSymbolType As enuSymbolType)
    Function GetSymbolObject(ByVal oDP As IOTDP) As INSSymbol

    Function CreateDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP
    ''' <summary>
    ''' Takes three ByRef tSymbol structures, any of which the callee can write, and returns a
    ''' Boolean.
    ''' </summary>
    Function ResolveSymbol(ByRef tSymbolToResolve As tSymbol, ByRef tRefSymbol As tSymbol, ByRef tSymbolResolved As tSymbol) As Boolean
    ''' <summary>
    ''' Tests one symbol, given by its four identifying values, against the sList string.
    ''' </summary>
    Function InList(ByVal sList As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
End Interface
