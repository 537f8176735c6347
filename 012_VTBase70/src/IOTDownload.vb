' Drives a download connection. Initialize receives credentials, a timeout and retry counts,
' Connect and Disconnect open and close the session, and GetHistory and GetQuote fill ByRef arrays
' and report a Boolean.
Option Explicit On
 
<System.Runtime.InteropServices.Guid("B164E72F-DF42-4B78-9F7A-CD2C388AB4F6")> Public Interface IOTDownload

    Sub Initialize(ByVal sUser As String, ByVal sPassword As String, ByVal nTimeOut As Short, ByVal nReTries As Short, ByVal nLoginRetries As Short)

    ''' <summary>
    ''' Connect takes no arguments, so the user, password and retry settings reach it only through
    ''' Initialize.
    ''' </summary>
    Function Connect() As Boolean
    Sub Disconnect()
    ''' <summary>
    ''' nNumRecs is a Short, so one call can report at most 32767 records.
    ''' </summary>
    Function GetHistory(ByVal sOTSymbol As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Short, ByRef adArrDate() As Date, ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single, ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single) As Boolean
    ''' <summary>
    ''' nNumSymbols counts the symbols in the three input arrays, and abArrSuccess gives a
    ''' per-symbol result beside the overall Boolean.
    ''' </summary>
    Function GetQuote(ByVal nNumSymbols As Short, ByRef asArrOTSymbol() As String, ByRef asArrOTExchange() As String, ByRef anArrOTSymbolType() As enuSymbolType, ByVal dQuoteDate As Date, ByRef abArrSuccess() As Boolean, ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single, ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single) As Boolean

    ReadOnly Property Connected() As Boolean
    ReadOnly Property VendorName() As String
    ReadOnly Property QuotesSeperate() As Boolean
    Function VendorSymbol(ByVal sOTSymbol As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String

End Interface
